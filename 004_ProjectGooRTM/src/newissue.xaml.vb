' A window that fills in the IssueItem handed to its constructor and saves it as a new issue. The
' constructor fills the pick lists from settings and from the portfolio, resource and project
' managers, then preselects the project and reporter found on the passed item. Choosing a task
' writes "guid | name" into the link text box. The save button checks the required fields, copies
' the control values onto the item, saves it through IssueManager and closes the window. If saving
' fails, an error message is shown and the window stays open.
Imports ProjectGooManager

Public Class NewIssue
    ''' <summary>
    ''' The caller's item; save writes every edited field onto it just before handing it to
    ''' SaveItem.
    ''' </summary>
    Private _newIssueItem As IssueItem
    Public Sub New(ByVal newIssueItem As IssueItem)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _newIssueItem = newIssueItem

        'now populate comboboxes
        newissueStatusComboBox.ItemsSource = My.Settings.issueStatuses
        newissueCategoryComboBox.ItemsSource = My.Settings.issueCategory
        newissuePriorityComboBox.ItemsSource = My.Settings.issuePriority

        'populate relations fields
        Dim portfolioManager As New PortfolioManager
        Dim projects As List(Of PortfolioItem) = portfolioManager.GetItems("", True)
        newissueProjectNameComboBox.ItemsSource = projects

        Dim resourceManager As New ResourceManager
        Dim resources As List(Of ResourceItem) = resourceManager.GetItems(True)
        newissueReporterNameComboBox.ItemsSource = resources
        ' Reporter and owner share one list, and the reporter preselection below searches that
        ' same list.
        newissueOwnerComboBox.ItemsSource = resources

        'Populate task linking field
        Dim projectManager = New ProjectManager
        ' Tasks can only be linked when there is an active project; otherwise the task combo box
        ' is disabled and the link field is never filled from it.
        If String.IsNullOrEmpty(projectManager.GetActiveProject) = False Then
            'project is set, populate task list
            Dim tasks As List(Of TaskItem) = projectManager.GetAllTasks
            newissueTaskLinkComboBox.ItemsSource = tasks
        Else
            newissueTaskLinkComboBox.IsEnabled = False
        End If

        'set defaults
        newissueStatusComboBox.Text = "Active"

        'finally, come bind default values

        newissueProjectNameComboBox.SelectedItem = ListSorter.findPortfolioItem(newIssueItem.projName, projects)
        ' Only the project and reporter are preselected from the incoming item; the owner is left
        ' empty.
        newissueReporterNameComboBox.SelectedItem = ListSorter.findResourceItem(newIssueItem.issueReporter, resources)

    End Sub

    Private Sub saveNewissueButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles saveNewissueButton.Click
        'set current editing object to item

        'check for required fields
        Dim fieldCheck As Boolean = Not String.IsNullOrEmpty(newissueProjectNameComboBox.Text) And _
            Not String.IsNullOrEmpty(newissueCategoryComboBox.Text) And _
            Not String.IsNullOrEmpty(newissueOwnerComboBox.Text) And Not String.IsNullOrEmpty(newissueReporterNameComboBox.Text) And _
            Not String.IsNullOrEmpty(newissueDiscussionTextBox.Text)

        ' The check uses each control's displayed text; status, priority, due date, resolution and
        ' task link are not required.
        If fieldCheck = True Then
            ' Names are read from the selected list objects rather than from the combo box text.
            _newIssueItem.projName = CType(newissueProjectNameComboBox.SelectedItem, PortfolioItem).ProjName
            _newIssueItem.issueOwner = CType(newissueOwnerComboBox.SelectedItem, ResourceItem).ResourceName
            _newIssueItem.issueReporter = CType(newissueReporterNameComboBox.SelectedItem, ResourceItem).ResourceName


            _newIssueItem.issueStatus = newissueStatusComboBox.Text
            _newIssueItem.issueCategory = newissueCategoryComboBox.Text
            _newIssueItem.issuePriority = newissuePriorityComboBox.Text
            ' With no date picked, GetValueOrDefault gives the default Date value instead of
            ' throwing.
            _newIssueItem.issueDueDate = newissueDueDatePicker.SelectedDate.GetValueOrDefault()

            _newIssueItem.issueDiscussion = newissueDiscussionTextBox.Text
            _newIssueItem.issueResolution = newissueResolutionTextBox.Text

            ' The stored task ID is the whole link text, for example "abc | Design", not just the
            ' task guid.
            _newIssueItem.issueTaskID = newissueLinkTextBox.Text

            'save
            Try
                Dim issueManager As New IssueManager
                issueManager.SaveItem(_newIssueItem)

                'Close new report once complete
                Me.Close()

            Catch ex As Exception
                MessageBox.Show("Saving This New Issue Has Failed. Please Review The Message Below And Try Again." _
                & Environment.NewLine & Environment.NewLine & ex.Message, _
                "Saving Issue Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
                ' Leaving here skips Close, so the window stays open and the user can retry.
                Exit Sub
            End Try
        Else
            MessageBox.Show("Project Name, Issue Reporter, Issue Owner, Issue Category and Issue Discussion Are Required Fields. Please Enter In Required Data and Retry 'Save'.", _
                            "Missing Required Fields", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
        
    End Sub

    ''' <summary>
    ''' Each new task selection overwrites the link text with that task's guid and name, joined by "
    ''' | ".
    ''' </summary>
    Private Sub newissueTaskLinkComboBox_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles newissueTaskLinkComboBox.SelectionChanged
        'populate the tasklink field with the combobox's selected task
        newissueLinkTextBox.Text = CType(newissueTaskLinkComboBox.SelectedItem, TaskItem).taskGuid & " | " & CType(newissueTaskLinkComboBox.SelectedItem, TaskItem).taskName

    End Sub
End Class
