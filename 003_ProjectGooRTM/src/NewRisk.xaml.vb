' Collects a new risk's details in a WPF window, checks that the required fields are filled,
' copies the form onto the RiskItem the caller handed in, saves it through RiskManager and appends
' it to the caller's list before closing. The constructors store the list and the risk and fill
' the drop-downs. The Save click handler later reads both of them back. The one-argument
' constructor builds its own resource and project lists and preselects the risk's project.
#Region ". . . Imports . . ."
Imports System.Windows
Imports System.Windows.Controls

Imports ProjectGooManager
#End Region
#Region ". . . Namespace . . ."
#End Region
#Region ". . . Partial Class . . ."
Partial Public Class NewRisk
#End Region
#Region ". . . NewRisk Variable Declaration . . ."
    ''' <summary>
    ''' Holds the same list object the caller passed. The save handler adds the risk to it only
    ''' after SaveItem returns, so a failed save leaves the list unchanged.
    ''' </summary>
    Private _risks As List(Of RiskItem)
    ''' <summary>
    ''' Edited in place, so the caller sees every field the form writes. An empty probability or
    ''' cost keeps whatever value the caller had already set.
    ''' </summary>
    Private _newRisk As RiskItem
#End Region
#Region ". . . Subroutine: New NewRisk . . ."
    Public Sub New(ByRef risks As List(Of RiskItem), _resourceItems As List(Of ResourceItem), newRisk As RiskItem, projects As List(Of String))
        ' This call is required by design.
        InitializeComponent()
        _risks = risks
        _newRisk = newRisk

        ' set status drop downs initial value here
        Me.newRiskStatusComboBox.ItemsSource = My.Settings.riskStatus
        Me.newRiskCategoryComboBox.ItemsSource = My.Settings.riskCategory
        Me.newRiskImpactComboBox.ItemsSource = My.Settings.riskImpact

        'disabling combobox at form load
        Me.newRiskTaskLinkComboBox.IsEnabled = False


        Me.newRiskProjectNameComboBox.ItemsSource = projects
        ' Reporter and owner are bound to ResourceItem objects rather than names. The save handler
        ' therefore casts SelectedItem back to ResourceItem to read ResourceName.
        Me.newRiskReporterNameComboBox.ItemsSource = _resourceItems
        Me.newRiskOwnerComboBox.ItemsSource = _resourceItems
        Me.newRiskStatusComboBox.Text = "Active"
        ' Preselects the reporter by looking up the risk's existing riskReporter name among the
        ' resources.
        Me.newRiskReporterNameComboBox.SelectedItem = ListSorter.findResourceItem(newRisk.riskReporter, _resourceItems)

    End Sub

    ''' <summary>
    ''' For callers that hand in only the risk (the project-manager client): the resources and the
    ''' portfolio's projects are fetched here, and the risk's project is preselected.
    ''' </summary>
    Public Sub New(newRisk As RiskItem)
        ' Passes a fresh empty list, so the appended risk stays out of reach of this caller. The
        ' caller still sees the saved values on newRisk itself.
        Me.New(New List(Of RiskItem), New ResourceManager().GetItems(True), newRisk, PortfolioProjectNames())
        ' Runs after the main constructor has bound the project names. Because those items are
        ' strings, projName selects the matching entry.
        Me.newRiskProjectNameComboBox.SelectedItem = newRisk.projName
    End Sub

    Friend Shared Function PortfolioProjectNames() As List(Of String)
        ' Reduces each portfolio item to its ProjName string for the project drop-down.
        Return New PortfolioManager().GetItems("", True).ConvertAll(Function(p) p.ProjName)
    End Function
#End Region
#Region ". . . Subroutine: Save Risk . . ."
    Private Sub saveNewRiskButton_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles saveNewRiskButton.Click
        ' Only project, category, owner, reporter and description are required. Status, impact and
        ' due date may be left empty.
        If Not String.IsNullOrEmpty(Me.newRiskProjectNameComboBox.Text) And Not String.IsNullOrEmpty(Me.newRiskCategoryComboBox.Text) And Not String.IsNullOrEmpty(Me.newRiskOwnerComboBox.Text) And Not String.IsNullOrEmpty(Me.newRiskReporterNameComboBox.Text) And Not String.IsNullOrEmpty(Me.newRiskDescriptionTextBox.Text) Then

            _newRisk.projName = Me.newRiskProjectNameComboBox.SelectedItem
            _newRisk.riskReporter = CType(Me.newRiskReporterNameComboBox.SelectedItem, ProjectGooManager.ResourceItem).ResourceName
            _newRisk.riskOwner = CType(Me.newRiskOwnerComboBox.SelectedItem, ProjectGooManager.ResourceItem).ResourceName
            _newRisk.riskDesc = Me.newRiskDescriptionTextBox.Text
            _newRisk.riskStatus = Me.newRiskStatusComboBox.Text
            _newRisk.riskCategory = Me.newRiskCategoryComboBox.Text
            ' An unpicked date becomes the default DateTime value rather than Nothing.
            _newRisk.riskDueDate = Me.newRiskDueDatePicker.SelectedDate.GetValueOrDefault()
            _newRisk.riskImpact = Me.newRiskImpactComboBox.Text
            _newRisk.riskMitigationPlan = Me.newRiskMitigationTextBox.Text
            _newRisk.riskContingencyPlan = Me.newRiskContigencyTextBox.Text
            _newRisk.riskTrigger = Me.newRiskTriggerTextBox.Text
            _newRisk.riskTriggerDesc = Me.newRiskTriggerDescTextBox.Text
            _newRisk.riskTaskID = Me.newRiskLinkTextBox.Text
            Try
                ' An empty probability or cost leaves the value that newRisk already had. Text
                ' that is not a number throws here and is shown by the Catch below.
                If Not String.IsNullOrEmpty(Me.newRiskProbabilityTextBox.Text) Then
                    _newRisk.riskProbability = Me.newRiskProbabilityTextBox.Text
                End If
                If Not String.IsNullOrEmpty(Me.newRiskCostTextBox.Text) Then
                    _newRisk.riskCost = Convert.ToDouble(Me.newRiskCostTextBox.Text)
                End If
                'Set Cursor
                Me.Cursor = Input.Cursors.Wait
                Dim _saveManager As New ProjectGooManager.RiskManager
                _saveManager.SaveItem(Me._newRisk)
                ' Reached only if SaveItem did not throw.
                _risks.Add(_newRisk)
                ' Skipped when anything above throws, so the window stays open with its input for
                ' a retry.
                Me.Close()

            Catch ex As Exception
                MessageBox.Show("Saving This New Risk Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Saving Risk Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Finally
                'Set Cursor
                Me.Cursor = Nothing
            End Try
        Else
            MessageBox.Show("Project Name, Risk Reporter, Risk Owner, Risk Category and Risk Description Are Required Fields. Please Enter In Required Data and Retry 'Save'.", "Missing Required Fields", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub
#End Region
#Region ". . . End Class . . ."
End Class
#End Region
