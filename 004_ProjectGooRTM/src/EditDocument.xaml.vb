' A WPF window for editing an existing workspace document's name, link, description, local path
' and the people it is shared with. The constructor loads the resource pool, remembers the
' portfolio administrator, joins the pool with the project's resources to fill the shared-with
' list box, and then preselects the entries the document is already shared with. The save handler
' builds a new WorkSpaceItem that keeps the original ID, adds the administrator to the selected
' resources and passes both to WorkSpaceManager.SaveItem. A load failure shows a message and
' queues the window's closing.
Imports ProjectGooManager
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Public Class EditDocument

    ''' <summary>
    ''' Set while loading to the resource in the "Portfolio Administrator" group, and left Nothing
    ''' when the pool has none; the save handler adds it to the sharing list.
    ''' </summary>
    Dim _portfolioAdministrator As ResourceItem
    ''' <summary>
    ''' The item being edited; only its ID carries over into the saved item, because every other
    ''' field is read back from the text boxes.
    ''' </summary>
    Dim _editDocument As WorkSpaceItem
    Public Sub New(ByVal editDocument As WorkSpaceItem)


        InitializeComponent()


        Try
            '********************************************************************
            'capture items params
            '********************************************************************
            _editDocument = editDocument

            ' Its Username is compared with resource emails so that the current user is left out
            ' of the shared-with list.
            Dim am As New AuthManager
            '********************************************************************
            'Display the Project Name
            '********************************************************************
            editDocumentProjectNameTextBox.Text = editDocument.projName

            '********************************************************************
            'get the project resources
            '********************************************************************
            Dim resources As List(Of ResourceItem) = Nothing
            Dim rm As New ResourceManager
            Try
                resources = rm.GetItems(True)
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("Retrieving The Necessary Data To Create This New Document Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Retrieving Data To Create Document Failed", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand, System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxOptions.DefaultDesktopOnly)
                ' The close is queued on the dispatcher so that it runs after the constructor
                ' returns rather than during construction; Exit Sub skips the rest of the setup.
                Dispatcher.BeginInvoke(New Action(AddressOf Me.Close))
                Exit Sub
            End Try
            '********************************************************************
            'capture Porforlio Administrator from the list of resources
            '********************************************************************
            For Each resource As ResourceItem In resources
                ' Each match overwrites the field, so if several resources are in the
                ' administrator group, the last one in the list is kept.
                If resource.ResourceGroup = "Portfolio Administrator" Then _portfolioAdministrator = resource
            Next

            '********************************************************************
            'do a manual join of the previous resultset and the resource manager result set
            '********************************************************************
            Dim projectResources As List(Of ResourceItem) = (New ProjectManager).GetProjectResources()
            ' A pool resource is kept when its name and email both match a project resource and it
            ' is not the administrator, not "Inactive" and not the current user; with three
            ' project resources of which two match and one of those is inactive, one entry
            ' results.
            Dim combinedResourceList As List(Of ResourceItem) = New List(Of ResourceItem)
            For Each projectResource In projectResources
                For Each resource In resources
                    ' Every project resource is checked against the whole pool, so a resource
                    ' listed twice among the project resources is added twice to the list box.
                    If projectResource.ResourceName = resource.ResourceName And projectResource.ResourceEmail = resource.ResourceEmail And Not resource.ResourceGroup = "Portfolio Administrator" And Not resource.ResourceStatus = "Inactive" And Not resource.ResourceEmail = am.Username Then
                        combinedResourceList.Add(resource)
                    End If
                Next
            Next

            '********************************************* 
            'set the data source and create the view
            '********************************************* 
            editDocumentSharedWithListBox.ItemsSource = combinedResourceList

            '********************************************************************
            'get resources tied to this document
            '********************************************************************
            Dim workSpaceManager As New WorkSpaceManager
            Dim sharedWith As List(Of String) = Nothing
            Try
                ' The result is a list of email addresses, which are matched against the list box
                ' entries below.
                sharedWith = workSpaceManager.GetSharedWith(editDocument)
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("Retrieving The Necessary Data To Create This New Document Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Retrieving Data To Create Document Failed", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand, System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxOptions.DefaultDesktopOnly)
                Dispatcher.BeginInvoke(New Action(AddressOf Me.Close))
                Exit Sub
            End Try
            '********************************************************************
            'select the resources this document is shared with
            '********************************************************************

            For Each sharedEmail As String In sharedWith
                ' Lookup uses only the filtered list, so sharers who were left out (inactive,
                ' administrator, current user) stay unselected and are not among the resources
                ' passed to SaveItem.
                Dim sharedResource As ResourceItem = ListSorter.findResourceItemByEmail(sharedEmail, combinedResourceList)
                ' Adding to SelectedItems works because the objects come from the same list that
                ' is bound as ItemsSource.
                If Not sharedResource Is Nothing Then editDocumentSharedWithListBox.SelectedItems.Add(sharedResource)
            Next

            '********************************************************************
            'fill the text boxes
            '********************************************************************
            editDocumentNameTextBox.Text = editDocument.DocumentName
            editDocumentURLTextBox.Text = editDocument.DocumentLink
            editDocumentDescriptionTextBox.Text = editDocument.Description
            editDocumentLocalPathTextBox.Text = editDocument.LocalPath

        Catch ex As Exception
            ' Any other setup failure shows the message and stack trace but leaves the window
            ' open, possibly with fields unfilled.
            System.Windows.Forms.MessageBox.Show(ex.Message & " " & ex.StackTrace)
        End Try


    End Sub

    ''' <summary>
    ''' Saving needs only a non-empty name; a name made of spaces passes the check.
    ''' </summary>
    Private Sub saveeditDocumentButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles saveeditDocumentButton.Click
        '******************************************************
        'validate
        '******************************************************
        If Not String.IsNullOrEmpty(editDocumentNameTextBox.Text) Then
            '******************************************************
            'create the new document
            '******************************************************
            Dim newSharedWith As List(Of ResourceItem) = New List(Of ResourceItem)
            For Each item In editDocumentSharedWithListBox.SelectedItems
                ' The cast holds because the list box is bound to a List(Of ResourceItem).
                newSharedWith.Add(CType(item, ResourceItem))
            Next
            '****************************************
            'add in the portfolio administraitor to 
            'to the list if u r not him
            '****************************************
            Dim am As New AuthManager
            ' The administrator is never in the list box, so adding them here cannot create a
            ' duplicate. They are skipped when they are the current user or the pool has none.
            If _portfolioAdministrator IsNot Nothing AndAlso Not _portfolioAdministrator.ResourceEmail = am.Username Then newSharedWith.Add(_portfolioAdministrator)

            ' A fresh item is built instead of changing _editDocument; the copied ID is what ties
            ' it to the stored document, and projName comes back from the read-only display text
            ' box.
            Dim editedDocument As New WorkSpaceItem
            editedDocument.ID = _editDocument.ID
            editedDocument.projName = editDocumentProjectNameTextBox.Text
            editedDocument.DocumentName = editDocumentNameTextBox.Text
            editedDocument.DocumentLink = editDocumentURLTextBox.Text
            editedDocument.Description = editDocumentDescriptionTextBox.Text
            editedDocument.LocalPath = editDocumentLocalPathTextBox.Text
            Dim workSpaceManager As New WorkSpaceManager
            Try

                workSpaceManager.SaveItem(editedDocument, newSharedWith)
                ' The window closes only after SaveItem returns without error; on failure it stays
                ' open so the user's edits are kept.
                Close()
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("Saving Changes To This Document Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Saving Document Failed", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand, System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxOptions.DefaultDesktopOnly)

            End Try
        Else
            '******************************************************
            'validation failed
            '******************************************************
            System.Windows.Forms.MessageBox.Show("Document Name Is A Required Field For All Documents.", "Required Field Is Missing", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand, System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxOptions.DefaultDesktopOnly)

        End If
    End Sub

    Private Sub editDocumentLocalPathButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles editDocumentLocalPathButton.Click
        Dim fileDialog As System.Windows.Forms.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        ' The dialog opens in the user's Documents folder.
        fileDialog.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        fileDialog.AutoUpgradeEnabled = True
        fileDialog.ShowDialog()
        ' FileName stays empty when the dialog is cancelled, so cancelling keeps the current path.
        If Not String.IsNullOrEmpty(fileDialog.FileName) Then editDocumentLocalPathTextBox.Text = fileDialog.FileName
    End Sub
End Class
