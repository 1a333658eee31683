' Reads, adds, updates and deletes schedule change rows in a worksheet, with the spreadsheet and
' worksheet names taken from the app settings. Each public method walks the same chain:
' GoogleFeedManager gives the spreadsheet feed, then the worksheet feed, then a list feed of rows.
' Rows are matched to ScheduleChangeItem objects through a text id column. Dates are stored as UTC
' text and turned back into local time on read.
Imports System.Configuration
Imports Google.GData.Spreadsheets

''' <summary>
''' Holds no fields, so each call builds its own GoogleFeedManager and feed chain and does not
''' depend on any earlier call.
''' </summary>
Public Class ScheduleChangeManager


    ''' <summary>
    ''' Returns one item per row in the list feed. A failure anywhere is logged and rethrown, so the
    ''' caller gets either every row or an exception, never a partial list.
    ''' </summary>
    Public Function GetItems(ByVal _projectName As String) As List(Of ScheduleChangeItem)
        Dim returnItem As New List(Of ScheduleChangeItem)
        Try

            Dim gm As New GoogleFeedManager
            Dim ssFeed As SpreadsheetFeed = gm.GetSpreadsheetFeed()
            Dim wsFeed As WorksheetFeed = gm.GetWorksheetFeed(ssFeed, ConfigurationManager.AppSettings("ScheduleChangesSpreadSheetFile"))
            ' Null and empty project names are both passed on as an empty string.
            Dim lFeed As ListFeed = gm.GetListFeed(wsFeed, ConfigurationManager.AppSettings("ScheduleChangesWorksheetList"), CStr(IIf(String.IsNullOrEmpty(_projectName), "", _projectName)))

            For Each entry As ListEntry In lFeed.Entries
                Dim scheduleChangeItem As New ScheduleChangeItem
                ' Each column is found by passing IndexOf a probe element built with the column
                ' name and an empty value. If a column is absent, no valid index comes back, the
                ' read throws, and the catch handles it.
                scheduleChangeItem.ID = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("id", ""))).Value
                ' The text was written from a UTC time and parses with an unspecified kind, which
                ' ToLocalTime treats as UTC. For example, 10:00 local at UTC+2 is stored as 08:00
                ' and reads back as 10:00, as long as saving and reading use the same culture.
                scheduleChangeItem.EnteredDate = Convert.ToDateTime(entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("entereddate", ""))).Value).ToLocalTime()
                scheduleChangeItem.projName = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("projectname", ""))).Value
                scheduleChangeItem.Owner = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("owner", ""))).Value
                scheduleChangeItem.TaskID = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("taskid", ""))).Value

                scheduleChangeItem.NewStartDate = Convert.ToDateTime(entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("newstartdate", ""))).Value).ToLocalTime()
                scheduleChangeItem.NewEndDate = Convert.ToDateTime(entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("newenddate", ""))).Value).ToLocalTime()
                scheduleChangeItem.Reason = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("reason", ""))).Value
                scheduleChangeItem.Status = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("status", ""))).Value

                scheduleChangeItem.StatusReason = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("statusreason", ""))).Value
                returnItem.Add(scheduleChangeItem)
            Next
        Catch ex As Exception
            LogManager.LogIt(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try

        Return returnItem
    End Function

    ''' <summary>
    ''' Updates the row whose id matches the item, or inserts a new row when none matches. Owner,
    ''' TaskID, Reason and Status must not be Nothing, and neither may StatusReason, because
    ''' ToString is called on each of them.
    ''' </summary>
    Public Sub SaveItem(ByVal _scheduleChangeItem As ScheduleChangeItem)
        Try
            Dim gm As New GoogleFeedManager
            Dim ssFeed As SpreadsheetFeed = gm.GetSpreadsheetFeed()
            Dim wsFeed As WorksheetFeed = gm.GetWorksheetFeed(ssFeed, ConfigurationManager.AppSettings("ScheduleChangesSpreadSheetFile"))
            ' The item's ID goes to GetListFeed, but the loop below still checks the id column
            ' itself, and the first row that matches wins.
            Dim lFeed As ListFeed = gm.GetListFeed(wsFeed, ConfigurationManager.AppSettings("ScheduleChangesWorksheetList"), _scheduleChangeItem.ID)

            Dim rowfound As ListEntry = Nothing

            For Each entry As ListEntry In lFeed.Entries
                If _scheduleChangeItem.ID.ToString = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("id", ""))).Value Then
                    rowfound = entry
                    Exit For
                End If
            Next

            ' A new row always gets a fresh Guid, and the item's own ID is ignored. The new ID is
            ' written back to the item, so saving the same item again updates this row.
            If rowfound Is Nothing Then
                Dim newEntry As New ListEntry
                _scheduleChangeItem.ID = Guid.NewGuid.ToString
                newEntry.Elements.Add(Helpers.CreateListEntry("id", _scheduleChangeItem.ID))
                ' Dates are written as UTC text in the current culture's format, the form GetItems
                ' parses back.
                newEntry.Elements.Add(Helpers.CreateListEntry("entereddate", CStr(_scheduleChangeItem.EnteredDate.ToUniversalTime)))
                newEntry.Elements.Add(Helpers.CreateListEntry("projectname", _scheduleChangeItem.projName))
                newEntry.Elements.Add(Helpers.CreateListEntry("owner", _scheduleChangeItem.Owner.ToString))
                newEntry.Elements.Add(Helpers.CreateListEntry("taskid", _scheduleChangeItem.TaskID.ToString))

                newEntry.Elements.Add(Helpers.CreateListEntry("newstartdate", CStr(_scheduleChangeItem.NewStartDate.ToUniversalTime)))
                newEntry.Elements.Add(Helpers.CreateListEntry("newenddate", CStr(_scheduleChangeItem.NewEndDate.ToUniversalTime)))
                newEntry.Elements.Add(Helpers.CreateListEntry("reason", _scheduleChangeItem.Reason.ToString))
                newEntry.Elements.Add(Helpers.CreateListEntry("status", _scheduleChangeItem.Status.ToString))
                newEntry.Elements.Add(Helpers.CreateListEntry("statusreason", _scheduleChangeItem.StatusReason.ToString))
                lFeed.Insert(newEntry)
            Else
                ' The id and entereddate columns are left as they are on update, so the original
                ' entry time is kept.
                rowfound.Elements.Item(rowfound.Elements.IndexOf(Helpers.CreateListEntry("projectname", ""))).Value = _scheduleChangeItem.projName.ToString
                rowfound.Elements.Item(rowfound.Elements.IndexOf(Helpers.CreateListEntry("owner", ""))).Value = _scheduleChangeItem.Owner.ToString
                rowfound.Elements.Item(rowfound.Elements.IndexOf(Helpers.CreateListEntry("taskid", ""))).Value = _scheduleChangeItem.TaskID.ToString

                rowfound.Elements.Item(rowfound.Elements.IndexOf(Helpers.CreateListEntry("newstartdate", ""))).Value = CStr(_scheduleChangeItem.NewStartDate.ToUniversalTime)
                rowfound.Elements.Item(rowfound.Elements.IndexOf(Helpers.CreateListEntry("newenddate", ""))).Value = CStr(_scheduleChangeItem.NewEndDate.ToUniversalTime)
                rowfound.Elements.Item(rowfound.Elements.IndexOf(Helpers.CreateListEntry("reason", ""))).Value = _scheduleChangeItem.Reason.ToString
                rowfound.Elements.Item(rowfound.Elements.IndexOf(Helpers.CreateListEntry("status", ""))).Value = _scheduleChangeItem.Status.ToString
                rowfound.Elements.Item(rowfound.Elements.IndexOf(Helpers.CreateListEntry("statusreason", ""))).Value = _scheduleChangeItem.StatusReason.ToString

                ' Update sends only this row back. The other rows in the feed are not touched.
                rowfound.Update()
            End If

        Catch ex As Exception
            LogManager.LogIt(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the first row whose id matches the item. When no row matches, it does nothing and
    ''' raises no error.
    ''' </summary>
    Public Sub DeleteItem(ByVal _scheduleChangeItem As ScheduleChangeItem)
        Try
            Dim gm As New GoogleFeedManager
            Dim ssFeed As SpreadsheetFeed = gm.GetSpreadsheetFeed()
            Dim wsFeed As WorksheetFeed = gm.GetWorksheetFeed(ssFeed, ConfigurationManager.AppSettings("ScheduleChangesSpreadSheetFile"))
            Dim lFeed As ListFeed = gm.GetListFeed(wsFeed, ConfigurationManager.AppSettings("ScheduleChangesWorksheetList"), _scheduleChangeItem.ID)

            Dim rowfound As ListEntry = Nothing

            For Each entry As ListEntry In lFeed.Entries
                If _scheduleChangeItem.ID.ToString = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("id", ""))).Value Then
                    rowfound = entry
                    Exit For
                End If
            Next

            If rowfound IsNot Nothing Then
                rowfound.Delete()
            End If

        Catch ex As Exception
            ' Logs the method name, message and stack trace, then rethrows so the caller still
            ' sees the failure.
            LogManager.LogIt(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try
    End Sub

End Class
