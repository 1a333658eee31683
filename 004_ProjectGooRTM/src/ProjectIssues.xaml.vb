' A WPF window that lists the active project's issues in an Xceed data grid, grouped by status and
' sorted by priority, and lets the user add, edit, delete and discuss them. The issue list lives
' in _projectIssues. It is loaded in the constructor and reloaded after a delete or when an add or
' edit dialog unloads, and each reload is rebound to the grid. The show and hide buttons and the
' closing handler read each issue's task reference and colour the matching project tasks: yellow
' to show them, and "ColorAutomatic" to hide them or reset them on close.
Imports ProjectGooManager
Imports System.ComponentModel
Imports System.Windows
Imports Xceed.Wpf.DataGrid

''' <summary>
''' Interaction logic for ProjectIssues.xaml
''' </summary>
Public Class ProjectIssues

    ''' <summary>
    ''' The issue list bound to the grid and read by the highlight handlers; it stays Nothing when
    ''' the constructor's load throws, which the closing handler checks.
    ''' </summary>
    Dim _projectIssues As List(Of IssueItem)

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Dim projManager As New ProjectManager
        Dim issuesManager As New IssueManager

        Try

            ' Loads the issues of whichever project GetActiveProject reports at construction time.
            _projectIssues = issuesManager.GetItems(projManager.GetActiveProject)

        Catch ex As Exception

            MessageBox.Show("Retrieving Project Issues Has Failed. Please Review" & _
                            " The Message Below And Try Again." & System.Environment.NewLine & _
                            System.Environment.NewLine & ex.Message, _
                            "Retrieving Issues Failed", _
                            MessageBoxButton.OK, MessageBoxImage.Error, _
                            MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)

            ' Close is queued on the dispatcher, so it runs only after the constructor returns;
            ' Exit Sub then skips all grid setup.
            Dispatcher.BeginInvoke(New Action(AddressOf Me.Close))

            Exit Sub

        End Try

        ' Grouping and sorting name IssueItem members by string, so renaming issueStatus or
        ' issuePriority would no longer match at runtime and grouping or sorting would stop.
        Dim groupDescription As New DataGridGroupDescription()

        groupDescription.PropertyName = "issueStatus"
        Dim configuration As New GroupConfiguration
        configuration.InitiallyExpanded = True
        groupDescription.GroupConfiguration = configuration

        projectIssuesDataGrid.Items.GroupDescriptions.Add(groupDescription)

        Dim sortDescription As New SortDescription

        ' Within each status group, issues are ordered by ascending issuePriority.
        sortDescription.PropertyName = "issuePriority"
        sortDescription.Direction = ListSortDirection.Ascending

        projectIssuesDataGrid.Items.SortDescriptions.Add(sortDescription)

        ' The source is bound only after the group and sort descriptions are in place, so the
        ' first display is already grouped and sorted.
        projectIssuesDataGrid.ItemsSource = _projectIssues

    End Sub

    Private Sub newProjectIssueButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles newProjectIssueButton.Click

        Dim newIssueItem As New IssueItem
        Dim authenticationManager As New AuthManager
        Dim resourcesManager As New ResourceManager
        Dim reporterResource As ResourceItem

        Dim resources As List(Of ResourceItem) = resourcesManager.GetItems(True)
        ' The reporter is the resource whose email matches the signed-in username, looked up in
        ' the list just fetched.
        reporterResource = ListSorter.findResourceItemByEmail(authenticationManager.Username, resources)

        newIssueItem.issueReporter = reporterResource.ResourceName

        ' Get active project.
        Dim projManager As New ProjectManager
        newIssueItem.projName = projManager.GetActiveProject

        Dim newProjectIssueWindow As New NewIssue(newIssueItem)

        ' The Unloaded handler reloads the issue list once the dialog is gone, so a newly saved
        ' issue appears in the grid.
        AddHandler newProjectIssueWindow.Unloaded, AddressOf newIssueClosing

        newProjectIssueWindow.ShowDialog()

    End Sub

    Private Sub editProjectIssueButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles editProjectIssueButton.Click

        Dim selectedIssue As IssueItem

        ' SelectedItem is converted to IssueItem and is Nothing when no row is selected, which the
        ' check below relies on.
        selectedIssue = projectIssuesDataGrid.SelectedItem

        If Not selectedIssue Is Nothing Then

            Dim editIssueWindow As New EditIssue(selectedIssue)
            ' Edits reuse the same refresh handler as new issues.
            AddHandler editIssueWindow.Unloaded, AddressOf newIssueClosing

            editIssueWindow.ShowDialog()


        Else

            MessageBox.Show("Please Select An Issue To Edit Before Selecting 'Edit'.", _
                            "No Issue Selected", MessageBoxButton.OK, _
                            MessageBoxImage.Error)

        End If

    End Sub

    Private Sub deleteProjectIssuesButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles deleteProjectIssuesButton.Click

        Dim selectedIssue As IssueItem
        selectedIssue = projectIssuesDataGrid.SelectedItem()

        If Not selectedIssue Is Nothing Then

            Dim issuesManager As New IssueManager

            Try
                ' After deletion, the list is reloaded from the manager rather than trimmed
                ' locally; if either call throws, the grid keeps its previous list.
                issuesManager.DeleteItem(selectedIssue)

                Dim projManager As New ProjectManager
                _projectIssues = issuesManager.GetItems(projManager.GetActiveProject)

                projectIssuesDataGrid.ItemsSource = _projectIssues
            Catch ex As Exception
                MessageBox.Show("Deleting This Issue Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Deleting Issue Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            End Try

        Else

            MessageBox.Show("Please Select An Issue To Delete Before Selecting 'Delete'.", _
                            "No Issue Selected", MessageBoxButton.OK, MessageBoxImage.Error)

        End If

    End Sub

    Private Sub newIssueClosing(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        ' Clearing the source first makes the rebind below a fresh binding. If the reload fails,
        ' the old list is rebound unchanged.
        projectIssuesDataGrid.ItemsSource = Nothing

        ' Refresh issues.
        Dim issuesManager As New IssueManager
        Dim projManager As New ProjectManager

        Try
            _projectIssues = issuesManager.GetItems(projManager.GetActiveProject)
        Catch ex As Exception
            MessageBox.Show("Retrieving Project Issues Has Failed. Please Review" & _
                " The Message Below And Try Again." & System.Environment.NewLine & _
                System.Environment.NewLine & ex.Message, _
                "Retrieving Issues Failed", _
                MessageBoxButton.OK, MessageBoxImage.Error, _
                MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
        End Try

        projectIssuesDataGrid.ItemsSource = _projectIssues

    End Sub

    Private Sub hideImpactedTaskIssueButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hideImpactedTaskIssueButton.Click

        Dim projManager As New ProjectManager
        Dim taskItems As New List(Of TaskItem)

        For Each projectIssue In _projectIssues

            If Not String.IsNullOrEmpty(projectIssue.issueTaskID) Then

                Dim impactedTask As New TaskItem

                ' issueTaskID is read as "guid | name", for example "a1 | Design" gives guid "a1"
                ' and name "Design". Reading index 1 needs at least one pipe in the value.
                impactedTask.taskGuid = Split(projectIssue.issueTaskID, "|")(0).Trim
                impactedTask.taskName = Split(projectIssue.issueTaskID, "|")(1).Trim

                taskItems.Add(impactedTask)

            End If

        Next

        ' The task positions found for the parsed tasks are recoloured with "ColorAutomatic",
        ' undoing the yellow applied by the show button.
        projManager.HighlightTasks(ListSorter.findTaskItemPosition(taskItems), "ColorAutomatic")

    End Sub

    Private Sub showImpactedTaskIssueButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles showImpactedTaskIssueButton.Click

        Dim projManager As New ProjectManager
        Dim taskItems As New List(Of TaskItem)

        For Each projectIssue In _projectIssues

            If Not String.IsNullOrEmpty(projectIssue.issueTaskID) Then

                Dim impactedTask As New TaskItem

                impactedTask.taskGuid = Split(projectIssue.issueTaskID, "|")(0).Trim
                impactedTask.taskName = Split(projectIssue.issueTaskID, "|")(1).Trim

                taskItems.Add(impactedTask)

            End If

        Next

        ' Same parsing as the hide handler, but the tasks are painted yellow to mark those tied to
        ' issues.
        projManager.HighlightTasks(ListSorter.findTaskItemPosition(taskItems), "Yellow")

    End Sub

    ''' <summary>
    ''' Resets the colour of every issue-linked task when the window closes, so highlights from the
    ''' show button do not remain after the window is gone.
    ''' </summary>
    Private Sub ProjectIssues_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        ' Nothing is loaded when the constructor's load failed, so nothing is highlighted.
        If _projectIssues Is Nothing Then Return

        Dim projManager As New ProjectManager
        Dim taskItems As New List(Of TaskItem)

        For Each projectIssue In _projectIssues

            If Not String.IsNullOrEmpty(projectIssue.issueTaskID) Then

                Dim impactedTask As New TaskItem

                impactedTask.taskGuid = Split(projectIssue.issueTaskID, "|")(0).Trim
                impactedTask.taskName = Split(projectIssue.issueTaskID, "|")(1).Trim

                taskItems.Add(impactedTask)

            End If

        Next

        projManager.HighlightTasks(ListSorter.findTaskItemPosition(taskItems), "ColorAutomatic")

    End Sub

    Private Sub discussProjectIssueButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles discussProjectIssueButton.Click

        Dim selectedIssue As IssueItem
        selectedIssue = projectIssuesDataGrid.SelectedItem()

        If Not selectedIssue Is Nothing Then

            ' The discussion window receives the issue's ID together with the "Issue" kind string.
            Dim discussionWindow As New Discussion(selectedIssue.ID, "Issue")
            discussionWindow.ShowDialog()

        Else

            MessageBox.Show("Please Select An Issue To Discuss Before Selecting 'Discuss'.", _
                            "No Issue Selected", MessageBoxButton.OK, MessageBoxImage.Error)

        End If

    End Sub

End Class
