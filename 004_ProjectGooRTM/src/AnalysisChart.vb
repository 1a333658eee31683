''' <summary>
''' Holds a Visifire chart together with a name for it, as two read-write properties over private
''' fields. Nothing checks either value or links the two.
''' </summary>
Public Class AnalysisChart
    Public Property analysisName() As String
        Get
            Return _analysisName
        End Get
        Set(value As String)
            _analysisName = value
        End Set
    End Property

    Public Property analysisChart() As Visifire.Charts.Chart
        Get
            Return _analysisChart
        End Get
        Set(value As Visifire.Charts.Chart)
            _analysisChart = value
        End Set
    End Property

    Dim _analysisName As String
    Dim _analysisChart As Visifire.Charts.Chart
End Class
