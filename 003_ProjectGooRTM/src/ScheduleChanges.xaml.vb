' Window that lists the logged-in user's schedule changes for the passed projects and tasks in an
' Xceed DataGrid, grouped and sorted, and opens a discussion dialog for the selected change. The
' constructor fetches the rows through ScheduleChangesController, sets up grouping and sorting on
' the grid's Items view, and only then assigns ItemsSource.
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Windows
Imports System.Threading

Imports ProjectGooManager

Public Class ScheduleChanges

    Public Sub New(ByVal projects As System.Collections.Generic.List(Of String), ByVal tasks As System.Collections.Generic.List(Of ProjectGooManager.TaskItem))

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.


        Dim scheduleChangeItems As List(Of ScheduleChangeItem)
        Dim scheduleChangesController As New ScheduleChangesController

        scheduleChangeItems = scheduleChangesController.GetScheduleChanges(projects, tasks)

        'Add the desired PropertyName as a GroupDescription
        Dim projGroup As Xceed.Wpf.DataGrid.DataGridGroupDescription = New Xceed.Wpf.DataGrid.DataGridGroupDescription()
        projGroup.PropertyName = "projName"
        ' Groups nest in the order they are added, so projName is the outer group and Status the
        ' inner one.
        scheduleChangesDataGrid.Items.GroupDescriptions.Add(projGroup)
        Dim statusGroup As Xceed.Wpf.DataGrid.DataGridGroupDescription = New Xceed.Wpf.DataGrid.DataGridGroupDescription()
        statusGroup.PropertyName = "Status"
        scheduleChangesDataGrid.Items.GroupDescriptions.Add(statusGroup)

        'Add a default GroupConfiguration for the defined GroupDescription
        Dim defaultGroupConfiguration As Xceed.Wpf.DataGrid.GroupConfiguration = New Xceed.Wpf.DataGrid.GroupConfiguration()
        defaultGroupConfiguration.InitiallyExpanded = True
        ' Only the inner Status groups get this configuration, so they start expanded, while the
        ' projName groups keep the grid's default.
        statusGroup.GroupConfiguration = defaultGroupConfiguration

        'Create and add a SortDescription for the Property
        Dim scheduleChangeSort As System.ComponentModel.SortDescription = New System.ComponentModel.SortDescription()
        scheduleChangeSort.PropertyName = "Status"
        scheduleChangeSort.Direction = System.ComponentModel.ListSortDirection.Ascending
        scheduleChangesDataGrid.Items.SortDescriptions.Add(scheduleChangeSort)

        'Create and add a SortDescription for the New Date Property
        scheduleChangeSort = New System.ComponentModel.SortDescription()
        scheduleChangeSort.PropertyName = "EnteredDate"
        scheduleChangeSort.Direction = System.ComponentModel.ListSortDirection.Descending
        ' Sorts apply in the order added: Status ascending, then the newest EnteredDate first
        ' within each status.
        scheduleChangesDataGrid.Items.SortDescriptions.Add(scheduleChangeSort)

        ' If the controller failed, it has already shown its message box and returned Nothing,
        ' which leaves the grid empty.
        scheduleChangesDataGrid.ItemsSource = scheduleChangeItems

    End Sub

    Private Sub discussScheduleChangeButton_Click(sender As Object, e As RoutedEventArgs) Handles discussScheduleChangeButton.Click
        Dim selectedSCItem As ScheduleChangeItem
        ' SelectedItem is Nothing when no row is selected, so the cast also gives Nothing and the
        ' check below handles it.
        selectedSCItem = CType(scheduleChangesDataGrid.SelectedItem, ScheduleChangeItem)

        If selectedSCItem Is Nothing Then
            MessageBox.Show("Please Select A Schedule Change To Discuss Before Selecting 'Discuss'.", "No Schedule Change Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        Else
            ' The selected change's ID and the kind "ScheduleChange" go to a modal Discussion
            ' dialog, and this handler resumes only after that dialog closes.
            Dim discussionForm As New Discussion(selectedSCItem.ID, "ScheduleChange")
            discussionForm.ShowDialog()
        End If
    End Sub
End Class
