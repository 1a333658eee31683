''' <summary>
''' One resource's share of a published task, read from the event's TaskData.
''' </summary>
Public Class TaskDetailItem

    Public Property Email As String
    Public Property Units As String
    Public Property Work As String
    Public Property ActualWork As String
    Public Property PercentWorkComplete As String
    Public Property RemainingWork As String

End Class
