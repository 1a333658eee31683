Imports System.Configuration
Imports System.Net
Imports System.Xml.Linq

''' <summary>
''' The Config upload on a server where it has not run yet.
''' </summary>
Public Class DocumentSetupTests
    Implements IClassFixture(Of GoogleServerFixture)

    ''' <summary>
    ''' xUnit creates a new instance of the class for each test, so this sign-in as the project
    ''' manager runs before every test. SignIn asserts that authentication succeeds, so a refused
    ''' sign-in fails the test at once.
    ''' </summary>
    Public Sub New()
        GoogleServerFixture.SignIn(GoogleServerFixture.ManagerEmail, GoogleServerFixture.ManagerPassword)
    End Sub

    ''' <summary>
    ''' This class takes the plain server fixture, so the first upload here runs against an empty
    ''' account and must report True. The second upload must report False and add no documents, so a
    ''' repeated run creates no duplicates.
    ''' </summary>
    <Fact>
    Public Sub ConfigFilesAreUploadedIntoANewSystemFolderOnlyOnce()
        Dim manager As New GoogleConfigurationManager
        Dim protocol As New GoogleProtocolManager
        Assert.True(manager.UploadConfigFiles())

        ' The folder name comes from the ProjectGooName setting, the same lookup ConfigDocuments
        ' makes.
        Dim folder = protocol.GetFolderIdViaFolderName(ConfigurationManager.AppSettings("ProjectGooName"))
        ' Both sides are sorted ordinally, so the comparison does not depend on the order in which
        ' the server returns documents.
        Assert.Equal(DocumentTests.ConfigTitles, protocol.GetDocumentsInFolderId(folder).Select(Function(d) d.Name).OrderBy(Function(n) n, StringComparer.Ordinal))

        Assert.False(manager.UploadConfigFiles())
        Assert.Equal(DocumentTests.ConfigTitles.Count, protocol.GetDocumentsInFolderId(folder).Count)
    End Sub

End Class

''' <summary>
''' Documents, folders and sharing against the stand-in server, after the Config upload.
''' </summary>
Public Class DocumentTests
    Implements IClassFixture(Of SeededServerFixture)

    ''' <summary>
    ''' Expected output of Grants, already in ordinal order so Assert.Equal can compare it directly.
    ''' The manager writes Portfolio and WorkSpaces; the member has no Portfolio grant and only
    ''' reads WorkSpaces; both only read Resources.
    ''' </summary>
    Private Shared ReadOnly ManagerGrants() As String = {"Defects=writer", "Discussions=writer", "Issues=writer", "Portfolio=writer",
        "Resources=reader", "Risks=writer", "ScheduleChanges=writer", "WorkSpaces=writer"}
    Private Shared ReadOnly MemberGrants() As String = {"Defects=writer", "Discussions=writer", "Issues=writer",
        "Resources=reader", "Risks=writer", "ScheduleChanges=writer", "WorkSpaces=reader"}

    Public Sub New()
        GoogleServerFixture.SignIn(GoogleServerFixture.ManagerEmail, GoogleServerFixture.ManagerPassword)
    End Sub

    ''' <summary>
    ''' Config file names without their extension are the document names the upload is expected to
    ''' create. Portfolio is later found under "ProjectGoo Portfolio", so the file names carry that
    ''' prefix.
    ''' </summary>
    Public Shared Function ConfigTitles() As List(Of String)
        Return Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Config")).Select(Function(f) Path.GetFileNameWithoutExtension(f)).OrderBy(Function(n) n, StringComparer.Ordinal).ToList
    End Function

    ''' <summary>
    ''' Fetched anew on each call, so it reflects the server's current sharing rather than an
    ''' earlier snapshot.
    ''' </summary>
    Private Shared Function ConfigDocuments() As List(Of gDocument)
        Dim protocol As New GoogleProtocolManager
        Return protocol.GetDocumentsInFolderId(protocol.GetFolderIdViaFolderName(ConfigurationManager.AppSettings("ProjectGooName")))
    End Function

    ''' <summary>"Sheet=role" for every Config document shared with the e-mail, sorted.</summary>
    Private Shared Function Grants(ByVal email As String) As List(Of String)
        ' GetUsersForDocACL gives only addresses, so for each document shared with the e-mail the
        ' raw ACL feed is downloaded to read the role. The "ProjectGoo " prefix is then stripped:
        ' a writer grant on "ProjectGoo Issues" becomes "Issues=writer".
        Dim found As New List(Of String)
        For Each doc In ConfigDocuments()
            If New GoogleProtocolManager().GetUsersForDocACL(doc.Acl).Contains(email) Then
                Dim client As New WebClient
                ' The feed is read with the token AuthManager holds for the signed-in account, in
                ' the GoogleLogin header form.
                client.Headers.Add("Authorization", "GoogleLogin auth=" & New AuthManager().DocAuthToken)
                Dim gAcl As XNamespace = "http://schemas.google.com/acl/2007"
                ' Scope and role sit in the gAcl namespace. The parent of the matching scope is
                ' that user's ACL entry. First has a match because the Contains check above
                ' already found the address.
                Dim rule = XElement.Parse(client.DownloadString(doc.Acl)).Descendants(gAcl + "scope").First(Function(s) s.Attribute("value").Value = email).Parent
                found.Add(doc.Name.Replace("ProjectGoo ", "") & "=" & rule.Element(gAcl + "role").Attribute("value").Value)
            End If
        Next
        ' Ordinal sort so the list lines up with ManagerGrants and MemberGrants.
        Return found.OrderBy(Function(g) g, StringComparer.Ordinal).ToList
    End Function

    ''' <summary>Sharing runs on a thread of its own (which waits 15 s between its passes), so results are polled.</summary>
    Private Shared Sub WaitUntil(ByVal done As Func(Of Boolean))
        ' Forty seconds spans two full 15-second sharing passes (30 s) with margin. On timeout the
        ' loop simply returns, and the caller's assertion reports the failure.
        Dim deadline = Date.Now.AddSeconds(40)
        While Not done() AndAlso Date.Now < deadline
            Threading.Thread.Sleep(1000)
        End While
    End Sub

    Private Shared Sub WaitForGrants(ByVal email As String, ByVal expected() As String)
        WaitUntil(Function() Grants(email).SequenceEqual(expected))
        ' Asserting after the wait makes a timeout show the expected and actual grant lists rather
        ' than just a timeout.
        Assert.Equal(expected, Grants(email))
    End Sub

    ''' <summary>
    ''' Every column is filled so SaveItem gets a complete row. Only the name, e-mail and group
    ''' vary, and the group decides which grants follow.
    ''' </summary>
    Private Shared Function NewResource(ByVal name As String, ByVal email As String, ByVal group As String) As ResourceItem
        Return New ResourceItem With {.ResourceName = name, .ResourceEmail = email, .ResourcePhone = "", .ResourceIM = "",
            .ResourceType = "Work", .ResourceInitials = "X", .ResourceGroup = group, .ResourceStdRate = 0, .ResourceOvtRate = 0,
            .CostUse = 0, .BaseCalendar = "Standard", .ResourceStatus = "Active"}
    End Function

    ''' <summary>
    ''' An empty previous e-mail saves a new resource. Passing the old address moves the grants to
    ''' the new one. Deletion is checked without waiting, so its revocation must finish inside
    ''' DeleteItem itself.
    ''' </summary>
    <Fact>
    Public Sub ProjectManagerIsGrantedFollowedToANewEmailAndRevokedWhenDeleted()
        Dim manager As New ResourceManager
        manager.SaveItem(NewResource("Pat", "pat@projectgoo.test", "Project Manager"), "")
        WaitForGrants("pat@projectgoo.test", ManagerGrants)

        Dim saved = manager.GetItems(False).Single(Function(r) r.ResourceEmail = "pat@projectgoo.test")
        saved.ResourceEmail = "pat.new@projectgoo.test"
        manager.SaveItem(saved, "pat@projectgoo.test")
        WaitForGrants("pat.new@projectgoo.test", ManagerGrants)
        ' Checked right after the new address's grants arrive, by which point the old address must
        ' have none.
        Assert.Empty(Grants("pat@projectgoo.test"))

        manager.DeleteItem(saved)
        Assert.Empty(Grants("pat.new@projectgoo.test"))
    End Sub

    ''' <summary>
    ''' Ada is shared Portfolio as reader beforehand and saved as a Portfolio Administrator with her
    ''' own address as the previous one. Her grants must stay exactly that one reader grant. They
    ''' are checked only after the member's grants arrive, so sharing for the same saves has had
    ''' time to run.
    ''' </summary>
    <Fact>
    Public Sub TeamMemberIsGrantedAndAdministratorIsLeftAsItWas()
        Dim portfolio = ConfigDocuments().Single(Function(d) d.Name = "ProjectGoo Portfolio")
        Call New GoogleProtocolManager().SetDocumentPermissions(portfolio.Acl, "ada@projectgoo.test", "reader")

        Dim manager As New ResourceManager
        manager.SaveItem(NewResource("Ada", "ada@projectgoo.test", "Portfolio Administrator"), "ada@projectgoo.test")
        manager.SaveItem(NewResource("Tom", GoogleServerFixture.MemberEmail, "Team Member"), "")
        WaitForGrants(GoogleServerFixture.MemberEmail, MemberGrants)
        Assert.Equal({"Portfolio=reader"}, Grants("ada@projectgoo.test"))
    End Sub

    <Fact>
    Public Sub FoldersAreFoundByNameCreatedAndFilled()
        Dim protocol As New GoogleProtocolManager
        ' An empty string is how a missing folder is reported.
        Assert.Equal("", protocol.GetFolderIdViaFolderName("Archive"))
        Dim folder = protocol.CreateFolder("Archive")
        Assert.NotEqual("", folder)
        Assert.Equal(folder, protocol.GetFolderIdViaFolderName("Archive"))
        Assert.Empty(protocol.GetDocumentsInFolderId(folder))

        Dim risks = New GoogleFeedManager().GetDocumentFeed().Entries.Single(Function(e) e.Title.Text = "ProjectGoo Risks")
        protocol.MoveDocumentToFolder(risks.Id.AbsoluteUri, folder)
        Dim moved = Assert.Single(protocol.GetDocumentsInFolderId(folder))
        Assert.Equal("ProjectGoo Risks", moved.Name)
        ' A document's ACL link is expected to be its feed Id with "/documents/" replaced by
        ' "/acl/".
        Assert.Equal(risks.Id.AbsoluteUri.Replace("/documents/", "/acl/"), moved.Acl)
    End Sub

    ''' <summary>
    ''' The signed-in manager is never listed among the ACL users. The overload without an e-mail
    ''' removes every grant.
    ''' </summary>
    <Fact>
    Public Sub DocumentPermissionsAreSetListedAndDeleted()
        Dim protocol As New GoogleProtocolManager
        Dim acl = ConfigDocuments().Single(Function(d) d.Name = "ProjectGoo Issues").Acl
        protocol.SetDocumentPermissions(acl, "ria@projectgoo.test", "reader")
        protocol.SetDocumentPermissions(acl, "wes@projectgoo.test", "writer")
        Assert.Equal({"Issues=reader"}, Grants("ria@projectgoo.test"))
        Assert.Equal({"Issues=writer"}, Grants("wes@projectgoo.test"))

        protocol.DeleteDocumentPermissions(acl, "ria@projectgoo.test")
        Dim users = protocol.GetUsersForDocACL(acl)
        Assert.DoesNotContain("ria@projectgoo.test", users)
        Assert.Contains("wes@projectgoo.test", users)
        Assert.DoesNotContain(GoogleServerFixture.ManagerEmail, users)

        protocol.DeleteDocumentPermissions(acl)
        Assert.Empty(protocol.GetUsersForDocACL(acl))
    End Sub

    <Fact>
    Public Sub WorkSpaceDocumentsAreUploadedSharedListedChangedAndDeleted()
        Dim file = Path.Combine(Path.GetTempPath(), "projectgoo-plan.txt")
        IO.File.WriteAllText(file, "the plan")
        Dim manager As New WorkSpaceManager
        Dim sharedWith = {GoogleServerFixture.MemberEmail, "ann@projectgoo.test"}
        ' Each address is wrapped as a resource whose name is the address itself. SaveItem shares
        ' the uploaded document with those resources.
        manager.SaveItem(New WorkSpaceItem With {.projName = "Apollo", .DocumentName = "Plan", .Description = "first", .LocalPath = file},
            sharedWith.Select(Function(e) NewResource(e, e, "Team Member")).ToList)
        Dim notes = New WorkSpaceItem With {.projName = "Gemini", .DocumentName = "Notes", .Description = "", .LocalPath = file}
        manager.SaveItem(notes, New List(Of ResourceItem))
        ' Saving the same object a second time must update rather than add, as the total of two
        ' items below confirms.
        manager.SaveItem(notes, New List(Of ResourceItem))

        Dim saved = Assert.Single(manager.GetItems("Apollo"))
        Assert.Equal("Plan", saved.DocumentName)
        Assert.Equal("first", saved.Description)
        ' The uploaded document is titled "DocumentName | projName".
        Dim document = New GoogleFeedManager().GetDocumentFeed().Entries.Single(Function(e) e.Title.Text = "Plan | Apollo")
        Assert.Equal(document.AlternateUri.ToString, saved.DocumentLink)
        ' The link serves the uploaded file's contents.
        Assert.Equal("the plan", New WebClient().DownloadString(saved.DocumentLink))
        Assert.Equal(2, manager.GetItems(Nothing).Count)
        ' Sharing runs asynchronously, so the two grants are polled before the list is compared.
        WaitUntil(Function() manager.GetSharedWith(saved).Count = 2)
        Assert.Equal(sharedWith.OrderBy(Function(e) e), manager.GetSharedWith(saved).OrderBy(Function(e) e))

        ' Reusing the saved ID updates that row and renames the same document: its feed Id stays
        ' the same under the new title.
        manager.SaveItem(New WorkSpaceItem With {.ID = saved.ID, .projName = "Apollo", .DocumentName = "Plan v2", .Description = "second", .LocalPath = file},
            New List(Of ResourceItem))
        Dim changed = Assert.Single(manager.GetItems("Apollo"))
        Assert.Equal("second", changed.Description)
        Assert.Equal(saved.ID, changed.ID)
        Assert.Equal(document.Id.AbsoluteUri, New GoogleFeedManager().GetDocumentFeed().Entries.Single(Function(e) e.Title.Text = "Plan v2 | Apollo").Id.AbsoluteUri)

        ' Deleting removes the row, the sharing and the document itself.
        manager.DeleteItem(changed)
        Assert.Empty(manager.GetItems("Apollo"))
        Assert.Empty(manager.GetSharedWith(changed))
        Assert.DoesNotContain("Plan v2 | Apollo", New GoogleFeedManager().GetDocumentFeed().Entries.Select(Function(e) e.Title.Text))
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub DocumentFeedListsTheAccountsDocuments()
        Dim titles = New GoogleFeedManager().GetDocumentFeed().Entries.Select(Function(e) e.Title.Text)
        Assert.Superset(New HashSet(Of String)(ConfigTitles()), New HashSet(Of String)(titles))
    End Sub

End Class
