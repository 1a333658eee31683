Imports Microsoft.Win32
Imports ProjectGooManager
Imports System.ComponentModel
Imports System.Windows

''' <summary>
''' Window listing all risks, grouped by project and then by status, loaded once when the window is
''' built.
''' </summary>
Public Class ProjectRisks

    Public Sub New()

        MyBase.New()

        ' Add any initialization after the InitializeComponent() call.

        '============================================================================
        'Load the risks window form.
        InitializeComponent()

        'Instantiate risk manager object.
        Dim riskManager As New ProjectGooManager.RiskManager

        Try
            'Get the list of risks.
            Dim riskList As List(Of ProjectGooManager.RiskItem) = riskManager.GetItems("")

            'Create the group description for project grouping
            Dim projNameGroupDescription As New Xceed.Wpf.DataGrid.DataGridGroupDescription
            ' Group and sort property names are strings checked only at runtime, so renaming a
            ' RiskItem property breaks grouping without a compile error.
            projNameGroupDescription.PropertyName = "projName"

            Dim riskStatusGroupDescription As New Xceed.Wpf.DataGrid.DataGridGroupDescription
            riskStatusGroupDescription.PropertyName = "riskStatus"
            Dim riskStatusGroupConfig As New Xceed.Wpf.DataGrid.GroupConfiguration
            ' Only the status groups get this configuration; the project groups keep the grid's
            ' default.
            riskStatusGroupConfig.InitiallyExpanded = True
            riskStatusGroupDescription.GroupConfiguration = riskStatusGroupConfig

            'Add all the groups.
            Me.projectRisksDataGrid.Items.GroupDescriptions.Add(projNameGroupDescription)
            ' Add order sets nesting: project groups are outer and status groups sit inside each
            ' project.
            Me.projectRisksDataGrid.Items.GroupDescriptions.Add(riskStatusGroupDescription)

            'Next setup the sort description to sort the project groups by category
            Dim projRiskCategorySort As New SortDescription
            projRiskCategorySort.PropertyName = "riskCategory"
            projRiskCategorySort.Direction = ListSortDirection.Ascending
            ' Grouping and sorting are set up before ItemsSource is assigned below.
            Me.projectRisksDataGrid.Items.SortDescriptions.Add(projRiskCategorySort)

            'Bind the list of risks to the risks datagrid.
            Me.projectRisksDataGrid.ItemsSource = riskList
        Catch ex As Exception
            ' Any failure in loading or grid setup lands here, not only GetItems, and the
            ' exception text is shown to the user.
            MessageBox.Show("Retrieving Project Risks Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Retrieving Risks Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Dispatcher.BeginInvoke(New Action(AddressOf Me.Close))
        End Try
        '============================================================================

    End Sub

    '============================================================================
    'I know it's ugly but it works and I don't care.
    Private Sub discussRiskButton_Click(sender As Object, e As RoutedEventArgs) Handles discussRiskButton.Click

        ' SelectedItem is Object, so this conversion happens at runtime; with nothing selected it
        ' yields Nothing, handled below.
        Dim selectedRiskItem As ProjectGooManager.RiskItem = Me.projectRisksDataGrid.SelectedItem

        If selectedRiskItem IsNot Nothing Then

            Dim discussionWindow As New ProjectGooRTM.Discussion(selectedRiskItem.ID, "Risk")
            ' Modal, so this window waits until the discussion closes.
            discussionWindow.ShowDialog()

        Else
            MessageBox.Show("Please Select A Risk To Discuss Before Selecting 'Discuss'.", "No Risk Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)

        End If

    End Sub
    '============================================================================

End Class
