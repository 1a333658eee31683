' Reads, saves and deletes defect records kept as rows of a worksheet in a Google spreadsheet,
' through the Google Data spreadsheets API. Each public method reads the CloudType app setting and
' calls its Google-specific private method only when that setting is exactly "Google"; otherwise
' reads return an empty list and writes do nothing. Each private method creates a new
' GoogleFeedManager and goes from spreadsheet feed to worksheet feed to list feed, taking the
' spreadsheet and worksheet names from app settings, so no connection or cache is kept between
' calls. Rows map to DefectItem fields by fixed lowercase column names, and a save inserts or
' updates depending on whether a row with the item's ID is found.
Imports Google.GData.Spreadsheets
Imports System.Configuration

Public Class DefectManager

    Public Function GetItems(ByVal _projectName As String) As List(Of DefectItem)
        ' A missing key gives Nothing, which does not equal "Google", so the call returns an empty
        ' list instead of failing.
        Dim cloudType As String = ConfigurationManager.AppSettings("CloudType")
        If cloudType = "Google" Then
            Return GetItemsGoogle(_projectName)
        Else
            Return New List(Of DefectItem)
        End If
    End Function

    Public Sub SaveItem(ByVal _defectItem As DefectItem)
        ' As in GetItems, any CloudType other than "Google" turns the save into a silent no-op, so
        ' the item is not stored and its ID stays unchanged.
        Dim cloudType As String = ConfigurationManager.AppSettings("CloudType")
        If cloudType = "Google" Then
            SaveItemGoogle(_defectItem)
        End If
    End Sub

    Public Sub DeleteItem(ByVal _defectItem As DefectItem)
        ' Any other CloudType leaves the worksheet untouched and raises no error.
        Dim cloudType As String = ConfigurationManager.AppSettings("CloudType")
        If cloudType = "Google" Then
            DeleteItemGoogle(_defectItem)
        End If
    End Sub

    ''' <summary>
    ''' Builds one DefectItem for each row the list feed returns, in feed order. Any failure, such
    ''' as a missing column or an unparsable date in a single row, stops the whole read, and it is
    ''' logged and rethrown, so no partial list is returned.
    ''' </summary>
    Private Function GetItemsGoogle(ByVal _projectName As String) As List(Of DefectItem)
        Dim rtnItemList As New List(Of DefectItem)
        Try
            Dim gfm As New GoogleFeedManager
            Dim spreadsheetFeed As SpreadsheetFeed = gfm.GetSpreadsheetFeed
            Dim worksheetFeed As WorksheetFeed = gfm.GetWorksheetFeed(spreadsheetFeed, ConfigurationManager.AppSettings("DefectsSpreadSheetFile"))

            ' The project name goes to GetListFeed as its third argument, with Nothing turned into
            ' an empty string; which rows that selects is decided inside GoogleFeedManager.
            Dim listFeed As ListFeed = gfm.GetListFeed(worksheetFeed, ConfigurationManager.AppSettings("DefectsWorksheetList"), IIf(String.IsNullOrEmpty(_projectName), "", _projectName))

            For Each listEntry As ListEntry In listFeed.Entries
                Dim defectItem As New DefectItem
                ' Each column is found by the index of an element that equals a probe built by
                ' CreateListEntry with the column name and an empty value; if nothing matches,
                ' IndexOf gives -1 and indexing with it fails, which lands in the Catch below.
                defectItem.ID = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("id", ""))).Value
                defectItem.projName = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("projectname", ""))).Value
                defectItem.defectReporter = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("reporter", ""))).Value
                defectItem.reproducibility = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("reproducibility", ""))).Value
                defectItem.severity = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("severity", ""))).Value
                defectItem.defectType = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("defecttype", ""))).Value
                defectItem.defectOS = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("operatingsystem", ""))).Value
                defectItem.projBuild = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("productbuild", ""))).Value
                defectItem.defectAssignedTo = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("assignedto", ""))).Value
                defectItem.defectSummary = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("summary", ""))).Value
                defectItem.defectDesc = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("description", ""))).Value
                defectItem.defectReproduceSteps = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("reproducesteps", ""))).Value
                defectItem.defectAdditionalInfo = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("additionalinfo", ""))).Value
                ' CDate parses the text with the current culture, reading back what SaveItemGoogle
                ' wrote with Date.ToString, so both ends need the same culture; an empty date cell
                ' throws.
                defectItem.defectReportDate = CDate(listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("date", ""))).Value)
                defectItem.defectStatus = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("status", ""))).Value
                defectItem.defectTaskID = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("taskid", ""))).Value

                rtnItemList.Add(defectItem)
            Next

            Return rtnItemList
        Catch ex As Exception
            ' Logs the method name, message and stack trace, then rethrows so the caller still
            ' sees the failure.
            LogIt(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Looks for the row whose id cell equals the item's ID, then either inserts a new row or
    ''' overwrites the found row and sends it back with Update.
    ''' </summary>
    Private Sub SaveItemGoogle(ByVal _defectItem As DefectItem)
        Try
            Dim gfm As New GoogleFeedManager
            Dim spreadsheetFeed As SpreadsheetFeed = gfm.GetSpreadsheetFeed
            Dim worksheetFeed As WorksheetFeed = gfm.GetWorksheetFeed(spreadsheetFeed, ConfigurationManager.AppSettings("DefectsSpreadSheetFile"))

            ' The item's ID is passed as the query value, but the loop below still compares the id
            ' cell itself, so a row is chosen only on an exact string match.
            Dim listFeed As ListFeed = gfm.GetListFeed(worksheetFeed, ConfigurationManager.AppSettings("DefectsWorksheetList"), _defectItem.ID)

            Dim listEntryToUse As ListEntry = Nothing
            For Each listEntry As ListEntry In listFeed.Entries
                ' The comparison is plain text, so any difference in case or spacing makes the row
                ' count as missing and leads to an insert.
                If _defectItem.ID.ToString = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("id", ""))).Value Then
                    listEntryToUse = listEntry
                    Exit For
                End If
            Next

            If listEntryToUse Is Nothing Then
                'if the entry was not found add it
                Dim newItem As New ListEntry
                ' A new row always gets a fresh GUID rather than _defectItem.ID, and the item is
                ' given the new value, so saving the same item again updates this row.
                _defectItem.ID = Guid.NewGuid.ToString
                ' Column names here must match the ones GetItemsGoogle reads; a column written
                ' here but not read there is stored but never loaded.
                newItem.Elements.Add(CreateListEntry("id", _defectItem.ID))
                newItem.Elements.Add(CreateListEntry("projectname", _defectItem.projName))
                ' Each field after projName goes through ToString, so a field holding Nothing
                ' throws before the insert, and that error is logged and rethrown.
                newItem.Elements.Add(CreateListEntry("reporter", _defectItem.defectReporter.ToString))
                newItem.Elements.Add(CreateListEntry("reproducibility", _defectItem.reproducibility.ToString))
                newItem.Elements.Add(CreateListEntry("severity", _defectItem.severity.ToString))
                newItem.Elements.Add(CreateListEntry("defecttype", _defectItem.defectType.ToString))
                newItem.Elements.Add(CreateListEntry("operatingsystem", _defectItem.defectOS.ToString))
                newItem.Elements.Add(CreateListEntry("productbuild", _defectItem.projBuild.ToString))
                newItem.Elements.Add(CreateListEntry("assignedto", _defectItem.defectAssignedTo.ToString))
                newItem.Elements.Add(CreateListEntry("summary", _defectItem.defectSummary.ToString))
                newItem.Elements.Add(CreateListEntry("description", _defectItem.defectDesc.ToString))
                newItem.Elements.Add(CreateListEntry("reproducesteps", _defectItem.defectReproduceSteps.ToString))
                newItem.Elements.Add(CreateListEntry("additionalinfo", _defectItem.defectAdditionalInfo.ToString))
                ' The date is written in the current culture's default format, the form CDate
                ' parses back in GetItemsGoogle.
                newItem.Elements.Add(CreateListEntry("date", _defectItem.defectReportDate.ToString))
                newItem.Elements.Add(CreateListEntry("status", _defectItem.defectStatus.ToString))
                newItem.Elements.Add(CreateListEntry("taskid", _defectItem.defectTaskID.ToString))
                ' Insert sends the new row to the worksheet through the list feed.
                listFeed.Insert(newItem)
            Else
                'entry was found so update it
                listEntryToUse.Elements(listEntryToUse.Elements.IndexOf(CreateListEntry("projectname", ""))).Value = _defectItem.projName.ToString
                listEntryToUse.Elements(listEntryToUse.Elements.IndexOf(CreateListEntry("reporter", ""))).Value = _defectItem.defectReporter.ToString
                listEntryToUse.Elements(listEntryToUse.Elements.IndexOf(CreateListEntry("reproducibility", ""))).Value = _defectItem.reproducibility.ToString
                listEntryToUse.Elements(listEntryToUse.Elements.IndexOf(CreateListEntry("severity", ""))).Value = _defectItem.severity.ToString
                listEntryToUse.Elements(listEntryToUse.Elements.IndexOf(CreateListEntry("defecttype", ""))).Value = _defectItem.defectType.ToString
                listEntryToUse.Elements(listEntryToUse.Elements.IndexOf(CreateListEntry("operatingsystem", ""))).Value = _defectItem.defectOS.ToString
                listEntryToUse.Elements(listEntryToUse.Elements.IndexOf(CreateListEntry("productbuild", ""))).Value = _defectItem.projBuild.ToString
                listEntryToUse.Elements(listEntryToUse.Elements.IndexOf(CreateListEntry("assignedto", ""))).Value = _defectItem.defectAssignedTo.ToString
                listEntryToUse.Elements(listEntryToUse.Elements.IndexOf(CreateListEntry("summary", ""))).Value = _defectItem.defectSummary.ToString
                listEntryToUse.Elements(listEntryToUse.Elements.IndexOf(CreateListEntry("description", ""))).Value = _defectItem.defectDesc.ToString
                listEntryToUse.Elements(listEntryToUse.Elements.IndexOf(CreateListEntry("reproducesteps", ""))).Value = _defectItem.defectReproduceSteps.ToString
                listEntryToUse.Elements(listEntryToUse.Elements.IndexOf(CreateListEntry("additionalinfo", ""))).Value = _defectItem.defectAdditionalInfo.ToString
                listEntryToUse.Elements(listEntryToUse.Elements.IndexOf(CreateListEntry("date", ""))).Value = _defectItem.defectReportDate.ToString
                listEntryToUse.Elements(listEntryToUse.Elements.IndexOf(CreateListEntry("status", ""))).Value = _defectItem.defectStatus.ToString
                listEntryToUse.Elements(listEntryToUse.Elements.IndexOf(CreateListEntry("taskid", ""))).Value = _defectItem.defectTaskID.ToString
                ' Changes to the elements stay local until Update sends the entry back to the
                ' service.
                listEntryToUse.Update()
            End If
        Catch ex As Exception
            LogIt(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Finds the row the same way SaveItemGoogle does and removes it; if no row has the item's ID,
    ''' the call does nothing and reports nothing.
    ''' </summary>
    Private Sub DeleteItemGoogle(ByVal _defectItem As DefectItem)
        Try
            Dim gfm As New GoogleFeedManager
            Dim spreadsheetFeed As SpreadsheetFeed = gfm.GetSpreadsheetFeed
            Dim worksheetFeed As WorksheetFeed = gfm.GetWorksheetFeed(spreadsheetFeed, ConfigurationManager.AppSettings("DefectsSpreadSheetFile"))

            Dim listFeed As ListFeed = gfm.GetListFeed(worksheetFeed, ConfigurationManager.AppSettings("DefectsWorksheetList"), _defectItem.ID)

            Dim listEntryToUse As ListEntry = Nothing
            For Each listEntry As ListEntry In listFeed.Entries
                If _defectItem.ID.ToString = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("id", ""))).Value Then
                    listEntryToUse = listEntry
                    Exit For
                End If
            Next

            If listEntryToUse IsNot Nothing Then
                'entry was found so delete it
                listEntryToUse.Delete()
            End If
        Catch ex As Exception
            LogIt(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try
    End Sub

End Class
