''' <summary>
''' A resource and its calendar assignments in a time window. Name starts as the e-mail.
''' </summary>
Public Class Assignee

    Public Property Name As String
    Public Property Assignments As New List(Of AssigneeAssignment)

End Class

''' <summary>
''' One calendar event of a resource. ResourcePercent is the share of the resource's time, as a
''' fraction (Units 50 gives 0.5).
''' </summary>
Public Class AssigneeAssignment

    Public Property StartTime As Date
    Public Property FinishTime As Date
    Public Property ResourcePercent As Double

End Class
