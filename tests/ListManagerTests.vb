''' <summary>
''' Each list manager against the stand-in server, through the sheets the Config upload made.
''' </summary>
Public Class ListManagerTests
    Implements IClassFixture(Of SeededServerFixture)

    ''' <summary>
    ''' A new instance is built per test, so every test starts signed in as the project manager.
    ''' </summary>
    Public Sub New()
        GoogleServerFixture.SignIn(GoogleServerFixture.ManagerEmail, GoogleServerFixture.ManagerPassword)
    End Sub

    ''' <summary>
    ''' Fills every column. Only the project and summary vary, so rows can be told apart by project.
    ''' </summary>
    Private Shared Function NewDefect(ByVal project As String, ByVal summary As String) As DefectItem
        Return New DefectItem With {.projName = project, .defectReporter = "Pat", .reproducibility = "Always", .severity = "Major",
            .defectType = "Bug", .defectOS = "Windows", .projBuild = "1.0", .defectAssignedTo = "Tom", .defectSummary = summary,
            .defectDesc = "desc", .defectReproduceSteps = "steps", .defectAdditionalInfo = "none", .defectReportDate = #3/4/2026#,
            .defectStatus = "Open", .defectTaskID = "guid | task"}
    End Function

    <Fact>
    Public Sub DefectsAreListedByProjectAddedChangedAndDeleted()
        Dim manager As New DefectManager
        Dim apollo = NewDefect("Apollo", "Crash on save")
        ' Saving the same item again, as an edit window does, changes its row.
        manager.SaveItem(apollo)
        manager.SaveItem(apollo)
        manager.SaveItem(NewDefect("Gemini", "Wrong total"))

        Dim saved = Assert.Single(manager.GetItems("Apollo"))
        Assert.Equal("Crash on save", saved.defectSummary)
        ' The date survives the round trip through the sheet unchanged.
        Assert.Equal(#3/4/2026#, saved.defectReportDate)
        ' An empty project lists every project's rows. At least the Apollo and Gemini rows saved
        ' above must be there, while other tests may add more.
        Assert.True(manager.GetItems("").Count >= 2)

        saved.defectStatus = "Resolved"
        manager.SaveItem(saved)
        Dim changed = Assert.Single(manager.GetItems("Apollo"))
        Assert.Equal("Resolved", changed.defectStatus)
        ' The ID is kept, so the change updated the existing row in place.
        Assert.Equal(saved.ID, changed.ID)

        manager.DeleteItem(changed)
        Assert.Empty(manager.GetItems("Apollo"))
        ' Deleting removes only the matching row; the other project's row stays.
        Assert.Single(manager.GetItems("Gemini"))
    End Sub

    ''' <summary>
    ''' The other domain reads CloudType as Local. There GetItems must return nothing, and the
    ''' Mercury save must never reach the server this domain still reads.
    ''' </summary>
    <Fact>
    Public Sub DefectsAreNeitherReadNorWrittenOutsideGoogle()
        Dim domain = OtherSettings.RunWith("CloudType", "Local", AddressOf SaveAndReadDefect)
        Try
            Assert.Equal(0, domain.GetData("read"))
        Finally
            ' Unloading in Finally removes the extra domain even when the assertion fails.
            AppDomain.Unload(domain)
        End Try
        Assert.Empty(New DefectManager().GetItems("Mercury"))
    End Sub

    ''' <summary>
    ''' Runs inside the other domain. Shared, so the delegate carries no test instance across. The
    ''' count comes back through the domain's data slot, since static state is not shared between
    ''' domains.
    ''' </summary>
    Private Shared Sub SaveAndReadDefect()
        Dim manager As New DefectManager
        manager.SaveItem(NewDefect("Mercury", "Not stored"))
        manager.DeleteItem(NewDefect("Mercury", "Not stored"))
        AppDomain.CurrentDomain.SetData("read", manager.GetItems("").Count)
    End Sub

    <Fact>
    Public Sub IssuesAreListedAddedChangedAndDeleted()
        Dim manager As New IssueManager
        Dim skylab = New IssueItem With {.projName = "Skylab", .issueReporter = "Pat", .issueOwner = "Tom", .issueStatus = "Open",
            .issueCategory = "Scope", .issuePriority = "High", .issueDueDate = #5/6/2026#, .issueDiscussion = "talk",
            .issueResolution = "", .issueTaskID = ""}
        manager.SaveItem(skylab)
        ' The second save of the same object must leave a single row.
        manager.SaveItem(skylab)

        Dim saved = Assert.Single(manager.GetItems("Skylab"))
        Assert.Equal(#5/6/2026#, saved.issueDueDate)
        saved.issueStatus = "Closed"
        manager.SaveItem(saved)
        Assert.Equal("Closed", Assert.Single(manager.GetItems("Skylab")).issueStatus)

        manager.DeleteItem(saved)
        Assert.Empty(manager.GetItems("Skylab"))
    End Sub

    <Fact>
    Public Sub RisksAreListedAddedChangedAndDeleted()
        Dim manager As New RiskManager
        Dim voyager = New RiskItem With {.projName = "Voyager", .riskReporter = "Pat", .riskOwner = "Tom", .riskStatus = "Open",
            .riskCategory = "Cost", .riskDueDate = #7/8/2026#, .riskProbability = 40, .riskImpact = "High", .riskCost = 1250.5,
            .riskDesc = "desc", .riskMitigationPlan = "m", .riskContingencyPlan = "c", .riskTriggerDesc = "t", .riskTrigger = "x",
            .riskTaskID = ""}
        manager.SaveItem(voyager)
        manager.SaveItem(voyager)

        Dim saved = Assert.Single(manager.GetItems("Voyager"))
        ' Both a whole-number probability and a fractional cost read back unchanged.
        Assert.Equal(40, saved.riskProbability)
        Assert.Equal(1250.5, saved.riskCost)
        saved.riskProbability = 80
        manager.SaveItem(saved)
        Assert.Equal(80, Assert.Single(manager.GetItems("Voyager")).riskProbability)

        manager.DeleteItem(saved)
        Assert.Empty(manager.GetItems("Voyager"))
    End Sub

    <Fact>
    Public Sub ScheduleChangesAreListedAddedChangedAndDeleted()
        Dim manager As New ScheduleChangeManager
        Dim pioneer = New ScheduleChangeItem With {.projName = "Pioneer", .Owner = "Tom", .TaskID = "t-1", .EnteredDate = #1/2/2026#,
            .NewStartDate = #2/2/2026#, .NewEndDate = #2/9/2026#, .Reason = "late parts", .Status = "1 - Pending"}
        manager.SaveItem(pioneer)
        manager.SaveItem(pioneer)

        Dim saved = Assert.Single(manager.GetItems("Pioneer"))
        Assert.Equal(#2/9/2026#, saved.NewEndDate)
        saved.Status = "Approved"
        manager.SaveItem(saved)
        Assert.Equal("Approved", Assert.Single(manager.GetItems("Pioneer")).Status)

        manager.DeleteItem(saved)
        Assert.Empty(manager.GetItems("Pioneer"))
    End Sub

    <Fact>
    Public Sub PortfolioRowsAreListedAddedChangedAndDeleted()
        Dim manager As New PortfolioManager
        manager.SaveItem(New PortfolioItem With {.Timestamp = "1/1/2026", .ProjectID = "pid-viking", .ProjName = "Viking",
            .ProjectStartDate = "1/1/2026", .ProjectFinishDate = "2/1/2026", .ActualProjectStartDate = "", .ActualProjectFinishDate = "",
            .Cost = "1000", .ActualCost = "0", .ProjectPercentComplete = "0", .ProjectManager = GoogleServerFixture.ManagerEmail})

        ' Every portfolio field is a string, so the round trip is compared as text.
        Dim saved = Assert.Single(manager.GetItems("Viking", False))
        saved.ActualCost = "250"
        manager.SaveItem(saved)
        Assert.Equal("250", Assert.Single(manager.GetItems("Viking", False)).ActualCost)

        manager.DeleteItem(saved)
        Assert.Empty(manager.GetItems("Viking", False))
    End Sub

    <Fact>
    Public Sub ResourcesAreListedWithAndWithoutCacheAddedChangedAndDeleted()
        Dim manager As New ResourceManager
        ' Counted without the cache so later counts can be compared against it.
        Dim before = manager.GetItems(False).Count
        Dim ann = New ResourceItem With {.ResourceName = "Ann Lee", .ResourceEmail = "ann@projectgoo.test", .ResourcePhone = "1",
            .ResourceIM = "ann", .ResourceType = "Work", .ResourceInitials = "AL", .ResourceGroup = "Portfolio Administrator",
            .ResourceStdRate = 50.5, .ResourceOvtRate = 75, .CostUse = 0, .BaseCalendar = "Standard", .ResourceStatus = "Active"}
        manager.SaveItem(ann, "")
        ' An empty previous e-mail adds the resource. Passing its own address edits that row, so
        ' only one row is added.
        manager.SaveItem(ann, ann.ResourceEmail)

        ' The cached read still reports the count from before the save, so it serves earlier rows
        ' rather than reading the sheet again.
        Assert.Equal(before, manager.GetItems(True).Count)
        Dim saved = manager.GetItems(False).Single(Function(r) r.ResourceEmail = "ann@projectgoo.test")
        Assert.Equal(50.5, saved.ResourceStdRate)
        ' After the uncached read above, the parameterless call reports the added row.
        Assert.Equal(before + 1, manager.GetItems().Count)

        saved.ResourcePhone = "2"
        manager.SaveItem(saved, saved.ResourceEmail)
        Assert.Equal("2", manager.GetItems(False).Single(Function(r) r.ResourceEmail = "ann@projectgoo.test").ResourcePhone)

        manager.DeleteItem(saved)
        Assert.Equal(before, manager.GetItems(False).Count)
    End Sub

    <Fact>
    Public Sub SignedInUsersResourceGivesGroupAndName()
        Dim manager As New ResourceManager
        manager.SaveItem(New ResourceItem With {.ResourceName = "Paula Manager", .ResourceEmail = GoogleServerFixture.ManagerEmail,
            .ResourcePhone = "", .ResourceIM = "", .ResourceType = "Work", .ResourceInitials = "PM", .ResourceGroup = "Project Manager",
            .ResourceStdRate = 0, .ResourceOvtRate = 0, .CostUse = 0, .BaseCalendar = "Standard", .ResourceStatus = "Active"}, "")

        ' Picks the signed-in manager's row from the list. A fresh AuthManager then reports its
        ' group and name, so the values outlive the Helpers instance.
        Call New Helpers().SetAuthenticatedUserResourceGroup(manager.GetItems(False))

        Dim auth As New AuthManager
        Assert.Equal("Project Manager", auth.ResourceGroup)
        Assert.Equal("Paula Manager", auth.ResourceName)
    End Sub

    <Fact>
    Public Sub DiscussionsAreKeptByEntityAddedChangedAndDeleted()
        Dim manager As New DiscussionManager
        Dim first = New DiscussionItem With {.EntityID = "ab-12", .EntityType = "Defect", .Author = "Pat", .Comment = "first"}
        manager.SaveItem(first)
        manager.SaveItem(first)
        manager.SaveItem(New DiscussionItem With {.EntityID = "cd-34", .EntityType = "Issue", .Author = "Tom", .Comment = "other"})

        Dim saved = Assert.Single(manager.GetItems("ab-12"))
        Assert.Equal("first", saved.Comment)
        ' The entity ID is stored with a prefix and without the dash: "ab-12" reads back as
        ' "eidab12". Lookups still take the original "ab-12".
        Assert.Equal("eidab12", saved.EntityID)
        ' The save stamps the entry date itself, so it must fall within the last minute.
        Assert.InRange(saved.EnteredDate, Date.Now.AddMinutes(-1), Date.Now)

        saved.Comment = "edited"
        manager.SaveItem(saved)
        Assert.Equal("edited", Assert.Single(manager.GetItems("ab-12")).Comment)

        manager.DeleteItem(saved)
        Assert.Empty(manager.GetItems("ab-12"))
        ' Deleting one entity's discussion leaves the other entity's entry in place.
        Assert.Single(manager.GetItems("cd-34"))
    End Sub

End Class
