' Stand-in for the Visifire Chart: draws its titles, axis title, legend and series
' (Column, Bar, Line, Area or Pie) with WPF's drawing context.
Imports System.Collections.ObjectModel
Imports System.Globalization

Namespace Visifire.Charts

    Public Class Chart
        Inherits FrameworkElement

        Private Shared ReadOnly Palette As Brush() = {Brushes.SteelBlue, Brushes.IndianRed, Brushes.SeaGreen, Brushes.Goldenrod,
                                                      Brushes.MediumPurple, Brushes.DarkOrange, Brushes.Teal, Brushes.SlateGray}

        Public ReadOnly Property Titles As New ObservableCollection(Of Title)
        Public ReadOnly Property AxesX As New ObservableCollection(Of Axis)
        Public ReadOnly Property Series As New ObservableCollection(Of DataSeries)
        Public Property View3D As Boolean

        Protected Overrides Sub OnRender(ByVal dc As DrawingContext)
            Dim w = ActualWidth, h = ActualHeight
            If w <= 0 OrElse h <= 0 Then Return
            dc.DrawRectangle(Brushes.White, New Pen(Brushes.LightGray, 1), New Rect(0, 0, w, h))

            Dim top = 4.0
            For Each t In Titles
                Dim ft = Text(t.Text, 14)
                dc.DrawText(ft, New Point((w - ft.Width) / 2, top))
                top += ft.Height + 2
            Next
            Dim bottom = h - 4.0
            For Each a In AxesX
                Dim ft = Text(a.Title, 11)
                bottom -= ft.Height
                dc.DrawText(ft, New Point((w - ft.Width) / 2, bottom))
            Next
            Dim x = 8.0, legendHeight = 0.0
            For i = 0 To Series.Count - 1
                If String.IsNullOrEmpty(Series(i).LegendText) Then Continue For
                Dim ft = Text(Series(i).LegendText, 10)
                legendHeight = ft.Height
                dc.DrawRectangle(Palette(i Mod Palette.Length), Nothing, New Rect(x, bottom - ft.Height + 3, 8, 8))
                dc.DrawText(ft, New Point(x + 11, bottom - ft.Height))
                x += ft.Width + 24
            Next
            bottom -= legendHeight + 2

            Dim plot As New Rect(8, top + 4, Math.Max(1, w - 16), Math.Max(1, bottom - top - 8))
            If Series.Count > 0 AndAlso Series(0).RenderAs = RenderAs.Pie Then
                DrawPie(dc, Series(0), plot)
            Else
                DrawPlot(dc, plot)
            End If
        End Sub

        Private Sub DrawPlot(ByVal dc As DrawingContext, ByVal plot As Rect)
            Dim count = If(Series.Count = 0, 0, Series.Max(Function(s) s.DataPoints.Count))
            If count = 0 Then Return
            Dim maxValue = Math.Max(1, Series.SelectMany(Function(s) s.DataPoints).Max(Function(p) p.YValue))
            Dim horizontal = Series(0).RenderAs = RenderAs.Bar
            Dim labels = Series(0).DataPoints
            Dim axisPen As New Pen(Brushes.Gray, 1)

            ' Room for the category labels: below the plot, or left of it for horizontal bars.
            Dim labelSize = If(labels.Count = 0, 0, labels.Max(Function(p) If(horizontal, Text(p.AxisXLabel, 9).Width, Text(p.AxisXLabel, 9).Height)))
            If horizontal Then
                plot = New Rect(plot.Left + labelSize + 4, plot.Top, Math.Max(1, plot.Width - labelSize - 4), plot.Height)
            Else
                plot = New Rect(plot.Left, plot.Top, plot.Width, Math.Max(1, plot.Height - labelSize - 2))
            End If
            Dim slot = If(horizontal, plot.Height, plot.Width) / count
            dc.DrawLine(axisPen, plot.BottomLeft, If(horizontal, plot.TopLeft, plot.BottomRight))

            Dim lastLabelEnd = Double.MinValue
            For i = 0 To labels.Count - 1
                Dim ft = Text(labels(i).AxisXLabel, 9)
                If horizontal Then
                    If slot >= ft.Height * 0.8 Then dc.DrawText(ft, New Point(plot.Left - ft.Width - 4, plot.Top + (i + 0.5) * slot - ft.Height / 2))
                ElseIf plot.Left + (i + 0.5) * slot - ft.Width / 2 > lastLabelEnd Then
                    dc.DrawText(ft, New Point(plot.Left + (i + 0.5) * slot - ft.Width / 2, plot.Bottom + 2))
                    lastLabelEnd = plot.Left + (i + 0.5) * slot + ft.Width / 2 + 4
                End If
            Next

            Dim barSeries = Series.Where(Function(s) s.RenderAs = RenderAs.Column OrElse s.RenderAs = RenderAs.Bar).ToList()
            For si = 0 To Series.Count - 1
                Dim s = Series(si)
                Dim brush = Palette(si Mod Palette.Length)
                Dim points = s.DataPoints.Select(Function(p, i) New Point(plot.Left + (i + 0.5) * slot, plot.Bottom - p.YValue / maxValue * plot.Height)).ToList()
                Select Case s.RenderAs
                    Case RenderAs.Line, RenderAs.Area
                        If points.Count = 0 Then Continue For
                        Dim figure As New StreamGeometry()
                        Using ctx = figure.Open()
                            If s.RenderAs = RenderAs.Area Then
                                ctx.BeginFigure(New Point(points(0).X, plot.Bottom), True, True)
                                ctx.LineTo(points(0), True, False)
                            Else
                                ctx.BeginFigure(points(0), False, False)
                            End If
                            For Each p In points.Skip(1)
                                ctx.LineTo(p, True, False)
                            Next
                            If s.RenderAs = RenderAs.Area Then ctx.LineTo(New Point(points.Last().X, plot.Bottom), True, False)
                        End Using
                        dc.DrawGeometry(If(s.RenderAs = RenderAs.Area, Faded(brush), Nothing), New Pen(brush, 2), figure)
                        For i = 0 To points.Count - 1
                            dc.DrawEllipse(brush, Nothing, points(i), 2.5, 2.5)
                            If s.LabelEnabled = True Then DrawLabel(dc, s.DataPoints(i), New Point(points(i).X, points(i).Y - 2), False)
                        Next
                    Case Else
                        Dim width = slot * 0.8 / Math.Max(1, barSeries.Count)
                        Dim offset = slot * 0.1 + barSeries.IndexOf(s) * width
                        For i = 0 To s.DataPoints.Count - 1
                            Dim length = s.DataPoints(i).YValue / maxValue * If(horizontal, plot.Width, plot.Height)
                            Dim bar = If(horizontal, New Rect(plot.Left, plot.Top + i * slot + offset, Math.Max(0, length), width),
                                                     New Rect(plot.Left + i * slot + offset, plot.Bottom - Math.Max(0, length), width, Math.Max(0, length)))
                            ' View3D only adds a faded copy of each bar, shifted 4 pixels up and
                            ' right, rather than Visifire's 3D rendering.
                            If View3D Then dc.DrawRectangle(Faded(brush), Nothing, New Rect(bar.X + 4, bar.Y - 4, bar.Width, bar.Height))
                            dc.DrawRectangle(brush, Nothing, bar)
                            If s.LabelEnabled = True Then DrawLabel(dc, s.DataPoints(i), If(horizontal, New Point(bar.Right + 2, bar.Top + bar.Height / 2), New Point(bar.Left + bar.Width / 2, bar.Top - 2)), horizontal)
                        Next
                End Select
            Next
        End Sub

        Private Sub DrawPie(ByVal dc As DrawingContext, ByVal s As DataSeries, ByVal plot As Rect)
            Dim total = s.DataPoints.Sum(Function(p) Math.Max(0, p.YValue))
            If total <= 0 Then Return
            Dim radius = Math.Min(plot.Width, plot.Height) / 2 - 4
            If radius <= 0 Then Return
            Dim center As New Point(plot.Left + plot.Width / 2, plot.Top + plot.Height / 2)
            ' For a pie, View3D only draws a grey disc offset 4 pixels down and right behind the
            ' slices.
            If View3D Then dc.DrawEllipse(Brushes.Gainsboro, Nothing, New Point(center.X + 4, center.Y + 4), radius, radius)
            Dim angle = -Math.PI / 2
            For i = 0 To s.DataPoints.Count - 1
                Dim p = s.DataPoints(i)
                Dim sweep = Math.Max(0, p.YValue) / total * 2 * Math.PI
                If sweep <= 0 Then Continue For
                Dim brush = Palette(i Mod Palette.Length)
                If sweep >= 2 * Math.PI - 0.000001 Then
                    dc.DrawEllipse(brush, New Pen(Brushes.White, 1), center, radius, radius)
                Else
                    Dim slice As New StreamGeometry()
                    Using ctx = slice.Open()
                        ctx.BeginFigure(center, True, True)
                        ctx.LineTo(OnCircle(center, radius, angle), True, False)
                        ctx.ArcTo(OnCircle(center, radius, angle + sweep), New Size(radius, radius), 0, sweep > Math.PI, SweepDirection.Clockwise, True, False)
                    End Using
                    dc.DrawGeometry(brush, New Pen(Brushes.White, 1), slice)
                End If
                If s.LabelEnabled = True Then
                    Dim ft = Text(PieLabel(p), 10)
                    Dim at = OnCircle(center, radius * 0.6, angle + sweep / 2)
                    dc.DrawText(ft, New Point(at.X - ft.Width / 2, at.Y - ft.Height / 2))
                End If
                angle += sweep
            Next
        End Sub

        Private Sub DrawLabel(ByVal dc As DrawingContext, ByVal p As DataPoint, ByVal at As Point, ByVal horizontal As Boolean)
            Dim ft = Text(If(String.IsNullOrEmpty(p.LabelText), p.YValue.ToString("0.##", CultureInfo.CurrentCulture), p.LabelText), 9)
            dc.DrawText(ft, If(horizontal, New Point(at.X, at.Y - ft.Height / 2), New Point(at.X - ft.Width / 2, at.Y - ft.Height)))
        End Sub

        Private Shared Function PieLabel(ByVal p As DataPoint) As String
            If Not String.IsNullOrEmpty(p.LabelText) Then Return p.LabelText
            Return If(String.IsNullOrEmpty(p.AxisXLabel), "", p.AxisXLabel & ", ") & p.YValue.ToString("0.##", CultureInfo.CurrentCulture)
        End Function

        Private Shared Function OnCircle(ByVal center As Point, ByVal radius As Double, ByVal angle As Double) As Point
            Return New Point(center.X + radius * Math.Cos(angle), center.Y + radius * Math.Sin(angle))
        End Function

        Private Shared Function Faded(ByVal brush As Brush) As Brush
            Dim faint = brush.Clone()
            faint.Opacity = 0.45
            Return faint
        End Function

        Private Function Text(ByVal value As String, ByVal size As Double) As FormattedText
            Return New FormattedText(If(value, ""), CultureInfo.CurrentCulture, FlowDirection.LeftToRight, New Typeface("Segoe UI"), size,
                                     Brushes.Black, VisualTreeHelper.GetDpi(Me).PixelsPerDip)
        End Function

    End Class

End Namespace
