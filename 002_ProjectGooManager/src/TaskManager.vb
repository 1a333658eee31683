' Reads task events from a calendar event feed, turns the TaskData XML carried in each entry's
' content into TaskItem objects, and writes or reads back a team member's progress as XML comments
' on each task's comment feed. SaveItem posts a TeamMemberUpdate comment authored by the current
' user. GetStatusUpdates reads those comments back for the tasks in updatedTaskItems and copies
' newer values into the pending fields. Errors in GetItems and SaveItem are logged and rethrown.
Imports System.Xml

Public Class TaskManager

    ''' <summary>
    ''' Raised once by GetStatusUpdates after every task in updatedTaskItems has been processed.
    ''' </summary>
    Public Event UpdateStatusReady()
    Public Event UpdateStatusProgress(ByVal newStatus As String)

    ''' <summary>
    ''' Must be assigned before GetStatusUpdates is called, because that method loops over it
    ''' directly.
    ''' </summary>
    Public updatedTaskItems As List(Of TaskItem)


    Public Function GetItems() As List(Of TaskItem)
        Dim collTasks As New List(Of TaskItem)

        Try
            Dim gfm As New GoogleFeedManager
            Dim ef As Google.GData.Calendar.EventFeed = gfm.GetEventFeed(".mpp")

            Dim eventEntry As Google.GData.Calendar.EventEntry
            For Each eventEntry In ef.Entries
                Dim eeXml As XmlDocument = New XmlDocument()
                ' With no resolver, DTD or external entity references in the event content are not
                ' fetched while loading.
                eeXml.XmlResolver = Nothing
                eeXml.LoadXml(eventEntry.Content.Content)

                Dim newTask As New TaskItem
                ' Each entry must have at least one location and one time, and TaskData must hold
                ' each queried node. Otherwise the exception ends the whole method, so no tasks
                ' are returned.
                newTask.ProjectName = eventEntry.Locations(0).ValueString
                newTask.taskName = eventEntry.Title.Text
                newTask.taskGuid = eeXml.SelectSingleNode("TaskData/Guid").InnerText
                newTask.StartTime = eventEntry.Times(0).StartTime
                newTask.FinishTime = eventEntry.Times(0).EndTime
                newTask.taskLastUpdated = CDate(eeXml.SelectSingleNode("TaskData/LastUpdated").InnerXml)
                newTask.commentsFeedLink = eventEntry.Comments.FeedLink.Href
                newTask.taskWork = Convert.ToDouble(eeXml.SelectSingleNode("TaskData/Work").InnerXml)
                newTask.taskActualWork = Convert.ToDouble(eeXml.SelectSingleNode("TaskData/ActualWork").InnerXml)
                newTask.taskPercentWorkComplete = Convert.ToDouble(eeXml.SelectSingleNode("TaskData/PercentWorkComplete").InnerXml)
                newTask.taskRemainingWork = Convert.ToDouble(eeXml.SelectSingleNode("TaskData/RemainingWork").InnerXml)

                'Resources
                For Each resource As XmlNode In eeXml.SelectNodes("TaskData/Resources/Resource")
                    Dim resDetail As New TaskDetailItem
                    ' Attributes returns Nothing for a missing attribute, so every Resource
                    ' element needs all six attributes.
                    resDetail.Email = resource.Attributes("Email").Value
                    resDetail.Units = resource.Attributes("Units").Value
                    resDetail.Work = resource.Attributes("Work").Value
                    resDetail.ActualWork = resource.Attributes("ActualWork").Value
                    resDetail.PercentWorkComplete = resource.Attributes("PercentWorkComplete").Value
                    resDetail.RemainingWork = resource.Attributes("RemainingWork").Value
                    newTask.TaskDetailItems.Add(resDetail)
                Next

                ' Only unfinished tasks are returned. For example, 99.5 is kept and 100 is
                ' dropped.
                If (newTask.taskPercentWorkComplete < 100) Then
                    collTasks.Add(newTask)
                End If

            Next eventEntry
        Catch ex As Exception
            LogManager.LogIt(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try

        Return collTasks
    End Function

    ''' <summary>
    ''' The update type selects which pending values go into the comment. Any other value writes
    ''' only UpdateType and LastUpdated.
    ''' </summary>
    Public Sub SaveItem(ByVal _taskItem As TaskItem, ByVal _updateType As String)
        Try
            Dim gfm As New GoogleFeedManager
            Dim eventCommentFeed As Google.GData.Client.AtomFeed = gfm.GetCommentFeed(_taskItem.commentsFeedLink)
            Dim authorAuthor As New Google.GData.Client.AtomPerson
            Dim _am As New AuthManager
            ' GetStatusUpdates later matches comments by this author email, so it must be the same
            ' username.
            authorAuthor.Email = _am.Username

            'Build Content
            Dim sb As New System.Text.StringBuilder
            sb.Append("<TeamMemberUpdate>")
            sb.Append("<UpdateType>" & _updateType & "</UpdateType>")
            Select Case _updateType
                Case "PercentWorkComplete"
                    sb.Append("<PercentWorkComplete>" & _taskItem.taskPendingPercentWorkComplete & "</PercentWorkComplete>")
                Case "ActualAndRemainingWork"
                    sb.Append("<ActualWork>" & _taskItem.taskPendingActualWork & "</ActualWork>")
                    sb.Append("<RemainingWork>" & _taskItem.taskPendingRemainingWork & "</RemainingWork>")
            End Select
            ' Writes the current UTC time as text, and GetStatusUpdates compares it with CDate
            ' against taskLastUpdated. For example, a comment at 10:00 UTC against a task last
            ' updated at 09:00 counts as newer.
            sb.Append("<LastUpdated>" & Date.Now.ToUniversalTime & "</LastUpdated>")
            sb.Append("</TeamMemberUpdate>")


            'Create and insert comment
            Dim newCommentEntry As New Google.GData.Client.AtomEntry()
            newCommentEntry.Authors.Add(authorAuthor)
            newCommentEntry.IsDraft = False
            newCommentEntry.Published = Date.Now
            newCommentEntry.Content.Content = sb.ToString
            eventCommentFeed.Insert(newCommentEntry)

        Catch ex As Exception
            LogManager.LogIt(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Processes the tasks one at a time, raising a progress event after each task and the ready
    ''' event at the end.
    ''' </summary>
    Public Sub GetStatusUpdates()
        Dim _am As New AuthManager
        Dim gfm As New GoogleFeedManager
        Dim counter As Integer

        For Each updatedTask As TaskItem In updatedTaskItems
            Dim eventCommentsFeed As Google.GData.Client.AtomFeed = gfm.GetCommentFeed(updatedTask.commentsFeedLink)
            Dim intCommentCount As Integer = eventCommentsFeed.Entries.Count

            If intCommentCount > 0 Then
                ' Scans the comments from the last index back to the first, so the user's comment
                ' at the highest index is found first.
                For i As Integer = intCommentCount - 1 To 0 Step -1
                    Dim commentEntry As Google.GData.Client.AtomEntry = eventCommentsFeed.Entries(i)
                    ' The first author's email is compared, so a comment without authors throws
                    ' here.
                    If commentEntry.Authors(0).Email = _am.Username Then
                        Dim strContent As String = commentEntry.Content.Content
                        If Not String.IsNullOrEmpty(strContent) Then
                            ' Content must be longer than 20 characters and begin with the
                            ' TeamMemberUpdate root before it is parsed.
                            If strContent.Length > 20 Then
                                If strContent.StartsWith("<TeamMemberUpdate>") Then
                                    Dim xmlContent As New XmlDocument
                                    xmlContent.XmlResolver = Nothing
                                    xmlContent.LoadXml(strContent)
                                    Dim strLastUpdated As String = xmlContent.SelectSingleNode("TeamMemberUpdate/LastUpdated").InnerXml
                                    ' Values are copied to the pending fields only when the
                                    ' comment is newer than the task's own LastUpdated.
                                    If CDate(strLastUpdated) > updatedTask.taskLastUpdated Then
                                        Dim strUpdateType As String = xmlContent.SelectSingleNode("TeamMemberUpdate/UpdateType").InnerXml
                                        Select Case strUpdateType
                                            Case "PercentWorkComplete"
                                                updatedTask.taskPendingPercentWorkComplete = CDbl(xmlContent.SelectSingleNode("TeamMemberUpdate/PercentWorkComplete").InnerXml)
                                            Case "ActualAndRemainingWork"

                                                updatedTask.taskPendingActualWork = CDbl(xmlContent.SelectSingleNode("TeamMemberUpdate/ActualWork").InnerXml)
                                                updatedTask.taskPendingRemainingWork = CDbl(xmlContent.SelectSingleNode("TeamMemberUpdate/RemainingWork").InnerXml)
                                        End Select

                                    End If
                                    ' Stops at the first TeamMemberUpdate found, whether or not it
                                    ' was newer, so earlier comments are never examined.
                                    Exit For
                                End If
                            End If
                        End If

                    End If
                Next
            End If

            counter += 1
            ' For example, after the third of ten tasks this reports "3 Of 10 Assignments
            ' Updated."
            RaiseEvent UpdateStatusProgress(counter.ToString & " Of " & updatedTaskItems.Count.ToString & " Assignments Updated.")
        Next

        RaiseEvent UpdateStatusReady()
    End Sub

End Class
