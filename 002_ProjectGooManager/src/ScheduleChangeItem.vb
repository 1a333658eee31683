''' <summary>
''' One row of the ScheduleChanges sheet. TaskName and TaskPosition are filled by the clients only.
''' </summary>
Public Class ScheduleChangeItem

    Public Property ID As String = ""
    Public Property EnteredDate As Date
    Public Property projName As String = ""
    Public Property Owner As String = ""
    Public Property TaskID As String = ""
    Public Property NewStartDate As Date
    Public Property NewEndDate As Date
    Public Property Reason As String = ""
    Public Property Status As String = ""
    Public Property StatusReason As String = ""
    Public Property TaskName As String
    Public Property TaskPosition As String

End Class
