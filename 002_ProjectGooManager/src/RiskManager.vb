''' <summary>
''' Reads, writes and deletes risk records kept as rows of a Google Spreadsheets worksheet named by
''' the RisksSpreadSheetFile and RisksWorksheetList app settings. Each method walks
''' GoogleFeedManager from spreadsheet feed to worksheet feed to list feed, and then reads or edits
''' ListEntry cells by lowercase column name such as "duedate" or "probability". GetItems converts
''' the cell text into typed RiskItem fields, and SaveItem writes them back as strings, so both must
''' agree on column names and text formats. There is no cache and no permissions step, and each
''' failure is logged through LogManager and rethrown.
''' </summary>
Public Class RiskManager

#Region "Get Items"

    ''' <summary>
    ''' Builds a new list on every call from each row the list feed returns for the given project
    ''' name.
    ''' </summary>
    Public Function GetItems(ByVal _projectName As String) As List(Of RiskItem)
        Dim itemList As New List(Of RiskItem)

        Try
            Dim fm As New GoogleFeedManager
            Dim ssFeed As Google.GData.Spreadsheets.SpreadsheetFeed = fm.GetSpreadsheetFeed()
            Dim wsFeed As Google.GData.Spreadsheets.WorksheetFeed = fm.GetWorksheetFeed(ssFeed, System.Configuration.ConfigurationManager.AppSettings("RisksSpreadSheetFile"))
            ' A Nothing or empty name becomes "", and any other name passes through unchanged, so
            ' "Alpha" stays "Alpha". CStr is needed because IIf returns Object.
            Dim listFeed As Google.GData.Spreadsheets.ListFeed = fm.GetListFeed(wsFeed, System.Configuration.ConfigurationManager.AppSettings("RisksWorksheetList"), _
                            CStr(IIf(String.IsNullOrEmpty(_projectName), "", _projectName)))

            For Each entry As Google.GData.Spreadsheets.ListEntry In listFeed.Entries
                Dim itm As New RiskItem

                ' Cells are found by IndexOf with a probe entry built from the column name and an
                ' empty value. A row missing any column fails here, and the exception aborts the
                ' whole read.
                itm.ID = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("id", ""))).Value
                itm.projName = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("projectname", ""))).Value
                itm.riskReporter = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("reporter", ""))).Value
                itm.riskOwner = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("owner", ""))).Value
                itm.riskStatus = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("status", ""))).Value
                itm.riskCategory = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("category", ""))).Value
                ' CDate, CInt and CDbl throw on a blank or unparsable cell, so one such row stops
                ' the read. All three parse with the current culture, which is the culture
                ' SaveItem's ToString writes with.
                itm.riskDueDate = CDate(entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("duedate", ""))).Value)
                ' CInt rounds a fractional cell to the nearest integer, with ties going to even:
                ' "3.7" gives 4, and "2.5" gives 2.
                itm.riskProbability = CInt(entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("probability", ""))).Value)
                ' Impact is kept as text while probability is converted to Integer, so impact gets
                ' no numeric check.
                itm.riskImpact = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("impact", ""))).Value
                itm.riskCost = CDbl(entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("cost", ""))).Value)
                itm.riskDesc = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("description", ""))).Value
                itm.riskMitigationPlan = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("mitigationplan", ""))).Value
                itm.riskContingencyPlan = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("contingencyplan", ""))).Value
                itm.riskTriggerDesc = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("triggerdescription", ""))).Value
                itm.riskTrigger = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("trigger", ""))).Value
                itm.riskTaskID = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("taskid", ""))).Value

                itemList.Add(itm)
            Next
        Catch ex As Exception
            LogManager.LogIt(System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try

        Return itemList
    End Function

#End Region

#Region "Save Item"

    ''' <summary>
    ''' Updates the row whose id matches the item's ID, or inserts a new row when none matches.
    ''' Afterwards the caller's item holds the ID that was stored.
    ''' </summary>
    Public Sub SaveItem(ByVal _riskItem As RiskItem)
        Try
            Dim fm As New GoogleFeedManager
            Dim ssFeed As Google.GData.Spreadsheets.SpreadsheetFeed = fm.GetSpreadsheetFeed()
            Dim wsFeed As Google.GData.Spreadsheets.WorksheetFeed = fm.GetWorksheetFeed(ssFeed, System.Configuration.ConfigurationManager.AppSettings("RisksSpreadSheetFile"))
            Dim listFeed As Google.GData.Spreadsheets.ListFeed = fm.GetListFeed(wsFeed, System.Configuration.ConfigurationManager.AppSettings("RisksWorksheetList"), _riskItem.ID)

            Dim row As Google.GData.Spreadsheets.ListEntry = Nothing
            For Each itm As Google.GData.Spreadsheets.ListEntry In listFeed.Entries
                ' The id cell is compared again, so only an exact string match is taken, whatever
                ' rows the list feed returns.
                If _riskItem.ID.ToString = itm.Elements(itm.Elements.IndexOf(Helpers.CreateListEntry("id", ""))).Value Then
                    row = itm
                    Exit For
                End If
            Next

            ' A new row always gets a fresh GUID, whatever ID the item carries, and the item
            ' itself is given the new ID.
            If row Is Nothing Then
                Dim itm As New Google.GData.Spreadsheets.ListEntry
                _riskItem.ID = Guid.NewGuid.ToString
                itm.Elements.Add(Helpers.CreateListEntry("id", _riskItem.ID))
                itm.Elements.Add(Helpers.CreateListEntry("projectname", _riskItem.projName))
                itm.Elements.Add(Helpers.CreateListEntry("reporter", _riskItem.riskReporter.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("owner", _riskItem.riskOwner.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("status", _riskItem.riskStatus.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("category", _riskItem.riskCategory.ToString))
                ' The due date is written with the current culture's default date format, which is
                ' the text that GetItems' CDate must later parse back.
                itm.Elements.Add(Helpers.CreateListEntry("duedate", _riskItem.riskDueDate.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("probability", _riskItem.riskProbability.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("impact", _riskItem.riskImpact.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("cost", _riskItem.riskCost.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("description", _riskItem.riskDesc.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("mitigationplan", _riskItem.riskMitigationPlan.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("contingencyplan", _riskItem.riskContingencyPlan.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("triggerdescription", _riskItem.riskTriggerDesc.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("trigger", _riskItem.riskTrigger.ToString))
                itm.Elements.Add(Helpers.CreateListEntry("taskid", _riskItem.riskTaskID.ToString))

                ' Insert adds the new entry through the list feed, which the update branch never
                ' uses.
                listFeed.Insert(itm)
            Else
                ' The id cell is left as it is, and only the other fifteen columns are overwritten
                ' from the item.
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("projectname", ""))).Value = _riskItem.projName.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("reporter", ""))).Value = _riskItem.riskReporter.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("owner", ""))).Value = _riskItem.riskOwner.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("status", ""))).Value = _riskItem.riskStatus.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("category", ""))).Value = _riskItem.riskCategory.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("duedate", ""))).Value = _riskItem.riskDueDate.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("probability", ""))).Value = _riskItem.riskProbability.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("impact", ""))).Value = _riskItem.riskImpact.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("cost", ""))).Value = _riskItem.riskCost.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("description", ""))).Value = _riskItem.riskDesc.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("mitigationplan", ""))).Value = _riskItem.riskMitigationPlan.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("contingencyplan", ""))).Value = _riskItem.riskContingencyPlan.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("triggerdescription", ""))).Value = _riskItem.riskTriggerDesc.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("trigger", ""))).Value = _riskItem.riskTrigger.ToString
                row.Elements(row.Elements.IndexOf(Helpers.CreateListEntry("taskid", ""))).Value = _riskItem.riskTaskID.ToString

                ' Update pushes the edited entry back to the sheet.
                row.Update()
            End If

        Catch ex As Exception
            LogManager.LogIt(System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try
    End Sub

#End Region

#Region "Delete Item"

    ''' <summary>
    ''' Removes the row whose id matches the item's ID. When no row matches, the method returns
    ''' quietly without changing anything.
    ''' </summary>
    Public Sub DeleteItem(ByVal _riskItem As RiskItem)
        Try
            Dim fm As New GoogleFeedManager
            Dim ssFeed As Google.GData.Spreadsheets.SpreadsheetFeed = fm.GetSpreadsheetFeed()
            Dim wsFeed As Google.GData.Spreadsheets.WorksheetFeed = fm.GetWorksheetFeed(ssFeed, System.Configuration.ConfigurationManager.AppSettings("RisksSpreadSheetFile"))
            Dim listFeed As Google.GData.Spreadsheets.ListFeed = fm.GetListFeed(wsFeed, System.Configuration.ConfigurationManager.AppSettings("RisksWorksheetList"), _riskItem.ID)

            Dim row As Google.GData.Spreadsheets.ListEntry = Nothing
            For Each itm As Google.GData.Spreadsheets.ListEntry In listFeed.Entries
                If _riskItem.ID.ToString = itm.Elements(itm.Elements.IndexOf(Helpers.CreateListEntry("id", ""))).Value Then
                    row = itm
                    Exit For
                End If
            Next

            If Not row Is Nothing Then
                ' Delete acts on the fetched entry itself, which is why the loop has to find the
                ' row before anything can be removed.
                row.Delete()
            End If

        Catch ex As Exception
            LogManager.LogIt(System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try
    End Sub

#End Region

End Class
