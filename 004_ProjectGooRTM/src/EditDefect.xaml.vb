' Lets the user edit an existing DefectItem in a window. The constructor fills the combo boxes
' from lists in My.Settings and from the resource, portfolio and project managers, then copies the
' defect's fields into the controls. The Save handler copies the control values back onto that
' same DefectItem object, checking required fields in three stages, and passes it to
' DefectManager.SaveItem before closing. Choosing a task writes its guid and name into the link
' text box, and that text is what gets saved as defectTaskID.
Imports System.Windows
Imports ProjectGooManager

''' <summary>
''' Interaction logic for EditDefect.xaml.  Pull from all the lists in my settings.
''' </summary>
Partial Public Class EditDefect
    Inherits System.Windows.Window

    ''' <summary>
    ''' The caller's DefectItem is kept by reference, so Save changes that object in place.
    ''' </summary>
    Private _editDefect As DefectItem

    Public Sub New(ByVal editDefect As DefectItem)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _editDefect = editDefect

        ' These combo boxes are bound to settings lists and loaded by Text. A value that is not in
        ' the list still shows as text.
        editDefectStatusComboBox.ItemsSource = My.Settings.defectStatuses

        editDefectSeverityComboBox.ItemsSource = My.Settings.defectSeverity

        editDefectTypeComboBox.ItemsSource = My.Settings.defectTypes

        editDefectReproducibilityComboBox.ItemsSource = My.Settings.defectReproducibility

        editDefectOSComboBox.ItemsSource = My.Settings.defectOS

        Dim auth As New AuthManager

        Dim resourceManager As New ResourceManager

        Dim resources As List(Of ResourceItem) = resourceManager.GetItems(True)
        ' One list instance backs both the reporter and assignee combo boxes. The lookups at the
        ' end of the constructor search this same list, so the objects they return can be
        ' selected.
        editDefectReporterNameComboBox.ItemsSource = resources

        editDefectAssignedToComboBox.ItemsSource = resources


        Dim portMan As New PortfolioManager

        Dim portfolios As List(Of PortfolioItem) = portMan.GetItems("", True)
        editDefectProjectNameComboBox.ItemsSource = portfolios


        Dim projMan As New ProjectManager

        ' Tasks are only listed when a project is active. Otherwise the task combo is disabled,
        ' but the link text box still shows and saves the stored task ID.
        If Not String.IsNullOrEmpty(projMan.GetActiveProject) Then

            Dim tasks As List(Of TaskItem) = projMan.GetAllTasks

            editDefectTaskLinkComboBox.ItemsSource = tasks

        Else
            editDefectTaskLinkComboBox.IsEnabled = False

        End If

        editDefectStatusComboBox.Text = editDefect.defectStatus

        editDefectReportDatePicker.SelectedDate = editDefect.defectReportDate

        ' The portfolio is matched by name through ListSorter against the list bound above. The
        ' selection is an item from that list, not a new object.
        editDefectProjectNameComboBox.SelectedItem = ListSorter.findPortfolioItem(editDefect.projName, portfolios)

        editDefectAssignedToComboBox.SelectedItem = ListSorter.findResourceItem(editDefect.defectAssignedTo, resources)

        editDefectReporterNameComboBox.SelectedItem = ListSorter.findResourceItem(editDefect.defectReporter, resources)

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


    End Sub

    Private Sub saveEditDefectButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles saveEditDefectButton.Click

        ' The build is written before any check. If a later check fails, this value and the others
        ' set before it stay on the DefectItem.
        _editDefect.projBuild = editDefectProjectBuildTextBox.Text

        ' This checks the visible Text, but the saved value is the ProjName of the selected
        ' PortfolioItem.
        If Not String.IsNullOrEmpty(editDefectProjectNameComboBox.Text) Then

            _editDefect.projName = CType(editDefectProjectNameComboBox.SelectedItem, PortfolioItem).ProjName

        Else
            MessageBox.Show("Project Name, Defect Reporter, Assigned To, Report Date and Defect Summary Are Required Fields. Please Enter In Required Data and Retry 'Save'.", _
                            "Missing Required Fields", _
                            MessageBoxButton.OK, _
                            MessageBoxImage.Error)
            Exit Sub
        End If

        ' These fields come from settings-backed combo boxes and are copied as plain text, with no
        ' check.
        _editDefect.defectStatus = editDefectStatusComboBox.Text
        _editDefect.severity = editDefectSeverityComboBox.Text
        _editDefect.defectType = editDefectTypeComboBox.Text
        _editDefect.reproducibility = editDefectReproducibilityComboBox.Text
        _editDefect.defectOS = editDefectOSComboBox.Text

        ' Reporter, assignee and report date must all be chosen; any one empty stops the save.
        If Not String.IsNullOrEmpty(editDefectAssignedToComboBox.Text) And Not String.IsNullOrEmpty(editDefectReporterNameComboBox.Text) And editDefectReportDatePicker.SelectedDate.HasValue Then

            ' Only ResourceName is stored, so the constructor must find the item again by name
            ' when the defect is reopened.
            _editDefect.defectReporter = CType(editDefectReporterNameComboBox.SelectedItem, ResourceItem).ResourceName

            _editDefect.defectAssignedTo = CType(editDefectAssignedToComboBox.SelectedItem, ResourceItem).ResourceName
        Else
            MessageBox.Show("Project Name, Defect Reporter, Assigned To, Report Date and Defect Summary Are Required Fields. Please Enter In Required Data and Retry 'Save'.", _
                            "Missing Required Fields", _
                            MessageBoxButton.OK, _
                            MessageBoxImage.Error)
            Exit Sub
        End If

        ' SelectedDate is nullable; the check above ensures it has a value by this point.
        _editDefect.defectReportDate = editDefectReportDatePicker.SelectedDate

        _editDefect.defectSummary = editDefectProjectSummaryTextBox.Text


        _editDefect.defectDesc = editDefectDescriptionTextBox.Text
        _editDefect.defectReproduceSteps = editDefectReproduceStepsTextBox.Text
        _editDefect.defectAdditionalInfo = editDefectAdditionalInfoTextBox.Text
        _editDefect.defectTaskID = editDefectLinkTextBox.Text

        ' The summary is checked only after every other field has been written to the DefectItem.
        If Not String.IsNullOrEmpty(editDefectProjectSummaryTextBox.Text) Then

            Try
                ' Save the defect to settings
                Dim defectMan As New DefectManager

                defectMan.SaveItem(_editDefect)

                ' Close the edit defect window
                Me.Close()

            Catch ex As Exception
                ' DefaultDesktopOnly shows the box on the default desktop, and it is not owned by
                ' this window.
                MessageBox.Show("Updating This Defect Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, _
                                "Updating Defect Failed", _
                                MessageBoxButton.OK, MessageBoxImage.Error, _
                                MessageBoxResult.OK, _
                                MessageBoxOptions.DefaultDesktopOnly)
            End Try
        Else
            MessageBox.Show("Project Name, Defect Reporter, Assigned To, Report Date and Defect Summary Are Required Fields. Please Enter In Required Data and Retry 'Save'.", _
                            "Missing Required Fields", _
                            MessageBoxButton.OK, _
                            MessageBoxImage.Error)

        End If

    End Sub

    Private Sub editDefectTaskLinkComboBox_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles editDefectTaskLinkComboBox.SelectionChanged

        ' Builds the stored link text as guid, then " | ", then name. For example, guid "7f3a" and
        ' name "Build UI" give "7f3a | Build UI".
        editDefectLinkTextBox.Text = CType(editDefectTaskLinkComboBox.SelectedItem, TaskItem).taskGuid & " | " & CType(editDefectTaskLinkComboBox.SelectedItem, TaskItem).taskName

    End Sub


End Class
