''' <summary>
''' Pairs an assignee's name with a Visifire chart through two read-write properties over private
''' fields. There are no checks, no defaults beyond Nothing and no link between the two values.
''' </summary>
Public Class AvailabilityChart

    Public Property assigneeName() As String
        Get
            Return _assigneeName
        End Get
        Set(value As String)
            _assigneeName = value
        End Set
    End Property

    Public Property assigneeChart() As Visifire.Charts.Chart
        Get
            Return _assigneeChart
        End Get
        Set(value As Visifire.Charts.Chart)
            _assigneeChart = value
        End Set
    End Property

    Dim _assigneeName As String
    Dim _assigneeChart As Visifire.Charts.Chart

End Class
