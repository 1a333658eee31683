' Shared linear lookups over in-memory lists. The three find functions each return the first
' portfolio or resource item whose name or email equals the given string, or Nothing when none
' matches. findTaskItemPosition copies positions from the project manager's full task list onto
' the given tasks.
Imports ProjectGooManager

Public Class ListSorter

    ''' <summary>
    ''' Scans in list order and stops at the first equal ProjName, so when names repeat, later items
    ''' are never returned.
    ''' </summary>
    Public Shared Function findPortfolioItem(ByVal projName As String, ByVal portfolioItems As System.Collections.Generic.List(Of PortfolioItem)) As PortfolioItem
        For Each item As PortfolioItem In portfolioItems
            If projName = item.ProjName Then
                Return item
            End If
        Next
        Return Nothing
    End Function

    Public Shared Function findResourceItem(ByVal resourceName As String, ByVal resourceItems As System.Collections.Generic.List(Of ResourceItem)) As ResourceItem
        For Each item As ResourceItem In resourceItems
            If resourceName = item.ResourceName Then
                Return item
            End If
        Next
        Return Nothing
    End Function

    Public Shared Function findResourceItemByEmail(ByVal resourceEmail As String, ByVal resourceItems As System.Collections.Generic.List(Of ResourceItem)) As ResourceItem
        For Each item As ResourceItem In resourceItems
            If resourceEmail = item.ResourceEmail Then
                Return item
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Compares every given task with every task from GetAllTasks by taskGuid. On a match it
    ''' overwrites the given object's taskPosition in place and adds that same object to the result.
    ''' Unmatched tasks are dropped from the result, and a guid listed twice in allTasks adds the
    ''' item twice.
    ''' </summary>
    Public Shared Function findTaskItemPosition(ByVal taskItems As System.Collections.Generic.List(Of TaskItem)) As List(Of TaskItem)
        Dim pm As New ProjectManager
        Dim taskItemsWithPosition As New List(Of TaskItem)
        Dim allTasks As List(Of TaskItem) = pm.GetAllTasks()
        For Each item As TaskItem In taskItems
            For Each planTask As TaskItem In allTasks
                If item.taskGuid = planTask.taskGuid Then
                    item.taskPosition = planTask.taskPosition
                    taskItemsWithPosition.Add(item)
                End If
            Next
        Next
        Return taskItemsWithPosition
    End Function

End Class
