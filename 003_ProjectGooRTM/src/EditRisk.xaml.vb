Imports System.Windows
Imports System.Windows.Input
Imports ProjectGooManager

''' <summary>
''' EDIT DIALOG FOR ONE EXISTING RISK. IT LOADS THE RISK INTO THE CONTROLS AND SAVES IT THROUGH
''' RISKMANAGER.
''' </summary>
Public Class EditRisk
    ''' <summary>
    ''' THE RISK BEING EDITED. ITS FIELDS ARE OVERWRITTEN FROM THE FORM WHEN SAVE IS CLICKED.
    ''' </summary>
    Private _editRisk As RiskItem
    ''' <summary>
    ''' USED ONLY AS THE ITEMS OF THE PROJECT DROPDOWN.
    ''' </summary>
    Private _projects As List(Of String)

    Public Sub New(ByVal editRisk As RiskItem, ByVal projects As List(Of String))
        'PLEASE NOTE RISKS ARE NOT ASSOCIATED WITH SPRINTS, SO PROJECT SELECTION FOR RISKS WILL BE BASED ON PROJECTS AND NOT SPRINT/PROJECT COMBOS!!!!
        MyBase.New()

        'INITIALIZE EDITFORM BUTTONS/COMBO BOXES AND OTHER OFFICIAL TYPES
        InitializeComponent()

        'SET THE EDITRISK AND PROJECTS CLASS LEVEL VARIABLES
        _editRisk = editRisk
        _projects = projects

        'POPULATE THE DROPDOWNS ON THE FORM WITH DATA
        'STATUS DROPDOWN
        editRiskStatusComboBox.ItemsSource = My.Settings.riskStatus
        'CATEGORY DROPDOWN
        editRiskCategoryComboBox.ItemsSource = My.Settings.riskCategory
        'IMPACT DROPDOWN
        editRiskImpactComboBox.ItemsSource = My.Settings.riskImpact
        'PROJECT NAME DROPDOWN
        editRiskProjectNameComboBox.ItemsSource = _projects
        'REPORTER DROPDOWN
        'GET ALL OF THE RESOURCES TO POPULATE THE DROPDOWN
        Dim resMgr As New ProjectGooManager.ResourceManager
        ' OWNER AND REPORTER SHARE THIS ONE LIST, SO ITEMS FOUND IN IT BY FINDRESOURCEITEM CAN BE
        ' SELECTED IN EITHER COMBO.
        Dim resList As List(Of ProjectGooManager.ResourceItem) = resMgr.GetItems(True)
        editRiskReporterNameComboBox.ItemsSource = resList
        'OWNER DROPDOWN
        editRiskOwnerComboBox.ItemsSource = resList

        'DISABLE TASK AND PROJECT (SINCE TASKS CANNOT BE LINKED IN V1 AND RISK CANNOT BE 'MOVED' BETWEEN PROJECTS IN V1 EITHER
        editRiskTaskLinkComboBox.IsEnabled = False
        ' THE PROJECT CANNOT BE CHANGED HERE. IF THE RISK'S PROJECT IS NOT IN THE PROJECTS LIST,
        ' NOTHING GETS SELECTED, THE COMBO TEXT STAYS EMPTY AND SAVE IS REFUSED AS A MISSING
        ' REQUIRED FIELD.
        editRiskProjectNameComboBox.IsEnabled = False

        'SET ALL THE FORM DATA VALUES FROM THE OBJECT PASSED TO THE CONSTRUCTOR
        'STATUS
        editRiskStatusComboBox.Text = editRisk.riskStatus
        'PROJECT NAME
        editRiskProjectNameComboBox.SelectedItem = editRisk.projName
        'RISK REPORTER
        editRiskReporterNameComboBox.SelectedItem = ListSorter.findResourceItem(editRisk.riskReporter, resList)
        'RISK OWNER
        editRiskOwnerComboBox.SelectedItem = ListSorter.findResourceItem(_editRisk.riskOwner, resList)
        'RISK DESCRIPTION
        editRiskDescriptionTextBox.Text = editRisk.riskDesc
        'RISK CATEGORY
        editRiskCategoryComboBox.Text = editRisk.riskCategory
        'RISK DUE DATE
        editRiskDueDatePicker.SelectedDate = editRisk.riskDueDate
        'RISK PROBABILITY
        editRiskProbabilityTextBox.Text = editRisk.riskProbability
        'RISK IMPACT
        editRiskImpactComboBox.Text = editRisk.riskImpact
        'RISK COST
        editRiskCostTextBox.Text = editRisk.riskCost
        'RISK MITIGATION PLAN
        editRiskMitigationTextBox.Text = editRisk.riskMitigationPlan
        'RISK CONTINGENCY PLAN
        editRiskContigencyTextBox.Text = editRisk.riskContingencyPlan
        'RISK TRIGGER RULE
        editRiskTriggerTextBox.Text = editRisk.riskTrigger
        'RISK TRIGGER DESCRIPTION
        editRiskTriggerDescTextBox.Text = editRisk.riskTriggerDesc
        'RISK LINKS
        editRiskLinkTextBox.Text = editRisk.riskTaskID
    End Sub

    ''' <summary>
    ''' FOR CALLERS THAT HAND IN ONLY THE RISK (THE PROJECT-MANAGER CLIENT): THE PROJECTS ARE THE
    ''' PORTFOLIO'S.
    ''' </summary>
    Public Sub New(ByVal editRisk As RiskItem)
        Me.New(editRisk, NewRisk.PortfolioProjectNames())
    End Sub

    ''' <summary>
    ''' STATUS, DUE DATE, IMPACT, PROBABILITY, COST, PLANS AND TRIGGER ARE OPTIONAL. ONLY THE FIVE
    ''' FIELDS CHECKED BELOW BLOCK THE SAVE, AND NOTHING IS WRITTEN TO THE RISK UNTIL ALL FIVE HAVE
    ''' TEXT.
    ''' </summary>
    Private Sub saveeditRiskButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles saveeditRiskButton.Click
        'VALIDATE DATA PRIOR TO INSERTING INTO DB
        'MANDATORY DATA = PROJECT NAME, RISK REPORTER, RISK OWNER RISK DESCRIPTION, RISK CATEGORY

        If String.IsNullOrEmpty(editRiskProjectNameComboBox.Text) = False And String.IsNullOrEmpty(editRiskCategoryComboBox.Text) = False And _
            String.IsNullOrEmpty(editRiskOwnerComboBox.Text) = False And String.IsNullOrEmpty(editRiskReporterNameComboBox.Text) = False And _
            String.IsNullOrEmpty(editRiskDescriptionTextBox.Text) = False Then


            'UPDATE DATA (EXCEPT FOR TASK LINK MANAGEMENT WHICH WILL BE DONE ON THE RISK ITEM)
            'PROJECT NAME
            _editRisk.projName = editRiskProjectNameComboBox.SelectedItem

            'RISK REPORTER
            Dim reportSelection As ProjectGooManager.ResourceItem = editRiskReporterNameComboBox.SelectedItem
            ' THE COMBO HOLDS RESOURCEITEM OBJECTS SHOWN BY RESOURCENAME. ONLY THE NAME IS STORED
            ' ON THE RISK, AND THE CONSTRUCTOR MAPS IT BACK TO AN ITEM.
            _editRisk.riskReporter = reportSelection.ResourceName

            'RISK OWNER
            Dim ownerSelection As ProjectGooManager.ResourceItem = editRiskOwnerComboBox.SelectedItem
            ' STORED BY NAME, THE SAME WAY AS THE REPORTER.
            _editRisk.riskOwner = ownerSelection.ResourceName

            'RISK DESCRIPTION
            _editRisk.riskDesc = editRiskDescriptionTextBox.Text
            'RISK STATUS
            _editRisk.riskStatus = editRiskStatusComboBox.Text
            'RISK CATEGORY
            _editRisk.riskCategory = editRiskCategoryComboBox.Text
            'RISK DUE DATE
            _editRisk.riskDueDate = editRiskDueDatePicker.SelectedDate.GetValueOrDefault()
            'RISK IMPACT
            _editRisk.riskImpact = editRiskImpactComboBox.Text
            'RISK MITIGATION PLAN
            _editRisk.riskMitigationPlan = editRiskMitigationTextBox.Text
            'RISK CONTINGENCY PLAN
            _editRisk.riskContingencyPlan = editRiskContigencyTextBox.Text
            'RISK TRIGGER
            _editRisk.riskTrigger = editRiskTriggerTextBox.Text
            'RISK TRIGGER DESCRIPTION
            _editRisk.riskTriggerDesc = editRiskTriggerDescTextBox.Text
            'RISK LINKS
            _editRisk.riskTaskID = editRiskLinkTextBox.Text
            'SPRINT ID IS NOT MANAGED HERE BECAUSE SPRINTS WILL NOT MAP DIRECTLY TO RISKS IN V1 (ONLY PROJECTS WILL)

            'CATCH EXCEPTIONS
            Try

                'RISK PROBABILITY
                If String.IsNullOrEmpty(editRiskProbabilityTextBox.Text) = False Then
                    ' CLEARING THE BOX LEAVES THE STORED PROBABILITY UNCHANGED INSTEAD OF BLANKING IT.
                    ' TEXT THAT IS NOT A WHOLE NUMBER THROWS INTO THE CATCH BELOW.
                    _editRisk.riskProbability = editRiskProbabilityTextBox.Text
                End If
                'RISK COST (TO CONVERT TO A DOUBLE, VALIDATE THAT IT IS NOT EMPTY PRIOR TO THE CONVERSION
                If String.IsNullOrEmpty(editRiskCostTextBox.Text) = False Then
                    ' CLEARING THE BOX KEEPS THE OLD COST. PARSING FOLLOWS THE CURRENT CULTURE, SO
                    ' "1,250.5" GIVES 1250.5 UNDER EN-US. TEXT THAT IS NOT A NUMBER THROWS INTO
                    ' THE CATCH BELOW.
                    _editRisk.riskCost = Convert.ToDouble(editRiskCostTextBox.Text)
                End If

                'SET WAIT CURSOR TO WARN USER WAIT FOR COMMAND TO COMPLETE
                Me.Cursor = Cursors.Wait

                'INSTANTIATE THE RISK MANAGER AND SAVE THE RISK
                Dim riskMgr As New ProjectGooManager.RiskManager
                riskMgr.SaveItem(_editRisk)

                'CLOSE THE WINDOW AFTER COMPLETION
                me.Close()

            Catch ex As Exception
                ' THE WINDOW IS ONLY CLOSED ON A SUCCESSFUL SAVE, SO ON FAILURE IT STAYS OPEN WITH
                ' THE ENTERED DATA FOR A RETRY.
                MessageBox.Show("Updating This Risk Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & _
                                Environment.NewLine & ex.Message, _
                                "Updating Risk Failed", _
                                MessageBoxButton.OK, MessageBoxImage.Error, _
                                MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Finally
                'RETURN CURSOR LOGIC TO NORMAL
                Me.Cursor = Nothing
            End Try

        Else
            'MANDATORY FIELDS (PROJECT NAME, RISK REPORTER, RISK OWNER, RISK CATEGORY AND RISK DESCRIPTION) ARE MISSING, STOP PROCESSING'
            MessageBox.Show("Project Name, Risk Reporter, Risk Owner, Risk Category and Risk Description Are Required Fields. Please Enter In Required Data and Retry 'Save'.", _
                     "Missing Required Fields", _
                     MessageBoxButton.OK, MessageBoxImage.Error, _
                     MessageBoxResult.OK, MessageBoxOptions.None)

        End If


    End Sub

End Class
