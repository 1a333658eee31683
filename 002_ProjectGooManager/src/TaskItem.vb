''' <summary>
''' One assignment of a published plan, read from a calendar event or from the open plan. The
''' pending values hold a team member's update until it is applied.
''' </summary>
Public Class TaskItem

    Public Property taskName As String
    Public Property taskGuid As String
    Public Property taskPosition As Integer
    Public Property ProjectName As String
    Public Property StartTime As Date
    Public Property FinishTime As Date
    Public Property taskLastUpdated As Date
    Public Property commentsFeedLink As String
    Public Property taskWork As Double
    Public Property taskActualWork As Double
    Public Property taskPercentWorkComplete As Double
    Public Property taskRemainingWork As Double
    Public Property taskPendingPercentWorkComplete As Double
    Public Property taskPendingActualWork As Double
    Public Property taskPendingRemainingWork As Double
    Public Property TaskDetailItems As List(Of TaskDetailItem)
    Public Property rowBackground As String

    Public Sub New()
        TaskDetailItems = New List(Of TaskDetailItem)
    End Sub

End Class
