' Reads, writes and deletes issue rows kept in a spreadsheet worksheet, reached through Google
' Data list feeds. Each public method makes a new GoogleFeedManager and follows the same chain:
' first the spreadsheet feed, then a worksheet feed chosen with the IssuesSpreadSheetFile app
' setting, then a list feed chosen with IssuesWorksheetList. Rows map to IssueItem fields one
' column at a time, using fixed lower-case column keys. A row belongs to an item when its id cell
' equals the item's ID. The class keeps no state between calls, and every exception is logged
' through LogManager and then rethrown.
Imports System.Configuration
Imports Google.GData.Client
Imports Google.GData.Spreadsheets

Public Class IssueManager

    ''' <summary>
    ''' Returns one IssueItem for each entry in the list feed, copying eleven columns by key, in the
    ''' order the feed gives them. The project name is only passed on to GetListFeed, so which rows
    ''' come back depends on that method.
    ''' </summary>
    Public Function GetItems(ByVal _projectName As String) As List(Of IssueItem)

        Try

            Dim items As New List(Of IssueItem)

            Dim gfm As New GoogleFeedManager

            Dim spreadSheetFeed As SpreadsheetFeed = gfm.GetSpreadsheetFeed()
            Dim worksheetFeed As WorksheetFeed = gfm.GetWorksheetFeed(spreadSheetFeed, ConfigurationManager.AppSettings("IssuesSpreadSheetFile"))
            ' A null or empty project name is passed as an empty string, so GetListFeed never gets
            ' Nothing from this call.
            Dim listFeed As ListFeed = gfm.GetListFeed(worksheetFeed, ConfigurationManager.AppSettings("IssuesWorksheetList"), IIf(String.IsNullOrEmpty(_projectName), "", _projectName))

            For Each listEntry As ListEntry In listFeed.Entries

                Dim issueItem As New IssueItem

                ' Each cell is found with IndexOf against a probe element built from the column
                ' key and an empty value. If a row has no element that matches, the index is not
                ' valid, and the exception goes to the Catch, which drops the whole list.
                issueItem.ID = listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("id", ""))).Value

                issueItem.projName = listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("projectname", ""))).Value
                issueItem.issueReporter = listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("reporter", ""))).Value
                issueItem.issueOwner = listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("owner", ""))).Value
                issueItem.issueStatus = listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("status", ""))).Value
                issueItem.issueCategory = listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("category", ""))).Value
                issueItem.issuePriority = listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("priority", ""))).Value
                issueItem.issueDueDate = listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("duedate", ""))).Value
                issueItem.issueDiscussion = listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("discussion", ""))).Value
                issueItem.issueResolution = listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("resolution", ""))).Value
                issueItem.issueTaskID = listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("taskid", ""))).Value

                items.Add(issueItem)

            Next

            Return items

        Catch ex As Exception
            ' Logs the current method's name together with the message and stack trace, then
            ' rethrows, so the caller still sees the failure and gets no partial list.
            Call LogManager.LogIt(System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Saves one issue by insert-or-update. It overwrites the columns of the row whose id equals
    ''' the item's ID, or appends a new row when no row matches. For a new item the caller must read
    ''' _issueItem.ID back afterwards, because it is replaced.
    ''' </summary>
    Public Sub SaveItem(ByVal _issueItem As IssueItem)

        Try

            Dim gfm As New GoogleFeedManager

            Dim spreadSheetFeed As SpreadsheetFeed = gfm.GetSpreadsheetFeed()
            Dim worksheetFeed As WorksheetFeed = gfm.GetWorksheetFeed(spreadSheetFeed, ConfigurationManager.AppSettings("IssuesSpreadSheetFile"))
            ' The item's ID is passed as GetListFeed's third argument. The loop below still
            ' requires an exact id match, so any other rows the feed returns are ignored.
            Dim listFeed As ListFeed = gfm.GetListFeed(worksheetFeed, ConfigurationManager.AppSettings("IssuesWorksheetList"), _issueItem.ID)

            Dim listEntry As ListEntry = Nothing

            For Each thisEntry As ListEntry In listFeed.Entries
                ' Compares the string form of the ID with the cell text. The first match wins, so
                ' if ids are duplicated only the first such row is touched.
                If _issueItem.ID.ToString = thisEntry.Elements(thisEntry.Elements.IndexOf(Helpers.CreateListEntry("id", ""))).Value Then
                    listEntry = thisEntry
                    Exit For
                End If
            Next

            ' Reaching here covers both a new item and an ID whose row no longer exists; both end
            ' up inserted as a new row.
            If listEntry Is Nothing Then

                listEntry = New ListEntry

                ' A new row always gets a freshly generated GUID rather than _issueItem.ID, and the
                ' caller's item is given the stored id.
                _issueItem.ID = Guid.NewGuid.ToString
                listEntry.Elements.Add(Helpers.CreateListEntry("id", _issueItem.ID))

                ' Columns are added under the same keys GetItems reads, so saving and then reading
                ' maps each field back to itself.
                listEntry.Elements.Add(Helpers.CreateListEntry("projectname", _issueItem.projName))
                listEntry.Elements.Add(Helpers.CreateListEntry("reporter", _issueItem.issueReporter.ToString))
                listEntry.Elements.Add(Helpers.CreateListEntry("owner", _issueItem.issueOwner.ToString))
                listEntry.Elements.Add(Helpers.CreateListEntry("status", _issueItem.issueStatus.ToString))
                listEntry.Elements.Add(Helpers.CreateListEntry("category", _issueItem.issueCategory.ToString))
                listEntry.Elements.Add(Helpers.CreateListEntry("priority", _issueItem.issuePriority.ToString))
                listEntry.Elements.Add(Helpers.CreateListEntry("duedate", _issueItem.issueDueDate.ToString))
                listEntry.Elements.Add(Helpers.CreateListEntry("discussion", _issueItem.issueDiscussion.ToString))
                listEntry.Elements.Add(Helpers.CreateListEntry("resolution", _issueItem.issueResolution.ToString))
                listEntry.Elements.Add(Helpers.CreateListEntry("taskid", _issueItem.issueTaskID.ToString))

                ' A new row is added through the list feed. An existing row is changed through the
                ' entry itself, as in the Else branch.
                listFeed.Insert(listEntry)

            Else

                ' The matched row's cells are overwritten in place; its id cell is left as it is.
                listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("projectname", ""))).Value = _issueItem.projName.ToString
                listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("reporter", ""))).Value = _issueItem.issueReporter.ToString
                listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("owner", ""))).Value = _issueItem.issueOwner.ToString
                listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("status", ""))).Value = _issueItem.issueStatus.ToString
                listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("category", ""))).Value = _issueItem.issueCategory.ToString
                listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("priority", ""))).Value = _issueItem.issuePriority.ToString
                listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("duedate", ""))).Value = _issueItem.issueDueDate.ToString
                listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("discussion", ""))).Value = _issueItem.issueDiscussion.ToString
                listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("resolution", ""))).Value = _issueItem.issueResolution.ToString
                listEntry.Elements(listEntry.Elements.IndexOf(Helpers.CreateListEntry("taskid", ""))).Value = _issueItem.issueTaskID.ToString

                ' Sends the changed entry back. Without this call, the new values exist only in
                ' the in-memory entry.
                listEntry.Update()

            End If

        Catch ex As Exception
            Call LogManager.LogIt(System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Removes the row whose id equals the item's ID. An ID with no matching row is ignored quietly
    ''' rather than treated as an error.
    ''' </summary>
    Public Sub DeleteItem(ByVal _issueItem As IssueItem)

        Try

            Dim gfm As New GoogleFeedManager

            Dim spreadSheetFeed As SpreadsheetFeed = gfm.GetSpreadsheetFeed()
            Dim worksheetFeed As WorksheetFeed = gfm.GetWorksheetFeed(spreadSheetFeed, ConfigurationManager.AppSettings("IssuesSpreadSheetFile"))
            Dim listFeed As ListFeed = gfm.GetListFeed(worksheetFeed, ConfigurationManager.AppSettings("IssuesWorksheetList"), _issueItem.ID)

            Dim listEntry As ListEntry = Nothing

            For Each thisEntry As ListEntry In listFeed.Entries
                ' Uses the same exact string match as SaveItem, so only the first matching row is
                ' deleted.
                If _issueItem.ID.ToString = thisEntry.Elements(thisEntry.Elements.IndexOf(Helpers.CreateListEntry("id", ""))).Value Then
                    listEntry = thisEntry
                    Exit For
                End If
            Next

            If listEntry IsNot Nothing Then listEntry.Delete()

        Catch ex As Exception
            ' Logged and rethrown in the same way as the other methods.
            Call LogManager.LogIt(System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try

    End Sub

End Class
