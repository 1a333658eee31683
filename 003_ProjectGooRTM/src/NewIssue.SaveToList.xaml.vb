' Collects a new issue's details in a WPF window, saves the issue and adds it to a list supplied
' by the caller. The constructor fills the combo boxes from app settings, the project names and
' the resource list, and preselects the reporter. The save handler checks the required fields and
' copies every control value onto the issue item. It then persists the item, appends it to the
' shared list and closes the window.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input

Partial Public Class NewIssue

    ''' <summary>
    ''' Holds the caller's list object, so an issue added here is visible to the caller once the
    ''' window closes.
    ''' </summary>
    Dim _issues As List(Of ProjectGooManager.IssueItem)

    Public Sub New(ByRef issues As List(Of ProjectGooManager.IssueItem), _
                   ByVal _resourceItems As List(Of ProjectGooManager.ResourceItem), _
                   ByVal newIssueItem As ProjectGooManager.IssueItem, _
                   ByVal projects As List(Of String))

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _issues = issues
        _newIssueItem = newIssueItem

        newissueStatusComboBox.ItemsSource = My.Settings.issueStatuses
        newissueCategoryComboBox.ItemsSource = My.Settings.issueCategory
        newissuePriorityComboBox.ItemsSource = My.Settings.issuePriority
        newissueProjectNameComboBox.ItemsSource = projects
        newissueReporterNameComboBox.ItemsSource = _resourceItems
        newissueOwnerComboBox.ItemsSource = _resourceItems
        newissueTaskLinkComboBox.IsEnabled = False

        newissueStatusComboBox.Text = "Active"

        ' Preselects the reporter by looking up the incoming item's reporter name among the
        ' resources, so the user usually does not have to pick it.
        newissueReporterNameComboBox.SelectedItem = ListSorter.findResourceItem(newIssueItem.issueReporter, _resourceItems)

    End Sub

    Private Sub saveNewissueButton_Click(sender As Object, e As RoutedEventArgs) Handles saveNewissueButton.Click

        ' Uses And rather than AndAlso, so all five checks are evaluated. Status, priority,
        ' resolution, task link and due date are not required.
        If Not String.IsNullOrEmpty(newissueProjectNameComboBox.Text) And _
           Not String.IsNullOrEmpty(newissueCategoryComboBox.Text) And _
           Not String.IsNullOrEmpty(newissueOwnerComboBox.Text) And _
           Not String.IsNullOrEmpty(newissueReporterNameComboBox.Text) And _
           Not String.IsNullOrEmpty(newissueDiscussionTextBox.Text) Then

            _newIssueItem.projName = newissueProjectNameComboBox.SelectedItem
            _newIssueItem.issueOwner = CType(newissueOwnerComboBox.SelectedItem, ProjectGooManager.ResourceItem).ResourceName
            _newIssueItem.issueReporter = CType(newissueReporterNameComboBox.SelectedItem, ProjectGooManager.ResourceItem).ResourceName
            _newIssueItem.issueStatus = newissueStatusComboBox.Text
            _newIssueItem.issueCategory = newissueCategoryComboBox.Text
            _newIssueItem.issuePriority = newissuePriorityComboBox.Text
            ' With no date picked, the due date falls back to the default DateTime value.
            _newIssueItem.issueDueDate = newissueDueDatePicker.SelectedDate.GetValueOrDefault()
            _newIssueItem.issueDiscussion = newissueDiscussionTextBox.Text
            _newIssueItem.issueResolution = newissueResolutionTextBox.Text
            _newIssueItem.issueTaskID = newissueLinkTextBox.Text

            Try
                Me.Cursor = Cursors.Wait
                Dim _issueManager As New ProjectGooManager.IssueManager
                _issueManager.SaveItem(_newIssueItem)
                ' The item is added to the list and the window closed only after SaveItem returns
                ' without throwing. On failure the window stays open so the user can retry.
                _issues.Add(_newIssueItem)
                Me.Close()
            Catch ex As Exception
                MessageBox.Show("Saving This New Issue Has Failed. Please Review The Message Below And Try Again." + _
                                Environment.NewLine + Environment.NewLine + _
                                ex.Message, "Saving Issue Failed", MessageBoxButton.OK, MessageBoxImage.Error, _
                                MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Finally
                ' Runs on both success and failure, so the wait cursor never stays on.
                Me.Cursor = Nothing
            End Try

        Else
            MessageBox.Show("Project Name, Issue Reporter, Issue Owner, Issue Category and Issue Discussion Are Required Fields. Please Enter In Required Data and Retry 'Save'.", _
                            "Missing Required Fields", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)

        End If

    End Sub

End Class
