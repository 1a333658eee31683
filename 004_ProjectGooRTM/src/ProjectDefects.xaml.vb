Option Explicit On
Imports System.Windows
Imports ProjectGooManager


''' <summary>
''' Window listing the active project's defects, grouped by status and sorted by severity. _defects
''' holds the last list loaded, and the highlight buttons and the Closing handler read from it.
''' </summary>
Public Class ProjectDefects
    'Defects stored in the window
    Dim _defects As List(Of DefectItem)

    Public Sub New()

        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        Dim myProjectManager As New ProjectManager
        Dim myDefectManager As New DefectManager

        'We are about to query a data access layer
        'it is absolutely critical that any operation that
        'could fail has complete handling present so that
        'the core functionality presented by this application
        'can still execute
        Try

            _defects = myDefectManager.GetItems(myProjectManager.GetActiveProject())

        Catch ex As Exception

            MessageBox.Show("Retrieving Project Defects Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Retrieving Defects Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            ' Returning here leaves _defects as Nothing, which the Closing handler checks before
            ' it clears any highlighting.
            Dispatcher.BeginInvoke(New Action(AddressOf Me.Close))
            Return
        End Try

        'set datagroup criteria
        Dim dataGridGroupByStatus As New Xceed.Wpf.DataGrid.DataGridGroupDescription
        ' This must match the DefectItem property and the Status column's FieldName.
        dataGridGroupByStatus.PropertyName = "defectStatus" 'set data group to this parameter
        Dim groupByStatusConfig As New Xceed.Wpf.DataGrid.GroupConfiguration
        groupByStatusConfig.InitiallyExpanded = True
        dataGridGroupByStatus.GroupConfiguration = groupByStatusConfig
        projectDefectsDataGrid.Items.GroupDescriptions.Add(dataGridGroupByStatus)

        'set data sorting order
        Dim dataGridSortBySeverity As New System.ComponentModel.SortDescription
        dataGridSortBySeverity.PropertyName = "severity"
        dataGridSortBySeverity.Direction = System.ComponentModel.ListSortDirection.Ascending 'show defects by severity in ascending order
        ' Ascending severity applies within each status group, not across groups.
        projectDefectsDataGrid.Items.SortDescriptions.Add(dataGridSortBySeverity)

        'input data so that it can be displayed
        projectDefectsDataGrid.ItemsSource = _defects

    End Sub

    'Open selected defect in the edit window
    Private Sub editProjectDefectButton_Click(sender As Object, e As RoutedEventArgs) Handles editProjectDefectButton.Click
        Dim selectedDefect As DefectItem = projectDefectsDataGrid.SelectedItem
        If selectedDefect Is Nothing = False Then
            Dim editDefectPopup As New EditDefect(selectedDefect)
            ' The grid reloads from the store when the dialog unloads, whether or not anything was
            ' saved.
            AddHandler editDefectPopup.Unloaded, AddressOf editDefectClosing
            editDefectPopup.ShowDialog()
        Else
            MessageBox.Show("Please Select A Defect To Edit Before Selecting 'Edit'.", "No Defect Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub

    'Create a new defect & open the new defect window
    Private Sub newProjectDefectButton_Click(sender As Object, e As RoutedEventArgs) Handles newProjectDefectButton.Click
        Dim newDefect As New DefectItem()
        Dim myAuthManager As New AuthManager
        Dim myResourceManager As New ResourceManager
        Dim resourceItems As List(Of ResourceItem) = myResourceManager.GetItems(True)
        ' The signed-in username is matched against resource e-mail addresses to fill in the
        ' reporter's name.
        newDefect.defectReporter = ListSorter.findResourceItemByEmail(myAuthManager.Username, resourceItems).ResourceName 'Set user as defect reporter
        Dim myProjectManager As New ProjectManager
        newDefect.projName = myProjectManager.GetActiveProject() 'set defect's project to the project held by the project manager
        Dim newDefectWindow As New NewDefect(newDefect) 'start new defect window with unpopulated item set to currently held project
        ' This reuses the edit refresh so the new defect appears in the grid once the window
        ' closes.
        AddHandler newDefectWindow.Unloaded, AddressOf editDefectClosing
        newDefectWindow.ShowDialog()
    End Sub

    'Update data grid after edit is completed
    Private Sub editDefectClosing(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' The grid is unbound before _defects is replaced, so it never shows the old list against
        ' the new one.
        projectDefectsDataGrid.ItemsSource = Nothing 'clear active data
        Dim myDefectManager As New DefectManager
        Dim myProjectManager As New ProjectManager
        Try
            _defects = myDefectManager.GetItems(myProjectManager.GetActiveProject()) 'Update defects stored in window
        Catch ex As Exception
            MessageBox.Show("Retrieving Project Defects Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Retrieving Defects Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
        End Try
        projectDefectsDataGrid.ItemsSource = _defects 'update data grid
    End Sub

    'Delete the selected defect & refresh the data grid
    Private Sub deleteProjectDefectButton_Click(sender As Object, e As RoutedEventArgs) Handles deleteProjectDefectButton.Click
        Dim selectedDefect As DefectItem = projectDefectsDataGrid.SelectedItem
        If selectedDefect Is Nothing = False Then
            Dim myDefectManager As New DefectManager
            Try
                myDefectManager.DeleteItem(selectedDefect)
                Dim myProjectManager As New ProjectManager
                ' Reloading keeps _defects in step with the store, because the highlight loops read
                ' it.
                _defects = myDefectManager.GetItems(myProjectManager.GetActiveProject())
                projectDefectsDataGrid.ItemsSource = _defects
            Catch ex As Exception
                MessageBox.Show("Deleting This Defect Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Deleting Defect Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            End Try
        Else
            MessageBox.Show("Please Select A Defect To Delete Before Selecting 'Delete'.", "No Defect Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub

    'Highlight all tasks impacted by all defects
    Private Sub showImpactedTaskDefectButton_Click(sender As Object, e As RoutedEventArgs) Handles showImpactedTaskDefectButton.Click
        Dim myProjectManager As New ProjectManager
        Dim tasksImpacted As New List(Of TaskItem)
        'Loop through all loaded defects
        For Each defect As DefectItem In _defects
            'Only allow this action if the defect is impacting a task
            If String.IsNullOrEmpty(defect.defectTaskID) = False Then
                'Add required values to task object
                Dim affectedTask As New TaskItem
                ' defectTaskID must hold at least one "|", or index (1) on the next line throws.
                ' Anything after a second "|" is dropped. For example, "abc | Build" gives the
                ' guid "abc" and the name "Build".
                affectedTask.taskGuid = Split(defect.defectTaskID, "|")(0).Trim
                affectedTask.taskName = Split(defect.defectTaskID, "|")(1).Trim
                tasksImpacted.Add(affectedTask)
            End If
        Next
        ' This acts on every loaded defect, not just the grid selection. Clearing passes the same
        ' task list with "ColorAutomatic".
        myProjectManager.HighlightTasks(ListSorter.findTaskItemPosition(tasksImpacted), "Red") 'Highlight impacted tasks red to illustrate issues
    End Sub

    'Remove highlighting from all tasks impacted by all defects
    Private Sub hideImpactedTaskDefectButton_Click(sender As Object, e As RoutedEventArgs) Handles hideImpactedTaskDefectButton.Click
        Dim myProjectManager As New ProjectManager
        Dim tasksImpacted As New List(Of TaskItem)
        'loop through all loaded DefectItems
        For Each defect As DefectItem In _defects
            'Only operate if impacted task is held
            If String.IsNullOrEmpty(defect.defectTaskID) = False Then
                'Add required values to TaskItem
                Dim affectedTask As New TaskItem
                affectedTask.taskGuid = Split(defect.defectTaskID, "|")(0).Trim
                affectedTask.taskName = Split(defect.defectTaskID, "|")(1).Trim
                tasksImpacted.Add(affectedTask)
            End If
        Next
        ' The task list is rebuilt from _defects, so tasks highlighted before a defect was deleted
        ' or re-linked are not cleared here.
        myProjectManager.HighlightTasks(ListSorter.findTaskItemPosition(tasksImpacted), "ColorAutomatic") 'remove highlighting from item
    End Sub

    'Remove from in-project highlighting 
    Private Sub ProjectDefects_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        'Nothing was loaded, so nothing is highlighted
        If _defects Is Nothing Then
            ' _defects is Nothing only when the load in the constructor failed.
            Return
        End If
        Dim myProjectManager As New ProjectManager
        Dim tasksImpacted As New List(Of TaskItem)
        'Loop through all loaded defects
        For Each defect As DefectItem In _defects
            'Only allow this action if the defect is impacting a task
            If String.IsNullOrEmpty(defect.defectTaskID) = False Then
                'Add required values to task object
                Dim affectedTask As New TaskItem
                affectedTask.taskGuid = Split(defect.defectTaskID, "|")(0).Trim
                affectedTask.taskName = Split(defect.defectTaskID, "|")(1).Trim
                tasksImpacted.Add(affectedTask)
            End If
        Next
        ' Closing clears the same highlighting as the Hide button, so the plan is not left red
        ' after the window goes away.
        myProjectManager.HighlightTasks(ListSorter.findTaskItemPosition(tasksImpacted), "ColorAutomatic") 'remove highlighting from item
    End Sub

    'Open discussions of the selected defect
    Private Sub discussProjectDefectButton_Click(sender As Object, e As RoutedEventArgs) Handles discussProjectDefectButton.Click
        Dim selectedDefect As DefectItem = projectDefectsDataGrid.SelectedItem
        If selectedDefect Is Nothing = False Then
            ' The ID together with "Defect" identifies which discussion thread opens.
            Dim discussWindow As New Discussion(selectedDefect.ID, "Defect")
            discussWindow.ShowDialog()
        Else
            MessageBox.Show("Please Select A Defect To Discuss Before Selecting 'Discuss'.", "No Defect Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub

End Class
