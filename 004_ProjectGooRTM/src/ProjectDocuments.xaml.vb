' Lists the active project's workspace documents in a grid sorted by document name, and lets the
' user add, edit, delete, open or discuss them. Each refresh asks a new ProjectManager for the
' active project and a new WorkSpaceManager for that project's items, then rebinds the grid to the
' fresh list. New and Edit open modal forms whose Unloaded event is wired to editDocumentClosing,
' so the list reloads once the form goes away. Delete reloads inline after a successful
' DeleteItem. Open and discuss act on the selected item without changing the list.
Imports System.Windows
Imports ProjectGooManager
Imports Xceed.Wpf.DataGrid
Imports System.ComponentModel

Public Class ProjectDocuments
    ''' <summary>
    ''' Replaced, not mutated, on every reload, and the grid is rebound to each new list.
    ''' </summary>
    Dim _projectDocuments As List(Of WorkSpaceItem)

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        Dim _workSpaceManager As New WorkSpaceManager
        Dim _projectManager As New ProjectManager

        Try
            _projectDocuments = _workSpaceManager.GetItems(_projectManager.GetActiveProject())
        Catch ex As Exception
            MessageBox.Show("Retrieving Project Documents Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Retrieving Documents Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            ' Queued rather than called directly, so the close runs after construction finishes.
            ' The early exit skips sorting and binding.
            Dispatcher.BeginInvoke(New Action(AddressOf Me.Close))
            Exit Sub
        End Try

        ' No grouping is added here, unlike the portfolio view; rows are only sorted by
        ' DocumentName ascending.
        Dim dataGridSort As New SortDescription
        dataGridSort.PropertyName = "DocumentName"
        dataGridSort.Direction = ListSortDirection.Ascending
        projectDocumentsDataGrid.Items.SortDescriptions.Add(dataGridSort)

        projectDocumentsDataGrid.ItemsSource = _projectDocuments

    End Sub

    Private Sub newProjectDocumentsButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles newProjectDocumentsButton.Click
        Dim newDocumentForm As NewDocument = New NewDocument
        ' The handler is attached before ShowDialog, so the grid reloads when the form unloads
        ' whether or not a document was actually added.
        AddHandler newDocumentForm.Unloaded, AddressOf editDocumentClosing
        newDocumentForm.ShowDialog()
    End Sub

    Private Sub deleteProjectDocumentsButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles deleteProjectDocumentsButton.Click
        Dim selectedDocument As WorkSpaceItem = CType(projectDocumentsDataGrid.SelectedItem, WorkSpaceItem)

        If Not selectedDocument Is Nothing Then
            Dim _workSpaceManager As New WorkSpaceManager
            Try
                ' If DeleteItem throws, the reload below is skipped and the grid keeps showing the
                ' old list. A failure while reloading also lands in the same deletion message.
                _workSpaceManager.DeleteItem(selectedDocument)

                ' Update Display Of Project Documents
                Dim _projectManager As New ProjectManager
                _projectDocuments = _workSpaceManager.GetItems(_projectManager.GetActiveProject())
                projectDocumentsDataGrid.ItemsSource = _projectDocuments
            Catch ex As Exception
                MessageBox.Show("Deleting This Document Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Deleting Document Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            End Try
        Else
            MessageBox.Show("Please Select A Document To Delete Before Selecting 'Delete'.", "No Document Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub

    Private Sub editDocumentClosing(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Clearing the source first makes the later assignment a real change. The grid therefore
        ' resets even when the failed-load path rebinds the same list object it already had.
        projectDocumentsDataGrid.ItemsSource = Nothing

        Dim _workSpaceManager As New WorkSpaceManager
        Dim _projectManager As New ProjectManager
        Try
            _projectDocuments = _workSpaceManager.GetItems(_projectManager.GetActiveProject())
        Catch ex As Exception
            MessageBox.Show("Retrieving Project Documents Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Retrieving Documents Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
        End Try
        ' This also runs after a failed load, rebinding whatever list was held before. A failed
        ' reload thus restores the previous rows rather than leaving the grid empty.
        projectDocumentsDataGrid.ItemsSource = _projectDocuments
    End Sub

    Private Sub editProjectDocumentsButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles editProjectDocumentsButton.Click
        ' The whole edit path is guarded, including building the EditDocument form. Any exception
        ' is shown with its stack trace instead of the usual worded message.
        Try
            Dim selectedDocument As WorkSpaceItem = CType(projectDocumentsDataGrid.SelectedItem, WorkSpaceItem)

            If Not selectedDocument Is Nothing Then
                Dim editDocumentForm As EditDocument = New EditDocument(selectedDocument)
                AddHandler editDocumentForm.Unloaded, AddressOf editDocumentClosing
                editDocumentForm.ShowDialog()
            Else
                MessageBox.Show("Please Select A Document To Edit Before Selecting 'Edit'.", "No Document Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message & "  " & ex.StackTrace)
        End Try
    End Sub

    Private Sub openProjectDocumentsButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles openProjectDocumentsButton.Click
        Dim psi As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo()
        Dim documentLink As String

        ' Shell execute hands DocumentLink to the program registered for its type instead of
        ' starting it as an executable.
        psi.UseShellExecute = True

        Dim selectedDocument As WorkSpaceItem = CType(projectDocumentsDataGrid.SelectedItem, WorkSpaceItem)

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

    Private Sub discussProjectDocumentsButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles discussProjectDocumentsButton.Click
        Dim selectedDocument As WorkSpaceItem = CType(projectDocumentsDataGrid.SelectedItem, WorkSpaceItem)

        If Not selectedDocument Is Nothing Then
            ' Keyed by the document's ID and the kind "Document". The modal dialog blocks this
            ' window, and the list is not reloaded afterwards.
            Dim discussionForm As New Discussion(selectedDocument.ID, "Document")
            discussionForm.ShowDialog()
        Else
            MessageBox.Show("Please Select A Document To Discuss Before Selecting 'Discuss'.", "No Document Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub
End Class
