' Collects a proposed new start date, end date and reason for one task and saves them as a pending
' schedule change. The constructor keeps the task ID and project name in fields and prefills the
' form from its arguments. The save handler checks the reason, builds a ScheduleChangeItem from
' the fields and controls, saves it and closes the window only when the save succeeds.
Imports System.Windows
Imports System.Windows.Input
Imports ProjectGooManager

Public Class NewScheduleChange
    ''' <summary>
    ''' Kept for the save handler; the task name and dates live only in the form controls.
    ''' </summary>
    Dim _taskGuid As String
    Dim _projName As String

    Public Sub New(ByVal taskGuid As String, _
                   ByVal taskName As String, _
                   ByVal projName As String, _
                   ByVal taskStart As Date, _
                   ByVal taskEnd As Date)
        InitializeComponent()

        _taskGuid = taskGuid
        _projName = projName

        ' Captured when the window opens and saved from the box's text later, so the entered date
        ' records when the form was opened, not when Save was pressed.
        enteredDateTextBox.Text = Date.Now
        taskNameTextBox.Text = taskName
        ' Prefilled with the task's current dates so the user changes only what moves.
        newStartDateDatePicker.SelectedDate = taskStart
        newEndDateDatePicker.SelectedDate = taskEnd
    End Sub

    Private Sub saveNewScheduleChangeButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles saveNewScheduleChangeButton.Click
        ' Whitespace-only text passes this check.
        If String.IsNullOrEmpty(newReasonTextBox.Text) Then
            MessageBox.Show("You Must Enter A Reason For The Proposed Schedule Change.", "Missing Data", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Exit Sub
        End If

        Try
            Me.Cursor = Cursors.Wait

            Dim authMgr As New AuthManager
            Dim scheduleChange As New ScheduleChangeItem

            ' Sets up the user's resource group when no name is known yet, so Owner below has a
            ' value to read.
            If String.IsNullOrEmpty(authMgr.ResourceName) Then
                Dim resources = New ResourceManager
                Dim resourcesHelper = New Helpers
                resourcesHelper.SetAuthenticatedUserResourceGroup(resources.GetItems(True))
            End If

            scheduleChange.EnteredDate = enteredDateTextBox.Text
            scheduleChange.projName = _projName
            scheduleChange.Owner = authMgr.ResourceName
            scheduleChange.TaskID = _taskGuid
            scheduleChange.NewStartDate = newStartDateDatePicker.SelectedDate
            scheduleChange.NewEndDate = newEndDateDatePicker.SelectedDate
            scheduleChange.Reason = newReasonTextBox.Text
            ' Every new change is saved with this status.
            scheduleChange.Status = "1 - Pending"

            Dim schedChangeMgr = New ScheduleChangeManager
            schedChangeMgr.SaveItem(scheduleChange)

            ' Reached only after SaveItem returns; on an exception the window stays open with its
            ' inputs intact for a retry.
            Me.Close()
        Catch ex As Exception
            MessageBox.Show("Saving This Schedule Change Has Failed. Please Review The Message Below And Try Again." & _
            Environment.NewLine & Environment.NewLine & ex.Message, _
            "Updating Schedule Change Failed", _
            MessageBoxButton.OK, _
            MessageBoxImage.Error, _
            MessageBoxResult.OK, _
            MessageBoxOptions.DefaultDesktopOnly)
        Finally
            ' Runs even after Close, restoring the default cursor.
            Me.Cursor = Nothing
        End Try

    End Sub

End Class
