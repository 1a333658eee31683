Imports System.Threading
Imports Google.GData.Calendar

''' <summary>
''' The calendar jobs on data\SamplePlan.xml (work tasks 2, 3 and 4, then a blank row; pm@ on 2 and 3, tm@ on 3 and 4): the
''' project manager publishes the plan as the manager's client does, the team member reads and updates the
''' assignments as the team client does, and the manager applies the updates, deletes the plan and analyses
''' the resources. Each test starts its own seeded server, so no event, comment or row of one test reaches
''' another.
''' </summary>
Public Class CalendarTests
    Implements IDisposable

    ''' <summary>
    ''' The sample plan is read from a data folder beside the test assembly, so the file has to be
    ''' copied to the output directory.
    ''' </summary>
    Private Shared ReadOnly SamplePlan As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "SamplePlan.xml")
    ''' <summary>
    ''' The key the tests use to find the published plan again: its event feed and its portfolio
    ''' rows are both looked up by this string.
    ''' </summary>
    Private Const PlanName As String = "SamplePlan.xml.mpp"
    ''' <summary>
    ''' The GUID of "Review specification" in the sample plan, which the tests expect in that
    ''' event's data, in the error task and in the member's task list.
    ''' </summary>
    Private Const ReviewGuid As String = "5E1A0C7D-0003-4C1B-9A5E-000000000003"

    ''' <summary>
    ''' Field initialisers run before the constructor body, so the server is up before the plan
    ''' opens; xUnit builds a new instance for each test, so each test gets a fresh server and a
    ''' freshly opened plan.
    ''' </summary>
    Private ReadOnly _server As New SeededServerFixture
    Private ReadOnly _plan As New ProjectManager

    Public Sub New()
        _plan.OpenProject(SamplePlan)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The plan is closed before the server goes away; the null check skips the close when no
        ' application is active.
        _plan.ActiveApplication?.FileClose()
        _server.Dispose()
    End Sub

    ''' <summary>
    ''' Publishes the open plan with the options the manager's client sets; returns the error tasks.
    ''' </summary>
    Private Shared Function Publish(Optional ByVal counts As List(Of String) = Nothing) As List(Of TaskItem)
        Dim sync As New SynchManager With {.notify = True, .reminders = True, .sms = False, .email = True, .reminderTime = 240}
        ' done stays Nothing unless DoneWithPublish is raised before PublishProject returns, and
        ' Assert.True fails on Nothing as well as on False, so a publish that never reports or
        ' reports failure fails the calling test.
        Dim done As Boolean? = Nothing, errors As List(Of TaskItem) = Nothing
        AddHandler sync.DoneWithPublish, Sub(success, errorTasks)
                                             done = success
                                             errors = errorTasks
                                         End Sub
        ' Progress messages are kept in the order raised, e.g. "0 of 3 published." before the
        ' batch and "3 of 3 published." after it.
        If counts IsNot Nothing Then AddHandler sync.PublishCountUpdate, Sub(count) counts.Add(count)
        sync.PublishProject()
        Assert.True(done)
        ' Callers expect this list to be empty after a clean publish, and to hold one TaskItem for
        ' each rejected task otherwise.
        Return errors
    End Function

    ''' <summary>
    ''' The plan's events in the signed-in user's calendar.
    ''' </summary>
    Private Shared Function PlanEvents() As List(Of EventEntry)
        Return New GoogleFeedManager().GetEventFeed(PlanName).Entries.Cast(Of EventEntry)().ToList()
    End Function

    <Fact>
    Public Sub PublishMakesAnEventPerWorkTaskWithItsParticipantsAndSavesThePortfolioRow()
        Dim counts As New List(Of String)
        Assert.Empty(Publish(counts))

        Dim events = PlanEvents()
        ' Only the three work tasks yield events, in plan order; the summary row and the blank row
        ' yield none.
        Assert.Equal({"Write specification", "Review specification", "Build prototype"}, events.Select(Function(e) e.Title.Text))
        Dim review = events(1)
        ' Review specification is the one task both people are on, so its participants are the
        ' manager and then the member.
        Assert.Equal({GoogleServerFixture.ManagerEmail, GoogleServerFixture.MemberEmail}, review.Participants.Select(Function(p) p.Email))
        Assert.Equal(#3/6/2024 8:00:00 AM#, review.Times(0).StartTime)
        Assert.Equal(240, review.Reminders(0).Minutes)
        ' The event body carries the task's data as XML, here its GUID, a work of 8 and each
        ' resource's units, 50 for each of the two.
        Dim data = XElement.Parse(review.Content.Content)
        Assert.Equal(ReviewGuid, data.<Guid>.Value)
        Assert.Equal("8", data.<Work>.Value)
        Assert.Equal({"50", "50"}, data.<Resources>.<Resource>.Select(Function(r) r.@Units))
        Assert.Equal({"0 of 3 published.", "3 of 3 published."}, counts)

        ' Assert.Single checks that the publish wrote exactly one portfolio row for the plan and
        ' returns that row.
        Dim row = Assert.Single(New PortfolioManager().GetItems(PlanName, False))
        Assert.Equal("5E1A0C7D-0000-4C1B-9A5E-000000000000", row.ProjectID)
        Assert.Equal(GoogleServerFixture.ManagerEmail, row.ProjectManager)
    End Sub

    <Fact>
    Public Sub RepublishUpdatesTheSameEventsAndDropsThoseOfTasksNoLongerWorkTasks()
        ' The first publish runs with resource 1's address holding an ampersand; it still has to
        ' report success, since Publish asserts that.
        _plan.ActiveProject.Resources(1).EMailAddress = "r&d@projectgoo.test"
        Publish()
        Dim first = PlanEvents()
        ' Tasks is 1-based and leaves out the ID-0 row, which Load keeps as the project summary
        ' task; the rename must update that task's event in place, and making task 4 a summary
        ' must drop its event.
        _plan.ActiveProject.Tasks(2).Name = "Write the specification"
        _plan.ActiveProject.Tasks(4).Summary = True

        Assert.Empty(Publish())

        Dim events = PlanEvents()
        Assert.Equal({"Write the specification", "Review specification"}, events.Select(Function(e) e.Title.Text))
        ' The IDs are compared, not only the titles: the two surviving events must be the ones the
        ' first publish created.
        Assert.Equal(first.Take(2).Select(Function(e) e.Id.AbsoluteUri), events.Select(Function(e) e.Id.AbsoluteUri))
        ' Republishing keeps the single portfolio row rather than adding a second one.
        Assert.Single(New PortfolioManager().GetItems(PlanName, False))
    End Sub

    <Fact>
    Public Sub ATaskFinishingBeforeItStartsIsReturnedAndNothingIsPublished()
        ' Review specification starts on 3/6 at 8:00, so a finish at 17:00 on 3/5 comes before its
        ' start.
        _plan.ActiveProject.Tasks(3).Finish = #3/5/2024 5:00:00 PM#

        Dim bad = Assert.Single(Publish())

        Assert.Equal("Review specification", bad.taskName)
        Assert.Equal(ReviewGuid, bad.taskGuid)
        ' One bad task blocks the whole publish: the two valid tasks get no events, and no
        ' portfolio row is written.
        Assert.Empty(PlanEvents())
        Assert.Empty(New PortfolioManager().GetItems(PlanName, False))
    End Sub

    <Fact>
    Public Sub APlanLargerThanGoogleBatchMaxSizeIsSentInSeveralBatches()
        ' A second domain with another GoogleBatchMaxSize cannot sign in (Mono's System.Web drops its
        ' settings), so the plan has one task more than the shipped setting of 50.
        Dim file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "LargePlan.xml")
        ' Fifty-one one-day tasks with IDs 1 to 51; with no ID-0 row, Load puts all of them in
        ' Tasks as non-summary tasks, so each one should yield an event.
        Dim tasks = From i In Enumerable.Range(1, 51)
                    Select <Task xmlns="http://schemas.microsoft.com/project"><UID><%= i %></UID><ID><%= i %></ID><GUID><%= Guid.NewGuid() %></GUID>
                               <Name>Task <%= i %></Name><Summary>0</Summary><Start>2024-03-04T08:00:00</Start><Finish>2024-03-04T17:00:00</Finish></Task>
        Dim plan = <Project xmlns="http://schemas.microsoft.com/project"><Name>LargePlan.xml</Name><Tasks><%= tasks %></Tasks></Project>
        plan.Save(file)
        _plan.OpenProject(file)
        Dim counts As New List(Of String)

        Assert.Empty(Publish(counts))

        ' With batches of at most 50, progress reads 0 before any batch, 50 after the first batch
        ' and 51 after the second, one-task batch.
        Assert.Equal({"0 of 51 published.", "50 of 51 published.", "51 of 51 published."}, counts)
        Assert.Equal(51, New GoogleFeedManager().GetEventFeed("LargePlan.xml.mpp").Entries.Count)
    End Sub

    <Fact>
    Public Sub TeamMemberListsOnlyTheirOpenAssignments()
        ' In the stub, setting the percent to 100 moves all of the assignment's work to actual and
        ' leaves 0 remaining, so Build prototype is no longer open for the member.
        _plan.ActiveProject.Tasks(4).Assignments(1).PercentWorkComplete = 100
        Publish()
        ' From here on the calls run as the team member, who is on Review specification and Build
        ' prototype.
        GoogleServerFixture.SignIn(GoogleServerFixture.MemberEmail, GoogleServerFixture.MemberPassword)

        Dim task = Assert.Single(New TaskManager().GetItems())

        Assert.Equal("Review specification", task.taskName)
        Assert.Equal(ReviewGuid, task.taskGuid)
        Assert.Equal(PlanName, task.ProjectName)
        Assert.Equal(#3/6/2024 5:00:00 PM#, task.FinishTime)
        ' The member's detail is expected second, after the manager's, with 4 of the task's 8 of
        ' work remaining.
        Assert.Equal(8, task.taskWork)
        Assert.Equal({GoogleServerFixture.ManagerEmail, GoogleServerFixture.MemberEmail}, task.TaskDetailItems.Select(Function(d) d.Email))
        Assert.Equal("4", task.TaskDetailItems(1).RemainingWork)
    End Sub

    ''' <summary>
    ''' Publishes the plan; then the team member posts 6 h done and 12 h left on "Build prototype" and
    ''' 50 % on "Review specification", as the team client does.
    ''' </summary>
    Private Shared Sub PostMemberUpdates()
        Publish()
        ' An update counts only when it is stamped in a later second than the publish.
        Thread.Sleep(1100)
        ' The updates have to be posted by the member who holds the assignments, and the member
        ' stays signed in when this returns.
        GoogleServerFixture.SignIn(GoogleServerFixture.MemberEmail, GoogleServerFixture.MemberPassword)
        Dim manager As New TaskManager
        Dim tasks = manager.GetItems()
        Dim build = tasks.Single(Function(t) t.taskName = "Build prototype")
        build.taskPendingActualWork = 6
        build.taskPendingRemainingWork = 12
        ' The second argument names which pending values are sent: actual and remaining work here,
        ' and percent complete for the review.
        manager.SaveItem(build, "ActualAndRemainingWork")
        Dim review = tasks.Single(Function(t) t.taskName = "Review specification")
        review.taskPendingPercentWorkComplete = 50
        manager.SaveItem(review, "PercentWorkComplete")
    End Sub

    <Fact>
    Public Sub PostedUpdatesAreReadBackAsPendingValues()
        PostMemberUpdates()
        Dim manager As New TaskManager
        ' The pending values are checked on the items in updatedTaskItems, so the list is loaded
        ' before GetStatusUpdates runs.
        manager.updatedTaskItems = manager.GetItems()
        Dim progress As New List(Of String), ready = 0
        AddHandler manager.UpdateStatusProgress, Sub(status) progress.Add(status)
        AddHandler manager.UpdateStatusReady, Sub() ready += 1

        manager.GetStatusUpdates()

        Dim review = manager.updatedTaskItems.Single(Function(t) t.taskName = "Review specification")
        Dim build = manager.updatedTaskItems.Single(Function(t) t.taskName = "Build prototype")
        Assert.Equal(50, review.taskPendingPercentWorkComplete)
        Assert.Equal({6.0, 12.0}, {build.taskPendingActualWork, build.taskPendingRemainingWork})
        ' One progress message comes for each of the two posted updates, and a single ready event
        ' at the end.
        Assert.Equal({"1 Of 2 Assignments Updated.", "2 Of 2 Assignments Updated."}, progress)
        Assert.Equal(1, ready)
    End Sub

    <Fact>
    Public Sub UpdateProjectAppliesTheMembersUpdatesToTheirAssignments()
        PostMemberUpdates()
        ' PostMemberUpdates leaves the member signed in, and applying updates to the plan runs as
        ' the manager, so the test signs back in first.
        GoogleServerFixture.SignIn(GoogleServerFixture.ManagerEmail, GoogleServerFixture.ManagerPassword)
        Dim sync As New SynchManager, done As Boolean? = Nothing
        AddHandler sync.DoneWithUpdate, Sub(success) done = success

        sync.UpdateProject()

        Assert.True(done)
        Dim build = _plan.ActiveProject.Tasks(4).Assignments(1)
        ' The posted 6 h and 12 h arrive as 360 and 720, since the object model gives work in
        ' minutes (6 × 60, 12 × 60).
        Assert.Equal({360.0, 720.0}, {build.ActualWork, build.RemainingWork})
        Dim review = _plan.ActiveProject.Tasks(3).Assignments
        ' Only the member's assignment, the second one on Review specification, takes the 50 %;
        ' the manager's assignment stays at 0.
        Assert.Equal({0.0, 50.0}, {review(1).PercentWorkComplete, review(2).PercentWorkComplete})
    End Sub

    <Fact>
    Public Sub DeleteProjectRemovesThePlansEventsAndPortfolioRow()
        Publish()
        Dim sync As New SynchManager, done As Boolean? = Nothing, counts As New List(Of String)
        AddHandler sync.DoneWithDelete, Sub(success) done = success
        AddHandler sync.DeleteCountUpdate, Sub(count) counts.Add(count)

        sync.DeleteProject()

        Assert.True(done)
        ' A single message covers all three events.
        Assert.Equal({"3 of 3 deleted."}, counts)
        Assert.Empty(PlanEvents())
        Assert.Empty(New PortfolioManager().GetItems(PlanName, False))
    End Sub

    <Fact>
    Public Sub GetAssignmentsGivesEachResourcesShareOfItsEventsInTheWindow()
        Dim resources As New ResourceManager
        For Each r In _plan.GetProjectResources()
            ' Each plan resource is saved with fixed placeholder details, and only the name and
            ' address come from the plan.
            resources.SaveItem(New ResourceItem With {.ResourceName = r.ResourceName, .ResourceEmail = r.ResourceEmail, .ResourcePhone = "",
                .ResourceIM = "", .ResourceType = "Work", .ResourceInitials = "", .ResourceGroup = "Team Member", .ResourceStdRate = 0,
                .ResourceOvtRate = 0, .CostUse = 0, .BaseCalendar = "Standard", .ResourceStatus = "Active"}, "")
        Next
        ' The resources page's read, which fills the cache GetAssignments reads.
        resources.GetItems(False)
        Publish()

        Dim assignees = New AnalysisManager().GetAssignments(#3/4/2024#, #3/7/2024#)

        Assert.Equal({GoogleServerFixture.ManagerEmail, GoogleServerFixture.MemberEmail}, assignees.Select(Function(a) a.Name))
        Dim manager = assignees(0).Assignments
        Assert.Equal({#3/4/2024 8:00:00 AM#, #3/6/2024 8:00:00 AM#}, manager.Select(Function(a) a.StartTime))
        ' The manager has two assignments in the window: Write specification at a full share (1.0)
        ' and Review specification at half (0.5), the 50 units that publish wrote for each person.
        Assert.Equal({1.0, 0.5}, manager.Select(Function(a) a.ResourcePercent))
        ' Of the member's two tasks, only Review specification is expected inside the 3/4 to 3/7
        ' window, at 0.5.
        Dim member = Assert.Single(assignees(1).Assignments)
        Assert.Equal(#3/6/2024 5:00:00 PM#, member.FinishTime)
        Assert.Equal(0.5, member.ResourcePercent)
    End Sub

End Class
