' Loads issue items from an IssueManager when the window is built, groups them by project name and
' then by status, sorts them by priority, and binds them to the grid. If loading or grid setup
' throws, an error box is shown and the window closes itself. The discuss button opens a modal
' Discussion window for the selected grid row, or warns when no row is selected.
Imports System.Windows
Imports System.Windows.Controls
Imports Xceed.Wpf.DataGrid
Imports Xceed.Wpf.DataGrid.Views
Imports ProjectGooManager

Partial Public Class ProjectIssues
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim projIssueManager As New IssueManager
        Try
            ' Any exception from here through the binding below is caught, so a failed load still
            ' ends in the message and the close.
            Dim issueItems As List(Of IssueItem) = projIssueManager.GetItems("")
            Dim projGroupDesc As New DataGridGroupDescription
            projGroupDesc.PropertyName = "projName"
            ' Grouping levels follow the order they are added: project name forms the outer level
            ' and status the inner one.
            Dim issueStatusGroupDesc As New DataGridGroupDescription
            issueStatusGroupDesc.PropertyName = "issueStatus"
            Dim groupConfig As New GroupConfiguration
            ' Only status groups get this configuration, so project groups keep the grid's default
            ' expansion.
            groupConfig.InitiallyExpanded = True
            issueStatusGroupDesc.GroupConfiguration = groupConfig
            Me.projectIssuesDataGrid.Items.GroupDescriptions.Add(projGroupDesc)
            Me.projectIssuesDataGrid.Items.GroupDescriptions.Add(issueStatusGroupDesc)
            Dim issueSort As New System.ComponentModel.SortDescription
            ' With ascending order, priority 1 lists before priority 3 inside each group.
            issueSort.PropertyName = "issuePriority"
            issueSort.Direction = System.ComponentModel.ListSortDirection.Ascending
            Me.projectIssuesDataGrid.Items.SortDescriptions.Add(issueSort)
            Me.projectIssuesDataGrid.ItemsSource = issueItems
        Catch ex As Exception
            MessageBox.Show("Retrieving Project Issues Has Failed. Please Review The Message Below And Try Again." & _
                            Environment.NewLine & Environment.NewLine & ex.Message, _
                            "Retrieving Issues Failed", MessageBoxButton.OK, MessageBoxImage.Error, _
                            MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            ' Close This Window Once It Is Shown
            Dispatcher.BeginInvoke(New Action(AddressOf Me.Close))
        End Try
    End Sub
    Private Sub discussIssueButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles discussIssueButton.Click
        ' Retrieve Selected Issue
        Dim selectedIssue As IssueItem = Me.projectIssuesDataGrid.SelectedItem
        ' Null Check
        If Not selectedIssue Is Nothing Then
            ' Build Discussion Window To Discuss The Selected Issue
            Dim discussionWindow As New Discussion(selectedIssue.ID, "Issue")
            ' ShowDialog blocks this handler until the discussion window closes.
            discussionWindow.ShowDialog()
        Else
            MessageBox.Show("Please Select An Issue To Discuss Before Selecting 'Discuss'.", _
                            "No Issue Selected", MessageBoxButton.OK, MessageBoxImage.Error, _
                            MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub
End Class
