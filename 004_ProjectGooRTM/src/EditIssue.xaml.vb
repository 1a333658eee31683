Option Strict On
Option Explicit On

Imports ProjectGooManager

''' <summary>
''' Interaction logic for EditIssue.xaml
''' </summary>
Partial Public Class EditIssue

    ''' <summary>
    ''' Holds the caller's issue item, which the save updates in place rather than copying.
    ''' </summary>
    Dim _editIssueItem As IssueItem

    Public Sub New(ByVal editIssue As IssueItem)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        'Retain launched edit issue item for later save
        _editIssueItem = editIssue

        'Standard list sources first with Constants since editing not available for these
        editissueStatusComboBox.ItemsSource = My.Settings.issueStatuses

        editissueCategoryComboBox.ItemsSource = My.Settings.issueCategory

        editissuePriorityComboBox.ItemsSource = My.Settings.issuePriority

        'Dynamic Project Names from Portfolio
        Dim myPortfolioManager As New PortfolioManager
        Dim availablePortfolioItems As List(Of PortfolioItem) = myPortfolioManager.GetItems("", True)

        editissueProjectNameComboBox.ItemsSource = availablePortfolioItems

        'Dynamic Names for Reporter and Owner from Resosurces
        Dim myResourceManager As New ResourceManager
        Dim availableResources As List(Of ResourceItem) = myResourceManager.GetItems(True)

        editissueReporterNameComboBox.ItemsSource = availableResources
        ' Reporter and owner share one list, so both choose from the same resources.
        editissueOwnerComboBox.ItemsSource = availableResources

        'Dynamic Task links to active project tasks only
        Dim myProjectManager As New ProjectManager

        ' Tasks load only when there is an active project; otherwise the picker is disabled and
        ' the link can't be changed here.
        If Not String.IsNullOrEmpty(myProjectManager.GetActiveProject) Then
            Dim availableTasks As List(Of TaskItem) = myProjectManager.GetAllTasks

            editissueTaskLinkComboBox.ItemsSource = availableTasks
        Else
            editissueTaskLinkComboBox.IsEnabled = False
        End If


        'Make sure list data is available prior to using this to preset values in-form since bindings cannot be created
        editissueProjectNameComboBox.SelectedItem = ListSorter.findPortfolioItem(editIssue.projName, availablePortfolioItems)

        ' The selection must be an item from availableResources itself, because SelectedItem is
        ' matched against the ItemsSource.
        editissueReporterNameComboBox.SelectedItem = ListSorter.findResourceItem(editIssue.issueReporter, availableResources)

        editissueOwnerComboBox.SelectedItem = ListSorter.findResourceItem(editIssue.issueOwner, availableResources)

        editissueStatusComboBox.Text = editIssue.issueStatus

        editissueCategoryComboBox.Text = editIssue.issueCategory

        editissuePriorityComboBox.Text = editIssue.issuePriority

        editissueDueDatePicker.SelectedDate = editIssue.issueDueDate

        editissueDiscussionTextBox.Text = editIssue.issueDiscussion

        editissueResolutionTextBox.Text = editIssue.issueResolution

        ' The stored link is shown directly, so saving without picking a task keeps the existing
        ' link.
        editissueLinkTextBox.Text = editIssue.issueTaskID
    End Sub

    Private Sub saveEditissueButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles saveEditissueButton.Click
        'Check for required fields (anything that won't generate a default or have bindings on default empty string in the Constructor) and halt if missing
        If Not String.IsNullOrEmpty(editissueProjectNameComboBox.Text) _
            And Not String.IsNullOrEmpty(editissueCategoryComboBox.Text) _
            And Not String.IsNullOrEmpty(editissueOwnerComboBox.Text) _
            And Not String.IsNullOrEmpty(editissueReporterNameComboBox.Text) _
            And Not String.IsNullOrEmpty(editissueDiscussionTextBox.Text) _
            Then

            ' The casts assume each required combo box has a selection, since only their Text was
            ' checked above.
            _editIssueItem.projName = CType(editissueProjectNameComboBox.SelectedItem, PortfolioItem).ProjName
            _editIssueItem.issueOwner = CType(editissueOwnerComboBox.SelectedItem, ResourceItem).ResourceName
            _editIssueItem.issueReporter = CType(editissueReporterNameComboBox.SelectedItem, ResourceItem).ResourceName
            _editIssueItem.issueStatus = editissueStatusComboBox.Text
            _editIssueItem.issueCategory = editissueCategoryComboBox.Text
            _editIssueItem.issuePriority = editissuePriorityComboBox.Text
            _editIssueItem.issueDueDate = editissueDueDatePicker.SelectedDate.GetValueOrDefault()
            _editIssueItem.issueDiscussion = editissueDiscussionTextBox.Text
            _editIssueItem.issueResolution = editissueResolutionTextBox.Text
            _editIssueItem.issueTaskID = editissueLinkTextBox.Text

            ' The item's fields are already overwritten at this point, so a failed save still
            ' leaves the new values on the caller's item.
            Try
                'call issue manager to add issue item
                Dim issueManager As New IssueManager
                ' The window closes only after the save returns; on an exception it stays open
                ' with the entered data so the user can retry.
                issueManager.SaveItem(_editIssueItem)
                'close out form after successful save
                Me.Close()
            Catch ex As Exception
                MessageBox.Show("Updating This Issue Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Updating Issue Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            End Try
        Else
            MessageBox.Show("Project Name, Issue Reporter, Issue Owner, Issue Category and Issue Discussion Are Required Fields. Please Enter In Required Data and Retry 'Save'.", "Missing Required Fields", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub

    Private Sub editissueTaskLinkComboBox_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles editissueTaskLinkComboBox.SelectionChanged
        ' Stores the link as "guid | name", for example a task named Design with guid abc gives
        ' "abc | Design", and this text is saved as issueTaskID.
        editissueLinkTextBox.Text = CType(editissueTaskLinkComboBox.SelectedItem, TaskItem).taskGuid & " | " & CType(editissueTaskLinkComboBox.SelectedItem, TaskItem).taskName
    End Sub
End Class
