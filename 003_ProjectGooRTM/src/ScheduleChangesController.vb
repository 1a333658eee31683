' Returns the schedule changes in the passed projects that are owned by the logged-in user and
' tied to one of the passed tasks. The owner test compares against the resource name found for the
' user's login email. Each kept change gets its TaskName copied from the matching task. Any
' failure is shown in a message box and Nothing is returned.
Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Threading

Imports ProjectGooManager

Public Class ScheduleChangesController

    '*********************************************************************************************
    '   Method name     : GetScheduleChanges()
    '   Purpose         : Get the logged-in user's schedule changes for the projects and tasks passed.
    '*********************************************************************************************
    Public Function GetScheduleChanges(ByVal projects As List(Of String), ByVal tasks As List(Of TaskItem)) As List(Of ScheduleChangeItem)

        Dim scheduleChangeMgr As New ScheduleChangeManager
        Dim userScheduleChanges As New List(Of ScheduleChangeItem)

        Dim selectedProjects As List(Of String)

        ' If someone hand's the list in, make it the collection to process.
        Try
            selectedProjects = projects
            Dim loggedInUser As New AuthManager
            Dim resourceMgr As New ResourceManager
            Dim resources As List(Of ResourceItem) = resourceMgr.GetItems(True)

            Dim scheduleChanges As List(Of ScheduleChangeItem) = scheduleChangeMgr.GetItems("")
            For Each scheduleChange As ScheduleChangeItem In scheduleChanges
                For Each selectedProject As String In selectedProjects
                    If scheduleChange.projName = selectedProject And scheduleChange.Owner = ListSorter.findResourceItemByEmail(loggedInUser.Username, resources).ResourceName Then
                        ' A change whose TaskID matches none of the passed tasks is dropped, even
                        ' when its project and owner match.
                        For Each task As TaskItem In tasks
                            If task.taskGuid = scheduleChange.TaskID Then
                                scheduleChange.TaskName = task.taskName
                                userScheduleChanges.Add(scheduleChange)
                                ' Exit For leaves only the task loop, so the first matching task
                                ' names the change and the project loop goes on; with projects
                                ' {"A", "A"}, a matching change in A is added twice.
                                Exit For
                            End If
                        Next
                    End If
                Next
            Next

            Return userScheduleChanges
        Catch ex As Exception
            MessageBox.Show("Unable To Retrieve Schedule Changes: " & ex.Message, "Schedule Changes Retrieval Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Return Nothing
        End Try

    End Function

End Class
