Imports System.Threading.Thread
Imports System.Threading
Imports System.Windows.Threading
Imports ProjectGooManager

Partial Public Class MainPane
    Inherits System.Windows.Window


#Region "Issues"
    'Save Issue Button Clicked
    Private Sub saveIssueButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles saveIssueButton.Click
        'Make Sure They Selected An Item To Edit
        If issuesDataGridControl.SelectedItem IsNot Nothing Then

            Try
                ' The selected item is changed in place before UpdateIssue runs, so the grid's
                ' object keeps the new values even when the call returns False or throws.
                Dim _issue As IssueItem = CType(issuesDataGridControl.SelectedItem, IssueItem)
                ' With no owner selected this cast yields Nothing and reading ResourceName throws
                ' before any field is changed; the Catch below then shows the failure and keeps the
                ' fields open for another try.
                _issue.issueOwner = CType(issueOwnerComboBox.SelectedItem, ResourceItem).ResourceName
                _issue.issueStatus = issueStatusComboBox.Text
                _issue.issueDiscussion = issueDiscussionTextBox.Text
                _issue.issueResolution = issueResolutionTextBox.Text

                Dim _issuesController As New IssuesController

                ' Set after the fields are copied; Finally sets Cursor back to Nothing, which
                ' restores the default cursor.
                Me.Cursor = Cursors.Wait

                'Save Issue
                If _issuesController.UpdateIssue(_issue) Then
                    'Toggle Button And Fields
                    issuesDataGridControl.IsEnabled = True
                    issueStatusComboBox.IsEnabled = False
                    issueOwnerComboBox.IsEnabled = False
                    issueDiscussionTextBox.IsEnabled = False
                    issueResolutionTextBox.IsEnabled = False
                    cancelIssueButton.IsEnabled = False
                    saveIssueButton.IsEnabled = False
                    editIssueButton.IsEnabled = True

                    'Refresh Grid
                    Dim _issueItems As List(Of IssueItem) = CType(issuesDataGridControl.ItemsSource, List(Of IssueItem))
                    ' Setting ItemsSource to the same List again would not change the property,
                    ' and List(Of T) raises no change events, so it is cleared first to make the
                    ' grid rebuild its rows.
                    issuesDataGridControl.ItemsSource = Nothing
                    issuesDataGridControl.ItemsSource = _issueItems

                    'Select Issue
                    issuesDataGridControl.SelectedItem = _issue
                End If
            Catch _ex As Exception
                MessageBox.Show("Updating This Issue Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & _ex.Message, "Updating Issue Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
                ' Any failure puts the pane back into edit mode with the grid locked, so
                ' SelectedItem still points at the item being edited.
                issuesDataGridControl.IsEnabled = False
                issueStatusComboBox.IsEnabled = True
                issueOwnerComboBox.IsEnabled = True
                issueDiscussionTextBox.IsEnabled = True
                issueResolutionTextBox.IsEnabled = True
                cancelIssueButton.IsEnabled = True
                saveIssueButton.IsEnabled = True
                editIssueButton.IsEnabled = False
            Finally
                ' Closes the tutorial tip opened by the Edit button whether or not the save
                ' worked.
                If helpPopUp.IsOpen Then helpPopUp.IsOpen = False
                Me.Cursor = Nothing
            End Try

        End If
    End Sub

    'Edit Issue Button Clicked
    Private Sub editIssueButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles editIssueButton.Click
        'Make Sure They Selected An Item To Edit
        If issuesDataGridControl.SelectedItem IsNot Nothing Then
            'If Tutorial Mode is on, show guide screen.
            If My.Settings.tutorialModeOn Then
                helpPopUp.IsOpen = True
                helpTextBlock.Text = "When editing an issue, you can reassign an issue, by choosing another team member in the Issue Owner dropdown box. You can also close or change the state of this issue by selecting a new state in the Issue Status dropdown box." & Environment.NewLine & Environment.NewLine & "Tip: If you reassign an issue to another team member, the issue will no longer appear on your list of assigned issues."
            End If

            'Toggle Button And Fields
            issuesDataGridControl.IsEnabled = False
            issueStatusComboBox.IsEnabled = True
            issueOwnerComboBox.IsEnabled = True
            issueDiscussionTextBox.IsEnabled = True
            issueResolutionTextBox.IsEnabled = True
            cancelIssueButton.IsEnabled = True
            saveIssueButton.IsEnabled = True
            editIssueButton.IsEnabled = False
        Else
            'Show Error Message
            MessageBox.Show("Please Select An Issue To Edit Before Selecting 'Edit'.", "No Issue Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub

#End Region

#Region "Risks"

    'grid selection changed
    Private Sub risksDataGridControl_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles risksDataGridControl.PropertyChanged
        ' The grid raises this with "GlobalSelectedItems" when the selection changes. ItemsSource
        ' is set before SelectedItem so each value can match an entry. The status must equal one
        ' of My.Settings.riskStatus, and the owner is looked up in _resources because the combo
        ' box matches items, not names.
        If e.PropertyName = "GlobalSelectedItems" And risksDataGridControl.SelectedItem IsNot Nothing Then
            Dim _risk As RiskItem = CType(risksDataGridControl.SelectedItem, RiskItem)
            riskStatusComboBox.ItemsSource = My.Settings.riskStatus
            riskOwnerComboBox.ItemsSource = _resources
            riskStatusComboBox.SelectedItem = _risk.riskStatus
            riskOwnerComboBox.SelectedItem = ListSorter.findResourceItem(_risk.riskOwner, _resources)
            riskDescriptionTextBox.Text = _risk.riskDesc
            riskMitigationTextBox.Text = _risk.riskMitigationPlan
        End If
    End Sub

    Private Sub newRiskToolBarButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles newRiskToolBarButton.Click
        Dim _auth As New AuthManager
        ' When the signed-in user has no resource name yet, the resource group is set first; the
        ' reporter below is read from this same AuthManager afterwards.
        If String.IsNullOrEmpty(_auth.ResourceName) Then
            Dim _resourceManager As New ResourceManager
            Dim _helper As New Helpers
            _helper.SetAuthenticatedUserResourceGroup(_resourceManager.GetItems(True))
        End If

        Dim _riskItems As List(Of RiskItem) = CType(risksDataGridControl.ItemsSource, List(Of RiskItem))
        Dim _newRisk As New RiskItem
        _newRisk.riskReporter = _auth.ResourceName

        ' NewRisk receives the grid's own list, and the grid is rebound to that list below, so
        ' only risks added to this instance show up.
        Dim _newRiskForm As New NewRisk(_riskItems, _resources, _newRisk, _projects)
        _newRiskForm.ShowDialog()

        'Renew Grid With New Items
        risksDataGridControl.ItemsSource = Nothing
        risksDataGridControl.ItemsSource = _riskItems
        ' After the reload the first row is selected, not necessarily the new risk.
        If risksDataGridControl.Items.Count > 0 Then
            risksDataGridControl.SelectedIndex = 0
        End If

    End Sub

    Private Sub editRiskToolBarButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles editRiskToolBarButton.Click
        'Make Sure They Selected An Item To Edit
        If risksDataGridControl.SelectedItem IsNot Nothing Then

            'Grab The Item And Load It Into The Controls To Be Edited

            'Locals
            Dim _risk = risksDataGridControl.SelectedItem

            'Create Edit Frame
            Dim _editRiskForm As New EditRisk(CType(_risk, RiskItem), _projects)

            'Open Dialog
            _editRiskForm.ShowDialog()

            'Renew Grid With New Items
            Dim _riskItems As List(Of RiskItem) = CType(risksDataGridControl.ItemsSource, List(Of RiskItem))
            risksDataGridControl.ItemsSource = Nothing
            risksDataGridControl.ItemsSource = _riskItems
            risksDataGridControl.SelectedItem = _risk

        Else
            'Show Error Message
            MessageBox.Show("Please Select An Risk To Edit Before Selecting 'Edit'.", "No Risk Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If

    End Sub

    ''' <summary>
    ''' The discussion is keyed by the item's ID plus the type text "Risk"; the document path passes
    ''' "Document".
    ''' </summary>
    Private Sub discussRisksToolBarButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles discussRisksToolBarButton.Click
        'we need to get a reference to the currently selected or checked object
        Dim _risk As RiskItem = CType(risksDataGridControl.SelectedItem, RiskItem)

        'Make Sure They Selected An Item To Discuss
        If _risk IsNot Nothing Then
            'we'll create a new Discussion here and pass in the ID of the risk
            Dim _discussion As New Discussion(_risk.ID, "Risk")

            'If Tutorial Mode is on, show guide screen.
            If My.Settings.tutorialModeOn Then
                helpPopUp.IsOpen = True
                helpTextBlock.Text = "Discussions enable you to discuss assignments, defects, documents, issues and risks with your team members. All discussions are timestamped and the user who entered the discussion is recorded as well." & Environment.NewLine & Environment.NewLine & "Tip: You can view the previous discussion items by scrolling up in the Discussions Previous Discussions TextBox."
            End If

            AddHandler _discussion.Unloaded, AddressOf ReloadRisksList
            'and then we'll show the forms
            _discussion.ShowDialog()

        Else
            'Show Error Message
            MessageBox.Show("Please Select A Risk To Discuss Before Selecting 'Discuss'.", "No Risk Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub

    Private Sub cancelRiskButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cancelRiskButton.Click
        'Make Sure They Selected An Item To Edit
        If risksDataGridControl.SelectedItem IsNot Nothing Then

            'Grab The Item And Load It Into The Controls To Be Edited
            Dim _risk As RiskItem = CType(risksDataGridControl.SelectedItem, RiskItem)
            ' Edits reach the item only on Save, so reloading the controls from it discards
            ' anything typed since Edit.
            riskStatusComboBox.SelectedItem = _risk.riskStatus
            riskOwnerComboBox.SelectedItem = ListSorter.findResourceItem(_risk.riskOwner, _resources)
            riskDescriptionTextBox.Text = _risk.riskDesc
            riskMitigationTextBox.Text = _risk.riskMitigationPlan

            'Toggle Button And Fields
            risksDataGridControl.IsEnabled = True
            riskStatusComboBox.IsEnabled = False
            riskOwnerComboBox.IsEnabled = False
            riskDescriptionTextBox.IsEnabled = False
            riskMitigationTextBox.IsEnabled = False
            cancelRiskButton.IsEnabled = False
            saveRiskButton.IsEnabled = False
            editRiskButton.IsEnabled = True

            'Show Cancel Message
            MessageBox.Show("Your Changes Have Been Cancelled.", "Risk Update Cancelled", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
        End If
    End Sub

    Private Sub saveRiskButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles saveRiskButton.Click
        'Make Sure They Selected An Item To Edit
        If risksDataGridControl.SelectedItem IsNot Nothing Then

            Try
                ' Same flow as the issue save: the item is changed in place before UpdateRisk, a
                ' missing owner throws into the Catch before any field is changed, and a False
                ' result leaves the pane in edit mode.
                Dim _risk As RiskItem = CType(risksDataGridControl.SelectedItem, RiskItem)
                _risk.riskOwner = CType(riskOwnerComboBox.SelectedItem, ResourceItem).ResourceName
                _risk.riskStatus = riskStatusComboBox.Text
                _risk.riskDesc = riskDescriptionTextBox.Text
                _risk.riskMitigationPlan = riskMitigationTextBox.Text

                Dim _risksController As New RisksController

                Me.Cursor = Cursors.Wait

                'Save Risk
                If _risksController.UpdateRisk(_risk) Then
                    riskStatusComboBox.IsEnabled = False
                    riskOwnerComboBox.IsEnabled = False
                    riskDescriptionTextBox.IsEnabled = False
                    riskMitigationTextBox.IsEnabled = False
                    risksDataGridControl.IsEnabled = True
                    cancelRiskButton.IsEnabled = False
                    saveRiskButton.IsEnabled = False
                    editRiskButton.IsEnabled = True

                    'Refresh Grid
                    Dim _riskItems As List(Of RiskItem) = CType(risksDataGridControl.ItemsSource, List(Of RiskItem))
                    risksDataGridControl.ItemsSource = Nothing
                    risksDataGridControl.ItemsSource = _riskItems

                    'Select Risk
                    risksDataGridControl.SelectedItem = _risk
                End If
            Catch _ex As Exception
                MessageBox.Show("Updating This Risk Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & _ex.Message, "Updating Risk Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
                ' Any failure puts the pane back into edit mode with the grid locked, keeping the
                ' edited item selected.
                riskStatusComboBox.IsEnabled = True
                riskOwnerComboBox.IsEnabled = True
                riskDescriptionTextBox.IsEnabled = True
                riskMitigationTextBox.IsEnabled = True
                risksDataGridControl.IsEnabled = False
                cancelRiskButton.IsEnabled = True
                saveRiskButton.IsEnabled = True
                editRiskButton.IsEnabled = False
            Finally
                If helpPopUp.IsOpen Then helpPopUp.IsOpen = False
                Me.Cursor = Nothing
            End Try

        End If
    End Sub

    ''' <summary>
    ''' This inline Edit unlocks the detail fields on the pane; the toolbar Edit opens the EditRisk
    ''' dialog instead.
    ''' </summary>
    Private Sub editRiskButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles editRiskButton.Click
        'Make Sure They Selected An Item To Edit
        If risksDataGridControl.SelectedItem IsNot Nothing Then

            'If Tutorial Mode is on, show guide screen.
            If My.Settings.tutorialModeOn Then
                helpPopUp.IsOpen = True
                helpTextBlock.Text = "When editing a risk, you can reassign a risk, by choosing another team member in the Risk Owner dropdown box. You can also close or change the state of this risk by selecting a new state in the Risk Status dropdown box." & Environment.NewLine & Environment.NewLine & "Tip: If you reassign a risk to another team member, the risk will no longer appear on your list of assigned risks."
            End If

            'Toggle Button And Fields
            riskStatusComboBox.IsEnabled = True
            riskOwnerComboBox.IsEnabled = True
            riskDescriptionTextBox.IsEnabled = True
            riskMitigationTextBox.IsEnabled = True
            risksDataGridControl.IsEnabled = False
            cancelRiskButton.IsEnabled = True
            saveRiskButton.IsEnabled = True
            editRiskButton.IsEnabled = False
        Else
            'Show Error Message
            MessageBox.Show("Please Select An Risk To Edit Before Selecting 'Edit'.", "No Risk Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub


#End Region

#Region "Documents"
    Private Sub openDocumentToolBarButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles openDocumentToolBarButton.Click
        'Make Sure They Selected An Item To Edit
        If documentsDataGridControl.SelectedItem IsNot Nothing Then
            'create a local workspaceitem object to represent the current selected row
            Dim _document As WorkSpaceItem = CType(documentsDataGridControl.SelectedItem, WorkSpaceItem)
            'if the row contains a documentLink
            If _document.DocumentLink IsNot Nothing Then
                'then we'll create a new DocumentsController to call the OpenDocument method
                Dim _docsController As New DocumentsController
                _docsController.OpenDocument(_document.DocumentLink)
            End If
        Else
            MessageBox.Show("Please Select A Document To Open Before Selecting 'Open'.", "No Document Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub

    Private Sub discussDocumentsToolBarButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles discussDocumentsToolBarButton.Click
        'we need to get a reference to the currently selected or checked object
        Dim _document As WorkSpaceItem = CType(documentsDataGridControl.SelectedItem, WorkSpaceItem)

        'Make Sure They Selected An Item To Discuss
        If _document IsNot Nothing Then
            'we'll create a new Discussion here and pass in the ID of the document
            Dim _discussion As New Discussion(_document.ID, "Document")

            'If Tutorial Mode is on, show guide screen.
            If My.Settings.tutorialModeOn Then
                helpPopUp.IsOpen = True
                helpTextBlock.Text = "Discussions enable you to discuss assignments, defects, documents, issues and risks with your team members. All discussions are timestamped and the user who entered the discussion is recorded as well." & Environment.NewLine & Environment.NewLine & "Tip: You can view the previous discussion items by scrolling up in the Discussions Previous Discussions TextBox."
            End If

            AddHandler _discussion.Unloaded, AddressOf ReloadDocumentsList
            'and then we'll show the forms
            _discussion.ShowDialog()

        Else
            'Show Error Message
            MessageBox.Show("Please Select A Document To Discuss Before Selecting 'Discuss'.", "No Document Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If

    End Sub

#End Region

#Region "Assignments"

    Private Sub assignmentTabItem_PreviewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles assignmentTabItem.PreviewMouseDown
        ' PreviewMouseDown tunnels through the tab item for clicks inside its content as well, so
        ' only clicks on the header image or header text reload the grid.
        If e.OriginalSource Is assignmentTabItemImage OrElse e.OriginalSource Is assignmentTabItemTextBlock Then
            ReloadAssignmentsList(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Loads the assignments grid and starts reading their status updates: for a click on the tab
    ''' header, and after a dialog opened from the tab (through UtilRowEventHandler).
    ''' </summary>
    Private Sub ReloadAssignmentsList(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Cursor = Cursors.Wait

        Try

            'Get All Assignments
            Dim _assignmentController As New AssignmentsController
            _tasks = _assignmentController.GetAssignments(_projects)

            'Add New Assignments To Grid
            assignmentsDataGridControl.ItemsSource = Nothing
            assignmentsDataGridControl.ItemsSource = _tasks

            'Select First Task
            If assignmentsDataGridControl.Items.Count > 0 Then
                assignmentsDataGridControl.SelectedIndex = 0
            End If

            'Create Task Manager
            Dim _manager As New TaskManager
            ' The manager works on the same list instance as _tasks, which ResetAssignmentGrid
            ' rebinds once updates are done.
            _manager.updatedTaskItems = _tasks
            AddHandler _manager.UpdateStatusProgress, AddressOf UpdateStatusProgress
            AddHandler _manager.UpdateStatusReady, AddressOf UpdateStatusReady

            'Start Task Manager In Task Manager Thread
            Dim _managerStatusUpdateThread As New Thread(New ThreadStart(AddressOf _manager.GetStatusUpdates))
            _managerStatusUpdateThread.Start()

        Catch _ex As Exception
            MessageBox.Show("There Was A Problem Retrieving Assignments. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & _ex.Message, "Retrieving Assignments Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Attached to the Unloaded event of the dialogs opened from the Assignments, Defects and Issues
    ''' tool bars; reloads the grid of the tab the dialog came from.
    ''' </summary>
    Private Sub UtilRowEventHandler(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If entityTabControl.SelectedItem Is defectTabItem Then
            ReloadDefectsList(sender, e)
        ElseIf entityTabControl.SelectedItem Is issueTabItem Then
            ReloadIssuesList(sender, e)
        Else
            ReloadAssignmentsList(sender, e)
        End If
    End Sub

#End Region

#Region "Defects"

    Private Sub defectTabItem_PreviewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles defectTabItem.PreviewMouseDown
        ' Same header-only test as the assignments tab; defects are fetched only once _projects
        ' has been set.
        If _projects IsNot Nothing AndAlso (e.OriginalSource Is defectTabItemImage OrElse e.OriginalSource Is defectTabItemTextBlock) Then
            ReloadDefectsList(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Loads the defects grid: for a click on the tab header, and after a dialog opened from the tab
    ''' (through UtilRowEventHandler).
    ''' </summary>
    Private Sub ReloadDefectsList(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Cursor = Cursors.Wait
        Try

            'Get All Defects
            Dim _defectsController As New DefectsController
            defectsDataGridControl.ItemsSource = Nothing
            defectsDataGridControl.ItemsSource = _defectsController.GetDefects(_projects)

            If defectsDataGridControl.Items.Count > 0 Then
                defectsDataGridControl.SelectedIndex = 0
            End If

            Dim _auth As New AuthManager
            ' Counted after binding, so the total matches the rows the grid shows.
            defectsStatusBarTextBlock.Text = "Authenticated User:  " & _auth.Username & ", Total Defect(s): " & defectsDataGridControl.Items.Count.ToString
        Catch _ex As Exception
            MessageBox.Show("Unable To Retrieve Defects: " & _ex.Message, "Defect Retrieval Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

#End Region

#Region "Issues"

    Private Sub issueTabItem_PreviewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles issueTabItem.PreviewMouseDown
        ' Fetched only once _projects is set, and only for clicks on the tab header.
        If _projects IsNot Nothing AndAlso (e.OriginalSource Is issueTabItemImage OrElse e.OriginalSource Is issueTabItemTextBlock) Then
            ReloadIssuesList(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Loads the issues grid: for a click on the tab header, and after a dialog opened from the tab
    ''' (through UtilRowEventHandler).
    ''' </summary>
    Private Sub ReloadIssuesList(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Cursor = Cursors.Wait
        Try

            'Get All Issues
            Dim _issuesController As New IssuesController
            issuesDataGridControl.ItemsSource = Nothing
            issuesDataGridControl.ItemsSource = _issuesController.GetIssues(_projects)

            If issuesDataGridControl.Items.Count > 0 Then
                issuesDataGridControl.SelectedIndex = 0
            End If

            Dim _auth As New AuthManager
            issuesStatusBarTextBlock.Text = "Authenticated User:  " & _auth.Username & ", Total Issue(s): " & issuesDataGridControl.Items.Count.ToString
        Catch _ex As Exception
            MessageBox.Show("Retrieving Project Issues Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & _ex.Message, "Retrieving Issues Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

#End Region

#Region "Risks"

    Private Sub riskTabItem_PreviewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles riskTabItem.PreviewMouseDown
        ' Fetched only once _projects is set, and only for clicks on the tab header.
        If _projects IsNot Nothing AndAlso (e.OriginalSource Is riskTabItemImage OrElse e.OriginalSource Is riskTabItemTextBlock) Then
            ReloadRisksList(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Loads the risks grid: for a click on the tab header, and when the discussion opened from the
    ''' tab unloads.
    ''' </summary>
    Private Sub ReloadRisksList(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Cursor = Cursors.Wait
        Try

            'Get All Risks
            Dim _risksController As New RisksController
            risksDataGridControl.ItemsSource = Nothing
            risksDataGridControl.ItemsSource = _risksController.GetRisks(_projects)

            If risksDataGridControl.Items.Count > 0 Then
                risksDataGridControl.SelectedIndex = 0
            End If

            Dim _auth As New AuthManager
            risksStatusBarTextBlock.Text = "Authenticated User:  " & _auth.Username & ", Total Risk(s): " & risksDataGridControl.Items.Count.ToString
        Catch _ex As Exception
            MessageBox.Show("Retrieving Project Risks Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & _ex.Message, "Retrieving Risks Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

#End Region

#Region "Documents"

    Private Sub documentTabItem_PreviewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles documentTabItem.PreviewMouseDown
        ' Fetched only once _projects is set, and only for clicks on the tab header.
        If _projects IsNot Nothing AndAlso (e.OriginalSource Is documentTabItemImage OrElse e.OriginalSource Is documentTabItemTextBlock) Then
            ReloadDocumentsList(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Loads the documents grid: for a click on the tab header, and when the discussion opened from
    ''' the tab unloads.
    ''' </summary>
    Private Sub ReloadDocumentsList(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Cursor = Cursors.Wait
        Try

            'Get All Documents
            Dim _documentsController As New DocumentsController
            documentsDataGridControl.ItemsSource = Nothing
            documentsDataGridControl.ItemsSource = _documentsController.GetDocuments(_projects)

            If documentsDataGridControl.Items.Count > 0 Then
                documentsDataGridControl.SelectedIndex = 0
            End If

            Dim _auth As New AuthManager
            documentsStatusBarTextBlock.Text = "Authenticated User:  " & _auth.Username & ", Total Document(s): " & documentsDataGridControl.Items.Count.ToString
        Catch _ex As Exception
            MessageBox.Show("Retrieving Project Documents Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & _ex.Message, "Retrieving Documents Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

#End Region

#Region "Sign In"

    ''' <summary>
    ''' Handler for the sign-in window closing; nothing changes unless AuthManager reports the user
    ''' as authenticated.
    ''' </summary>
    Private Sub SignInClosed(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim _auth As New AuthManager
        Try
            If _auth.IsAuthenticated Then

                'Enable Tools Menu
                toolsMenuItem.IsEnabled = True
                'Enable Entity Tab Control
                entityTabControl.IsEnabled = True
                'Enable Sign Out
                signOutMenuItem.IsEnabled = True
                'Disable Sign In
                signInMenuItem.IsEnabled = False

                'Open Assignments
                assignmentsStatusBarTextBlock.Text = "Fetching Tasks and Status Updates"

                Dim _resourcesManager As New ResourceManager
                ' The risk owner lookups and NewRisk read _resources, which is loaded here.
                _resources = _resourcesManager.GetItems(True)

                'Get All Assignments
                Dim _assignmentController As New AssignmentsController
                _tasks = _assignmentController.GetAssignments(_projects)
                assignmentsDataGridControl.ItemsSource = _tasks

                Dim _manager As New TaskManager
                _manager.updatedTaskItems = _tasks
                AddHandler _manager.UpdateStatusProgress, AddressOf UpdateStatusProgress
                AddHandler _manager.UpdateStatusReady, AddressOf UpdateStatusReady

                Dim _managerStatusUpdateThread As New Thread(New ThreadStart(AddressOf _manager.GetStatusUpdates))
                _managerStatusUpdateThread.Start()

                'BringAssignments Tab Into View
                assignmentTabItem.BringIntoView()
            End If
        Catch _ex As Exception
            ' Any failure while loading resources or assignments lands here, and the exception
            ' message is shown to the user.
            MessageBox.Show("There Was A Problem Retrieving Assignments. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & _ex.Message, "Retrieving Assignments Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
        End Try
    End Sub

    Private Sub UpdateStatusProgress(ByVal _status As String)
        ' Runs on the worker thread. The text goes through a shared field because the queued call
        ' takes no argument; if several updates queue up, each shows whatever the field holds when
        ' it runs. Example: "Checking 3 tasks." becomes "Checking 3 tasks. Please wait to update
        ' assignments...".
        _statusBarText = _status & " Please wait to update assignments..."
        Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf UpdateAssignmentsStatusBar))
    End Sub

    Private Sub UpdateStatusReady()
        ' Both calls are queued at Normal priority and run in order, so the grid is rebound before
        ' the final status text is shown.
        Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf ResetAssignmentGrid))
        Dim _auth As New AuthManager

        ' This runs on the worker thread, which may not read the grid, so the total is taken from
        ' _tasks, the list ResetAssignmentGrid binds.
        _statusBarText = "Authenticated User:  " & _auth.Username & ", Total Assignment(s): " & _tasks.Count.ToString
        Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(AddressOf UpdateAssignmentsStatusBar))
    End Sub

    ''' <summary>
    ''' Runs on the UI thread through the dispatcher; rebinding shows the changes the worker made to
    ''' _tasks.
    ''' </summary>
    Private Sub ResetAssignmentGrid()
        assignmentsDataGridControl.ItemsSource = Nothing
        assignmentsDataGridControl.ItemsSource = _tasks

        If assignmentsDataGridControl.Items.Count > 0 Then
            assignmentsDataGridControl.SelectedIndex = 0
        End If
    End Sub

    Private Sub UpdateAssignmentsStatusBar()
        assignmentsStatusBarTextBlock.Text = _statusBarText
    End Sub

#End Region

#Region "Screen Position"

    Private Sub RepositionScreen()
        Dim _workAreaHeight As Double = SystemParameters.WorkArea.Size.Height
        Dim _workAreaWidth As Double = SystemParameters.WorkArea.Size.Width
        ' Places the window at the bottom right of the work area, which excludes the taskbar, with
        ' a gap of 10 units on the right. Example: a 1920 x 1040 work area and a 300 x 500 window
        ' give Left 1610 and Top 540.
        Me.Left = _workAreaWidth - (Me.Width + 10)
        Me.Top = _workAreaHeight - Me.Height

    End Sub

#End Region

#Region "Pending Actual Work Tutorial Mode"

    Private Sub pendingActualWorkTextBox_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles pendingActualWorkTextBox.GotFocus
        'If Tutorial Mode is on, show guide screen.
        If My.Settings.tutorialModeOn Then
            helpPopUp.IsOpen = True
            helpTextBlock.Text = "Please add the number of hours worked since your last update. For example, if the current pending hours total is 10 and you've worked 5 more, please enter 15 hours." & Environment.NewLine & Environment.NewLine & "Tip: Remember to always increment your actual hours and then adjust your remaining work when updating an assigment."
        End If
    End Sub


    Private Sub pendingActualWorkTextBox_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles pendingActualWorkTextBox.LostFocus
        ' Closes the tip whether or not tutorial mode is on, so turning the mode off while the box
        ' has focus still clears it.
        helpPopUp.IsOpen = False
        helpTextBlock.Text = Nothing
    End Sub

#End Region

End Class
