' Shows the schedule changes of the active project in a grid, grouped by status and sorted by
' status, then owner, then newest entry date. Each load fetches the items for the active project,
' then looks up each item's task by GUID and copies its name and position onto the item before
' binding. The edit button opens a modal dialog on the selected item, and once that dialog unloads
' the list is fetched, filled and rebound the same way. The discuss button opens a modal
' discussion window with the item's ID and the type text "ScheduleChange".
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports ProjectGooManager

Partial Public Class ScheduleChanges : Inherits System.Windows.Window

    Public Sub New()

        MyBase.New()
        InitializeComponent()

        Dim ProjectManager As New ProjectManager
        Dim scheduleChangeManager As New ScheduleChangeManager
        Dim ScheduleChangeList As List(Of ScheduleChangeItem)

        Try
            ScheduleChangeList = scheduleChangeManager.GetItems(ProjectManager.GetActiveProject)
        Catch ex As Exception
            MessageBox.Show("Retrieving Schedule Changes Has Failed. Please Review The Message Below And Try Again." & System.Environment.NewLine & System.Environment.NewLine & ex.Message, "Retrieving Schedule Changes Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            ' Closing is queued on the dispatcher so it runs after the constructor has returned,
            ' not while the window is still being built.
            Dispatcher.BeginInvoke(New Action(AddressOf Me.Close))
            ' Leaving here is required because the list was never assigned, so the loop below
            ' would fail.
            Exit Sub
        End Try

        ' Each item carries only a task GUID; the lookup supplies the task's name and its
        ' position, converted to text, so the grid can show them.
        For Each schedulechangeitem As ScheduleChangeItem In ScheduleChangeList
            Dim taskitem As TaskItem = ProjectManager.GetTaskByGuid(schedulechangeitem.TaskID)
            schedulechangeitem.TaskName = taskitem.taskName
            schedulechangeitem.TaskPosition = CStr(taskitem.taskPosition)
        Next

        ' Rows are grouped by Status, and each group starts expanded when the grid first shows it.
        Dim statusGroupDesc As New Xceed.Wpf.DataGrid.DataGridGroupDescription
        statusGroupDesc.PropertyName = "Status"
        Dim statusGroupConfig As New Xceed.Wpf.DataGrid.GroupConfiguration
        statusGroupConfig.InitiallyExpanded = True
        statusGroupDesc.GroupConfiguration = statusGroupConfig
        scheduleChangesDataGrid.Items.GroupDescriptions.Add(statusGroupDesc)

        ' Sort descriptions apply in the order added: Status, then Owner, then EnteredDate
        ' descending; for example two rows with the same status and owner show the later entry
        ' date above the earlier one.
        Dim SortDescription As New System.ComponentModel.SortDescription()
        SortDescription.PropertyName = "Status"
        SortDescription.Direction = System.ComponentModel.ListSortDirection.Ascending
        scheduleChangesDataGrid.Items.SortDescriptions.Add(SortDescription)

        SortDescription = New System.ComponentModel.SortDescription()
        SortDescription.PropertyName = "Owner"
        SortDescription.Direction = System.ComponentModel.ListSortDirection.Ascending
        scheduleChangesDataGrid.Items.SortDescriptions.Add(SortDescription)

        SortDescription = New System.ComponentModel.SortDescription()
        SortDescription.PropertyName = "EnteredDate"
        SortDescription.Direction = System.ComponentModel.ListSortDirection.Descending
        scheduleChangesDataGrid.Items.SortDescriptions.Add(SortDescription)

        ' Binding comes after the lookup loop, so the grid receives items whose task name and
        ' position are already filled.
        scheduleChangesDataGrid.ItemsSource = ScheduleChangeList

    End Sub

    Private Sub editScheduleChangeButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles editScheduleChangeButton.Click

        Dim selecteditem As ScheduleChangeItem = scheduleChangesDataGrid.SelectedItem

        If selecteditem IsNot Nothing Then
            Dim editschedulechangeform As New EditScheduleChange(selecteditem)
            ' The grid refresh is tied to the dialog's Unloaded event, so it runs once the edit
            ' dialog goes away and shows whatever GetItems then returns.
            AddHandler editschedulechangeform.Unloaded, AddressOf newEditScheduleChangeClosing
            editschedulechangeform.ShowDialog()
        Else
            MessageBox.Show("Please Select A Schedule Change To Edit Before Selecting 'Edit'.", "No Schedule Change Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If

    End Sub

    ''' <summary>
    ''' Reloads the whole list rather than updating the one edited item; ItemsSource is cleared
    ''' first so the grid lets go of the old list before the new one is bound.
    ''' </summary>
    Private Sub newEditScheduleChangeClosing(ByVal sender As Object, ByVal e As RoutedEventArgs)

        scheduleChangesDataGrid.ItemsSource = Nothing

        Dim ProjectManager As New ProjectManager
        Dim scheduleChangeManager As New ScheduleChangeManager
        ' Starting from an empty list means a failed fetch leaves the loop with nothing to do and
        ' the grid bound to no rows, and unlike the constructor this window stays open.
        Dim ScheduleChangeList As New List(Of ScheduleChangeItem)
        Try
            ScheduleChangeList = scheduleChangeManager.GetItems(ProjectManager.GetActiveProject)
        Catch ex As Exception
            MessageBox.Show("Retrieving Schedule Changes Has Failed. Please Review The Message Below And Try Again." & System.Environment.NewLine & System.Environment.NewLine & ex.Message, "Retrieving Schedule Changes Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
        End Try

        For Each schedulechangeitem As ScheduleChangeItem In ScheduleChangeList
            Dim taskitem As TaskItem = ProjectManager.GetTaskByGuid(schedulechangeitem.TaskID)
            schedulechangeitem.TaskName = taskitem.taskName
            schedulechangeitem.TaskPosition = CStr(taskitem.taskPosition)
        Next

        scheduleChangesDataGrid.ItemsSource = ScheduleChangeList
    End Sub

    Private Sub discussScheduleChangeButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles discussScheduleChangeButton.Click

        Dim selecteditem As ScheduleChangeItem = scheduleChangesDataGrid.SelectedItem

        If selecteditem IsNot Nothing Then
            ' The same Discussion constructor is used by the task window with the type text
            ' "Task", so the second argument tells it which kind of record the ID belongs to.
            Dim scheduleChangeId As String = selecteditem.ID

            'Let's launch our discussion!
            Dim discussion As New Discussion(scheduleChangeId, "ScheduleChange")
            discussion.ShowDialog()

        Else
            MessageBox.Show("Please Select A Schedule Change To Discuss Before Selecting 'Discuss'.", "No Schedule Change Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If

    End Sub

End Class
