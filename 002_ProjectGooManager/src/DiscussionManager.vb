' Reads, saves and deletes discussion comments stored as rows in a Google spreadsheet worksheet,
' with the same CloudType switch and feed chain as DefectManager but its own spreadsheet and
' worksheet settings. Rows are fetched with GetListFeedEx filtering on a named column: entityid
' when listing, id when saving or deleting. IDs are stored in prefixed, hyphen-free forms ("id"
' plus a GUID for the row, "eid" plus the entity ID), and the same conversion is applied both on
' write and on query so the two match. Dates are written in UTC and turned back into local time on
' read.
Imports Google.GData.Spreadsheets
Imports System.Configuration

Public Class DiscussionManager

    ''' <summary>
    ''' The argument goes to GetItemsGoogle, which uses it as the entity ID whose comments are
    ''' listed; any CloudType other than "Google" gives an empty list.
    ''' </summary>
    Public Function GetItems(ByVal _projectName As String) As List(Of DiscussionItem)
        Dim cloudType As String = ConfigurationManager.AppSettings("CloudType")
        If cloudType = "Google" Then
            Return GetItemsGoogle(_projectName)
        Else
            Return New List(Of DiscussionItem)
        End If
    End Function

    Public Sub SaveItem(ByVal _discussionItem As DiscussionItem)
        Dim cloudType As String = ConfigurationManager.AppSettings("CloudType")
        If cloudType = "Google" Then
            SaveItemGoogle(_discussionItem)
        End If
    End Sub

    Public Sub DeleteItem(ByVal _discussionItem As DiscussionItem)
        Dim cloudType As String = ConfigurationManager.AppSettings("CloudType")
        If cloudType = "Google" Then
            DeleteItemGoogle(_discussionItem)
        End If
    End Sub

    ''' <summary>
    ''' Returns every comment whose entityid cell matches the given ID; a failure in any row stops
    ''' the read and is logged and rethrown.
    ''' </summary>
    Private Function GetItemsGoogle(ByVal _entityID As String) As List(Of DiscussionItem)
        Dim rtnItemList As New List(Of DiscussionItem)
        Try
            Dim gfm As New GoogleFeedManager
            Dim spreadsheetFeed As SpreadsheetFeed = gfm.GetSpreadsheetFeed
            Dim worksheetFeed As WorksheetFeed = gfm.GetWorksheetFeed(spreadsheetFeed, ConfigurationManager.AppSettings("DiscussionsSpreadSheetFile"))

            ' The filter value is built the same way SaveItemGoogle stores entityid, so "ab-12-cd"
            ' becomes "eidab12cd"; an empty or Nothing ID sends an empty value instead.
            Dim listFeed As ListFeed = gfm.GetListFeedEx(worksheetFeed, ConfigurationManager.AppSettings("DiscussionsWorksheetList"), "entityid", If(String.IsNullOrEmpty(_entityID), "", "eid" + _entityID.Replace("-", "")), False)

            For Each listEntry As ListEntry In listFeed.Entries
                Dim discussionItem As New DiscussionItem
                discussionItem.ID = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("id", ""))).Value
                discussionItem.EntityID = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("entityid", ""))).Value
                discussionItem.EntityType = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("entitytype", ""))).Value
                ' Convert.ToDateTime parses the stored text and ToLocalTime shifts the UTC value
                ' written on save back to local time; an empty cell throws and ends the read.
                discussionItem.EnteredDate = Convert.ToDateTime(listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("entereddate", ""))).Value).ToLocalTime
                discussionItem.Author = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("author", ""))).Value
                discussionItem.Comment = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("comment", ""))).Value

                rtnItemList.Add(discussionItem)
            Next

            Return rtnItemList
        Catch ex As Exception
            LogIt(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts a new comment row or, if a row with the item's ID exists, changes only its comment
    ''' text, so entityid, type, date and author are fixed once the row exists.
    ''' </summary>
    Private Sub SaveItemGoogle(ByVal _discussionItem As DiscussionItem)
        Try
            Dim gfm As New GoogleFeedManager
            Dim spreadsheetFeed As SpreadsheetFeed = gfm.GetSpreadsheetFeed
            Dim worksheetFeed As WorksheetFeed = gfm.GetWorksheetFeed(spreadsheetFeed, ConfigurationManager.AppSettings("DiscussionsSpreadSheetFile"))

            ' Filters on the id column with the item's ID exactly as given, so an ID read back
            ' from GetItems, already in its "id"-prefixed form, matches as is.
            Dim listFeed As ListFeed = gfm.GetListFeedEx(worksheetFeed, ConfigurationManager.AppSettings("DiscussionsWorksheetList"), "id", _discussionItem.ID, False)

            Dim listEntryToUse As ListEntry = Nothing
            For Each listEntry As ListEntry In listFeed.Entries
                If _discussionItem.ID.ToString = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("id", ""))).Value Then
                    listEntryToUse = listEntry
                    Exit For
                End If
            Next

            If listEntryToUse Is Nothing Then
                'entry was not found add it
                Dim newItem As New ListEntry
                ' A new row gets "id" plus a GUID with its 32 hex digits and no hyphens. The
                ' item's own ID is replaced by it.
                _discussionItem.ID = "id" + Guid.NewGuid.ToString.Replace("-", "")
                newItem.Elements.Add(CreateListEntry("id", _discussionItem.ID))
                ' EntityID is stored with an "eid" prefix and no hyphens, the form GetItemsGoogle
                ' filters on; EntityID must not be Nothing here or Replace throws.
                newItem.Elements.Add(CreateListEntry("entityid", "eid" + _discussionItem.EntityID.Replace("-", "")))
                newItem.Elements.Add(CreateListEntry("entitytype", _discussionItem.EntityType))
                ' Saved in UTC so that ToLocalTime on read gives back the local time.
                newItem.Elements.Add(CreateListEntry("entereddate", _discussionItem.EnteredDate.ToUniversalTime))
                newItem.Elements.Add(CreateListEntry("author", _discussionItem.Author))
                newItem.Elements.Add(CreateListEntry("comment", _discussionItem.Comment))
                listFeed.Insert(newItem)
            Else
                'update entry
                listEntryToUse.Elements(listEntryToUse.Elements.IndexOf(CreateListEntry("comment", ""))).Value = _discussionItem.Comment.ToString
                listEntryToUse.Update()
            End If
        Catch ex As Exception
            LogIt(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Removes the row whose id cell equals the item's ID; when none is found, the call returns
    ''' without error.
    ''' </summary>
    Private Sub DeleteItemGoogle(ByVal _discussionItem As DiscussionItem)
        Try
            Dim gfm As New GoogleFeedManager
            Dim spreadsheetFeed As SpreadsheetFeed = gfm.GetSpreadsheetFeed
            Dim worksheetFeed As WorksheetFeed = gfm.GetWorksheetFeed(spreadsheetFeed, ConfigurationManager.AppSettings("DiscussionsSpreadSheetFile"))

            Dim listFeed As ListFeed = gfm.GetListFeedEx(worksheetFeed, ConfigurationManager.AppSettings("DiscussionsWorksheetList"), "id", _discussionItem.ID, False)

            Dim listEntryToUse As ListEntry = Nothing
            For Each listEntry As ListEntry In listFeed.Entries
                If _discussionItem.ID.ToString = listEntry.Elements(listEntry.Elements.IndexOf(CreateListEntry("id", ""))).Value Then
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
