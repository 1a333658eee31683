' Filters defects down to those in the passed projects that are assigned to the logged-in user,
' and saves edited defects. GetDefects loads all defects and the resource list, turns the user's
' login email into a resource name through ListSorter, and keeps each defect whose project and
' assignee both match. Both methods catch any failure, show it in an error message box and return
' Nothing or False instead of throwing.
Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports System.Windows

Imports ProjectGooManager

Public Class DefectsController

    '*********************************************************************************************
    '   Method name     : GetDefects(projects As List(Of String))
    '   Purpose         : Get the logged-in user's defects for the projects passed.
    '*********************************************************************************************
    Public Function GetDefects(ByVal projects As List(Of String)) As System.Collections.Generic.List(Of DefectItem)

        Dim defectMgr As New DefectManager
        Dim userProjectDefects As New List(Of DefectItem)

        Dim selectedProjects As List(Of String)

        ' If someone hand's the list in, make it the collection to process.
        Try
            selectedProjects = projects
            Dim loggedInUser As New AuthManager
            Dim resourceMgr As New ResourceManager
            Dim resources As List(Of ResourceItem) = resourceMgr.GetItems(True)

            ' Every defect is fetched unfiltered and the loops below do the filtering, so a
            ' Nothing projects list fails only once at least one defect comes back, and that
            ' failure is caught below.
            Dim projectDefects As List(Of DefectItem) = defectMgr.GetItems("")

            For Each defect As DefectItem In projectDefects
                For Each selectedProject As String In selectedProjects
                    ' And does not short-circuit, so the resource lookup runs for every defect and
                    ' project pair. A project name listed twice adds a matching defect twice.
                    If defect.projName = selectedProject And defect.defectAssignedTo = ListSorter.findResourceItemByEmail(loggedInUser.Username, resources).ResourceName Then
                        userProjectDefects.Add(defect)
                    End If
                Next
            Next

            Return userProjectDefects
        Catch ex As Exception
            MessageBox.Show("Unable To Retrieve Defects: " & ex.Message, "Defect Retrieval Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            ' After a failure callers get Nothing, not an empty list.
            Return Nothing
        End Try

    End Function

    '*********************************************************************************************
    '   Method name     : UpdateDefect(defectUpdated As DefectItem)
    '   Purpose         : Save the updated defect details.
    '*********************************************************************************************
    Public Function UpdateDefect(ByVal defectUpdated As DefectItem) As Boolean

        Try
            Dim defectMgr As New DefectManager
            defectMgr.SaveItem(defectUpdated)
            Return True
        Catch ex As Exception
            MessageBox.Show("Unable to Update This Defect. Please Try Again By Selecting 'Save' Again." & ex.Message, "Defect Update Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Return False
        End Try


    End Function

End Class
