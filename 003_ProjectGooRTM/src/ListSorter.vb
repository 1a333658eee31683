''' <summary>
''' Linear lookups over lists of portfolio, resource and task items. The three find functions return
''' the first item whose name or email equals the given string, or Nothing when none does, so any
''' duplicates after the first are never seen. findTaskItemPosition joins the given tasks by GUID
''' against the full task list from a new ProjectManager to fill in positions. All members are
''' shared and hold no state.
''' </summary>
Public Class ListSorter
    Public Shared Function findPortfolioItem(ByVal projName As String, ByVal portfolioItems As List(Of ProjectGooManager.PortfolioItem)) As ProjectGooManager.PortfolioItem
        For Each item In portfolioItems
            If projName = item.ProjName Then
                Return item
            End If
        Next
        Return Nothing
    End Function

    Public Shared Function findResourceItem(ByVal resourceName As String, ByVal resourceItems As List(Of ProjectGooManager.ResourceItem)) As ProjectGooManager.ResourceItem
        For Each item In resourceItems
            If resourceName = item.ResourceName Then
                Return item
            End If
        Next
        Return Nothing
    End Function

    Public Shared Function findResourceItemByEmail(ByVal resourceEmail As String, ByVal resourceItems As List(Of ProjectGooManager.ResourceItem)) As ProjectGooManager.ResourceItem
        For Each item In resourceItems
            If resourceEmail = item.ResourceEmail Then
                Return item
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Output keeps input order, but unmatched items are dropped and an item matching several tasks
    ''' is added once per match; for example, 10 inputs against 500 tasks cost 5,000 comparisons.
    ''' </summary>
    Public Shared Function findTaskItemPosition(ByVal taskItems As List(Of ProjectGooManager.TaskItem)) As List(Of ProjectGooManager.TaskItem)

        Dim projectManager As New ProjectGooManager.ProjectManager
        Dim taskItemListWithPosition As New List(Of ProjectGooManager.TaskItem)
        Dim fullTaskItemList As List(Of ProjectGooManager.TaskItem) = projectManager.GetAllTasks

        For Each item In taskItems
            For Each task In fullTaskItemList
                If item.taskGuid = task.taskGuid Then
                    item.taskPosition = task.taskPosition
                    taskItemListWithPosition.Add(item)
                End If
            Next
        Next

        Return taskItemListWithPosition

    End Function

End Class
