Imports System.ComponentModel
Imports Xceed.Wpf.DataGrid
Imports System.Windows.Controls
Imports System.Windows

Imports ProjectGooManager

''' <summary>
''' Window listing the active project's risks, grouped by status and sorted by category within each
''' group. The Show, Hide and Closing handlers act on the tasks linked to the loaded risks.
''' </summary>
Public Class ProjectRisks
    ''' <summary>
    ''' Last list loaded from the server. It is reloaded after every delete, new or edit, so the
    ''' Show and Hide buttons act on current data.
    ''' </summary>
    Dim _projectRisks As List(Of RiskItem)

    Public Sub New()
        InitializeComponent()
        ' Get a new ProjectManager object for the Active Project's Name
        Dim projectManager = New ProjectGooManager.ProjectManager
        Dim riskManager = New ProjectGooManager.RiskManager
        Try
            ' Retrieve the Active Project's Risks in a List of RiskItem Objects
            _projectRisks = riskManager.GetItems(projectManager.GetActiveProject)
        Catch ex As Exception
            MessageBox.Show("Retrieving Project Risks Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Retrieving Risks Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Dispatcher.BeginInvoke(New Action(AddressOf Me.Close))
            ' Exit Sub skips grouping, sorting and binding, so the grid is left empty.
            Exit Sub
        End Try

        ' Create Groups in the DataGrid based on Risk Status
        Dim riskStatusGroup As DataGridGroupDescription = New DataGridGroupDescription
        ' The string must match the RiskItem property name exactly. Renaming the property silently
        ' breaks the grouping.
        riskStatusGroup.PropertyName = "riskStatus"
        Dim riskStatusGroupConfiguration As GroupConfiguration = New GroupConfiguration
        riskStatusGroupConfiguration.InitiallyExpanded = True
        riskStatusGroup.GroupConfiguration = riskStatusGroupConfiguration
        projectRisksDataGrid.Items.GroupDescriptions.Add(riskStatusGroup)

        ' Sorting applies inside each status group, not across groups.
        Dim riskCategorySort As New SortDescription
        riskCategorySort.PropertyName = "riskCategory"
        riskCategorySort.Direction = ListSortDirection.Ascending
        projectRisksDataGrid.Items.SortDescriptions.Add(riskCategorySort)


        ' Bind the code generated List of Risks to the Data Grid
        projectRisksDataGrid.ItemsSource = _projectRisks
    End Sub

    Private Sub deleteProjectRisksButton_Click(sender As Object, e As RoutedEventArgs) Handles deleteProjectRisksButton.Click
        ' Hold the Selected Item from the DataGrid in a Risk Object
        Dim risk = DirectCast(projectRisksDataGrid.SelectedItem, RiskItem)

        If risk IsNot Nothing Then
            ' Delete the Risk from the Server 
            Dim riskManager = New RiskManager
            ' The grid is not edited locally. The list is re-fetched so it matches the server
            ' after the delete.
            Try
                riskManager.DeleteItem(risk)

                ' Reload the Risks into the DataGrid 
                projectRisksDataGrid.ItemsSource = Nothing
                Dim projectManager = New ProjectGooManager.ProjectManager
                _projectRisks = riskManager.GetItems(projectManager.GetActiveProject)
                ' A List raises no change events, so the grid only shows new data when ItemsSource is
                ' reassigned.
                projectRisksDataGrid.ItemsSource = _projectRisks
            Catch ex As Exception
                MessageBox.Show("Deleting This Risk Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Deleting Risk Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            End Try
        Else MessageBox.Show("Please Select A Risk To Delete Before Selecting 'Delete'.", "No Risk Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub

    Private Sub editProjectRiskButton_Click(sender As Object, e As RoutedEventArgs) Handles editProjectRiskButton.Click
        ' Hold the Selected Item from the DataGrid in a Risk Object
        Dim risk = DirectCast(projectRisksDataGrid.SelectedItem, RiskItem)

        If risk IsNot Nothing Then

            ' Pass the Risk Object into the Edit Risk Window and Display it
            Dim editRisk = New EditRisk(risk)
            ' Unloaded fires once the dialog closes, whether the user saved or cancelled, so the
            ' grid is always reloaded.
            AddHandler editRisk.Unloaded, AddressOf editRiskClosing
            editRisk.ShowDialog()
        Else MessageBox.Show("Please Select A Risk To Edit Before Selecting 'Edit'.", "No Risk Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub

    Private Sub newProjectRiskButton_Click(sender As Object, e As RoutedEventArgs) Handles newProjectRiskButton.Click
        ' Create a new Risk
        Dim risk = New RiskItem

        Dim authManager = New AuthManager
        Dim resourceManager = New ResourceManager
        ' The signed-in username is used as the email key for the resource lookup.
        Dim resource As ResourceItem = ListSorter.findResourceItemByEmail(authManager.Username, resourceManager.GetItems(True))

        ' Set the Risk's Creator Name and Status
        risk.riskReporter = resource.ResourceName
        ' New risks always start as "Active", so they appear in the Active group.
        risk.riskStatus = "Active"

        Dim projectManager = New ProjectGooManager.ProjectManager
        risk.projName = projectManager.GetActiveProject

        ' Pass the Risk Object into the New Risk Window and Display it
        Dim newRisk = New NewRisk(risk)
        ' This reuses the edit reload handler, so a new risk appears in the grid once the dialog
        ' closes.
        AddHandler newRisk.Unloaded, AddressOf editRiskClosing
        newRisk.ShowDialog()
    End Sub

    Private Sub editRiskClosing(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' Reload the Risks into the DataGrid 
        projectRisksDataGrid.ItemsSource = Nothing
        Dim riskManager = New RiskManager
        Dim projectManager = New ProjectGooManager.ProjectManager
        Try
            _projectRisks = riskManager.GetItems(projectManager.GetActiveProject)
        Catch ex As Exception
            MessageBox.Show("Retrieving Project Risks Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Retrieving Risks Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
        End Try
        projectRisksDataGrid.ItemsSource = _projectRisks

    End Sub

    ''' <summary>
    ''' Clears the highlighting on closing, so impacted tasks do not stay coloured in the plan after
    ''' the window is gone.
    ''' </summary>
    Private Sub ProjectRisks_Closing(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        ' Nothing is loaded when the constructor's load failed, so nothing is highlighted.
        If _projectRisks Is Nothing Then Return

        Dim projectManager = New ProjectGooManager.ProjectManager

        ' Create an Empty List and fill it with appropriate TaskItems
        ' Deselect the Previously Selected Risk's Task (if applicable)
        Dim tasksImpacted As New List(Of TaskItem)

        For Each risk As RiskItem In _projectRisks
            ' Risks with no linked task are skipped.
            If Not String.IsNullOrEmpty(risk.riskTaskID) Then
                Dim task As TaskItem = New TaskItem
                ' The riskTaskID must hold "guid | name". For example, "g1 | Build" gives guid
                ' "g1" and name "Build". A value without "|" makes index 1 throw.
                task.taskGuid = Split(risk.riskTaskID, "|")(0).Trim
                task.taskName = Split(risk.riskTaskID, "|")(1).Trim
                tasksImpacted.Add(task)
            End If
        Next
        ' "ColorAutomatic" resets the tasks to their default colour. The Show button uses
        ' "Fuchsia" instead.
        projectManager.HighlightTasks(ListSorter.findTaskItemPosition(tasksImpacted), "ColorAutomatic")

    End Sub

    Private Sub hideImpactedTaskRiskButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles hideImpactedTaskRiskButton.Click
        Dim projectManager = New ProjectGooManager.ProjectManager

        ' Create an Empty List and fill it with appropriate TaskItems
        ' Deselect ALL of the Displayed Risks Task 
        Dim tasksImpacted As New List(Of TaskItem)

        For Each risk As RiskItem In _projectRisks
            If Not String.IsNullOrEmpty(risk.riskTaskID) Then
                Dim task As TaskItem = New TaskItem
                task.taskGuid = Split(risk.riskTaskID, "|")(0).Trim
                task.taskName = Split(risk.riskTaskID, "|")(1).Trim
                tasksImpacted.Add(task)
            End If
        Next
        projectManager.HighlightTasks(ListSorter.findTaskItemPosition(tasksImpacted), "ColorAutomatic")
    End Sub

    Private Sub showImpactedTaskRiskButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles showImpactedTaskRiskButton.Click
        Dim projectManager = New ProjectGooManager.ProjectManager

        ' Create an Empty List and fill it with appropriate TaskItems
        ' Highlight ALL of the Displayed Risks Task 
        Dim tasksImpacted As New List(Of TaskItem)

        For Each risk As RiskItem In _projectRisks
            If Not String.IsNullOrEmpty(risk.riskTaskID) Then
                Dim task As TaskItem = New TaskItem
                task.taskGuid = Split(risk.riskTaskID, "|")(0).Trim
                task.taskName = Split(risk.riskTaskID, "|")(1).Trim
                tasksImpacted.Add(task)
            End If
        Next
        projectManager.HighlightTasks(ListSorter.findTaskItemPosition(tasksImpacted), "Fuchsia")
    End Sub

    Private Sub discussProjectRiskButton_Click(sender As Object, e As RoutedEventArgs) Handles discussProjectRiskButton.Click
        ' Hold the Selected Item from the DataGrid in a Risk Object
        Dim risk = DirectCast(projectRisksDataGrid.SelectedItem, RiskItem)

        If risk IsNot Nothing Then
            ' Pass the Risk ID into the Discussion Window and Display it
            Dim discussWindow = New Discussion(risk.ID, "Risk")
            discussWindow.ShowDialog()
        Else MessageBox.Show("Please Select A Risk To Discuss Before Selecting 'Discuss'.", "No Risk Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub
End Class
