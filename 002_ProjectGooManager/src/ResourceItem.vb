''' <summary>
''' A resource of the enterprise pool, one row of the Resources sheet.
''' </summary>
Public Class ResourceItem

    Public Property ID As String = ""
    Public Property ResourceName As String = ""
    Public Property ResourceEmail As String = ""
    Public Property ResourcePhone As String = ""
    Public Property ResourceIM As String = ""
    Public Property ResourceType As String = ""
    Public Property ResourceInitials As String = ""
    Public Property ResourceGroup As String = ""
    Public Property ResourceStdRate As Double
    Public Property ResourceOvtRate As Double
    Public Property CostUse As Double
    Public Property BaseCalendar As String = ""
    Public Property ResourceStatus As String = ""

End Class
