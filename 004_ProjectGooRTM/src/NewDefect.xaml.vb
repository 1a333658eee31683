Imports System.Windows
Imports System.Windows.Controls

Imports ProjectGooManager

''' <summary>
''' This Object Provides The User Controls And Data Forms Required For The User To Create A New Defect Record 
''' Presented As A WPF Window
''' </summary>
''' <remarks></remarks>
Partial Public Class NewDefect


    'Private Classes Only WPF Window Specific Variables
    Private _newDefectItem As DefectItem

    Public Sub New(newDefectItem As DefectItem)
        ' This call is required by the designer.
        InitializeComponent()

        _newDefectItem = newDefectItem

        'Load Defect Statuses
        newDefectStatusComboBox.ItemsSource = My.Settings.defectStatuses

        'Load Defect Severity Settings
        newDefectSeverityComboBox.ItemsSource = My.Settings.defectSeverity

        'Load Defect Types
        newDefectTypeComboBox.ItemsSource = My.Settings.defectTypes

        'Load Defect Reproducitbility Options
        newDefectReproducibilityComboBox.ItemsSource = My.Settings.defectReproducibility

        'Load OS List
        newDefectOSComboBox.ItemsSource = My.Settings.defectOS

        'Load Tasks List - Verify All Added Tasks From Active Project Only 
        'Strategic Initiatives & Other Stage Gate Projects Can Be Added Later Via The Edit Defect Window (User Can Add As Many Tasks As Required) 
        Dim tskManager As New ProjectGooManager.ProjectManager

        If Not (String.IsNullOrEmpty(tskManager.GetActiveProject)) Then
            Dim tskList = tskManager.GetAllTasks
            newDefectTaskLinkComboBox.ItemsSource = tskList
        Else
            ' With no active project the task list is never loaded, so the link text stays empty
            ' unless typed in by hand.
            newDefectTaskLinkComboBox.IsEnabled = False
        End If

        'Load Resource List
        Dim authManager As New AuthManager 'This Call Is Needed To Populate The Persons Name In My.Settings
        Dim resourceManager As New ResourceManager
        Dim resourceItemList As List(Of ResourceItem) = resourceManager.GetItems(True)
        newDefectReporterNameComboBox.ItemsSource = resourceItemList
        ' Both boxes share one list instance, while each still keeps its own selection.
        newDefectAssignedToComboBox.ItemsSource = resourceItemList

        'Load Project List
        Dim prtManager As New PortfolioManager
        Dim prtItemList As List(Of PortfolioItem) = prtManager.GetItems("", True)
        newDefectProjectNameComboBox.ItemsSource = prtItemList

        'Setting Default Values For Defect Status & Defect Report Date
        newDefectStatusComboBox.Text = "New"
        ' Report date defaults to the current date and time.
        newDefectReportDatePicker.SelectedDate = System.DateTime.Now

        'Selecting The Project Item And Defect Reporter Item If Applicable
        newDefectProjectNameComboBox.SelectedItem = ListSorter.findPortfolioItem(newDefectItem.projName, prtItemList)
        newDefectReporterNameComboBox.SelectedItem = ListSorter.findResourceItem(newDefectItem.defectReporter, _
            resourceItemList)

    End Sub

    ''' <summary>
    ''' For Event saveNewDefectButton_Click
    ''' Sends The New Defect Information To The Manager "DefectManager.vb" For Processing and Storage In The Proper Repository
    ''' and Closes The Defect Item Edit Detail Window Once Finished With The Save Process
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub saveNewDefectButton_Click(sender As Object, e As RoutedEventArgs) Handles saveNewDefectButton.Click

        ' These checks read each box's displayed Text, so the DirectCast of SelectedItem below
        ' relies on a selected item standing behind every non-empty Text. The report date must be
        ' picked, since its value is read below. All five conditions are always evaluated because
        ' And does not short-circuit.
        If Not String.IsNullOrEmpty(newDefectProjectNameComboBox.Text) And _
                Not String.IsNullOrEmpty(newDefectAssignedToComboBox.Text) And _
                Not String.IsNullOrEmpty(newDefectReporterNameComboBox.Text) And _
                Not String.IsNullOrEmpty(newDefectProjectSummaryTextBox.Text) And _
                newDefectReportDatePicker.SelectedDate.HasValue Then

            'Need This Additional Code to Enable Saving Build Info User Only Entered When Creating This Particular Defect Item 
            _newDefectItem.projBuild = newDefectProjectBuildTextBox.Text

            'Adding Required Fields
            _newDefectItem.projName = DirectCast(newDefectProjectNameComboBox.SelectedItem, PortfolioItem).ProjName
            _newDefectItem.defectReporter = DirectCast(newDefectReporterNameComboBox.SelectedItem, ResourceItem).ResourceName
            _newDefectItem.defectAssignedTo = DirectCast(newDefectAssignedToComboBox.SelectedItem, ResourceItem).ResourceName
            ' Status defaults to "New" from the constructor. Severity, type, reproducibility and
            ' OS are optional and may be saved as empty strings.
            _newDefectItem.defectStatus = newDefectStatusComboBox.Text
            _newDefectItem.severity = newDefectSeverityComboBox.Text
            _newDefectItem.defectType = newDefectTypeComboBox.Text
            _newDefectItem.reproducibility = newDefectReproducibilityComboBox.Text
            _newDefectItem.defectOS = newDefectOSComboBox.Text
            _newDefectItem.defectReportDate = newDefectReportDatePicker.SelectedDate.Value
            _newDefectItem.defectSummary = newDefectProjectSummaryTextBox.Text
            _newDefectItem.defectDesc = newDefectDescriptionTextBox.Text
            _newDefectItem.defectReproduceSteps = newDefectReproduceStepsTextBox.Text
            _newDefectItem.defectAdditionalInfo = newDefectAdditionalInfoTextBox.Text
            ' The whole link text is stored here, for example "guid | name", or an empty string
            ' when no task was picked or task linking was disabled.
            _newDefectItem.defectTaskID = newDefectLinkTextBox.Text


            'Sending To The DefectManager
            Try
                Dim defectManager As New DefectManager
                defectManager.SaveItem(_newDefectItem)

                ' The window closes only after SaveItem returns. If it throws, the window stays
                ' open with the entered data so the user can correct it and save again.
                Me.Close()
            Catch ex As Exception
                'Let User Know Something Has Gone Wrong During The Save Process 
                Dim userMessage As String = "Saving This New Defect Has Failed. Please Review The Message Below And " + _
                    "Try Again." + Environment.NewLine + _
                    Environment.NewLine + ex.Message
                Dim userMessageCaption As String = "Saving Defect Failed"
                MessageBox.Show(userMessage, userMessageCaption, MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            End Try
        Else
            'One Or More Required Fields Are Empty, Let User Know 
            Dim userMessage As String = "Project Name, Defect Reporter, Assigned To, Report Date and Defect Summary Are Required Fields. " + _
                "Please Enter In Required Data and Retry 'Save'."
            Dim userMessageCaption As String = "Missing Required Fields"
            MessageBox.Show(userMessage, userMessageCaption, MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If

    End Sub


    Private Sub newDefectTaskLinkComboBox_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles newDefectTaskLinkComboBox.SelectionChanged
        ' Builds "taskGuid | taskName" for the link box, and save stores this as the task ID. With
        ' taskGuid "abc" and taskName "Login", the text is "abc | Login".
        newDefectLinkTextBox.Text = DirectCast(newDefectTaskLinkComboBox.SelectedItem, TaskItem).taskGuid + " | " + DirectCast(newDefectTaskLinkComboBox.SelectedItem, TaskItem).taskName

    End Sub

End Class
