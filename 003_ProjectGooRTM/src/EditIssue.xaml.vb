' Shows an existing issue in a form, lets the user edit it, and on Save writes the form values
' back into that same IssueItem before handing it to IssueManager.SaveItem. The constructor sets
' each combo box's item list before choosing its current value, so that a matching item can be
' found. The window closes only when the save succeeds.
Imports System.Windows
Imports System.Windows.Input
Imports ProjectGooManager


''' <summary>
''' Interaction logic for EditIssue.xaml
''' </summary>
Public Class EditIssue
    ''' <summary>
    ''' This is the caller's object, changed in place, so the caller sees the edits even when
    ''' SaveItem then throws.
    ''' </summary>
    Dim _editIssueItem As IssueItem
    Dim _projects As List(Of String)

    Sub New(editIssue As IssueItem, projects As List(Of String))

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _projects = projects

        ' Initialize datasources
        Me._editIssueItem = editIssue
        editissueStatusComboBox.ItemsSource = My.Settings.issueStatuses
        editissueCategoryComboBox.ItemsSource = My.Settings.issueCategory
        editissuePriorityComboBox.ItemsSource = My.Settings.issuePriority
        editissueProjectNameComboBox.ItemsSource = _projects

        Dim resources As New ResourceManager
        Dim resourceItems = resources.GetItems(True)

        editissueReporterNameComboBox.ItemsSource = resourceItems
        editissueOwnerComboBox.ItemsSource = resourceItems


        editissueTaskLinkComboBox.IsEnabled = False
        '----List project name as read only as this column cannot be updated
        editissueProjectNameComboBox.IsEnabled = False


        editissueProjectNameComboBox.SelectedItem = editIssue.projName
        ' SelectedItem only matches an object that is in ItemsSource, so the stored name is mapped
        ' back to its ResourceItem in the same list that both people combo boxes share.
        editissueReporterNameComboBox.SelectedItem = ListSorter.findResourceItem(editIssue.issueReporter, resourceItems)
        editissueOwnerComboBox.SelectedItem = ListSorter.findResourceItem(editIssue.issueOwner, resourceItems)
        ' These three combo boxes are set by Text rather than by SelectedItem.
        editissueStatusComboBox.Text = editIssue.issueStatus
        editissueCategoryComboBox.Text = editIssue.issueCategory
        editissuePriorityComboBox.Text = editIssue.issuePriority
        editissueDueDatePicker.SelectedDate = editIssue.issueDueDate
        editissueDiscussionTextBox.Text = editIssue.issueDiscussion
        editissueResolutionTextBox.Text = editIssue.issueResolution
        editissueLinkTextBox.Text = editIssue.issueTaskID

    End Sub

    Private Sub saveEditissueButton_Click(sender As Object, e As RoutedEventArgs) Handles saveEditissueButton.Click
        ' The disabled project box still passes this check because the constructor filled it from
        ' the issue. Status, priority and due date are not required.
        Dim requiredFieldsCompleted As Boolean = Not String.IsNullOrEmpty(editissueProjectNameComboBox.Text) _
            And Not String.IsNullOrEmpty(editissueCategoryComboBox.Text) _
            And Not String.IsNullOrEmpty(editissueOwnerComboBox.Text) _
            And Not String.IsNullOrEmpty(editissueReporterNameComboBox.Text) _
            And Not String.IsNullOrEmpty(editissueDiscussionTextBox.Text)

        If requiredFieldsCompleted Then
            _editIssueItem.projName = CStr(editissueProjectNameComboBox.SelectedItem)
            ' Only the ResourceName is stored, which reverses the lookup done in the constructor.
            _editIssueItem.issueOwner = DirectCast(editissueOwnerComboBox.SelectedItem, ResourceItem).ResourceName
            _editIssueItem.issueReporter = DirectCast(editissueReporterNameComboBox.SelectedItem, ResourceItem).ResourceName
            _editIssueItem.issueStatus = editissueStatusComboBox.Text
            _editIssueItem.issueCategory = editissueCategoryComboBox.Text
            _editIssueItem.issuePriority = editissuePriorityComboBox.Text
            ' If no date is picked, this stores DateTime.MinValue.
            _editIssueItem.issueDueDate = editissueDueDatePicker.SelectedDate.GetValueOrDefault()
            _editIssueItem.issueDiscussion = editissueDiscussionTextBox.Text
            _editIssueItem.issueResolution = editissueResolutionTextBox.Text
            _editIssueItem.issueTaskID = editissueLinkTextBox.Text

            Try
                Me.Cursor = Cursors.Wait
                Dim manager As New IssueManager
                manager.SaveItem(_editIssueItem)
                ' The window closes only after a successful save, so a failure leaves the edits on
                ' screen for another try.
                Me.Close()

            Catch ex As Exception
                MessageBox.Show("Updating This Issue Has Failed. Please Review The Message Below And Try Again." _
                                & Environment.NewLine & Environment.NewLine _
                                & ex.Message, "Updating Issue Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Finally
                ' This runs whether or not the save failed, and setting the cursor to Nothing
                ' returns the window to its default cursor.
                Me.Cursor = Nothing
            End Try

        Else
            MessageBox.Show("Project Name, Issue Reporter, Issue Owner, Issue Category and Issue Discussion Are Required Fields. Please Enter In Required Data and Retry 'Save'.", "Missing Required Fields", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub

End Class
