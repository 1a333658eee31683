Imports System.Windows
Imports ProjectGooManager
Imports Xceed.Wpf.DataGrid

''' <summary>
''' Window listing the defects returned by DefectManager, grouped by project then status and sorted
''' by severity, with a button that opens a discussion for the selected defect.
''' </summary>
Public Class ProjectDefects

    ''' <summary>
    ''' Backing list for the grid, replaced by the fetched list when retrieval succeeds.
    ''' </summary>
    Private _defects As New List(Of DefectItem)

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        Dim defectManager As New DefectManager
        Try
            _defects = defectManager.GetItems("")

            'Add grouping by project name
            Dim projectGroup As New DataGridGroupDescription()
            projectGroup.PropertyName = "projName"

            'Add drilldown to status
            Dim statusGroup As New DataGridGroupDescription()
            statusGroup.PropertyName = "defectStatus"
            Dim statusGroupConfiguration As New GroupConfiguration()
            statusGroupConfiguration.InitiallyExpanded = True
            statusGroup.GroupConfiguration = statusGroupConfiguration

            'Add grouping to datagrid
            projectDefectsDataGrid.Items.GroupDescriptions.Add(projectGroup)
            ' Group descriptions nest in the order they are added, so each project group holds its
            ' status groups, and only the status groups start expanded.
            projectDefectsDataGrid.Items.GroupDescriptions.Add(statusGroup)

            'Add sorting
            Dim severitySort As New ComponentModel.SortDescription
            severitySort.PropertyName = "severity"
            severitySort.Direction = ComponentModel.ListSortDirection.Ascending

            ' Sorting orders the rows inside the innermost groups, lowest severity value first.
            projectDefectsDataGrid.Items.SortDescriptions.Add(severitySort)

            projectDefectsDataGrid.ItemsSource = _defects
        Catch ex As Exception
            MessageBox.Show("Retrieving Project Defects Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Retrieving Defects Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            ' Close is posted to the dispatcher so it runs after the constructor returns instead
            ' of inside it.
            Dispatcher.BeginInvoke(New Action(AddressOf Me.Close))
        End Try

    End Sub

    Private Sub discussDefectButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles discussDefectButton.Click

        ' SelectedItem is Nothing when no row is selected, and the check below reports that
        ' instead of opening a discussion.
        Dim defectToDiscuss As DefectItem = projectDefectsDataGrid.SelectedItem

        If defectToDiscuss IsNot Nothing Then

            ' The discussion is keyed by the defect ID plus the kind string "Defect", and
            ' ShowDialog blocks this window until the discussion closes.
            Dim discussDefect As New Discussion(defectToDiscuss.ID, "Defect")
            discussDefect.ShowDialog()

        Else
            MessageBox.Show("Please Select A Defect To Discuss Before Selecting 'Discuss'.", "No Defect Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, Nothing)
        End If

    End Sub

End Class
