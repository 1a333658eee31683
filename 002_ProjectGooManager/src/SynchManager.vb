' Synchronises the active Microsoft Project plan with a Google Calendar feed named after the
' plan's .mpp file. PublishProject turns each work-package task into a calendar event through one
' batch of inserts, updates and deletes. UpdateProject reads team members' XML comments on those
' events back into assignment work values, and DeleteProject removes every event of the project.
' Each event's content holds a TaskData XML document: its Guid element links the event to its
' task, keyed by the task Guid or by UniqueID plus project name depending on the MSProjectVersion
' setting, and its LastUpdated stamp decides which comments count as new. Publish and delete send
' entries in chunks of GoogleBatchMaxSize and then save or delete a matching PortfolioItem; the
' public methods report results only through the events, never by throwing.
Imports System.Threading
Imports System.Xml
Imports Google.GData.Calendar
Imports Google.GData.Client
Imports Google.GData.Extensions
Imports Google.GData.Spreadsheets
Imports System.Text
Imports Microsoft.Office.Interop.MSProject
Imports Microsoft.Win32

Public Class SynchManager
    ''' <summary>
    ''' Each public method reports its outcome by raising one of these events, with False when an
    ''' exception was caught and logged; the count events carry ready-made progress text such as "50
    ''' of 120 published."
    ''' </summary>
    Public Event DoneWithUpdate(ByVal _success As Boolean)
    ''' <summary>
    ''' _errorTasks lists tasks whose start is after their finish; when it is non-empty the publish
    ''' is skipped but the event still reports True, so handlers must check the list as well as the
    ''' flag.
    ''' </summary>
    Public Event DoneWithPublish(ByVal _success As Boolean, ByVal _errorTasks As List(Of TaskItem))
    Public Event PublishCountUpdate(ByVal _CountUpdate As String)
    Public Event DoneWithDelete(ByVal _success As Boolean)
    Public Event DeleteCountUpdate(ByVal _CountUpdate As String)

    ''' <summary>
    ''' Options read by ValidateTasksAndBuildBatch for every event it builds: notify sets each
    ''' event's Notifications flag and, when True, also adds participants and Resource elements;
    ''' reminders adds one reminder built from sms, email and reminderTime. Set these before calling
    ''' PublishProject.
    ''' </summary>
    Public notify As Boolean
    Public reminders As Boolean
    Public sms As Boolean
    Public email As Boolean
    Public reminderTime As Integer

    '   -------------------------------------------
    '
    '   UpdateProject : method to update an existing project in MS Project from team member comments on Google calendar.
    '
    '   -------------------------------------------

    Public Sub UpdateProject()
        Try
            Dim googleFeedMgr As New GoogleFeedManager
            Dim projMgr As New ProjectManager

            ' An empty Tasks collection throws here, and the Catch turns that into
            ' DoneWithUpdate(False).
            If projMgr.ActiveProject.Tasks.Count = 0 Then
                Throw New Exception("There are no tasks in this project plan - nothing to update")
            End If

            Dim projName As String
            projName = projMgr.ActiveProject.Name
            ' The feed is looked up by file name with extension, so a plan named Plan becomes
            ' Plan.mpp while Plan.mpp stays as is; all three public methods build the name the
            ' same way so they address the same feed.
            If Not projName.EndsWith(".mpp") Then
                projName += ".mpp"
            End If

            ' Retrieve a feed of the entries that exist on calendar for this project
            Dim eventFeedExisting As EventFeed = googleFeedMgr.GetEventFeed(projName)
            ' Loop through each feed entry on the calendar
            For Each eventEntryExisting As EventEntry In eventFeedExisting.Entries
                ' Get the XML Content from the existing calendar entry. This is where we are storing the task name, ID, user notes, resources, etc.
                Dim taskXMLExisting As New XmlDocument
                ' With no resolver, loading does not fetch any external DTD or entity the content
                ' refers to; the content must still be well-formed XML with a TaskData root
                ' holding a Guid, or LoadXml or the lookup below throws and the whole update
                ' stops.
                taskXMLExisting.XmlResolver = Nothing
                taskXMLExisting.LoadXml(eventEntryExisting.Content.Content)
                ' Loop through each task in the MS Project plan
                For Each taskob As Task In projMgr.ActiveProject.Tasks
                    ' A blank row of the plan is Nothing in the Tasks collection.
                    If taskob Is Nothing Then Continue For
                    Dim taskRetrieved As Boolean = False
                    ' The match key depends on this setting: P12 compares the task Guid, and P11
                    ' compares UniqueID, an underscore and the task's project name, such as
                    ' 42_Plan. Any other value matches no task, so the method ends with True
                    ' having changed nothing.
                    Dim mpVersion As String = Configuration.ConfigurationManager.AppSettings("MSProjectVersion")
                    If mpVersion = "P12" Then
                        If taskXMLExisting.SelectSingleNode("TaskData/Guid").InnerText = taskob.Guid Then
                            taskRetrieved = True
                        End If
                    ElseIf mpVersion = "P11" Then
                        If taskXMLExisting.SelectSingleNode("TaskData/Guid").InnerText = taskob.UniqueID & "_" & taskob.Project Then
                            taskRetrieved = True
                        End If
                    End If

                    If taskRetrieved Then   'So we found the task we were looking for

                        ' This stamp was written by the last publish; only comments stamped later
                        ' than it are applied, so republishing makes every earlier comment inert.
                        Dim taskCalLastUpdated As DateTime = Convert.ToDateTime(taskXMLExisting.SelectSingleNode("TaskData/LastUpdated").InnerXml)
                        ' Comments come from the entry's own comment feed link, one request per
                        ' matched event.
                        Dim containerAtomFeed As AtomFeed = googleFeedMgr.GetCommentFeed(eventEntryExisting.Comments.FeedLink.Href)
                        ' Loop through the comments on the entry
                        For Each cmtEntry As AtomEntry In containerAtomFeed.Entries
                            Dim cmtEntryText As String = cmtEntry.Content.Content
                            If Not String.IsNullOrEmpty(cmtEntryText) Then
                                ' Only comments longer than 20 characters that begin with the
                                ' TeamMemberUpdate tag are processed; ordinary discussion comments
                                ' are skipped silently.
                                If cmtEntryText.Length > 20 Then
                                    If cmtEntryText.StartsWith("<TeamMemberUpdate>") Then
                                        'Process the comment as an update
                                        Dim cmtDoc As New XmlDocument
                                        cmtDoc.XmlResolver = Nothing
                                        cmtDoc.LoadXml(cmtEntryText)
                                        Dim cmtLastUpdated As String
                                        cmtLastUpdated = cmtDoc.SelectSingleNode("TeamMemberUpdate/LastUpdated").InnerXml
                                        ' cmtLastUpdated is text, so with the DateTime on the
                                        ' right VB converts it to a date before comparing; text
                                        ' that is not a date throws and ends the update.
                                        If cmtLastUpdated > taskCalLastUpdated Then
                                            'The comment was entered after the last Calendar update
                                            'Find the assignment that the update applies to
                                            For Each a As Assignment In taskob.Assignments
                                                For Each r As Resource In projMgr.ActiveProject.Resources
                                                    ' An update goes only to an assignment of this task
                                                    ' whose resource is the plan resource whose email
                                                    ' equals that of the comment's first author;
                                                    ' comments from anyone else change nothing.
                                                    If (a.ResourceName = r.Name) And (r.EMailAddress = cmtEntry.Authors(0).Email) Then   'Assume there is only one author on the comment
                                                        Dim updatetype As String = cmtDoc.SelectSingleNode("TeamMemberUpdate/UpdateType").InnerXml
                                                        If updatetype = "PercentWorkComplete" Then
                                                            Dim updatepercent As Double
                                                            Double.TryParse(cmtDoc.SelectSingleNode("TeamMemberUpdate/PercentWorkComplete").InnerXml, updatepercent)
                                                            ' Percentages are accepted only above 0 and up to
                                                            ' 100; 0, a negative value, or text that fails to
                                                            ' parse (TryParse then leaves 0) is ignored.
                                                            If (updatepercent > 0) And (updatepercent <= 100) Then
                                                                a.PercentWorkComplete = updatepercent
                                                                ' Each write into the plan is followed by a
                                                                ' half-second pause, so a comment carrying both work
                                                                ' values holds the thread for a second.
                                                                Thread.Sleep(500)
                                                            End If
                                                        ElseIf updatetype = "ActualAndRemainingWork" Then
                                                            Dim updatehour As Double
                                                            Double.TryParse(cmtDoc.SelectSingleNode("TeamMemberUpdate/ActualWork").InnerXml, updatehour)
                                                            If updatehour >= 0 Then
                                                                ' Comment values are hours and are multiplied by 60
                                                                ' before being written back, the reverse of the
                                                                ' division by 60 used when TaskData is published;
                                                                ' for example 2.5 becomes 150. A failed parse leaves
                                                                ' 0, which passes the check and writes zero.
                                                                a.ActualWork = updatehour * 60
                                                                Thread.Sleep(500)
                                                            End If
                                                            ' The same variable is reused for remaining work;
                                                            ' TryParse overwrites it, with 0 on failure, so the
                                                            ' actual-work value does not carry over.
                                                            Double.TryParse(cmtDoc.SelectSingleNode("TeamMemberUpdate/RemainingWork").InnerXml, updatehour)
                                                            If updatehour >= 0 Then
                                                                a.RemainingWork = updatehour * 60
                                                                Thread.Sleep(500)
                                                            End If
                                                        End If
                                                        ' Leaves only the resource loop; the task's next
                                                        ' assignment is still checked against every
                                                        ' resource.
                                                        Exit For
                                                    End If
                                                Next
                                            Next
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        ' Once an event has found its task, the remaining tasks are not scanned
                        ' for it, so each event updates at most one task.
                        Exit For
                    End If
                Next
            Next

            ' Reached only when every event was processed without an exception; assignments
            ' changed before an exception stay changed in the plan even though False is reported.
            RaiseEvent DoneWithUpdate(True)

        Catch ex As Exception

            ' Any failure, including an empty plan, is logged under this method's name and
            ' reported as False rather than rethrown.
            LogManager.LogIt(Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            RaiseEvent DoneWithUpdate(False)

        End Try

    End Sub

    '   -------------------------------------------
    '
    '   DeleteProject : method to delete an existing project from Google calendar.
    '
    '   -------------------------------------------

    Public Sub DeleteProject()
        Try
            ' Unlike the other two public methods this does not require tasks in the plan; it
            ' works from the calendar feed and the project name alone.
            Dim googleFeedMgr As New GoogleFeedManager
            Dim projMgr As New ProjectManager

            Dim eventEntries As New List(Of EventEntry)
            ' Loop through each feed entry on the calendar
            Dim projName As String
            projName = projMgr.ActiveProject.Name
            If Not projName.EndsWith(".mpp") Then
                projName += ".mpp"
            End If
            Dim eventFeed As EventFeed = googleFeedMgr.GetEventFeed(projName)
            ' Every event returned for the project's feed is queued for deletion; nothing is
            ' compared against the plan's tasks.
            For Each eventEntry As EventEntry In eventFeed.Entries

                eventEntry.Notifications = True
                eventEntry.BatchData = New GDataBatchEntryData(GDataBatchOperationType.delete)
                eventEntries.Add(eventEntry)
            Next

            ' batchCnt counts entries confirmed deleted and drives the progress text.
            Dim batchCnt As Integer = 0
            If eventEntries.Count > 0 Then
                Dim batchFeed As AtomFeed = Nothing
                Dim returnFeed As EventFeed = Nothing

                'Google calendar batch has a limit
                Dim googleBatchMaxSize As Integer = CType(Configuration.ConfigurationManager.AppSettings("GoogleBatchMaxSize"), Integer)
                ' Entries go into a fresh AtomFeed whenever counter is 0 and are sent once counter
                ' reaches GoogleBatchMaxSize. With a size of 50 and 120 events, two full batches
                ' go out inside the loop (50 of 120, 100 of 120) and the last 20 after it. A
                ' setting of 0 or less never equals counter after its first increment, so all
                ' entries then go out as one batch.
                Dim counter As Integer = 0
                For Each eventEntry As EventEntry In eventEntries

                    If counter = 0 Then
                        batchFeed = New AtomFeed(eventFeed)
                    End If

                    batchFeed.Entries.Add(eventEntry)

                    counter += 1

                    If counter = googleBatchMaxSize Then
                        returnFeed = googleFeedMgr.SubmitEventBatch(batchFeed, eventFeed)

                        ' A batch counts as done only if the response holds one entry per
                        ' submitted entry and each reports status 200 or 201; otherwise the
                        ' exception ends the method, leaving earlier batches applied and later
                        ' ones unsent.
                        If returnFeed.Entries.Count <> counter Then
                            Throw New Exception("Batch update failed")
                        End If

                        For Each returnedEventEntry As EventEntry In returnFeed.Entries
                            If returnedEventEntry.BatchData.Status.Code <> 200 And returnedEventEntry.BatchData.Status.Code <> 201 Then
                                Throw New Exception("Batch update failed")
                            End If
                        Next

                        batchCnt += counter
                        counter = 0
                        RaiseEvent DeleteCountUpdate(batchCnt.ToString + " of " + eventEntries.Count.ToString + " deleted.")

                    End If

                Next

                ' Sends the remainder that did not fill a batch; when the total is an exact
                ' multiple of the batch size counter is 0 here and nothing more is sent.
                If counter > 0 Then
                    returnFeed = googleFeedMgr.SubmitEventBatch(batchFeed, eventFeed)

                    If returnFeed.Entries.Count <> counter Then
                        Throw New Exception("Batch update failed")
                    End If

                    For Each eventEntry As EventEntry In returnFeed.Entries
                        If eventEntry.BatchData.Status.Code <> 200 And eventEntry.BatchData.Status.Code <> 201 Then
                            Throw New Exception("Batch update failed")
                        End If
                    Next

                End If

                ' counter is reset to 0 after each full batch, so this adds only the remainder and
                ' batchCnt ends equal to the number of events.
                batchCnt += counter

            End If

            ' With no events this still reports 0 of 0 deleted before moving on to the portfolio
            ' step.
            RaiseEvent DeleteCountUpdate(batchCnt.ToString + " of " + eventEntries.Count.ToString + " deleted.")

            'Delete the PortfolioItem on the WorkGroup server
            Dim portfolioItem As New PortfolioItem
            Dim authMgr As New AuthManager
            Dim portfolioMgr As New PortfolioManager
            ' ProjectID is built exactly as PublishProject builds it, from the summary task Guid
            ' for P12 or from UniqueID, an underscore and the .mpp name for P11, so both address
            ' the same item; with any other setting it stays unset.
            Dim mpVersion As String = Configuration.ConfigurationManager.AppSettings("MSProjectVersion")
            If mpVersion = "P12" Then
                portfolioItem.ProjectID = projMgr.ActiveProject.ProjectSummaryTask.Guid.ToString
            ElseIf mpVersion = "P11" Then
                portfolioItem.ProjectID = projMgr.ActiveProject.UniqueID & "_" & projName
            End If
            portfolioMgr.DeleteItem(portfolioItem)

            ' The portfolio item is deleted only after every calendar batch succeeded, because any
            ' failed batch throws before this point.
            RaiseEvent DoneWithDelete(True)

        Catch ex As Exception
            LogManager.LogIt(Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            RaiseEvent DoneWithDelete(False)
        End Try

    End Sub
    ''' <summary>
    ''' Builds the batch PublishProject sends: an insert for each work-package task with no event,
    ''' an update for each task whose event is found by its TaskData Guid, and a delete for each
    ''' event whose Guid no longer belongs to a work-package task. Both lists are replaced through
    ''' ByRef. Every task whose start is after its finish is collected in _errorTasks, and once one
    ''' is found no further entries are built and no deletes are queued. Exceptions are logged and
    ''' rethrown.
    ''' </summary>
    Private Sub ValidateTasksAndBuildBatch(ByVal _eventFeed As EventFeed, ByRef _eventEntries As List(Of EventEntry), ByRef _errorTasks As List(Of TaskItem))

        Try
            Dim googleFeedMgr As New GoogleFeedManager
            Dim projMgr As New ProjectManager

            If projMgr.ActiveProject.Tasks.Count = 0 Then
                Throw New Exception("You must have at least one task in this project plan to publish")
            End If

            'This will maintain a list of the Task IDs from the MSProject plan
            Dim projectTaskIDs As New List(Of String)

            _eventEntries = New List(Of EventEntry)
            _errorTasks = New List(Of TaskItem)
            ' Tasks is indexed from 1 to Count; blank rows come back as Nothing and summary tasks
            ' are skipped, so only work packages become events.
            Dim mpTaskCnt As Integer = projMgr.ActiveProject.Tasks.Count
            'Loop through each task in the MS Project plan
            For i As Integer = 1 To mpTaskCnt
                Dim taskob As Task = projMgr.ActiveProject.Tasks(i)
                'Skip over the task if it is a blank row or a Summary Task - we want work packages
                If taskob IsNot Nothing AndAlso Not (Convert.ToBoolean(taskob.Summary)) Then
                    'Add the task id to the list
                    Dim mpVersion As String = Configuration.ConfigurationManager.AppSettings("MSProjectVersion")
                    If mpVersion = "P12" Then
                        ' projectTaskIDs receives the same key that is written into each event's
                        ' TaskData Guid, so the delete pass at the end can compare them directly;
                        ' with any other setting nothing is added.
                        projectTaskIDs.Add(taskob.Guid)
                    ElseIf mpVersion = "P11" Then
                        projectTaskIDs.Add(taskob.UniqueID & "_" & taskob.Project)
                    End If
                    'Make sure that the start date precedes the end date
                    If Convert.ToDateTime(taskob.Start) > Convert.ToDateTime(taskob.Finish) Then
                        Dim _taskItem As New TaskItem
                        _taskItem.taskName = taskob.Name
                        mpVersion = Configuration.ConfigurationManager.AppSettings("MSProjectVersion")
                        If mpVersion = "P12" Then
                            _taskItem.taskGuid = taskob.Guid
                        ElseIf mpVersion = "P11" Then
                            _taskItem.taskGuid = taskob.UniqueID & "_" & taskob.Project
                        End If
                        _errorTasks.Add(_taskItem)
                    End If
                    ' Checked per task, so tasks before the first invalid one still get entries
                    ' while later ones do not; PublishProject discards the whole batch in that
                    ' case.
                    If _errorTasks.Count = 0 Then
                        Dim _eventEntry As EventEntry = Nothing
                        'Check to see if there is a corresponding event already on the google calendar
                        For Each _entry As EventEntry In _eventFeed.Entries
                            Dim taskXMLExisting As New XmlDocument
                            taskXMLExisting.XmlResolver = Nothing
                            taskXMLExisting.LoadXml(_entry.Content.Content)
                            mpVersion = Configuration.ConfigurationManager.AppSettings("MSProjectVersion")
                            If mpVersion = "P12" Then
                                If taskXMLExisting.SelectSingleNode("TaskData/Guid").InnerText = taskob.Guid Then
                                    _eventEntry = _entry
                                    Exit For
                                End If
                            ElseIf mpVersion = "P11" Then
                                If taskXMLExisting.SelectSingleNode("TaskData/Guid").InnerText = taskob.UniqueID & "_" & taskob.Project Then
                                    _eventEntry = _entry
                                    Exit For
                                End If
                            End If
                        Next
                        'Build the TaskData XML Document that stores calendar data not supported in Google Calendar
                        Dim stbTaskXML As New StringBuilder
                        ' TaskData keeps task figures Google Calendar has no fields for, with work
                        ' values divided by 60 (480 becomes 8); UpdateProject later reads its Guid
                        ' and LastUpdated.
                        stbTaskXML.Append("<TaskData>")
                        stbTaskXML.Append("<CommentForUser>*****PLEASE DO NOT MODIFY*****</CommentForUser>")
                        stbTaskXML.Append("<Resources>")

                        ' No event carries this task's key, so a new event is built and queued as
                        ' an insert.
                        If _eventEntry Is Nothing Then
                            'This is a new task so add it

                            Dim taskEvent As New EventEntry
                            Dim projName As String
                            projName = projMgr.ActiveProject.Name
                            If Not projName.EndsWith(".mpp") Then
                                projName += ".mpp"
                            End If
                            'Set the basic properties of the event
                            taskEvent.Title.Text = taskob.Name
                            taskEvent.Notifications = Me.notify
                            ' The location carries the same .mpp name that is used to fetch the
                            ' project's feed.
                            taskEvent.Locations.Add(CreateLocation(projName))
                            taskEvent.Times.Add(CreateTime(Convert.ToDateTime(taskob.Start), Convert.ToDateTime(taskob.Finish)))

                            If Me.reminders Then
                                ' Set reminder for this event
                                taskEvent.Reminders.Add(CreateReminder(Me.sms, Me.email, Me.reminderTime))
                            End If

                            ' Participants and Resource elements are added only when notify is on;
                            ' with it off the event has no participants and Resources stays empty.
                            If Me.notify Then
                                For Each a As Assignment In taskob.Assignments
                                    For Each r As Resource In projMgr.ActiveProject.Resources
                                        ' Assignments reach an email by matching plan resources by
                                        ' name; Units is written as a percentage (0.5 becomes 50),
                                        ' and the email is escaped so quotes or ampersands in it
                                        ' do not break the attribute.
                                        If (a.ResourceName = r.Name) Then
                                            'Add each of the resource assigned to the task
                                            taskEvent.Participants.Add(CreateAssignee(r.Name, r.EMailAddress))
                                            'And the corresponding information to the TaskData XML Document
                                            stbTaskXML.Append("<Resource Units=""" & a.Units * 100 & _
                                                              """ Work=""" & _
                                                              a.Work / 60 & _
                                                              """ ActualWork=""" & _
                                                              a.ActualWork / 60 & _
                                                              """ PercentWorkComplete=""" & _
                                                              a.PercentWorkComplete & _
                                                              """ RemainingWork=""" & _
                                                              a.RemainingWork / 60 & _
                                                              """ Email=""" & _
                                                              Security.SecurityElement.Escape(r.EMailAddress) & _
                                                              """ />")
                                        End If
                                    Next
                                Next
                            End If
                            stbTaskXML.Append("</Resources>")
                            mpVersion = Configuration.ConfigurationManager.AppSettings("MSProjectVersion")
                            If mpVersion = "P12" Then
                                ' The P12 Guid is written as is while the P11 key, which contains
                                ' the project name, is escaped; with any other setting no Guid
                                ' element is written.
                                stbTaskXML.Append("<Guid>" & taskob.Guid & "</Guid>")
                            ElseIf mpVersion = "P11" Then
                                stbTaskXML.Append("<Guid>" & Security.SecurityElement.Escape(taskob.UniqueID & "_" & taskob.Project) & "</Guid>")
                            End If
                            stbTaskXML.Append("<Work>" & taskob.Work / 60 & "</Work>")
                            stbTaskXML.Append("<ActualWork>" & taskob.ActualWork / 60 & "</ActualWork>")
                            stbTaskXML.Append("<PercentWorkComplete>" & taskob.PercentWorkComplete & "</PercentWorkComplete>")
                            stbTaskXML.Append("<RemainingWork>" & taskob.RemainingWork / 60 & "</RemainingWork>")
                            ' The UTC time of this build becomes the cut-off against which
                            ' UpdateProject compares comment stamps.
                            stbTaskXML.Append("<LastUpdated>" & DateTime.Now.ToUniversalTime & "</LastUpdated>")
                            stbTaskXML.Append("</TaskData>")
                            'Store the TaskData XML Document as the EventEntry content
                            taskEvent.Content.Content = stbTaskXML.ToString

                            'Set the BatchData
                            taskEvent.BatchData = New GDataBatchEntryData(GDataBatchOperationType.insert)

                            'Add this to the batch
                            _eventEntries.Add(taskEvent)

                        Else
                            ' The task already exists as an event on google so update it
                            _eventEntry.Title.Text = taskob.Name
                            ' The existing entry keeps its location, but its times, reminders and
                            ' participants are cleared and rebuilt, and its content is replaced by
                            ' a fresh TaskData with a new LastUpdated, so nothing from the
                            ' previous publish survives.
                            _eventEntry.Notifications = Me.notify
                            _eventEntry.Times.Clear()
                            _eventEntry.Times.Add(CreateTime(Convert.ToDateTime(taskob.Start), Convert.ToDateTime(taskob.Finish)))

                            _eventEntry.Reminders.Clear()
                            If Me.reminders Then
                                _eventEntry.Reminders.Add(CreateReminder(Me.sms, Me.email, Me.reminderTime))
                            End If

                            _eventEntry.Participants.Clear()
                            If Me.notify Then
                                For Each a As Assignment In taskob.Assignments
                                    For Each r As Resource In projMgr.ActiveProject.Resources
                                        If (a.ResourceName = r.Name) Then
                                            _eventEntry.Participants.Add(CreateAssignee(r.Name, r.EMailAddress))
                                            ' Same Resource element as for new events, so an
                                            ' updated event's TaskData has the same shape as a new
                                            ' one.
                                            stbTaskXML.Append("<Resource Units=""" & a.Units * 100 & _
                                                              """ Work=""" & _
                                                              a.Work / 60 & _
                                                              """ ActualWork=""" & _
                                                              a.ActualWork / 60 & _
                                                              """ PercentWorkComplete=""" & _
                                                              a.PercentWorkComplete & _
                                                              """ RemainingWork=""" & _
                                                              a.RemainingWork / 60 & _
                                                              """ Email=""" & _
                                                              Security.SecurityElement.Escape(r.EMailAddress) & _
                                                              """ />")
                                        End If
                                    Next
                                Next
                            End If
                            stbTaskXML.Append("</Resources>")
                            mpVersion = Configuration.ConfigurationManager.AppSettings("MSProjectVersion")
                            If mpVersion = "P12" Then
                                stbTaskXML.Append("<Guid>" & taskob.Guid & "</Guid>")
                            ElseIf mpVersion = "P11" Then
                                stbTaskXML.Append("<Guid>" & Security.SecurityElement.Escape(taskob.UniqueID & "_" & taskob.Project) & "</Guid>")
                            End If
                            stbTaskXML.Append("<Work>" & taskob.Work / 60 & "</Work>")
                            stbTaskXML.Append("<ActualWork>" & taskob.ActualWork / 60 & "</ActualWork>")
                            stbTaskXML.Append("<PercentWorkComplete>" & taskob.PercentWorkComplete & "</PercentWorkComplete>")
                            stbTaskXML.Append("<RemainingWork>" & taskob.RemainingWork / 60 & "</RemainingWork>")
                            stbTaskXML.Append("<LastUpdated>" & DateTime.Now.ToUniversalTime & "</LastUpdated>")
                            stbTaskXML.Append("</TaskData>")
                            'Store the TaskData XML Document as the EventEntry content
                            _eventEntry.Content.Content = stbTaskXML.ToString

                            'Set the BatchData
                            _eventEntry.BatchData = New GDataBatchEntryData(GDataBatchOperationType.update)

                            'Add this to the batch
                            _eventEntries.Add(_eventEntry)
                        End If
                    End If
                End If
            Next

            'Now check to see if any of the Google events correspond to tasks no longer in the project. If so, delete.
            If _errorTasks.Count = 0 Then
                ' Runs only when every task passed the date check; an event whose Guid is not
                ' among the collected keys, such as one for a removed task or for a task that has
                ' become a summary task, is marked for deletion.
                For Each eventEntryExisting As EventEntry In _eventFeed.Entries
                    Dim taskXMLExisting As New XmlDocument
                    taskXMLExisting.XmlResolver = Nothing
                    taskXMLExisting.LoadXml(eventEntryExisting.Content.Content)
                    If Not projectTaskIDs.Contains(taskXMLExisting.SelectSingleNode("TaskData/Guid").InnerText) Then
                        eventEntryExisting.BatchData = New GDataBatchEntryData(GDataBatchOperationType.delete)
                        _eventEntries.Add(eventEntryExisting)
                    End If
                Next
            End If

        Catch ex As Exception
            LogManager.LogIt(Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            ' Rethrown so that PublishProject's own Catch logs again and reports
            ' DoneWithPublish(False).
            Throw ex

        End Try


    End Sub
    '   -------------------------------------------
    '
    '   PublishProject : method to save a new project from MS Project to Google calendar. Calendar issues batch request.  
    '
    '   -------------------------------------------

    Public Sub PublishProject()
        ' Declared outside the Try so the Catch can still pass the error list to DoneWithPublish;
        ' ValidateTasksAndBuildBatch replaces both through ByRef.
        Dim _eventEntries As New List(Of EventEntry)
        Dim _errorTasks As New List(Of TaskItem)
        Try
            Dim googleFeedMgr As New GoogleFeedManager
            Dim projMgr As New ProjectManager

            Dim projName As String
            projName = projMgr.ActiveProject.Name
            If Not projName.EndsWith(".mpp") Then
                projName += ".mpp"
            End If

            ' Retrieve a feed of the entries that exist on calendar for this project
            Dim eventFeedExisting As EventFeed = googleFeedMgr.GetEventFeed(projName)

            ' The same feed object serves as the source of existing events, as the template for
            ' each batch AtomFeed and as the target passed to SubmitEventBatch.
            ValidateTasksAndBuildBatch(eventFeedExisting, _eventEntries, _errorTasks)

            ' When any task has its start after its finish, nothing is sent and no portfolio item
            ' is saved, yet DoneWithPublish is raised with True together with those tasks.
            If _errorTasks.Count = 0 Then
                Dim numTasksPublished As Integer = 0
                If _eventEntries.Count > 0 Then
                    Dim batchFeed As AtomFeed = Nothing
                    Dim returnFeed As EventFeed = Nothing
                    'Google calendar batch has a limit
                    Dim googleBatchMaxSize As Integer = CType(Configuration.ConfigurationManager.AppSettings("GoogleBatchMaxSize"), Integer)
                    Dim counter As Integer = 0
                    ' Progress starts at 0 of N before the first batch and then follows the same
                    ' chunking as DeleteProject: with a batch size of 50 and 120 entries the text
                    ' goes 50, 100, then 120 of 120.
                    RaiseEvent PublishCountUpdate("0" + " of " + _eventEntries.Count.ToString + " published.")
                    For Each _eventEntry As EventEntry In _eventEntries
                        If counter = 0 Then
                            batchFeed = New AtomFeed(eventFeedExisting)
                        End If

                        batchFeed.Entries.Add(_eventEntry)

                        counter += 1

                        If counter = googleBatchMaxSize Then
                            returnFeed = googleFeedMgr.SubmitEventBatch(batchFeed, eventFeedExisting)

                            ' Each batch must return one entry per entry sent, each with status
                            ' 200 or 201; the first failing batch throws, leaving earlier batches
                            ' applied on the calendar and no portfolio item saved.
                            If returnFeed.Entries.Count <> counter Then
                                Throw New Exception("Batch update failed")
                            End If

                            For Each returnedEventEntry As EventEntry In returnFeed.Entries
                                If returnedEventEntry.BatchData.Status.Code <> 200 And returnedEventEntry.BatchData.Status.Code <> 201 Then
                                    Throw New Exception("Batch update failed")
                                End If
                            Next

                            numTasksPublished += counter
                            counter = 0
                            RaiseEvent PublishCountUpdate(numTasksPublished.ToString + " of " + _eventEntries.Count.ToString + " published.")

                        End If

                    Next

                    ' Sends the final partial batch; counter is 0 here when the count is an exact
                    ' multiple of the batch size.
                    If counter > 0 Then
                        returnFeed = googleFeedMgr.SubmitEventBatch(batchFeed, eventFeedExisting)

                        If returnFeed.Entries.Count <> counter Then
                            Throw New Exception("Batch update failed")
                        End If

                        For Each eventEntry As EventEntry In returnFeed.Entries
                            If eventEntry.BatchData.Status.Code <> 200 And eventEntry.BatchData.Status.Code <> 201 Then
                                Throw New Exception("Batch update failed")
                            End If
                        Next

                    End If

                    numTasksPublished += counter

                End If

                ' With an empty batch this reports 0 of 0 published and still saves the portfolio
                ' item.
                RaiseEvent PublishCountUpdate(numTasksPublished.ToString + " of " + _eventEntries.Count.ToString + " published.")

                'Save the PortfolioItem on the WorkGroup server
                Dim portfolioItem As New PortfolioItem
                Dim authMgr As New AuthManager
                Dim portfolioMgr As New PortfolioManager
                ' The timestamp is local time formatted by the current culture, unlike the UTC
                ' LastUpdated stamp in TaskData.
                portfolioItem.Timestamp = DateTime.Now.ToString
                Dim mpVersion As String = Configuration.ConfigurationManager.AppSettings("MSProjectVersion")
                ' ProjectID follows the same P12/P11 rule as DeleteProject so both reach the same
                ' item; with any other setting it is left unset.
                If mpVersion = "P12" Then
                    portfolioItem.ProjectID = projMgr.ActiveProject.ProjectSummaryTask.Guid.ToString
                ElseIf mpVersion = "P11" Then
                    portfolioItem.ProjectID = projMgr.ActiveProject.UniqueID & "_" & projName
                End If
                portfolioItem.ProjName = projName
                ' Dates and figures are stored as their ToString text, and the project manager is
                ' the username held by AuthManager.
                portfolioItem.ProjectStartDate = projMgr.ActiveProject.ProjectStart.ToString
                portfolioItem.ProjectFinishDate = projMgr.ActiveProject.ProjectFinish.ToString
                portfolioItem.ActualProjectStartDate = projMgr.ActiveProject.ProjectSummaryTask.ActualStart.ToString
                portfolioItem.ActualProjectFinishDate = projMgr.ActiveProject.ProjectSummaryTask.ActualFinish.ToString
                portfolioItem.Cost = projMgr.ActiveProject.ProjectSummaryTask.Cost.ToString
                portfolioItem.ActualCost = projMgr.ActiveProject.ProjectSummaryTask.ActualCost.ToString
                portfolioItem.ProjectPercentComplete = projMgr.ActiveProject.ProjectSummaryTask.PercentComplete.ToString
                portfolioItem.ProjectManager = authMgr.Username
                portfolioMgr.SaveItem(portfolioItem)

            End If

            RaiseEvent DoneWithPublish(True, _errorTasks)

        Catch ex As Exception
            LogManager.LogIt(Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            RaiseEvent DoneWithPublish(False, _errorTasks)


        End Try

    End Sub

    ''' <summary>
    ''' The resource name goes into Rel and the email into Email; neither is checked, so an empty
    ''' email from the plan is passed on unchanged.
    ''' </summary>
    Private Function CreateAssignee(ByVal resourceName As String, ByVal email As String) As Who
        Dim participant As New Who()
        participant.Rel = resourceName
        participant.Email = email
        Return participant
    End Function
    ''' <summary>
    ''' Start and finish are taken as given; ValidateTasksAndBuildBatch calls this only for tasks
    ''' that passed its start-before-finish check.
    ''' </summary>
    Private Function CreateTime(ByVal starttime As DateTime, ByVal finishtime As DateTime) As [When]
        Dim eventTime As New [When]
        eventTime.StartTime = starttime
        eventTime.EndTime = finishtime
        Return eventTime
    End Function
    ''' <summary>
    ''' Rel and ValueString both hold the project file name.
    ''' </summary>
    Private Function CreateLocation(ByVal name As String) As Where
        Dim location As New Where
        location.Rel = name
        location.ValueString = name
        Return location
    End Function

    ''' <summary>
    ''' SMS alone gives an sms reminder, both flags give alert, and email alone gives email; with
    ''' neither set, Method keeps the Reminder's default. Minutes takes rTime unchanged.
    ''' </summary>
    Private Function CreateReminder(ByVal SMS As Boolean, ByVal Email As Boolean, ByVal rTime As Integer) As Reminder
        Dim eventReminder As New Reminder
        If SMS And Not Email Then
            eventReminder.Method = Reminder.ReminderMethod.sms
        End If
        If SMS And Email Then
            eventReminder.Method = Reminder.ReminderMethod.alert
        End If
        If Not SMS And Email Then
            eventReminder.Method = Reminder.ReminderMethod.email
        End If
        eventReminder.Minutes = rTime
        Return eventReminder
    End Function

End Class
