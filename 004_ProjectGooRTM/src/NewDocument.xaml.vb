' A window for creating a document record tied to the active project and choosing which project
' resources it is shared with. The constructor loads the full resource pool, remembers the one in
' the "Portfolio Administrator" group, and fills the list box with project resources that match a
' pool entry. The save handler requires a name and a local path, gathers the selected resources,
' adds the administrator, and passes a WorkSpaceItem to WorkSpaceManager.SaveItem. The browse
' button fills the local path from a file dialog.
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports ProjectGooManager


Public Class NewDocument
    ''' <summary>
    ''' Set in the constructor from the full pool and read by the save handler; it stays Nothing
    ''' when no resource is in that group.
    ''' </summary>
    Private _portfolioAdministrator As ResourceItem

    Public Sub New()
        Call InitializeComponent()

        Dim ProjectManager As New ProjectManager()
        Dim AuthManager As New AuthManager()

        'Load The Active Project Name
        newDocumentProjectNameTextBox.Text = ProjectManager.GetActiveProject()

        'Get A List Of All The Resources
        Dim AllResources As List(Of ResourceItem) = Nothing
        Dim ResourceManager As New ResourceManager()

        Try
            AllResources = ResourceManager.GetItems(True)
        Catch ex As Exception
            Forms.MessageBox.Show("Retrieving The Necessary Data To Create This New Document Has Failed. Please Review The Message Below And Try Again." & _
                Environment.NewLine & Environment.NewLine & ex.Message, "Retrieving Data To Create Document Failed", Forms.MessageBoxButtons.OK, Forms.MessageBoxIcon.Error, Forms.MessageBoxDefaultButton.Button1, _
                Forms.MessageBoxOptions.DefaultDesktopOnly)

            ' Close is queued on the dispatcher rather than called directly, because the window is
            ' still being constructed. Exit Sub stops the loops below from running over a list
            ' that was never filled.
            Dispatcher.BeginInvoke(New Action(AddressOf Me.Close))
            Exit Sub
        End Try

        'Set The Portfolio Administrator
        For Each Resource As ResourceItem In AllResources
            ' The loop never breaks, so if several resources are in that group, the last one wins.
            If Resource.ResourceGroup = "Portfolio Administrator" Then _portfolioAdministrator = Resource
        Next

        'Set The Project-Specific Resources To The ListBox
        Dim ProjectResources As List(Of ResourceItem) = ProjectManager.GetProjectResources()
        Dim SharedWith As New List(Of ResourceItem)

        ' A project resource is offered only when a pool entry matches both its name and its email
        ' and is not an administrator, inactive, or the signed-in user. If two pool entries match
        ' one project resource, it is listed twice.
        For Each ProjectResource As ResourceItem In ProjectResources
            For Each Resource As ResourceItem In AllResources
                If ProjectResource.ResourceName = Resource.ResourceName And ProjectResource.ResourceEmail = Resource.ResourceEmail And _
                    Resource.ResourceGroup <> "Portfolio Administrator" And Resource.ResourceStatus <> "Inactive" And _
                    Resource.ResourceEmail <> AuthManager.Username Then SharedWith.Add(Resource)
            Next
        Next

        ' The list box holds the pool's ResourceItem objects, which is why the save handler can
        ' cast the selected items straight back.
        newDocumentSharedWithListBox.ItemsSource = SharedWith
    End Sub

    Private Sub saveNewDocumentButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles saveNewDocumentButton.Click
        'Make Sure All Required Fields Are Supplied
        If String.IsNullOrEmpty(newDocumentNameTextBox.Text) = False And String.IsNullOrEmpty(newDocumentLocalPathTextBox.Text) = False Then
            'Set The Resources
            Dim SharedWith As New List(Of ResourceItem)

            ' Only the highlighted rows are shared. With none selected, the list is empty or holds
            ' just the administrator.
            For Each Item As Object In newDocumentSharedWithListBox.SelectedItems
                SharedWith.Add(CType(Item, ResourceItem))
            Next

            'Here We Are Adding The Portfolio Administrator Because We Want Them To Be Able To See Everything When Creating Reports, Etc...
            Dim AuthManager As New AuthManager()

            ' The administrator, when the pool has one, is always shared with, unless the current
            ' user is the administrator, so the creator is not added to the list.
            If _portfolioAdministrator IsNot Nothing AndAlso _portfolioAdministrator.ResourceEmail <> AuthManager.Username Then SharedWith.Add(_portfolioAdministrator)

            'Set The New Document
            Dim NewDocument As New WorkSpaceItem
            NewDocument.projName = newDocumentProjectNameTextBox.Text
            NewDocument.DocumentName = newDocumentNameTextBox.Text
            ' The URL and description are optional and may be saved empty.
            NewDocument.DocumentLink = newDocumentURLTextBox.Text
            NewDocument.Description = newDocumentDescriptionTextBox.Text
            NewDocument.LocalPath = newDocumentLocalPathTextBox.Text

            'Call The Save Method
            Dim WorkSpaceManager As New WorkSpaceManager()

            Try
                WorkSpaceManager.SaveItem(NewDocument, SharedWith)

                ' The window closes only when SaveItem returns without throwing. On failure it
                ' stays open with the inputs kept, so the user can try again.
                Close()
            Catch ex As Exception
                Forms.MessageBox.Show("Saving This New Document Has Failed. Please Review The Message Below And Try Again." & _
                    Environment.NewLine & Environment.NewLine & ex.Message, "Saving Document Failed", Forms.MessageBoxButtons.OK, Forms.MessageBoxIcon.Error, Forms.MessageBoxDefaultButton.Button1, _
                    Forms.MessageBoxOptions.DefaultDesktopOnly)
            End Try
        Else
            ' Only null or empty text is rejected here, so a name of just spaces passes the check.
            Forms.MessageBox.Show("Document Name And Local Path Are Required Fields For All Documents.", "Required Field(s) Are Missing", Forms.MessageBoxButtons.OK, Forms.MessageBoxIcon.Error, Forms.MessageBoxDefaultButton.Button1, _
                Forms.MessageBoxOptions.DefaultDesktopOnly)
        End If

    End Sub

    Private Sub newDocumentLocalPathButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles newDocumentLocalPathButton.Click
        'Open Up A FileDialog Box
        Dim OpenFileDialog As New Forms.OpenFileDialog()

        OpenFileDialog.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        OpenFileDialog.AutoUpgradeEnabled = True
        ' The dialog's result is not read. Cancelling leaves FileName empty, so the check below
        ' keeps any earlier path.
        OpenFileDialog.ShowDialog()

        'Set The Local Path
        If String.IsNullOrEmpty(OpenFileDialog.FileName) = False Then newDocumentLocalPathTextBox.Text = OpenFileDialog.FileName
    End Sub
End Class
