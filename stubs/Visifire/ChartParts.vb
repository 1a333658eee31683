' Stand-in for the Visifire chart parts: Title, Axis, DataSeries, DataPoint and RenderAs,
' plain holders that the stand-in Chart draws.
Imports System.Collections.ObjectModel

Namespace Visifire.Charts

    Public Class Title
        Public Property Text As String
    End Class

    Public Class Axis
        Public Property Title As String
    End Class

    Public Class DataSeries
        Public ReadOnly Property DataPoints As New ObservableCollection(Of DataPoint)
        Public Property LabelEnabled As Boolean?
        Public Property RenderAs As RenderAs = RenderAs.Column
        Public Property LegendText As String
    End Class

    Public Class DataPoint
        Public Property YValue As Double
        Public Property LabelText As String
        Public Property AxisXLabel As String
    End Class

    Public Enum RenderAs
        Column
        Bar
        Line
        Area
        Pie
    End Enum

End Namespace
