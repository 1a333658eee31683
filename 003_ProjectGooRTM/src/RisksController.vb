Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports System.Windows

Imports ProjectGooManager

''' <summary>
''' Loads risks owned by the logged-in user within the chosen projects.
''' </summary>
Public Class RisksController

    'Risks collection to store data retrieved
    Private _projectRisks As New List(Of RiskItem)
    ''' <summary>
    ''' This is Nothing until GetRisks runs.
    ''' </summary>
    Private _projects As List(Of String)

    '*********************************************************************************************
    '   Method name     : GetRisks(projects As List(Of String))
    '   Purpose         : Get the logged-in user's risks for the projects passed.
    '*********************************************************************************************
    Public Function GetRisks(ByVal projects As List(Of String)) As System.Collections.Generic.List(Of RiskItem)

        Try

            'Make the projects list available outside of the sub.
            _projects = projects
            _projectRisks = New List(Of RiskItem)

            Dim riskMgr As New RiskManager
            Dim loggedInUser As New AuthManager
            Dim resourceMgr As New ResourceManager
            Dim resources As List(Of ResourceItem) = resourceMgr.GetItems(True)

            Dim projectRisks As List(Of RiskItem) = riskMgr.GetItems("")

            'Loop risks retrieved, compare gross risk information with filtered risks information and add 
            'risks objects that match in both information.
            For Each risk As RiskItem In projectRisks
                ' If projects is Nothing, this throws inside the Try, and the method shows the
                ' error and returns Nothing.
                For Each selProject As String In projects
                    ' And evaluates both sides, so the owner lookup runs for every risk and
                    ' project pair.
                    If risk.projName = selProject And risk.riskOwner = ListSorter.findResourceItemByEmail(loggedInUser.Username, resources).ResourceName Then
                        ' A duplicated project name adds a risk twice.
                        _projectRisks.Add(risk)
                    End If
                Next
            Next

            Return _projectRisks
        Catch ex As Exception
            MessageBox.Show("Retrieving Project Risks Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Retrieving Risks Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Return Nothing

        End Try


    End Function

    '*********************************************************************************************
    '   Method name     : UpdateRisk(riskUpdated As RiskItem)
    '   Purpose         : Save the updated risk details.
    '*********************************************************************************************
    Public Function UpdateRisk(ByVal riskUpdated As RiskItem) As Boolean

        Try
            Dim riskMgr As New RiskManager
            ' Failures are shown and reported as False, not rethrown.
            riskMgr.SaveItem(riskUpdated)
            Return True
        Catch ex As Exception
            MessageBox.Show("Unable to Update This Risk. Please Try Again By Selecting 'Save' Again." & ex.Message, "Risk Update Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Return False
        End Try

    End Function

End Class
