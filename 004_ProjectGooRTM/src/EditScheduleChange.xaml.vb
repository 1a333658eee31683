' Shows one schedule change read-only and lets the user approve or reject it, with an editable
' status reason, then saves it through ScheduleChangeManager. The constructor highlights the
' change's task yellow through ProjectManager. It keeps that one-item task list in a field so the
' Closing handler can reset the same task to "ColorAutomatic". Both buttons end in
' SaveScheduleChange, which closes the window only after a successful save.
Imports System.Windows
Imports ProjectGooManager

Partial Public Class EditScheduleChange
    Dim _editScheduleChangeItem As ScheduleChangeItem
    ''' <summary>
    ''' Holds the single task built in the constructor and is reused by the Closing handler, so the
    ''' highlight is removed from exactly the tasks it was applied to.
    ''' </summary>
    Dim _taskItems As New List(Of TaskItem)

    Public Sub New(ByVal editScheduleChange As ScheduleChangeItem)

        ' This call is required by the designer.
        InitializeComponent()

        'populate controls on UI from Schedule Change object
        _editScheduleChangeItem = editScheduleChange

        enteredDateTextBox.Text = _editScheduleChangeItem.EnteredDate
        ownerTextBox.Text = _editScheduleChangeItem.Owner
        taskNameTextBox.Text = _editScheduleChangeItem.TaskName
        newStartDateTextBox.Text = _editScheduleChangeItem.NewStartDate
        newEndDateTextBox.Text = _editScheduleChangeItem.NewEndDate
        reasonTextBox.Text = _editScheduleChangeItem.Reason
        statusTextBox.Text = _editScheduleChangeItem.Status
        ' Every field except the status reason is locked, so the only edits the user can make are
        ' statusReasonTextBox and the choice of button.
        enteredDateTextBox.IsReadOnly = True
        ownerTextBox.IsReadOnly = True
        taskNameTextBox.IsReadOnly = True
        newStartDateTextBox.IsReadOnly = True
        newEndDateTextBox.IsReadOnly = True
        reasonTextBox.IsReadOnly = True
        statusTextBox.IsReadOnly = True

        statusReasonTextBox.Text = _editScheduleChangeItem.StatusReason

        Dim projectManager As New ProjectManager
        ' Only the name and position are set on this task before the list is passed to
        ' HighlightTasks.
        Dim TaskItem As New TaskItem

        TaskItem.taskName = _editScheduleChangeItem.TaskName
        TaskItem.taskPosition = _editScheduleChangeItem.TaskPosition

        _taskItems.Add(TaskItem)

        projectManager.HighlightTasks(_taskItems, "Yellow")

    End Sub

    ''' <summary>
    ''' Receives the status text to store, for example "3 - Rejected" from the Reject button. A
    ''' rejection needs a non-empty reason, but an approval may have an empty one. A reason of only
    ''' spaces still passes, because IsNullOrEmpty does not trim.
    ''' </summary>
    Private Sub SaveScheduleChange(ByVal _status As String)
        If _status = "3 - Rejected" Then
            If String.IsNullOrEmpty(statusReasonTextBox.Text) Then
                MessageBox.Show("Status Reason Is Required When Rejecting A Schedule Change. " &
                                "Please Enter In Required Data and Retry 'Save'.", "Missing Required Fields", _
                                MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If
        End If

        ' Status and reason are written to _editScheduleChangeItem before SaveItem, so if SaveItem
        ' throws they stay set on it while the window remains open for another try.
        _editScheduleChangeItem.Status = _status
        _editScheduleChangeItem.StatusReason = statusReasonTextBox.Text

        Try
            Dim scheduleChangeItemManager As New ScheduleChangeManager

            scheduleChangeItemManager.SaveItem(_editScheduleChangeItem)

            ' Closing raises the Closing event, which clears the yellow highlight.
            Me.Close()
        Catch ex As Exception
            MessageBox.Show("Updating This Schedule Change Has Failed. Please Review The Message Below And Try Again." & _
                            Environment.NewLine & Environment.NewLine & ex.Message, "Updating Schedule Change Failed", MessageBoxButton.OK, _
                             MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
        End Try

    End Sub

    Private Sub ApproveEditScheduleChangeButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ApproveEditScheduleChangeButton.Click
        Dim yesNoScheduleChangeResult As MessageBoxResult

        yesNoScheduleChangeResult = MessageBox.Show("Have You Made The Schedule Change On The Project Plan?", "Schedule Change Made?", _
                                                    MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes, _
                                                    MessageBoxOptions.DefaultDesktopOnly)
        ' The approval is saved only on an explicit Yes, and No leaves the window open with
        ' nothing changed.
        If yesNoScheduleChangeResult = MessageBoxResult.Yes Then
            SaveScheduleChange("2 - Approved")
        End If
    End Sub

    Private Sub RejectEditScheduleChangeButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RejectEditScheduleChangeButton.Click
        SaveScheduleChange("3 - Rejected")
    End Sub

    Private Sub EditScheduleChange_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim projectManager As New ProjectManager

        projectManager.HighlightTasks(_taskItems, "ColorAutomatic")
    End Sub
End Class
