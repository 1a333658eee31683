Imports System.Data.SqlClient
Imports System.Threading
Imports System.Windows

Imports ProjectGooManager

''' <summary>
''' Loads task assignments and tags each one with a timing state.
''' </summary>
Public Class AssignmentsController

    '*********************************************************************************************
    '   Method name     : GetAssignments(_projects As List(Of String))
    '   Purpose         : Get assignments and collect their project names into the list passed.
    '*********************************************************************************************
    Public Function GetAssignments(ByRef _projects As System.Collections.Generic.List(Of String)) As System.Collections.Generic.List(Of TaskItem)

        Dim taskManager As New TaskManager
        Dim tasks As List(Of TaskItem) = taskManager.GetItems

        ' _projects is ByRef: if the caller passes Nothing and at least one task exists, the new
        ' list is handed back to the caller. With no tasks it stays Nothing.
        For Each tsk In tasks
            If _projects IsNot Nothing Then
                ' Contains keeps each project name once, and names already in the caller's list
                ' are kept.
                If Not _projects.Contains(tsk.ProjectName) Then
                    _projects.Add(tsk.ProjectName)
                End If
            Else
                _projects = New System.Collections.Generic.List(Of String)()
                _projects.Add(tsk.ProjectName)
            End If
        Next

        For Each tsk In tasks
            ' All comparisons are strict. For example, with start 09:00 and finish 17:00: at 12:00
            ' it is Current, at 18:00 Overdue, at 08:00 Upcoming. At exactly 17:00 it falls to
            ' Upcoming.
            If tsk.FinishTime < DateTime.Now Then
                'Late Tasks
                tsk.rowBackground = "Overdue"
            ElseIf DateTime.Now > tsk.StartTime And DateTime.Now < tsk.FinishTime Then
                'Active Tasks
                tsk.rowBackground = "Current"
            Else
                'Upcoming Tasks
                tsk.rowBackground = "Upcoming"
            End If
        Next

        ' These are the same TaskItem objects with rowBackground set on them.
        Return tasks
    End Function

    '*********************************************************************************************
    '   Method name     : UpdateAssignment(assignmentUpdated As TaskItem)
    '   Purpose         : Update assignment details with actual hours and remaining hours. 
    '*********************************************************************************************
    Public Function UpdateAssignment(ByVal assignmentUpdated As TaskItem) As Boolean
        Try
            Dim taskMgr As New TaskManager
            ' Failures are shown here and reported as False; nothing is rethrown.
            taskMgr.SaveItem(assignmentUpdated, "ActualAndRemainingWork")
            Return True
        Catch ex As Exception
            MessageBox.Show("Unable to Update This Assignment. Please Try Again By Selecting 'Save' Again." & ex.Message, "Assignment Update Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Return False
        End Try

    End Function

    '*********************************************************************************************
    '   Method name     : ProposeScheduleChange()
    '   Purpose         : Propose a schedule change. Not implemented yet; always returns False.
    '*********************************************************************************************
    Public Function ProposeScheduleChange() As Boolean


    End Function


    '*********************************************************************************************
    '   Method name     : ViewAllScheduleChanges()
    '   Purpose         : Get all schedule changes.
    '*********************************************************************************************
    Public Function ViewAllScheduleChanges() As List(Of ScheduleChangeItem)
        Dim scheduleChangeMgr As New ScheduleChangeManager
        ' Try to retrieve the schedule changes and if something goes wrong, display the message box with
        ' the error message
        Try
            Return scheduleChangeMgr.GetItems("")
        Catch ex As Exception
            ' Callers get Nothing, not an empty list, on failure.
            MessageBox.Show("Unable to Retrieve Schedule Changes: " & ex.Message, "Schedule Changes Retrieval Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Return Nothing
        End Try


    End Function

End Class
