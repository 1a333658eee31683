Imports Microsoft.Office.Interop

''' <summary>
''' The plan jobs of ProjectManager, called as the project manager's client calls them, on the MS Project
''' stand-in with data\SamplePlan.xml: a summary row 1 over the work tasks 2, 3 and 4, then a blank row.
''' </summary>
Public Class ProjectManagerTests

    ' The client keeps one ProjectManager for the open plan.
    Private Shared ReadOnly _manager As New ProjectManager
    ''' <summary>
    ''' Resolved from the test assembly's folder; since _manager is shared, each test that needs the
    ''' sample reopens it rather than relying on what an earlier test left open.
    ''' </summary>
    Private Shared ReadOnly SamplePlan As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "SamplePlan.xml")
    ''' <summary>
    ''' GUID of row 2, the first work task.
    ''' </summary>
    Private Const SpecificationGuid As String = "5E1A0C7D-0002-4C1B-9A5E-000000000002"

    <Fact>
    Public Sub OpenProjectMakesThePlanActive()
        Dim changed = 0
        ' Only requires at least one change event, so it does not depend on how many times opening
        ' raises it.
        AddHandler _manager.ProjectPlanChanged, Sub() changed += 1
        _manager.OpenProject(SamplePlan)

        Assert.Equal("SamplePlan.xml", _manager.GetActiveProject())
        Assert.Equal("5E1A0C7D-0000-4C1B-9A5E-000000000000", _manager.GetActiveProjectGuid())
        Assert.True(changed > 0)
    End Sub

    <Fact>
    Public Sub OpenProjectThrowsForAPlanItCannotOpen()
        ' Opening a file the manager cannot load fails with an exception that reaches the caller.
        Assert.ThrowsAny(Of Exception)(Sub() _manager.OpenProject(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "Missing.mpp")))
    End Sub

    <Fact>
    Public Sub NewProjectStartsAnEmptyPlan()
        _manager.OpenProject(SamplePlan)
        ' Replaces the sample with a new plan, so the empty task list shows the sample's tasks are
        ' no longer active.
        _manager.NewProject()

        Assert.StartsWith("Project", _manager.GetActiveProject())
        Assert.NotEqual("", _manager.GetActiveProjectGuid())
        Assert.Empty(_manager.GetAllTasks())
    End Sub

    <Fact>
    Public Sub GetAllTasksListsTheWorkTasksByGuid()
        _manager.OpenProject(SamplePlan)

        Dim tasks = _manager.GetAllTasks()

        ' Summary row 1 and the blank row 5 are left out, so only rows 2, 3 and 4 are listed, in
        ' row order.
        Assert.Equal({"Write specification", "Review specification", "Build prototype"}, tasks.Select(Function(t) t.taskName))
        Assert.Equal({2, 3, 4}, tasks.Select(Function(t) t.taskPosition))
        Assert.Equal(SpecificationGuid, tasks(0).taskGuid)
    End Sub

    <Fact>
    Public Sub GetTaskByGuidFindsTheTaskOrGivesAnEmptyItem()
        _manager.OpenProject(SamplePlan)

        Dim found = _manager.GetTaskByGuid(SpecificationGuid)
        Assert.Equal("Write specification", found.taskName)
        Assert.Equal(2, found.taskPosition)

        ' A fresh random GUID matches no task; the result is an empty item (Nothing name, position
        ' 0), not Nothing or an exception.
        Dim unknown = _manager.GetTaskByGuid(Guid.NewGuid().ToString())
        Assert.Null(unknown.taskName)
        Assert.Equal(0, unknown.taskPosition)
    End Sub

    <Fact>
    Public Sub ResourcesAreTheWorkResourcesAndAddResourceAddsOne()
        _manager.OpenProject(SamplePlan)
        Assert.Equal({"pm@projectgoo.test", "tm@projectgoo.test"}, _manager.GetProjectResources().Select(Function(r) r.ResourceEmail))

        ' The new resource is appended after the plan's existing ones, as Last() reads back.
        _manager.AddResource(New ResourceItem With {.ResourceName = "New Member", .ResourceEmail = "nm@projectgoo.test", .ResourceType = "Work",
                                                   .ResourceInitials = "NM", .ResourceGroup = "Team Member", .BaseCalendar = "Standard"})

        Dim added = _manager.GetProjectResources().Last()
        Assert.Equal("New Member", added.ResourceName)
        Assert.Equal("nm@projectgoo.test", added.ResourceEmail)
    End Sub

    <Fact>
    Public Sub HighlightTasksColoursTheRowsAndColorAutomaticClearsThem()
        _manager.OpenProject(SamplePlan)
        Dim tasks = _manager.GetAllTasks()
        ' ActiveProject.Tasks is indexed by row, so rows(2) to rows(4) are the three work tasks.
        Dim rows = _manager.ActiveProject.Tasks

        ' Colours rows 2 and 4; row 3 keeps the automatic colour, showing that only the listed
        ' tasks change.
        _manager.HighlightTasks({tasks(0), tasks(2)}.ToList(), "Red")
        Assert.Equal({MSProject.PjColor.pjRed, MSProject.PjColor.pjColorAutomatic, MSProject.PjColor.pjRed}, {rows(2).CellColor, rows(3).CellColor, rows(4).CellColor})

        ' Colour names match PjColor members without the pj prefix: "Red" gives pjRed and
        ' "ColorAutomatic" clears the row back to pjColorAutomatic.
        _manager.HighlightTasks({tasks(0)}.ToList(), "ColorAutomatic")
        Assert.Equal(MSProject.PjColor.pjColorAutomatic, rows(2).CellColor)
    End Sub

    <Fact>
    Public Sub ClosingThePlanRaisesProjectPlanClosed()
        Dim closed = 0
        AddHandler _manager.ProjectPlanClosed, Sub() closed += 1
        _manager.OpenProject(SamplePlan)

        ' The plan is closed through the application rather than through ProjectManager, yet
        ' ProjectPlanClosed must still fire and the active name become empty.
        _manager.ActiveApplication.FileClose()

        Assert.Equal(1, closed)
        Assert.Equal("", _manager.GetActiveProject())
    End Sub

    <Fact>
    Public Sub P11KeysTasksByUniqueIdAndProjectName()
        ' The P11 setting takes effect in a separate AppDomain, so the shared _manager here is
        ' untouched; the callback reads the plan path from data0 and reports through key and
        ' found.
        Dim domain = OtherSettings.RunWith("MSProjectVersion", "P11", AddressOf FindFirstTaskByItsKey, SamplePlan)
        Try
            ' Under P11 a task key is the UniqueID, an underscore and the project name: task 2 of
            ' SamplePlan.xml gives 2_SamplePlan.xml instead of a GUID.
            Assert.Equal("2_SamplePlan.xml", domain.GetData("key"))
            Assert.Equal("Write specification", domain.GetData("found"))
        Finally
            ' Unloaded in Finally so a failed assert does not leave the domain loaded.
            AppDomain.Unload(domain)
        End Try
    End Sub

    ''' <summary>
    ''' Runs inside the other domain, so it builds its own ProjectManager and passes only strings
    ''' back as domain data.
    ''' </summary>
    Private Shared Sub FindFirstTaskByItsKey()
        Dim manager As New ProjectManager
        manager.OpenProject(CStr(AppDomain.CurrentDomain.GetData("data0")))
        Dim key = manager.GetAllTasks()(0).taskGuid
        AppDomain.CurrentDomain.SetData("key", key)
        ' The key from GetAllTasks must find the same task again through GetTaskByGuid.
        AppDomain.CurrentDomain.SetData("found", manager.GetTaskByGuid(key).taskName)
    End Sub

End Class
