Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports System.Windows

Imports ProjectGooManager

''' <summary>
''' Loads workspace documents for the chosen projects and opens them.
''' </summary>
Public Class DocumentsController
    'Documents collection to store data retrieved
    Private _projectDocuments As New List(Of WorkSpaceItem)

    '*********************************************************************************************
    '   Method name     : GetDocuments(projects As List(Of String))
    '   Purpose         : Get all documents for the projects passed.
    '*********************************************************************************************
    Public Function GetDocuments(ByVal projects As List(Of String)) As List(Of WorkSpaceItem)

        Dim workSpaceMgr As New WorkSpaceManager
        Dim projectMgr As New ProjectManager
        Dim loggedInUser As New AuthManager

        Try
            Dim workSpaceProjects As List(Of WorkSpaceItem) = workSpaceMgr.GetItems("")
            _projectDocuments = New List(Of WorkSpaceItem)

            'Loop workspaces retrieved and add those whose project is in the projects passed.
            For Each wsProject As WorkSpaceItem In workSpaceProjects
                For Each proj As String In projects
                    ' Only the project is compared. Unlike the other controllers, documents are
                    ' not filtered by owner.
                    If wsProject.projName = proj Then
                        _projectDocuments.Add(wsProject)
                    End If
                Next
            Next

            ' This returns the field itself, so changes the caller makes to the list also change
            ' this controller's list.
            Return _projectDocuments
        Catch ex As Exception
            MessageBox.Show("Retrieving Project Documents Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Retrieving Documents Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Return Nothing
        End Try

    End Function

    '*********************************************************************************************
    '   Method name     : UpdateDefect()
    '   Purpose         : Not implemented yet; always returns False.
    '*********************************************************************************************
    Public Function UpdateDefect() As Boolean

    End Function

    '*********************************************************************************************
    '   Method name     : OpenDocument(documentLink As String)
    '   Purpose         : Open Document selected by file address.
    '*********************************************************************************************
    Public Sub OpenDocument(ByVal documentLink As String)

        Dim startInfo As New ProcessStartInfo

        ' Shell execute opens the target with its registered handler instead of launching it as a
        ' program directly.
        startInfo.UseShellExecute = True

        ' Only Nothing counts as no selection. Exceptions from Process.Start are not caught here
        ' and reach the caller.
        If documentLink IsNot Nothing Then
            startInfo.FileName = documentLink
            Process.Start(startInfo)
        Else
            MessageBox.Show("Please Select A Document To Open Before Selecting 'Open'.", "No Document Selected", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        End If

    End Sub


End Class
