' Shows workspace documents in a grid grouped by project name and sorted by document name, and
' lets the user open or discuss the selected one. The constructor loads the list and binds it
' once. Both button handlers read the grid's selected WorkSpaceItem, and neither reloads the list.
Imports System.Windows
Imports ProjectGooManager
Imports Xceed.Wpf.DataGrid
Imports System.ComponentModel

Public Class PortfolioDocuments
    Dim _portfolioDocuments As List(Of WorkSpaceItem)

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        Dim _workSpaceManager As New WorkSpaceManager

        Try
            _portfolioDocuments = _workSpaceManager.GetItems("")
        Catch ex As Exception
            MessageBox.Show("Retrieving Project Documents Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Retrieving Documents Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            ' Close is queued on the dispatcher rather than called directly, so it runs after the
            ' constructor returns. The early exit below leaves the grid unbound and ungrouped.
            Dispatcher.BeginInvoke(New Action(AddressOf Me.Close))
            Exit Sub
        End Try
        ' Grouping by Project
        Dim projGroupDesc As New DataGridGroupDescription()
        ' Rows are grouped by each item's projName property, with every group expanded when first
        ' shown.
        projGroupDesc.PropertyName = "projName"
        Dim projGroupConfig As New GroupConfiguration()
        projGroupConfig.InitiallyExpanded = True
        projGroupDesc.GroupConfiguration = projGroupConfig
        portfolioDocumentsDataGrid.Items.GroupDescriptions.Add(projGroupDesc)

        ' Within each group, rows are ordered by DocumentName from A to Z.
        Dim dataGridSort As New SortDescription
        dataGridSort.PropertyName = "DocumentName"
        dataGridSort.Direction = ListSortDirection.Ascending
        portfolioDocumentsDataGrid.Items.SortDescriptions.Add(dataGridSort)

        portfolioDocumentsDataGrid.ItemsSource = _portfolioDocuments

    End Sub

    Private Sub openPortfolioDocumentsButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles openPortfolioDocumentsButton.Click
        Dim psi As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo()
        Dim documentLink As String

        ' Shell execute hands DocumentLink to the program registered for its type rather than
        ' starting it as an executable.
        psi.UseShellExecute = True

        Dim selectedDocument As WorkSpaceItem = CType(portfolioDocumentsDataGrid.SelectedItem, WorkSpaceItem)

        ' With no selected row the cast yields Nothing, so the user is asked to pick one and
        ' nothing is launched.
        If Not selectedDocument Is Nothing Then
            documentLink = selectedDocument.DocumentLink
            psi.FileName = documentLink

            Try
                Process.Start(psi)
            Catch ex As Exception
                MessageBox.Show("Opening This Document Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Opening Document Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            End Try
        Else
            MessageBox.Show("Please Select A Document To Open Before Selecting 'Open'.", "No Document Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub

    Private Sub discussPortfolioDocumentsButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles discussPortfolioDocumentsButton.Click
        Dim selectedDocument As WorkSpaceItem = CType(portfolioDocumentsDataGrid.SelectedItem, WorkSpaceItem)

        If Not selectedDocument Is Nothing Then
            ' The discussion is keyed by the document's ID plus the kind string "Document".
            ' ShowDialog blocks this window until the discussion closes.
            Dim discussionForm As New Discussion(selectedDocument.ID, "Document")
            discussionForm.ShowDialog()
        Else
            MessageBox.Show("Please Select A Document To Discuss Before Selecting 'Discuss'.", "No Document Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub
End Class
