Imports System.Windows
Imports System.Windows.Input
Imports ProjectGooManager


''' <summary>
''' Interaction logic for NewIssue.xaml
''' </summary>
Public Class NewIssue
    ''' <summary>
    ''' A fresh item per window; a retried save after a failure reuses this same instance.
    ''' </summary>
    Dim _newIssueItem As IssueItem
    Dim _projects As List(Of String)


    Sub New(projects As List(Of String))

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _projects = projects
        '------  Setup Local Member Variables
        _newIssueItem = New IssueItem

        '----Default selected issue status to NEW
        newissueStatusComboBox.ItemsSource = My.Settings.issueStatuses
        ' Set after ItemsSource so "NEW" can match an entry of the status list.
        newissueStatusComboBox.Text = "NEW"

        newissueCategoryComboBox.ItemsSource = My.Settings.issueCategory
        newissuePriorityComboBox.ItemsSource = My.Settings.issuePriority
        newissueProjectNameComboBox.ItemsSource = _projects

        Dim resources As New ResourceManager
        Dim resourcesProvided = resources.GetItems

        newissueReporterNameComboBox.ItemsSource = resourcesProvided
        newissueOwnerComboBox.ItemsSource = resourcesProvided

        newissueTaskLinkComboBox.IsEnabled = False

    End Sub

    Private Sub saveNewIssueButton_Click(sender As Object, e As RoutedEventArgs) Handles saveNewIssueButton.Click

        ' All combos here are not editable, so non-empty Text means an item is selected, which the
        ' casts below rely on. Priority, resolution and link stay optional.
        Dim requiredFieldsCompleted = Not String.IsNullOrEmpty(newissueProjectNameComboBox.Text) _
            And Not String.IsNullOrEmpty(newissueStatusComboBox.Text) _
            And Not String.IsNullOrEmpty(newissueCategoryComboBox.Text) _
            And Not String.IsNullOrEmpty(newissueOwnerComboBox.Text) _
            And Not String.IsNullOrEmpty(newissueReporterNameComboBox.Text) _
            And Not String.IsNullOrEmpty(newissueDiscussionTextBox.Text) _
            And newissueDueDatePicker.SelectedDate IsNot Nothing

        If requiredFieldsCompleted Then
            _newIssueItem.projName = newissueProjectNameComboBox.SelectedItem
            _newIssueItem.issueOwner = DirectCast(newissueOwnerComboBox.SelectedItem, ResourceItem).ResourceName
            _newIssueItem.issueReporter = DirectCast(newissueReporterNameComboBox.SelectedItem, ResourceItem).ResourceName
            _newIssueItem.issueStatus = newissueStatusComboBox.Text
            _newIssueItem.issueCategory = newissueCategoryComboBox.Text
            _newIssueItem.issuePriority = newissuePriorityComboBox.Text
            _newIssueItem.issueDueDate = newissueDueDatePicker.SelectedDate
            _newIssueItem.issueDiscussion = newissueDiscussionTextBox.Text
            _newIssueItem.issueResolution = newissueResolutionTextBox.Text
            ' The link box is disabled and never changed here, so this stores the text it was
            ' given in the XAML.
            _newIssueItem.issueTaskID = newissueLinkTextBox.Text

            Try
                Me.Cursor = Cursors.Wait
                Dim manager As New IssueManager
                manager.SaveItem(_newIssueItem)
                ' Closes only after SaveItem returns; on failure the window stays open with the
                ' entered values.
                Me.Close()

            Catch ex As Exception
                MessageBox.Show("Saving This Issue Has Failed. Please Review The Message Below And Try Again." _
                                & Environment.NewLine & Environment.NewLine _
                                & ex.Message, "Saving Issue Failed", MessageBoxButton.OK, MessageBoxImage.Error)
            Finally
                ' Resets the cursor whether or not the save succeeded.
                Me.Cursor = Nothing
            End Try

        Else
            MessageBox.Show("All Fields Decorated with an * (required field) Must Be Completed And Further Editing Away From These Controls To Update Values. Please Enter In Required Data And Re-Click 'Save.'", "Missing Required Fields")
        End If

    End Sub

End Class
