Imports System.Windows
Imports ProjectGooManager
Imports Xceed.Wpf.DataGrid

''' <summary>
''' Window listing the workspace documents that belong to the given projects, sorted by name, which
''' opens the selected document through the shell.
''' </summary>
Public Class ProjectDocuments

    Private _projectDocuments As New List(Of WorkSpaceItem)

    ''' <summary>
    ''' projects must not be Nothing whenever retrieval returns items, because the filter loop
    ''' enumerates it.
    ''' </summary>
    Public Sub New(ByVal projects As List(Of String))

        ' This call is required by the designer.
        InitializeComponent()

        Dim wsManager As New WorkSpaceManager()
        Dim prjMngr As New ProjectManager
        Dim authMngr As New AuthManager

        Dim workSpaceItems As List(Of WorkSpaceItem) = Nothing

        Try
            workSpaceItems = wsManager.GetItems("")
        Catch ex As Exception
            MessageBox.Show("Retrieving Project Documents Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Retrieving Documents Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            ' Close is only posted to the dispatcher, so the constructor carries on:
            ' workSpaceItems stays Nothing, the filter is skipped and the grid binds an empty
            ' list.
            Dispatcher.BeginInvoke(New Action(AddressOf Me.Close))
        End Try

        'just show team projects
        If workSpaceItems IsNot Nothing Then
            For Each item In workSpaceItems
                For Each project In projects
                    ' A document is added once per equal entry in projects, so a repeated project
                    ' name duplicates its rows; for example, projects {"A","A"} shows each A
                    ' document twice.
                    If item.projName = project Then
                        _projectDocuments.Add(item)
                    End If
                Next
            Next
        End If

        Dim documentNameSort As New ComponentModel.SortDescription
        documentNameSort.PropertyName = "DocumentName"
        documentNameSort.Direction = ComponentModel.ListSortDirection.Ascending

        ' Sorting by DocumentName replaces the workspace order that the filter loop kept.
        projectDocumentsDataGrid.Items.SortDescriptions.Add(documentNameSort)
        projectDocumentsDataGrid.ItemsSource = _projectDocuments

    End Sub

    Private Sub openProjectDocumentsButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles openProjectDocumentsButton.Click

        Dim info As New System.Diagnostics.ProcessStartInfo()
        ' With shell execute, DocumentLink is handed to the shell, which opens it with whatever
        ' handler is registered for that path or link.
        info.UseShellExecute = True
        Dim selectedDocument As WorkSpaceItem = projectDocumentsDataGrid.SelectedItem

        If selectedDocument IsNot Nothing Then

            info.FileName = selectedDocument.DocumentLink
            System.Diagnostics.Process.Start(info)

        Else
            MessageBox.Show("Please Select A Document To Open Before Selecting 'Open'.", "No Document Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, Nothing)

        End If

    End Sub

    ''' <summary>
    ''' Double-click repeats the button's open logic on the current selection, so a change to one
    ''' handler must be copied to the other.
    ''' </summary>
    Private Sub projectDocumentsDataGrid_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles projectDocumentsDataGrid.MouseDoubleClick

        Dim info As New System.Diagnostics.ProcessStartInfo()
        info.UseShellExecute = True
        Dim selectedDocument As WorkSpaceItem = projectDocumentsDataGrid.SelectedItem

        If selectedDocument IsNot Nothing Then

            info.FileName = selectedDocument.DocumentLink
            System.Diagnostics.Process.Start(info)

        Else
            MessageBox.Show("Please Select A Document To Open Before Selecting 'Open'.", "No Document Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, Nothing)

        End If

    End Sub
End Class
