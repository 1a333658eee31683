' A WPF dialog that loads an existing DefectItem into its controls, lets the user change it, and
' writes the values back into that same object before passing it to DefectManager.SaveItem. The
' constructor fills the choice lists and selects the defect's current values. The save handler
' checks the required fields in a fixed order and stops at the first one that fails. Fields
' assigned before a failed check stay changed on the caller's object.
Imports System.Windows
Imports System.Windows.Controls
Imports ProjectGooManager

Public Class EditDefect
    ''' <summary>
    ''' Holds the caller's instance; saving writes into it directly.
    ''' </summary>
    Private _editDefect As DefectItem

    Public Sub New(editDefect As DefectItem, _projects As List(Of String))

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _editDefect = editDefect

        ' These lists come from user settings, and the matching values below are set through Text,
        ' so they round-trip as plain strings.
        editDefectStatusComboBox.ItemsSource = My.Settings.defectStatuses
        editDefectSeverityComboBox.ItemsSource = My.Settings.defectSeverity
        editDefectTypeComboBox.ItemsSource = My.Settings.defectTypes
        editDefectReproducibilityComboBox.ItemsSource = My.Settings.defectReproducibility
        editDefectOSComboBox.ItemsSource = My.Settings.defectOS

        Dim _authMan As New AuthManager
        Dim _resMan As New ResourceManager
        ' Both person boxes share this one list, so a selected item in either is always one of
        ' these ResourceItem objects.
        Dim _resList As List(Of ResourceItem) = _resMan.GetItems(True)
        editDefectReporterNameComboBox.ItemsSource = _resList
        editDefectAssignedToComboBox.ItemsSource = _resList
        editDefectProjectNameComboBox.ItemsSource = _projects

        editDefectStatusComboBox.Text = editDefect.defectStatus
        editDefectReportDatePicker.SelectedDate = editDefect.defectReportDate
        editDefectProjectNameComboBox.SelectedItem = editDefect.projName
        ' SelectedItem needs an object from the ItemsSource, so the stored name string is mapped
        ' to its ResourceItem in _resList first.
        editDefectAssignedToComboBox.SelectedItem = ListSorter.findResourceItem(editDefect.defectAssignedTo, _resList)
        editDefectReporterNameComboBox.SelectedItem = ListSorter.findResourceItem(editDefect.defectReporter, _resList)
        editDefectSeverityComboBox.Text = editDefect.severity
        editDefectTypeComboBox.Text = editDefect.defectType
        editDefectReproducibilityComboBox.Text = editDefect.reproducibility
        editDefectOSComboBox.Text = editDefect.defectOS
        editDefectProjectBuildTextBox.Text = editDefect.projBuild
        editDefectProjectSummaryTextBox.Text = editDefect.defectSummary
        editDefectDescriptionTextBox.Text = editDefect.defectDesc
        editDefectReproduceStepsTextBox.Text = editDefect.defectReproduceSteps
        editDefectAdditionalInfoTextBox.Text = editDefect.defectAdditionalInfo
        editDefectLinkTextBox.Text = editDefect.defectTaskID

        ' Project, reporter and task link stay locked, so the assignee is the only person or
        ' project field the user can change.
        editDefectTaskLinkComboBox.IsEnabled = False
        editDefectProjectNameComboBox.IsEnabled = False
        editDefectAssignedToComboBox.IsEnabled = True
        editDefectReporterNameComboBox.IsEnabled = False
    End Sub

    Private Sub saveEditDefectButton_Click(sender As Object, e As RoutedEventArgs) Handles saveEditDefectButton.Click
        ' The build value is written before any check, so it stays on the object even if a later
        ' check exits.
        _editDefect.projBuild = editDefectProjectBuildTextBox.Text

        If Not String.IsNullOrEmpty(editDefectProjectNameComboBox.Text) Then
            ' The check uses the box's Text, but the saved value is the SelectedItem converted
            ' with CStr.
            _editDefect.projName = CStr(editDefectProjectNameComboBox.SelectedItem)
        Else
            MessageBox.Show("Project Name, Defect Reporter, Assigned To and Defect Summary Are Required Fields. Please Enter In Required Data and Retry 'Save'.", "Missing Required Fields", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
            Exit Sub
        End If
        ' And evaluates both sides. Reporter and assignee are accepted only together, and each is
        ' saved as its ResourceItem's ResourceName.
        If Not String.IsNullOrEmpty(editDefectAssignedToComboBox.Text) And Not String.IsNullOrEmpty(editDefectReporterNameComboBox.Text) Then
            _editDefect.defectReporter = DirectCast(editDefectReporterNameComboBox.SelectedItem, ResourceItem).ResourceName
            _editDefect.defectAssignedTo = DirectCast(editDefectAssignedToComboBox.SelectedItem, ResourceItem).ResourceName
        Else
            MessageBox.Show("Project Name, Defect Reporter, Assigned To and Defect Summary Are Required Fields. Please Enter In Required Data and Retry 'Save'.", "Missing Required Fields", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
            Exit Sub
        End If

        _editDefect.defectStatus = editDefectStatusComboBox.Text
        _editDefect.severity = editDefectSeverityComboBox.Text
        _editDefect.defectType = editDefectTypeComboBox.Text
        _editDefect.reproducibility = editDefectReproducibilityComboBox.Text
        _editDefect.defectOS = editDefectOSComboBox.Text
        ' A cleared date picker yields the default DateTime value instead of Nothing.
        _editDefect.defectReportDate = editDefectReportDatePicker.SelectedDate.GetValueOrDefault()
        _editDefect.defectSummary = editDefectProjectSummaryTextBox.Text
        _editDefect.defectDesc = editDefectDescriptionTextBox.Text
        _editDefect.defectReproduceSteps = editDefectReproduceStepsTextBox.Text
        _editDefect.defectAdditionalInfo = editDefectAdditionalInfoTextBox.Text
        _editDefect.defectTaskID = editDefectLinkTextBox.Text

        ' A failed check above has already returned, so the summary check is the last one
        ' before the back end is called.
        If Not String.IsNullOrEmpty(editDefectProjectSummaryTextBox.Text) Then
            Try
                ' The wait cursor is shown only around the back-end call and is always reset in
                ' Finally.
                Cursor = System.Windows.Input.Cursors.Wait
                Dim _defectMgr As New DefectManager
                _defectMgr.SaveItem(_editDefect)
                ' The dialog closes only after SaveItem returns, so on an exception it stays open
                ' with the edits in place for a retry.
                Close()
            Catch ex As Exception
                ' The exception text is appended after two blank lines so the user sees why the
                ' update failed.
                MessageBox.Show("Updating This Defect Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Updating Defect Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Finally
                ' Setting Cursor to Nothing drops the window override and returns to the normal
                ' cursor.
                Cursor = Nothing
            End Try
        Else
            MessageBox.Show("Project Name, Defect Reporter, Assigned To and Defect Summary Are Required Fields. Please Enter In Required Data and Retry 'Save'.", "Missing Required Fields", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub

    Private Sub editDefectTaskLinkComboBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles editDefectTaskLinkComboBox.SelectionChanged
        ' Builds the link as the task guid, " | ", then the task name. For example, guid g1 and
        ' name Login give "g1 | Login".
        editDefectLinkTextBox.Text = DirectCast(editDefectTaskLinkComboBox.SelectedItem, TaskItem).taskGuid & " | " & DirectCast(editDefectTaskLinkComboBox.SelectedItem, TaskItem).taskName
    End Sub
End Class
