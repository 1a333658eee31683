' Shows every issue returned by IssueManager in an Xceed data grid, grouped by project name and
' sorted by ascending priority. The constructor checks the user's resource group, loads the list
' and sets up grouping and sorting. New and Edit open modal dialogs whose Unloaded event calls
' newIssueClosing, which reloads the grid. Delete removes the selected issue and then reloads the
' list itself. Discuss opens a discussion window for the selected issue.
Imports System.Collections.Generic
Imports System.Windows
Imports ProjectGooManager
Imports Xceed.Wpf.DataGrid
Imports System.ComponentModel
Public Class PortfolioIssues
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        Dim am As AuthManager = New AuthManager()
        ' Any resource group other than this exact text disables the New, Edit and Delete buttons,
        ' while Discuss stays enabled for every user.
        If am.ResourceGroup <> "Portfolio Administrator" Then
            deletePortfolioIssuessButton.IsEnabled = False
            newPortfolioIssuesButton.IsEnabled = False
            editPortfolioIssuesButton.IsEnabled = False
        End If
        Dim pm As New ProjectManager()
        Dim issueManager As New IssueManager()
        Dim newCurrentIssueList As New List(Of IssueItem)()

        Try
            newCurrentIssueList = issueManager.GetItems("")

        Catch ex As Exception

            MessageBox.Show("Retrieving Portfolio Issues Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message,
                               "Retrieving Issues Failed",
                               MessageBoxButton.OK,
                               MessageBoxImage.Error,
                               MessageBoxResult.OK,
                               MessageBoxOptions.DefaultDesktopOnly)

            ' The close is queued on the dispatcher so that it runs after the constructor returns,
            ' instead of closing a window that is still being built.
            Dispatcher.BeginInvoke(New Action(AddressOf Me.Close))

            ' Returning here skips the grouping and sorting setup, so the grid is left with no
            ' items source.
            Exit Sub
        End Try
        ' Rows are grouped by their projName property, and each group starts expanded.
        Dim newGroupDescription As New Xceed.Wpf.DataGrid.DataGridGroupDescription()
        newGroupDescription.PropertyName = "projName"
        Dim groupConfig As New Xceed.Wpf.DataGrid.GroupConfiguration()
        groupConfig.InitiallyExpanded = True
        newGroupDescription.GroupConfiguration = groupConfig
        portfolioIssuesDataGrid.Items.GroupDescriptions.Add(newGroupDescription)
        ' Within each group, rows are sorted by issuePriority from lowest to highest value. The
        ' grouping and sorting are added before ItemsSource is set, so they apply from the first
        ' load.
        Dim newSortDescription As New SortDescription()
        newSortDescription.PropertyName = "issuePriority"
        newSortDescription.Direction = ListSortDirection.Ascending

        portfolioIssuesDataGrid.Items.SortDescriptions.Add(newSortDescription)
        portfolioIssuesDataGrid.ItemsSource = newCurrentIssueList
    End Sub

    Private Sub newPortfolioIssuesButton_Click(sender As Object, e As RoutedEventArgs) Handles newPortfolioIssuesButton.Click

        Dim newIssue As New IssueItem()
        Dim am As New AuthManager()

        Dim rm As New ResourceManager()
        Dim resourceList As List(Of ResourceItem) = rm.GetItems(True)
        ' The reporter is filled in with the name of the resource whose email matches the
        ' signed-in username. If no resource matches, the reporter is left unset.
        Dim resource As ResourceItem = ListSorter.findResourceItemByEmail(am.Username, resourceList)
        If resource IsNot Nothing Then
            newIssue.issueReporter = resource.ResourceName
        End If

        Dim createIssueWindow As New NewIssue(newIssue)
        ' The handler is attached before ShowDialog because ShowDialog blocks until the dialog
        ' closes. When the dialog unloads, the grid is reloaded from IssueManager.
        AddHandler createIssueWindow.Unloaded, AddressOf newIssueClosing
        createIssueWindow.ShowDialog()

    End Sub

    Private Sub editPortfolioIssuesButton_Click(sender As Object, e As RoutedEventArgs) Handles editPortfolioIssuesButton.Click
        Dim selectedIssue As IssueItem = portfolioIssuesDataGrid.SelectedItem

        If selectedIssue IsNot Nothing Then
            Dim editIssue As New EditIssue(selectedIssue)
            ' Editing uses the same reload handler as creating, so any saved change shows up after
            ' the dialog closes.
            AddHandler editIssue.Unloaded, AddressOf newIssueClosing
            editIssue.ShowDialog()
        Else
            MessageBox.Show("Please Select An Issue To Edit Before Selecting 'Edit'.", "No Issue Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If

    End Sub

    Private Sub deletePortfolioIssuessButton_Click(sender As Object, e As RoutedEventArgs) Handles deletePortfolioIssuessButton.Click

        Dim selectedIssue As IssueItem = portfolioIssuesDataGrid.SelectedItem

        If selectedIssue IsNot Nothing Then
            Dim issueManager As New IssueManager()
            Try
                ' The reload runs only if the delete succeeds. If DeleteItem throws, the grid
                ' keeps its current rows.
                issueManager.DeleteItem(selectedIssue)
                Dim newCurrentIssueList As New List(Of IssueItem)()
                newCurrentIssueList = issueManager.GetItems("")
                portfolioIssuesDataGrid.ItemsSource = newCurrentIssueList
            Catch ex As Exception
                MessageBox.Show("Deleting This Issue Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Deleting Issue Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            End Try
        Else
            MessageBox.Show("Please Select An Issue To Delete Before Selecting 'Delete'.", "No Issue Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If

    End Sub

    Private Sub newIssueClosing(sender As Object, e As RoutedEventArgs)

        ' The grid is cleared first. If the fetch below fails, the grid is then bound to the
        ' still-empty list, so it shows no rows rather than out-of-date ones.
        portfolioIssuesDataGrid.ItemsSource = Nothing
        Dim issueManager As New IssueManager()
        Dim newCurrentIssueList As New List(Of IssueItem)()
        Try
            newCurrentIssueList = issueManager.GetItems("")
        Catch ex As Exception
            MessageBox.Show("Retrieving Portfolio Issues Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message,
                "Retrieving Issues Failed",
                MessageBoxButton.OK,
                MessageBoxImage.Error,
                MessageBoxResult.OK,
                MessageBoxOptions.DefaultDesktopOnly)
        End Try
        portfolioIssuesDataGrid.ItemsSource = newCurrentIssueList

    End Sub

    Private Sub discussPortfolioIssuesButton_Click(sender As Object, e As RoutedEventArgs) Handles discussPortfolioIssuesButton.Click

        Dim selectedIssue As IssueItem = portfolioIssuesDataGrid.SelectedItem
        If selectedIssue IsNot Nothing Then
            ' The discussion window gets the issue's ID and opens modally. This window waits until
            ' it is closed.
            Dim newDiscussionWorkspace As New Discussion(selectedIssue.ID, "Issue")
            newDiscussionWorkspace.ShowDialog()
        Else
            MessageBox.Show("Please Select An Issue To Discuss Before Selecting 'Discuss'.", "No Issue Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If

    End Sub

End Class
