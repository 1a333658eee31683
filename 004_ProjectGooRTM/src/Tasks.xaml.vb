' Lists every task returned by TaskManager in a grid grouped by project name and sorted by start
' time, and shows itself at the end of construction. The discuss button opens a modal discussion
' window for the selected task, passing its GUID and the type text "Task".
Imports System.Windows
Imports System.Windows.Controls
Imports ProjectGooManager
Imports System.Collections.Generic


Public Class Tasks


    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim taskmanager As New TaskManager
        Dim tasklist As New List(Of TaskItem)

        ' The empty list created above is replaced outright by the result of GetItems.
        tasklist = taskmanager.GetItems

        projectTasksDataGrid.ItemsSource = tasklist

        Dim projectNameGroup As New Xceed.Wpf.DataGrid.DataGridGroupDescription
        projectNameGroup.PropertyName = "ProjectName"

        Dim projNameGroup As New Xceed.Wpf.DataGrid.DataGridGroupDescription
        projNameGroup.PropertyName = "projName"

        ' Only the ProjectName grouping is added to the grid.
        projectTasksDataGrid.Items.GroupDescriptions.Add(projectNameGroup)

        ' Within each project group, tasks appear earliest StartTime first.
        Dim SortDescription As New System.ComponentModel.SortDescription()
        SortDescription.PropertyName = "StartTime"
        SortDescription.Direction = System.ComponentModel.ListSortDirection.Ascending
        projectTasksDataGrid.Items.SortDescriptions.Add(SortDescription)


        ' The window shows itself non-modally, so a caller only needs to construct it.
        Me.Show()
    End Sub

    Private Sub discussProjectTaskButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles discussProjectTaskButton.Click

        Dim selectedtaskitem As TaskItem = projectTasksDataGrid.SelectedItem

        If selectedtaskitem IsNot Nothing Then
            Dim tguid As String = selectedtaskitem.taskGuid

            'Let's launch our discussion!
            Dim taskDiscussion As New Discussion(tguid, "Task")
            taskDiscussion.ShowDialog()

        Else
            MessageBox.Show("Please Select A Task To Discuss Before Selecting 'Discuss'.", "No Task Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If

    End Sub
End Class
