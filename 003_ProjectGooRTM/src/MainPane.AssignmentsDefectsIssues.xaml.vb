' Drives the assignments, defects and issues lists on the main window. When a grid's selection
' changes, its handler copies the selected item into the detail controls below it. An Edit button
' switches a list into edit mode: the grid is disabled and the detail controls are enabled. Save
' and Cancel switch back to browsing mode, so Edit has to run first. Save copies the control
' values onto the selected item and passes it to a controller, while Cancel reloads the controls
' from the item. Toolbar buttons open modal dialogs, and afterwards the grid's ItemsSource is
' reset to the same list. The handlers share the class fields _resources and _projects, and the
' tutorialModeOn setting decides whether helpPopUp shows guidance.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports ProjectGooManager


Partial Public Class MainPane
    Inherits System.Windows.Window

#Region "Assignments Pivot"

    ''' <summary>
    ''' The grid raises PropertyChanged for many properties, so this handler only reacts to
    ''' "GlobalSelectedItems" and only when a row is selected. It looks through TaskDetailItems for
    ''' the entry whose Email equals the signed-in AuthManager.Username. If no entry matches, every
    ''' detail box keeps whatever the previous row left in it.
    ''' </summary>
    Private Sub assignmentsDataGridControl_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles assignmentsDataGridControl.PropertyChanged
        If (e.PropertyName = "GlobalSelectedItems") And Not assignmentsDataGridControl.SelectedItem Is Nothing Then

            Dim selectedAssignment As TaskItem = DirectCast(assignmentsDataGridControl.SelectedItem, TaskItem)
            Dim auth As New AuthManager

            For Each teamMember In selectedAssignment.TaskDetailItems
                If teamMember.Email = auth.Username Then
                    ' The stored timestamp is converted to local time before it is shown.
                    ' Concatenating it with & formats it with the current culture's default date
                    ' text.
                    lastPublishDateLabel.Content = "Last Published By PM: " & selectedAssignment.taskLastUpdated.ToLocalTime
                    estTotalWorkAssignmentTextBox.Text = teamMember.Work
                    actTotalWorkAssignmentTextBox.Text = teamMember.ActualWork
                    latestPercentCompleteTextBox.Text = teamMember.PercentWorkComplete
                    latestRemainingWorkTextBox.Text = teamMember.RemainingWork

                    'apply pending values if they exist
                    If selectedAssignment.taskPendingPercentWorkComplete <> 0.0 OrElse selectedAssignment.taskPendingActualWork <> 0.0 OrElse selectedAssignment.taskPendingRemainingWork <> 0.0 Then
                        ' The percentage is recomputed from the pending hours rather than read
                        ' from taskPendingPercentWorkComplete. For example, 6 actual and 2
                        ' remaining hours gives 6 / 8 = 0.75, which shows as 75.
                        pendingPercentCompleteTextBox.Text = Math.Round(100 * (selectedAssignment.taskPendingActualWork / (selectedAssignment.taskPendingActualWork + selectedAssignment.taskPendingRemainingWork)), 0)
                        pendingActualWorkTextBox.Text = selectedAssignment.taskPendingActualWork
                        pendingRemainingWorkTextBox.Text = selectedAssignment.taskPendingRemainingWork
                    Else
                        pendingPercentCompleteTextBox.Text = teamMember.PercentWorkComplete
                        pendingActualWorkTextBox.Text = teamMember.ActualWork
                        pendingRemainingWorkTextBox.Text = teamMember.RemainingWork
                    End If
                    ' Only the first entry matching the user's email is used; later duplicates are
                    ' ignored.
                    Exit For
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' Passes the selected task's guid, name, project and start and finish times to the schedule
    ''' change dialog. The help popup is opened before ShowDialog so the text is visible while the
    ''' modal dialog is up.
    ''' </summary>
    Private Sub proposeScheduleChangeToolBarButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles proposeScheduleChangeToolBarButton.Click

        ' DirectCast of an empty selection yields Nothing, which the check below handles. A
        ' selected row that is not a TaskItem would throw here instead.
        Dim selectedTask As TaskItem = DirectCast(assignmentsDataGridControl.SelectedItem, TaskItem)

        If Not selectedTask Is Nothing Then
            Dim newScheduleChangeForm As New NewScheduleChange(selectedTask.taskGuid, selectedTask.taskName, selectedTask.ProjectName, selectedTask.StartTime, selectedTask.FinishTime)
            If My.Settings.tutorialModeOn = True Then
                helpPopUp.IsOpen = True
                helpTextBlock.Text = "To request a schedule change, please suggest a new date and reason for the change of your assignment." + Environment.NewLine + Environment.NewLine + "Tip: You can view the status of your proposed schedule changes by selecting Tools --> View Your Schedule Changes ..."
            End If
            ' UtilRowEventHandler is attached to Unloaded so the main window runs it once the
            ' dialog's content is unloaded.
            AddHandler newScheduleChangeForm.Unloaded, AddressOf Me.UtilRowEventHandler
            newScheduleChangeForm.ShowDialog()
        Else
            MessageBox.Show("Please Select An Assignment To Propose A Schedule Change.", "No Assignment Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub

    Private Sub discussAssignmentToolBarButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles discussAssignmentToolBarButton.Click
        'Open discuss for currently selected 
        Dim item As TaskItem = DirectCast(assignmentsDataGridControl.SelectedItem, TaskItem)

        If item IsNot Nothing Then
            ' Assignments are keyed for discussion by taskGuid with the type "Task". Defects and
            ' issues use their ID with "Defect" or "Issue".
            Dim newDiscussion As New Discussion(item.taskGuid, "Task")

            If My.Settings.tutorialModeOn = True Then
                helpPopUp.IsOpen = True
                helpTextBlock.Text = "Discussions enable you to discuss assignments, defects, documents, issues and risks with your team members. All discussions are timestamped and the user who entered the discussion is recorded as well." + Environment.NewLine + Environment.NewLine + "Tip: You can view the previous discussion items by scrolling up in the Discussions Previous Discussions TextBox."
            End If

            AddHandler newDiscussion.Unloaded, AddressOf Me.UtilRowEventHandler
            newDiscussion.ShowDialog()
        Else

            MessageBox.Show("Please Select An Assignment To Discuss Before Selecting 'Discuss'.", "No Assignment Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)

        End If

    End Sub

    ''' <summary>
    ''' Puts the current user's published values back into the pending boxes, discarding whatever
    ''' was typed, and returns to browsing mode. This restores the published figures even if pending
    ''' values were saved earlier. The selection handler would show those pending values instead.
    ''' </summary>
    Private Sub cancelAssignmentButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cancelAssignmentButton.Click
        If Not assignmentsDataGridControl.SelectedItem Is Nothing Then
            Dim _selectedAssignment As TaskItem = DirectCast(assignmentsDataGridControl.SelectedItem, TaskItem)
            ' The loop does not stop at the first match, so every entry matching the user's email
            ' repeats the reset and the message. If no entry matches, the controls stay in edit
            ' mode and no message appears.
            For Each teamMember In _selectedAssignment.TaskDetailItems
                Dim auth As New AuthManager
                If teamMember.Email = auth.Username Then
                    pendingPercentCompleteTextBox.Text = teamMember.PercentWorkComplete
                    pendingActualWorkTextBox.Text = teamMember.ActualWork
                    pendingRemainingWorkTextBox.Text = teamMember.RemainingWork

                    assignmentsDataGridControl.IsEnabled = True
                    pendingPercentCompleteTextBox.IsEnabled = False
                    pendingActualWorkTextBox.IsEnabled = False
                    pendingRemainingWorkTextBox.IsEnabled = False
                    cancelAssignmentButton.IsEnabled = False
                    saveAssignmentButton.IsEnabled = False
                    editAssignmentButton.IsEnabled = True
                    MessageBox.Show("Your Changes Have Been Cancelled.", "Assignment Update Cancelled", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Does nothing unless a row is selected. Both hour boxes must parse as numbers before anything
    ''' is written to the item.
    ''' </summary>
    Private Sub saveAssignmentButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles saveAssignmentButton.Click
        If Not assignmentsDataGridControl.SelectedItem Is Nothing Then

            Dim parseException As Exception
            Try
                Convert.ToDouble(pendingActualWorkTextBox.Text)
                Convert.ToDouble(pendingRemainingWorkTextBox.Text)
            Catch parseException
                MessageBox.Show("Please Enter In Numeric Values Only When Updating Your Assignment.", "Non-Numeric Values Entered", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
                pendingActualWorkTextBox.BorderBrush = Brushes.Red
                pendingRemainingWorkTextBox.BorderBrush = Brushes.Red
                Exit Sub
            End Try

            ' The pending values are written onto the selected TaskItem before the controller is
            ' called. The in-memory item therefore holds them even if the update reports failure.
            Dim _selectedAssignment As TaskItem = DirectCast(assignmentsDataGridControl.SelectedItem, TaskItem)
            ' The same formula as the selection handler. With 10 actual and 30 remaining hours
            ' this stores 25; with no hours at all it stores 0 instead of dividing by zero. The
            ' percentage box is never edited directly, so this is its only source.
            _selectedAssignment.taskPendingPercentWorkComplete = If(CDbl(pendingActualWorkTextBox.Text) + CDbl(pendingRemainingWorkTextBox.Text) = 0, 0, Math.Round(100 * (CDbl(pendingActualWorkTextBox.Text) / (CDbl(pendingActualWorkTextBox.Text) + CDbl(pendingRemainingWorkTextBox.Text))), 0))
            _selectedAssignment.taskPendingActualWork = pendingActualWorkTextBox.Text
            _selectedAssignment.taskPendingRemainingWork = pendingRemainingWorkTextBox.Text
            Dim assignmentsController As New AssignmentsController
            ' If UpdateAssignment returns False or throws, the edit-mode state is left as it is
            ' and the exception is swallowed. The user can then retry or cancel.
            Try
                Me.Cursor = Cursors.Wait
                If assignmentsController.UpdateAssignment(_selectedAssignment) = True Then
                    assignmentsDataGridControl.IsEnabled = True
                    pendingPercentCompleteTextBox.IsEnabled = False
                    pendingActualWorkTextBox.IsEnabled = False
                    pendingRemainingWorkTextBox.IsEnabled = False
                    cancelAssignmentButton.IsEnabled = False
                    saveAssignmentButton.IsEnabled = False
                    editAssignmentButton.IsEnabled = True
                End If
            Catch

            Finally
                ' Runs on every outcome: it closes any tutorial popup left open by Edit and clears
                ' the wait cursor set above.
                If helpPopUp.IsOpen Then helpPopUp.IsOpen = False
                Me.Cursor = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Disabling the grid keeps the selection fixed while editing, so Save and Cancel act on the
    ''' same row. Only the actual and remaining boxes become editable, because the percentage is
    ''' derived from them on save.
    ''' </summary>
    Private Sub editAssignmentButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles editAssignmentButton.Click
        If Not assignmentsDataGridControl.SelectedItem Is Nothing Then
            assignmentsDataGridControl.IsEnabled = False
            pendingPercentCompleteTextBox.IsEnabled = False
            pendingActualWorkTextBox.IsEnabled = True
            pendingRemainingWorkTextBox.IsEnabled = True
            cancelAssignmentButton.IsEnabled = True
            saveAssignmentButton.IsEnabled = True
            editAssignmentButton.IsEnabled = False
        Else
            MessageBox.Show("Please Select An Assignment To Edit Before Selecting 'Edit'.", "No Assignment Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
        ' This tutorial block sits outside the selection check, so its text is set and the popup
        ' opened whether or not a row was selected.
        If My.Settings.tutorialModeOn = True Then
            helpTextBlock.Text = "Help: Please make sure that you've updated both the actual work AND the remaining work on your assignment." + Environment.NewLine + Environment.NewLine + "Tip: If you've incremented your actual hours worked, then you should decrement your hours of remaining work by the same amount, unless you feel your assignment will take longer than previously planned. Remaining work hours are the hours you feel are necessary to complete your task."
            helpPopUp.IsOpen = True
        End If
    End Sub

#End Region

#Region "Defects Pivot"

    ''' <summary>
    ''' Reacts only to "GlobalSelectedItems" with a row selected. All four combo boxes are rebound
    ''' on each selection, three to settings lists and the assignee to _resources.
    ''' </summary>
    Private Sub defectsDataGridControl_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles defectsDataGridControl.PropertyChanged
        If (e.PropertyName = "GlobalSelectedItems") And Not defectsDataGridControl.SelectedItem Is Nothing Then

            Dim _selectedDefect As DefectItem = DirectCast(defectsDataGridControl.SelectedItem, DefectItem)

            defectStatusComboBox.ItemsSource = My.Settings.defectStatuses
            defectAssignedToComboBox.ItemsSource = _resources
            defectReproducibilityComboBox.ItemsSource = My.Settings.defectReproducibility
            defectSeverityComboBox.ItemsSource = My.Settings.defectSeverity

            defectStatusComboBox.SelectedItem = _selectedDefect.defectStatus
            ' The assignee combo holds ResourceItem objects, while the defect stores a name.
            ' findResourceItem maps the name to the matching entry in _resources so the combo can
            ' select it.
            defectAssignedToComboBox.SelectedItem = ListSorter.findResourceItem(_selectedDefect.defectAssignedTo, _resources)
            defectReproducibilityComboBox.SelectedItem = _selectedDefect.reproducibility
            defectSeverityComboBox.SelectedItem = _selectedDefect.severity

            defectAdditionalInfoTextBox.Text = _selectedDefect.defectAdditionalInfo

        End If
    End Sub

    ''' <summary>
    ''' If auth.ResourceName is empty, all resource items are loaded and passed to
    ''' SetAuthenticatedUserResourceGroup. This happens before the reporter name is read from auth
    ''' for the new defect.
    ''' </summary>
    Private Sub newDefectToolBarButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles newDefectToolBarButton.Click
        'Open new defect windows - get access to existing list
        Dim auth As New AuthManager
        If String.IsNullOrEmpty(auth.ResourceName) Then
            Dim resources As New ResourceManager
            Dim resourcesHelper As New Helpers

            resourcesHelper.SetAuthenticatedUserResourceGroup(resources.GetItems(True))
        End If

        ' The grid's own list is handed to NewDefect along with a prefilled DefectItem. The dialog
        ' therefore works against the same list instance the grid shows.
        Dim _defectItems As List(Of DefectItem) = DirectCast(defectsDataGridControl.ItemsSource, List(Of DefectItem))

        Dim newDefect As New DefectItem
        newDefect.defectReporter = auth.ResourceName
        Dim newDefectForm As New NewDefect(_defectItems, _resources, newDefect, _projects)
        newDefectForm.ShowDialog()

        'reassign datasource
        defectsDataGridControl.ItemsSource = Nothing
        ' A List(Of T) raises no change notifications. Clearing ItemsSource and assigning the same
        ' list again makes the grid rebuild its rows from the list's current contents.
        defectsDataGridControl.ItemsSource = _defectItems

        ' Selecting the first row gives the detail area a current item again, because resetting
        ' ItemsSource leaves the grid with no selection.
        If defectsDataGridControl.Items.Count > 0 Then
            defectsDataGridControl.SelectedIndex = 0
        End If
    End Sub

    Private Sub editDefectsToolBarButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles editDefectsToolBarButton.Click
        'Open edit defect windows / functionality
        If Not defectsDataGridControl.SelectedItem Is Nothing Then
            Dim selectedDefect = defectsDataGridControl.SelectedItem
            ' The selected object itself, not a copy made here, is passed to EditDefect together
            ' with the project list.
            Dim editDefectForm As New EditDefect(selectedDefect, _projects)
            editDefectForm.ShowDialog()

            Dim _defectItems As List(Of DefectItem) = DirectCast(defectsDataGridControl.ItemsSource, List(Of DefectItem))
            'reassign datasource
            defectsDataGridControl.ItemsSource = Nothing
            defectsDataGridControl.ItemsSource = _defectItems

            ' Clearing ItemsSource drops the selection, so the same object is reselected after the
            ' rows are rebuilt.
            defectsDataGridControl.SelectedItem = selectedDefect

        Else
            MessageBox.Show("Please Select A Defect To Edit Before Selecting 'Edit'.", "No Defect Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub

    Private Sub discussDefectsToolBarButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles discussDefectsToolBarButton.Click
        'Open discuss for currently selected 
        Dim item As DefectItem = DirectCast(defectsDataGridControl.SelectedItem, DefectItem)

        If item IsNot Nothing Then
            ' Defects are keyed for discussion by their ID with the type "Defect".
            Dim newDiscussion As New Discussion(item.ID, "Defect")

            If My.Settings.tutorialModeOn = True Then
                helpPopUp.IsOpen = True
                helpTextBlock.Text = "Discussions enable you to discuss assignments, defects, documents, issues and risks with your team members. All discussions are timestamped and the user who entered the discussion is recorded as well." + Environment.NewLine + Environment.NewLine + "Tip: You can view the previous discussion items by scrolling up in the Discussions Previous Discussions TextBox."
            End If

            AddHandler newDiscussion.Unloaded, AddressOf Me.UtilRowEventHandler
            newDiscussion.ShowDialog()
        Else

            MessageBox.Show("Please Select A Defect To Discuss Before Selecting 'Discuss'.", "No Defect Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)

        End If
    End Sub

    ''' <summary>
    ''' Reloads the controls from the selected defect and returns to browsing mode. This works
    ''' because the item itself is only written by Save.
    ''' </summary>
    Private Sub cancelDefectButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cancelDefectButton.Click

        If Not defectsDataGridControl.SelectedItem Is Nothing Then

            Dim _selectedDefect As DefectItem = DirectCast(defectsDataGridControl.SelectedItem, DefectItem)
            defectStatusComboBox.SelectedItem = _selectedDefect.defectStatus
            defectAssignedToComboBox.SelectedItem = ListSorter.findResourceItem(_selectedDefect.defectAssignedTo, _resources)
            defectReproducibilityComboBox.SelectedItem = _selectedDefect.reproducibility
            defectSeverityComboBox.SelectedItem = _selectedDefect.severity
            defectAdditionalInfoTextBox.Text = _selectedDefect.defectAdditionalInfo

            defectsDataGridControl.IsEnabled = True
            defectStatusComboBox.IsEnabled = False
            defectAssignedToComboBox.IsEnabled = False
            defectReproducibilityComboBox.IsEnabled = False
            defectSeverityComboBox.IsEnabled = False
            defectAdditionalInfoTextBox.IsEnabled = False
            cancelDefectButton.IsEnabled = False
            saveDefectButton.IsEnabled = False
            editDefectButton.IsEnabled = True
            MessageBox.Show("Your Changes Have Been Cancelled.", "Defect Update Cancelled", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
        End If
    End Sub

    Private Sub saveDefectButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles saveDefectButton.Click
        If Not defectsDataGridControl.SelectedItem Is Nothing Then

            Try

                Dim _selectedDefect As DefectItem = DirectCast(defectsDataGridControl.SelectedItem, DefectItem)
                ' Status, reproducibility and severity are taken from the combo box text. The
                ' assignee comes from the selected ResourceItem.
                ' With no assignee selected, the cast yields Nothing and this line throws before
                ' any field is changed. The Catch below then shows the failure and keeps edit mode
                ' open.
                _selectedDefect.defectAssignedTo = DirectCast(defectAssignedToComboBox.SelectedItem, ResourceItem).ResourceName
                ' If any assignment after the assignee line throws, or UpdateDefect returns False,
                ' the fields already copied stay on the item. Cancel then reloads those values
                ' rather than the earlier ones.
                _selectedDefect.defectStatus = defectStatusComboBox.Text

                _selectedDefect.reproducibility = defectReproducibilityComboBox.Text
                _selectedDefect.severity = defectSeverityComboBox.Text
                _selectedDefect.defectAdditionalInfo = defectAdditionalInfoTextBox.Text
                ' Only a True result leaves edit mode. A False result keeps the controls enabled
                ' without any message.
                Dim defectsController As New DefectsController
                Me.Cursor = Cursors.Wait
                If defectsController.UpdateDefect(_selectedDefect) = True Then
                    defectsDataGridControl.IsEnabled = True
                    defectStatusComboBox.IsEnabled = False
                    defectAssignedToComboBox.IsEnabled = False
                    defectReproducibilityComboBox.IsEnabled = False
                    defectSeverityComboBox.IsEnabled = False
                    defectAdditionalInfoTextBox.IsEnabled = False
                    cancelDefectButton.IsEnabled = False
                    saveDefectButton.IsEnabled = False
                    editDefectButton.IsEnabled = True

                    ' The grid is rebuilt and the saved defect reselected so its row shows the new
                    ' status, severity and assignee.
                    Dim _defectItems As List(Of DefectItem) = DirectCast(defectsDataGridControl.ItemsSource, List(Of DefectItem))
                    'reassign datasource
                    defectsDataGridControl.ItemsSource = Nothing
                    defectsDataGridControl.ItemsSource = _defectItems
                    defectsDataGridControl.SelectedItem = _selectedDefect

                End If
            Catch ex As Exception
                ' The exception text is appended to the message so the user sees why the update
                ' failed. The statements that follow reapply the same edit-mode state that
                ' editDefectButton_Click sets.
                MessageBox.Show("Updating This Defect Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Updating Defect Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
                defectsDataGridControl.IsEnabled = False
                defectStatusComboBox.IsEnabled = True
                defectAssignedToComboBox.IsEnabled = True
                defectReproducibilityComboBox.IsEnabled = True
                defectSeverityComboBox.IsEnabled = True
                defectAdditionalInfoTextBox.IsEnabled = True
                cancelDefectButton.IsEnabled = True
                saveDefectButton.IsEnabled = True
                editDefectButton.IsEnabled = False
            Finally
                If helpPopUp.IsOpen Then helpPopUp.IsOpen = False
                Me.Cursor = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Shows the reassignment and status tutorial text only when a row is selected, then disables
    ''' the grid and enables every defect detail control.
    ''' </summary>
    Private Sub editDefectButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles editDefectButton.Click
        If Not defectsDataGridControl.SelectedItem Is Nothing Then
            If My.Settings.tutorialModeOn = True Then
                helpPopUp.IsOpen = True
                helpTextBlock.Text = "When editing a defect, you can reassign a defect, by choosing another team member in the Assigned To dropdown box. You can also close or change the state of this defect by selecting a new state in the Defect Status dropdown box." + Environment.NewLine + Environment.NewLine + "Tip: If you reassign a defect to another team member, the defect will no longer appear on your list of assigned defects."
            End If
            defectsDataGridControl.IsEnabled = False
            defectStatusComboBox.IsEnabled = True
            defectAssignedToComboBox.IsEnabled = True
            defectReproducibilityComboBox.IsEnabled = True
            defectSeverityComboBox.IsEnabled = True
            defectAdditionalInfoTextBox.IsEnabled = True
            cancelDefectButton.IsEnabled = True
            saveDefectButton.IsEnabled = True
            editDefectButton.IsEnabled = False
        Else
            MessageBox.Show("Please Select A Defect To Edit Before Selecting 'Edit'.", "No Defect Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub

#End Region

#Region "Issues Pivot"

    ''' <summary>
    ''' Same pattern as the defect selection handler. The status combo is bound to the settings list
    ''' and the owner combo to _resources. The owner name is mapped to its ResourceItem through
    ''' findResourceItem.
    ''' </summary>
    Private Sub issuesDataGridControl_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles issuesDataGridControl.PropertyChanged
        If (e.PropertyName = "GlobalSelectedItems") And Not issuesDataGridControl.SelectedItem Is Nothing Then

            Dim _selectedIssue As IssueItem = DirectCast(issuesDataGridControl.SelectedItem, IssueItem)

            issueStatusComboBox.ItemsSource = My.Settings.issueStatuses
            issueOwnerComboBox.ItemsSource = _resources

            issueStatusComboBox.SelectedItem = _selectedIssue.issueStatus
            issueOwnerComboBox.SelectedItem = ListSorter.findResourceItem(_selectedIssue.issueOwner, _resources)

            issueDiscussionTextBox.Text = _selectedIssue.issueDiscussion
            issueResolutionTextBox.Text = _selectedIssue.issueResolution

        End If
    End Sub

    ''' <summary>
    ''' Same flow as newDefectToolBarButton_Click. It resolves the reporter name, lets NewIssue work
    ''' on the grid's list, then rebuilds the grid and selects the first row.
    ''' </summary>
    Private Sub newIssueToolBarButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles newIssueToolBarButton.Click
        'Open new issue windows - get access to existing list
        Dim auth As New AuthManager
        If String.IsNullOrEmpty(auth.ResourceName) Then
            Dim resources As New ResourceManager
            Dim resourcesHelper As New Helpers

            resourcesHelper.SetAuthenticatedUserResourceGroup(resources.GetItems(True))
        End If

        Dim _issueItems As List(Of IssueItem) = DirectCast(issuesDataGridControl.ItemsSource, List(Of IssueItem))

        Dim newIssue As New IssueItem
        newIssue.issueReporter = auth.ResourceName
        Dim newIssueForm As New NewIssue(_issueItems, _resources, newIssue, _projects)
        newIssueForm.ShowDialog()

        'reassign datasource
        issuesDataGridControl.ItemsSource = Nothing
        ' Clearing and reassigning the same list forces the grid to show any issue the dialog
        ' added to it.
        issuesDataGridControl.ItemsSource = _issueItems

        If issuesDataGridControl.Items.Count > 0 Then
            issuesDataGridControl.SelectedIndex = 0
        End If
    End Sub

    Private Sub editIssueToolBarButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles editIssueToolBarButton.Click
        'Open edit issue windows / functionality
        If Not issuesDataGridControl.SelectedItem Is Nothing Then
            Dim selectedIssue = issuesDataGridControl.SelectedItem
            ' The selected issue object is passed to EditIssue. After the dialog the grid is
            ' rebuilt and the same object reselected.
            Dim editIssueForm As New EditIssue(selectedIssue, _projects)
            editIssueForm.ShowDialog()

            Dim _issueItems As List(Of IssueItem) = DirectCast(issuesDataGridControl.ItemsSource, List(Of IssueItem))
            'reassign datasource
            issuesDataGridControl.ItemsSource = Nothing
            issuesDataGridControl.ItemsSource = _issueItems

            issuesDataGridControl.SelectedItem = selectedIssue

        Else
            MessageBox.Show("Please Select An Issue To Edit Before Selecting 'Edit'.", "No Issue Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If
    End Sub

    Private Sub discussIssuesToolBarButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles discussIssuesToolBarButton.Click
        'Open discuss for currently selected 
        Dim item As IssueItem = DirectCast(issuesDataGridControl.SelectedItem, IssueItem)

        If item IsNot Nothing Then
            ' Issues are keyed for discussion by their ID with the type "Issue".
            Dim newDiscussion As New Discussion(item.ID, "Issue")

            If My.Settings.tutorialModeOn = True Then
                helpPopUp.IsOpen = True
                helpTextBlock.Text = "Discussions enable you to discuss assignments, defects, documents, issues and risks with your team members. All discussions are timestamped and the user who entered the discussion is recorded as well." + Environment.NewLine + Environment.NewLine + "Tip: You can view the previous discussion items by scrolling up in the Discussions Previous Discussions TextBox."
            End If

            AddHandler newDiscussion.Unloaded, AddressOf Me.UtilRowEventHandler
            newDiscussion.ShowDialog()
        Else

            MessageBox.Show("Please Select An Issue To Discuss Before Selecting 'Discuss'.", "No Issue Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)

        End If
    End Sub

    ''' <summary>
    ''' Reloads status, owner, discussion and resolution from the selected issue. It then disables
    ''' those controls and the Save and Cancel buttons, and re-enables the grid and the Edit button.
    ''' </summary>
    Private Sub cancelIssueButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cancelIssueButton.Click

        If Not issuesDataGridControl.SelectedItem Is Nothing Then

            Dim _selectedIssue As IssueItem = DirectCast(issuesDataGridControl.SelectedItem, IssueItem)
            issueStatusComboBox.SelectedItem = _selectedIssue.issueStatus
            issueOwnerComboBox.SelectedItem = ListSorter.findResourceItem(_selectedIssue.issueOwner, _resources)
            issueDiscussionTextBox.Text = _selectedIssue.issueDiscussion
            issueResolutionTextBox.Text = _selectedIssue.issueResolution

            issuesDataGridControl.IsEnabled = True
            issueStatusComboBox.IsEnabled = False
            issueOwnerComboBox.IsEnabled = False
            issueDiscussionTextBox.IsEnabled = False
            issueResolutionTextBox.IsEnabled = False
            cancelIssueButton.IsEnabled = False
            saveIssueButton.IsEnabled = False
            editIssueButton.IsEnabled = True
            MessageBox.Show("Your Changes Have Been Cancelled.", "Issue Update Cancelled", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
        End If
    End Sub

#End Region

End Class
