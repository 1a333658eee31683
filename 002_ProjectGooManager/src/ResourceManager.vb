''' <summary>
''' Reads, writes and deletes resource records kept as rows of a Google Spreadsheets worksheet whose
''' spreadsheet and worksheet come from the ResourcesSpreadSheetFile and ResourcesWorksheetList app
''' settings. Each method goes through GoogleFeedManager in a fixed order, from spreadsheet feed to
''' worksheet feed to list feed, and then works on ListEntry rows whose cells are reached by
''' lowercase column names such as "id" and "resourcename". GetItems keeps its last complete read in
''' a Shared list, which SaveItem and DeleteItem never update. After a save or delete, a
''' GoogleConfigurationManager is given the item, a deleted flag and an email, and then asked to set
''' permissions on configuration files. Each failure is logged through LogManager and rethrown.
''' </summary>
Public Class ResourceManager

#Region "Get Items"

    ''' <summary>
    ''' Shared by every ResourceManager instance, so one successful read serves all later callers in
    ''' the process. It stays Nothing until GetItems first finishes, and only GetItems assigns it.
    ''' </summary>
    Private Shared cachedItems As List(Of ResourceItem)

    ''' <summary>
    ''' With useCache True and an earlier successful read, this returns that same list object rather
    ''' than a copy, so edits a caller makes to it are seen by later callers. Passing False forces a
    ''' fresh read from the sheet, and the new result then replaces the cache.
    ''' </summary>
    Public Function GetItems(Optional ByVal useCache As Boolean = True) As List(Of ResourceItem)
        If useCache AndAlso Not cachedItems Is Nothing Then
            Return cachedItems
        End If

        Dim itemList As New List(Of ResourceItem)

        Try
            Dim fm As New GoogleFeedManager
            Dim ssFeed As Google.GData.Spreadsheets.SpreadsheetFeed = fm.GetSpreadsheetFeed()
            Dim wsFeed As Google.GData.Spreadsheets.WorksheetFeed = fm.GetWorksheetFeed(ssFeed, System.Configuration.ConfigurationManager.AppSettings("ResourcesSpreadSheetFile"))

            ' When the worksheet feed is Nothing the read is skipped, so an empty list is returned
            ' and also cached.
            If Not wsFeed Is Nothing Then
                ' An empty third argument is passed here, while SaveItem and DeleteItem pass the
                ' item's ID.
                Dim listFeed As Google.GData.Spreadsheets.ListFeed = fm.GetListFeed(wsFeed, System.Configuration.ConfigurationManager.AppSettings("ResourcesWorksheetList"), "")

                For Each entry As Google.GData.Spreadsheets.ListEntry In listFeed.Entries
                    Dim itm As New ResourceItem

                    ' Each cell is located by IndexOf with a probe entry built from the column
                    ' name and an empty value. If a row lacks the column, the lookup fails and the
                    ' exception goes to the Catch, so one bad row aborts the whole read.
                    itm.ID = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("id", ""))).Value
                    itm.ResourceName = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("resourcename", ""))).Value
                    itm.ResourceEmail = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("resourceemail", ""))).Value
                    itm.ResourcePhone = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("resourcephone", ""))).Value
                    itm.ResourceIM = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("resourceim", ""))).Value
                    itm.ResourceType = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("resourcetype", ""))).Value
                    itm.ResourceInitials = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("resourceinitials", ""))).Value
                    itm.ResourceGroup = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("resourcegroup", ""))).Value
                    ' CDbl throws on a blank or non-numeric cell, so one empty rate stops the
                    ' read. It parses with the current culture, which is also the culture
                    ' SaveItem's ToString writes with.
                    itm.ResourceStdRate = CDbl(entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("resourcestdrate", ""))).Value)
                    itm.ResourceOvtRate = CDbl(entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("resourceovtrate", ""))).Value)
                    itm.CostUse = CDbl(entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("costuse", ""))).Value)
                    itm.BaseCalendar = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("basecalendar", ""))).Value
                    itm.ResourceStatus = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("resourcestatus", ""))).Value

                    itemList.Add(itm)
                Next
            End If
        Catch ex As Exception
            LogManager.LogIt(System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try

        ' Reached only after a complete read. A rethrown exception skips this line, which leaves
        ' any earlier cache in place.
        cachedItems = itemList

        Return itemList
    End Function

#End Region

#Region "Save Item"

    ''' <summary>
    ''' Writes one resource to the sheet, updating the row whose id matches or inserting a new one.
    ''' It then starts the permissions step for _currentEmail and returns without waiting for it to
    ''' finish.
    ''' </summary>
    Public Sub SaveItem(ByVal _resourceItem As ResourceItem, ByVal _currentEmail As String)
        Try
            Dim fm As New GoogleFeedManager
            Dim ssFeed As Google.GData.Spreadsheets.SpreadsheetFeed = fm.GetSpreadsheetFeed()
            Dim wsFeed As Google.GData.Spreadsheets.WorksheetFeed = fm.GetWorksheetFeed(ssFeed, System.Configuration.ConfigurationManager.AppSettings("ResourcesSpreadSheetFile"))
            Dim listFeed As Google.GData.Spreadsheets.ListFeed = fm.GetListFeed(wsFeed, System.Configuration.ConfigurationManager.AppSettings("ResourcesWorksheetList"), _resourceItem.ID)

            Dim row As Google.GData.Spreadsheets.ListEntry = Nothing
            For Each itm As Google.GData.Spreadsheets.ListEntry In listFeed.Entries
                ' The id cell is compared again here, so only an exact string match is taken,
                ' whatever rows the list feed returns.
                If _resourceItem.ID.ToString = itm.Elements(itm.Elements.IndexOf(Helpers.CreateListEntry("id", ""))).Value Then
                    row = itm
                    Exit For
                End If
            Next

            ' When no row matches, a stale or empty ID produces a new record with a fresh GUID.
            ' The caller's item is given the new ID.
            If row Is Nothing Then
                Dim itm As New Google.GData.Spreadsheets.ListEntry
                _resourceItem.ID = Guid.NewGuid.ToString
                ' The new row's id comes from the GUID just assigned. The update branch below
                ' never writes the id column, so an existing row keeps its ID.
                itm.Elements.Add(Helpers.CreateListEntry("id", _resourceItem.ID))
                itm.Elements.Add(Helpers.CreateListEntry("resourcename", _resourceItem.ResourceName.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("resourceemail", _resourceItem.ResourceEmail.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("resourcephone", _resourceItem.ResourcePhone.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("resourceim", _resourceItem.ResourceIM.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("resourcetype", _resourceItem.ResourceType.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("resourceinitials", _resourceItem.ResourceInitials.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("resourcegroup", _resourceItem.ResourceGroup.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("resourcestdrate", _resourceItem.ResourceStdRate.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("resourceovtrate", _resourceItem.ResourceOvtRate.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("costuse", _resourceItem.CostUse.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("basecalendar", _resourceItem.BaseCalendar.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("resourcestatus", _resourceItem.ResourceStatus.ToString))
                listFeed.Insert(itm)
            Else
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("resourcename", ""))).Value = _resourceItem.ResourceName.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("resourceemail", ""))).Value = _resourceItem.ResourceEmail.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("resourcephone", ""))).Value = _resourceItem.ResourcePhone.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("resourceim", ""))).Value = _resourceItem.ResourceIM.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("resourcetype", ""))).Value = _resourceItem.ResourceType.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("resourceinitials", ""))).Value = _resourceItem.ResourceInitials.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("resourcegroup", ""))).Value = _resourceItem.ResourceGroup.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("resourcestdrate", ""))).Value = _resourceItem.ResourceStdRate.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("resourceovtrate", ""))).Value = _resourceItem.ResourceOvtRate.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("costuse", ""))).Value = _resourceItem.CostUse.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("basecalendar", ""))).Value = _resourceItem.BaseCalendar.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("resourcestatus", ""))).Value = _resourceItem.ResourceStatus.ToString

                ' Update sends the edited entry back to the sheet, while the insert branch above
                ' goes through listFeed.Insert instead.
                row.Update()
            End If

            ' GoogleConfigurationManager gets its inputs through fields set before the call,
            ' because ThreadStart takes no arguments. _resourceDeleted is False here and True in
            ' DeleteItem, which tells the two cases apart.
            Dim conMan As New GoogleConfigurationManager
            conMan._resourceItem = _resourceItem
            conMan._resourceDeleted = False
            conMan._resourceCurrentEmail = _currentEmail
            ' Exceptions raised on this thread never reach this method's Catch and aren't logged
            ' by it. By the time the thread starts, the sheet write above has already completed.
            Dim thread As New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf conMan.SetPermissionsOnConfigFiles))
            thread.Start()
        Catch ex As Exception
            LogManager.LogIt(System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try
    End Sub

#End Region

#Region "Delete Item"

    ''' <summary>
    ''' Deletes the row whose id matches, if one exists, and then runs the permissions step with the
    ''' resource's own email.
    ''' </summary>
    Public Sub DeleteItem(ByVal _resourceItem As ResourceItem)
        Try
            Dim fm As New GoogleFeedManager
            Dim ssFeed As Google.GData.Spreadsheets.SpreadsheetFeed = fm.GetSpreadsheetFeed()
            Dim wsFeed As Google.GData.Spreadsheets.WorksheetFeed = fm.GetWorksheetFeed(ssFeed, System.Configuration.ConfigurationManager.AppSettings("ResourcesSpreadSheetFile"))
            Dim listFeed As Google.GData.Spreadsheets.ListFeed = fm.GetListFeed(wsFeed, System.Configuration.ConfigurationManager.AppSettings("ResourcesWorksheetList"), _resourceItem.ID)

            Dim row As Google.GData.Spreadsheets.ListEntry = Nothing
            For Each itm As Google.GData.Spreadsheets.ListEntry In listFeed.Entries
                If _resourceItem.ID.ToString = itm.Elements(itm.Elements.IndexOf(Helpers.CreateListEntry("id", ""))).Value Then
                    row = itm
                    Exit For
                End If
            Next

            ' A missing row is not treated as an error: nothing is deleted, but the permissions
            ' step below still runs.
            If Not row Is Nothing Then
                row.Delete()
            End If

            ' _resourceDeleted is True here, which separates this call from SaveItem's.
            Dim conMan As New GoogleConfigurationManager
            conMan._resourceItem = _resourceItem
            conMan._resourceDeleted = True
            conMan._resourceCurrentEmail = _resourceItem.ResourceEmail
            ' Unlike SaveItem, this runs on the calling thread; the deleted resource's email is the
            ' one whose grants are revoked. If it fails, the row is already gone when the exception
            ' is rethrown.
            conMan.SetPermissionsOnConfigFiles()
        Catch ex As Exception
            LogManager.LogIt(System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try
    End Sub

#End Region

End Class
