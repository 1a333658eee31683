Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports System.Windows

Imports ProjectGooManager

''' <summary>
''' Loads issues owned by the logged-in user within the chosen projects.
''' </summary>
Public Class IssuesController

    'Issues collection to store data retrieved
    Private _projectIssues As New List(Of IssueItem)
    ''' <summary>
    ''' This is replaced by the caller's list reference on each GetIssues call.
    ''' </summary>
    Private _projects As New List(Of String)

    '*********************************************************************************************
    '   Method name     : GetIssues(projects As List(Of String))
    '   Purpose         : Get the logged-in user's issues for the projects passed.
    '*********************************************************************************************
    Public Function GetIssues(ByVal projects As List(Of String)) As List(Of IssueItem)

        ' If projects is Nothing, the loop throws inside the Try and the method returns Nothing
        ' after showing the error.
        Try
            'Make the projects list available outside of the sub.
            _projects = projects
            _projectIssues = New List(Of IssueItem)

            Dim issueMgr As New IssueManager
            Dim loggedInUser As New AuthManager
            Dim resourceMgr As New ResourceManager
            Dim resources As List(Of ResourceItem) = resourceMgr.GetItems(True)


            Dim projectIssues As List(Of IssueItem) = issueMgr.GetItems("")

            'Loop issues retrieved, compare gross issue information with filtered issues information and add 
            'issues objects that match in both information.
            For Each issue As IssueItem In projectIssues
                ' This is the same list the caller passed in.
                For Each selProject As String In _projects
                    ' And evaluates both sides, so the owner lookup runs for every issue and
                    ' project pair.
                    If issue.projName = selProject And issue.issueOwner = ListSorter.findResourceItemByEmail(loggedInUser.Username, resources).ResourceName Then
                        ' A duplicated project name adds an issue twice.
                        _projectIssues.Add(issue)
                    End If
                Next
            Next

            Return _projectIssues
        Catch ex As Exception
            MessageBox.Show("Retrieving Project Issues Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Retrieving Issues Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Return Nothing
        End Try

    End Function

    '*********************************************************************************************
    '   Method name     : UpdateIssue(issueUpdated As IssueItem)
    '   Purpose         : Save the updated issue details.
    '*********************************************************************************************
    Public Function UpdateIssue(ByVal issueUpdated As IssueItem) As Boolean

        Try
            Dim issueMgr As New IssueManager
            ' Failures are shown and reported as False, not rethrown.
            issueMgr.SaveItem(issueUpdated)
            Return True
        Catch ex As Exception
            MessageBox.Show("Unable to Update This Issue. Please Try Again By Selecting 'Save' Again." & ex.Message, "Issue Update Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Return False
        End Try


    End Function

End Class
