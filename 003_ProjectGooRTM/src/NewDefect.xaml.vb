' A WPF window that gathers a new defect's details, checks the required fields, fills in the
' DefectItem the caller passed in and saves it through DefectManager. The constructor binds the
' combo boxes to setting lists, the resource list and the project names, then presets the status
' and the reporter. The save click copies every control value onto the item and closes the window
' only after the save succeeds. The caller's list and item are the same objects held here, so the
' caller sees the new defect in its list once the window closes.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ProjectGooManager

Public Class NewDefect

    ''' <summary>
    ''' The caller's defect list; the saved item is appended to this same list object.
    ''' </summary>
    Dim _defects As List(Of DefectItem)
    ''' <summary>
    ''' The item supplied by the caller; its fields are overwritten on save, and its existing
    ''' defectReporter picks the initial reporter.
    ''' </summary>
    Dim _newDefectItem As DefectItem

    Public Sub New(ByRef defects As List(Of DefectItem), ByVal _resourceItems As List(Of ResourceItem), ByVal newDefectItem As DefectItem, ByVal projects As List(Of String))
        InitializeComponent()

        _defects = defects
        _newDefectItem = newDefectItem

        'Bind Data
        newDefectStatusComboBox.ItemsSource = My.Settings.defectStatuses
        newDefectSeverityComboBox.ItemsSource = My.Settings.defectSeverity
        newDefectTypeComboBox.ItemsSource = My.Settings.defectTypes
        newDefectReproducibilityComboBox.ItemsSource = My.Settings.defectReproducibility
        newDefectOSComboBox.ItemsSource = My.Settings.defectOS
        newDefectReporterNameComboBox.ItemsSource = _resourceItems
        newDefectAssignedToComboBox.ItemsSource = _resourceItems
        newDefectProjectNameComboBox.ItemsSource = projects

        ' The status defaults to New for every new defect.
        newDefectStatusComboBox.Text = "New"
        ' Preselects the reporter by looking up the resource matching the name already on the
        ' item.
        newDefectReporterNameComboBox.SelectedItem = ListSorter.findResourceItem(newDefectItem.defectReporter, _resourceItems)

    End Sub

    Private Sub saveNewDefectButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles saveNewDefectButton.Click

        ' Uses And rather than AndAlso, so all four checks run; each one tests the displayed Text,
        ' not whether an item is selected.
        Dim newValidationCheck As Boolean = Not String.IsNullOrEmpty(newDefectProjectNameComboBox.Text) And Not String.IsNullOrEmpty(newDefectAssignedToComboBox.Text) And Not String.IsNullOrEmpty(newDefectReporterNameComboBox.Text) And Not String.IsNullOrEmpty(newDefectProjectSummaryTextBox.Text)

        If newValidationCheck Then

            'Add The _newDefectItem Values
            _newDefectItem.projBuild = newDefectProjectBuildTextBox.Text
            _newDefectItem.projName = newDefectProjectNameComboBox.SelectedItem
            ' Stores the resource's name string, not the ResourceItem itself.
            _newDefectItem.defectReporter = DirectCast(newDefectReporterNameComboBox.SelectedItem, ResourceItem).ResourceName
            _newDefectItem.defectAssignedTo = DirectCast(newDefectAssignedToComboBox.SelectedItem, ResourceItem).ResourceName
            _newDefectItem.defectStatus = newDefectStatusComboBox.Text
            _newDefectItem.severity = newDefectSeverityComboBox.Text
            _newDefectItem.defectType = newDefectTypeComboBox.Text
            _newDefectItem.reproducibility = newDefectReproducibilityComboBox.Text
            _newDefectItem.defectOS = newDefectOSComboBox.Text
            ' If no date is picked, this stores the default Date value instead of failing.
            _newDefectItem.defectReportDate = newDefectReportDatePicker.SelectedDate.GetValueOrDefault()
            _newDefectItem.defectSummary = newDefectProjectSummaryTextBox.Text
            _newDefectItem.defectDesc = newDefectDescriptionTextBox.Text
            _newDefectItem.defectReproduceSteps = newDefectReproduceStepsTextBox.Text
            _newDefectItem.defectAdditionalInfo = newDefectAdditionalInfoTextBox.Text
            _newDefectItem.defectTaskID = newDefectLinkTextBox.Text

            'Save The New _newDefectItem As Implemented by DefectManager
            Try
                Cursor = Cursors.Wait
                Dim manager As DefectManager = New DefectManager()
                manager.SaveItem(_newDefectItem)
                ' Runs only after SaveItem returns, so a failed save leaves the list unchanged and
                ' the window open for another try.
                _defects.Add(_newDefectItem)
                Me.Close()
            Catch ex As Exception
                MessageBox.Show("Saving This New Defect Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Saving Defect Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Finally
                ' Restores the cursor whether the save succeeded or not.
                Cursor = Nothing
            End Try

        Else
            MessageBox.Show("Project Name, Defect Reporter, Assigned To and Defect Summary Are Required Fields. Please Enter In Required Data and Retry 'Save'.", "Missing Required Fields", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If


    End Sub

    Private Sub newDefectTaskLinkComboBox_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles newDefectTaskLinkComboBox.SelectionChanged
        ' Builds the link text saved as defectTaskID, for example a task named Login gives its
        ' taskGuid followed by " | Login".
        newDefectLinkTextBox.Text = DirectCast(newDefectTaskLinkComboBox.SelectedItem, TaskItem).taskGuid & " | " & DirectCast(newDefectTaskLinkComboBox.SelectedItem, TaskItem).taskName
    End Sub
End Class
