Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports Visifire.Charts

''' <summary>
''' Builds one Visifire bar chart, or a document list, into the panel of the currently selected tab.
''' The caller fills the three public fields and then calls one of the two methods. The fields are
''' read when the build actually runs, not when it is queued.
''' </summary>
Public Class ChartController
    ''' <summary>
    ''' Supplies the Dispatcher used for queuing and the per-tab StackPanels that each branch clears
    ''' and refills. It must be set before either method runs.
    ''' </summary>
    Public _mainPane As MainPane
    ''' <summary>
    ''' Only its Name is read. It picks the Select Case branch, and a name that matches no Case
    ''' leaves every panel untouched.
    ''' </summary>
    Public _tabSelected As TabItem
    ''' <summary>
    ''' Gates the portfolio, issues, risks, resources and documents branches, which build only when
    ''' this equals "Open". Any other value, including Nothing, makes those branches do nothing at
    ''' all, not even clear their panel.
    ''' </summary>
    Public _detailSetting As String

#Region "Started up Chart data load, in new thread"
    ''' <summary>
    ''' Queues UpdateChartController on the pane's dispatcher and returns at once without waiting.
    ''' It can be called from a non-UI thread because BeginInvoke marshals the work to the thread
    ''' that owns _mainPane. ApplicationIdle makes the build wait until input and rendering work
    ''' queued ahead of it are done.
    ''' </summary>
    Public Sub UpdateChartControllerInMainThread()

        ' ThreadStart serves only as a parameterless delegate type for AddressOf. No new thread is
        ' started, and the build runs on the dispatcher's thread.
        _mainPane.Dispatcher.BeginInvoke(DispatcherPriority.ApplicationIdle, New ThreadStart(AddressOf UpdateChartController))

    End Sub
#End Region

#Region "Updates the Chart data in main thread"
    ''' <summary>
    ''' Touches WPF controls directly, so it must run on the UI thread, either through
    ''' UpdateChartControllerInMainThread or from UI code. Each branch first empties its panel and
    ''' then adds a newly built control last. Repeated calls therefore replace the display rather
    ''' than stack it, and a failure part-way leaves the panel empty. Exceptions are shown in a
    ''' message box and are not rethrown.
    ''' </summary>
    Public Sub UpdateChartController()

        ' Matches the tab's Name exactly against the literal strings below.
        Select Case _tabSelected.Name
            Case "portfolioTabItem"
                If _detailSetting = "Open" Then
                    Try
                        ' Cleared before anything else, so if building throws the panel stays
                        ' empty instead of showing the previous chart.
                        _mainPane.portfolioControlStackPanel.Children.Clear()
                        Dim barChart As New Chart()
                        Dim actualCost As Integer = 0
                        Dim plannedCost As Integer = 0

                        barChart.Width = 260
                        barChart.Height = 320

                        Dim myChartCalculator As New ChartCalculator
                        ' The calculator returns a single pipe-joined string with planned cost
                        ' first and actual cost second. For example, "5000|4200" gives plannedCost
                        ' 5000 and actualCost 4200.
                        Dim combinedValues As String = myChartCalculator.portfolioChartCalculator

                        ' CInt throws on non-numeric text or values beyond Integer range, and it
                        ' rounds fractions to the nearest even number, so "4200.5" becomes 4200. A
                        ' string with no "|" makes index 1 fail. All of these land in the Catch
                        ' below.
                        plannedCost = CInt(Split(combinedValues, "|")(0))
                        actualCost = CInt(Split(combinedValues, "|")(1))

                        ' Points are added in display order, so the planned bar is drawn left of
                        ' the actual bar. LabelText is printed on the bar, and AxisXLabel is shown
                        ' under it.
                        Dim dataSeries As New DataSeries
                        Dim dataPointOne As New DataPoint
                        dataPointOne.YValue = plannedCost
                        dataPointOne.LabelText = "Budgeted"
                        dataPointOne.AxisXLabel = "Budgeted ($)"
                        dataSeries.DataPoints.Add(dataPointOne)
                        Dim dataPointTwo As New DataPoint
                        dataPointTwo.YValue = actualCost
                        dataPointTwo.LabelText = "Actuals"
                        dataPointTwo.AxisXLabel = "Actuals ($)"
                        dataSeries.DataPoints.Add(dataPointTwo)
                        Dim chartTitle As New Title
                        chartTitle.Text = "Portfolio Metric"
                        barChart.Titles.Add(chartTitle)
                        ' An axis added to AxesX exists here only to carry the x-axis title. The
                        ' per-bar captions still come from each point's AxisXLabel.
                        Dim axisLine As New Axis
                        axisLine.Title = "Budget vs. Actual Costs"
                        barChart.AxesX.Add(axisLine)
                        ' Without LabelEnabled, the LabelText set on each point would not be
                        ' drawn.
                        dataSeries.LabelEnabled = True
                        barChart.Series.Add(dataSeries)
                        barChart.View3D = True

                        ' Added only after the chart is fully configured, so the panel never shows
                        ' a half-built chart.
                        _mainPane.portfolioControlStackPanel.Children.Add(barChart)

                    Catch ex As Exception
                        ' The exception text follows a blank line after the fixed message. The box
                        ' is modal and returns OK, after which the method simply ends.
                        MessageBox.Show("There Has Been An Error Creating This Chart. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Chart Creation Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
                    End Try
                End If

            ' Unlike the other branches, this one is not gated by _detailSetting and rebuilds
            ' whatever its value is.
            Case "defectsTabItem"
                Try
                    _mainPane.defectsControlStackPanel.Children.Clear()
                    Dim barChart As New Chart()
                    Dim myChartCalculator As New ChartCalculator
                    ' Expects eight pipe-separated counts in the fixed order blocker, crash,
                    ' major, normal, low, minor, minimal, none. For example, "2|0|5|9|1|3|0|4"
                    ' puts 2 on the Blocker bar and 4 on the None bar. Fewer than eight fields
                    ' throws on the first missing index.
                    Dim combinedValues As String = myChartCalculator.defectsChartCalculator

                    barChart.Width = 260
                    barChart.Height = 320

                    ' Each line re-splits the whole string and takes one position, so a field's
                    ' meaning depends only on its index.
                    Dim blockerCount As Integer = CInt(Split(combinedValues, "|")(0))
                    Dim crashCount As Integer = CInt(Split(combinedValues, "|")(1))
                    Dim majorCount As Integer = CInt(Split(combinedValues, "|")(2))
                    Dim normalCount As Integer = CInt(Split(combinedValues, "|")(3))
                    Dim lowCount As Integer = CInt(Split(combinedValues, "|")(4))
                    Dim minorCount As Integer = CInt(Split(combinedValues, "|")(5))
                    Dim minimalCount As Integer = CInt(Split(combinedValues, "|")(6))
                    Dim noneCount As Integer = CInt(Split(combinedValues, "|")(7))

                    ' The order of these eight points fixes the left-to-right order of the bars
                    ' and must stay aligned with the field order above.
                    Dim dataSeries As New DataSeries
                    Dim dataPointOne As New DataPoint
                    dataPointOne.YValue = blockerCount
                    dataPointOne.LabelText = "Blocker"
                    dataPointOne.AxisXLabel = "Blocker"
                    dataSeries.DataPoints.Add(dataPointOne)
                    Dim dataPointTwo As New DataPoint
                    dataPointTwo.YValue = crashCount
                    dataPointTwo.LabelText = "Crash"
                    dataPointTwo.AxisXLabel = "Crash"
                    dataSeries.DataPoints.Add(dataPointTwo)
                    Dim dataPointThree As New DataPoint
                    dataPointThree.YValue = majorCount
                    dataPointThree.LabelText = "Major"
                    dataPointThree.AxisXLabel = "Major"
                    dataSeries.DataPoints.Add(dataPointThree)
                    Dim dataPointFour As New DataPoint
                    dataPointFour.YValue = normalCount
                    dataPointFour.LabelText = "Normal"
                    dataPointFour.AxisXLabel = "Normal"
                    dataSeries.DataPoints.Add(dataPointFour)
                    Dim dataPointFive As New DataPoint
                    dataPointFive.YValue = lowCount
                    dataPointFive.LabelText = "Low"
                    dataPointFive.AxisXLabel = "Low"
                    dataSeries.DataPoints.Add(dataPointFive)
                    Dim dataPointSix As New DataPoint
                    dataPointSix.YValue = minorCount
                    dataPointSix.LabelText = "Minor"
                    dataPointSix.AxisXLabel = "Minor"
                    dataSeries.DataPoints.Add(dataPointSix)
                    Dim dataPointSeven As New DataPoint
                    dataPointSeven.YValue = minimalCount
                    dataPointSeven.LabelText = "Minimal"
                    dataPointSeven.AxisXLabel = "Minimal"
                    dataSeries.DataPoints.Add(dataPointSeven)
                    Dim dataPointEight As New DataPoint
                    dataPointEight.YValue = noneCount
                    dataPointEight.LabelText = "None"
                    dataPointEight.AxisXLabel = "None"
                    dataSeries.DataPoints.Add(dataPointEight)

                    ' The title text is the same on every tab, so only the x-axis title below
                    ' tells the charts apart.
                    Dim chartTitle As New Title
                    chartTitle.Text = "Portfolio Metric"
                    barChart.Titles.Add(chartTitle)
                    Dim axisLine As New Axis
                    axisLine.Title = "Open Defects By Severity"
                    barChart.AxesX.Add(axisLine)

                    dataSeries.LabelEnabled = True
                    barChart.Series.Add(dataSeries)
                    barChart.View3D = True

                    _mainPane.defectsControlStackPanel.Children.Add(barChart)

                Catch ex As Exception
                    MessageBox.Show("There Has Been An Error Creating This Chart. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Chart Creation Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
                End Try
            ' Follows the same clear, parse, build and add sequence as the portfolio branch, with
            ' five series points.
            Case "issuesTabItem"
                If _detailSetting = "Open" Then
                    Try
                        _mainPane.issuesControlStackPanel.Children.Clear()
                        Dim barChart As New Chart()

                        barChart.Width = 260
                        barChart.Height = 320

                        Dim myChartCalculator As New ChartCalculator
                        ' Expects five pipe-separated counts in the order critical, major, normal,
                        ' minor, warning. For example, "1|4|6|2|0" gives Critical 1 and Warning 0.
                        Dim combinedValues As String = myChartCalculator.issuesChartCalculator

                        Dim criticalCount As Integer = CInt(Split(combinedValues, "|")(0))
                        Dim majorCount As Integer = CInt(Split(combinedValues, "|")(1))
                        Dim normalCount As Integer = CInt(Split(combinedValues, "|")(2))
                        Dim minorCount As Integer = CInt(Split(combinedValues, "|")(3))
                        ' Extra fields beyond the fifth are ignored, while a missing fifth field
                        ' throws and is reported by the Catch.
                        Dim warningCount As Integer = CInt(Split(combinedValues, "|")(4))

                        Dim dataSeries As New DataSeries
                        Dim dataPointOne As New DataPoint
                        dataPointOne.YValue = criticalCount
                        dataPointOne.LabelText = "Critical"
                        dataPointOne.AxisXLabel = "Critical"
                        dataSeries.DataPoints.Add(dataPointOne)
                        Dim dataPointTwo As New DataPoint
                        dataPointTwo.YValue = majorCount
                        dataPointTwo.LabelText = "Major"
                        dataPointTwo.AxisXLabel = "Major"
                        dataSeries.DataPoints.Add(dataPointTwo)
                        Dim dataPointThree As New DataPoint
                        dataPointThree.YValue = normalCount
                        dataPointThree.LabelText = "Normal"
                        dataPointThree.AxisXLabel = "Normal"
                        dataSeries.DataPoints.Add(dataPointThree)
                        Dim dataPointFour As New DataPoint
                        dataPointFour.YValue = minorCount
                        dataPointFour.LabelText = "Minor"
                        dataPointFour.AxisXLabel = "Minor"
                        dataSeries.DataPoints.Add(dataPointFour)
                        Dim dataPointFive As New DataPoint
                        dataPointFive.YValue = warningCount
                        dataPointFive.LabelText = "Warning"
                        dataPointFive.AxisXLabel = "Warning"
                        dataSeries.DataPoints.Add(dataPointFive)

                        Dim chartTitle As New Title
                        chartTitle.Text = "Portfolio Metric"
                        barChart.Titles.Add(chartTitle)
                        Dim axisLine As New Axis
                        axisLine.Title = "Open Issues By Category"
                        barChart.AxesX.Add(axisLine)

                        dataSeries.LabelEnabled = True
                        barChart.Series.Add(dataSeries)
                        barChart.View3D = True

                        _mainPane.issuesControlStackPanel.Children.Add(barChart)

                    Catch ex As Exception
                        MessageBox.Show("There Has Been An Error Creating This Chart. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Chart Creation Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
                    End Try
                End If

            ' Follows the same build sequence with four risk categories.
            Case "risksTabItem"
                If _detailSetting = "Open" Then
                    Try
                        _mainPane.risksControlStackPanel.Children.Clear()
                        Dim barChart As New Chart()

                        barChart.Width = 260
                        barChart.Height = 320

                        Dim myChartCalculator As New ChartCalculator
                        ' Expects four pipe-separated counts in the order schedule, cost,
                        ' staffing, implementation. For example, "3|1|0|2" gives Schedule 3 and
                        ' Implementation 2.
                        Dim combinedValues As String = myChartCalculator.risksChartCalculator

                        Dim scheduleCount As Integer = CInt(Split(combinedValues, "|")(0))
                        Dim costCount As Integer = CInt(Split(combinedValues, "|")(1))
                        Dim staffingCount As Integer = CInt(Split(combinedValues, "|")(2))
                        Dim implementationCount As Integer = CInt(Split(combinedValues, "|")(3))

                        Dim dataSeries As New DataSeries
                        Dim dataPointOne As New DataPoint
                        dataPointOne.YValue = scheduleCount
                        dataPointOne.LabelText = "Schedule"
                        dataPointOne.AxisXLabel = "Schedule"
                        dataSeries.DataPoints.Add(dataPointOne)
                        Dim dataPointTwo As New DataPoint
                        dataPointTwo.YValue = costCount
                        dataPointTwo.LabelText = "Cost"
                        dataPointTwo.AxisXLabel = "Cost"
                        dataSeries.DataPoints.Add(dataPointTwo)
                        Dim dataPointThree As New DataPoint
                        dataPointThree.YValue = staffingCount
                        dataPointThree.LabelText = "Staffing"
                        dataPointThree.AxisXLabel = "Staffing"
                        dataSeries.DataPoints.Add(dataPointThree)
                        Dim dataPointFour As New DataPoint
                        dataPointFour.YValue = implementationCount
                        dataPointFour.LabelText = "Implementation"
                        dataPointFour.AxisXLabel = "Implementation"
                        dataSeries.DataPoints.Add(dataPointFour)

                        Dim chartTitle As New Title
                        chartTitle.Text = "Portfolio Metric"
                        barChart.Titles.Add(chartTitle)
                        Dim axisLine As New Axis
                        axisLine.Title = "Open Risks By Type"
                        barChart.AxesX.Add(axisLine)

                        dataSeries.LabelEnabled = True
                        barChart.Series.Add(dataSeries)
                        barChart.View3D = True

                        _mainPane.risksControlStackPanel.Children.Add(barChart)

                    Catch ex As Exception
                        MessageBox.Show("There Has Been An Error Creating This Chart. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Chart Creation Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
                    End Try
                End If

            ' Follows the same build sequence with three resource types.
            Case "resourcesTabItem"
                If _detailSetting = "Open" Then
                    Try
                        _mainPane.resourcesControlStackPanel.Children.Clear()
                        Dim barChart As New Chart()

                        barChart.Width = 260
                        barChart.Height = 320

                        Dim myChartCalculator As New ChartCalculator
                        ' Expects three pipe-separated counts in the order work, material, cost.
                        ' For example, "12|4|1" gives Work 12, Material 4 and Cost 1.
                        Dim combinedValues As String = myChartCalculator.resourcesChartCalculator

                        Dim workResourceCount As Integer = CInt(Split(combinedValues, "|")(0))
                        Dim materialResourceCount As Integer = CInt(Split(combinedValues, "|")(1))
                        Dim costResourceCount As Integer = CInt(Split(combinedValues, "|")(2))

                        Dim dataSeries As New DataSeries
                        Dim dataPointOne As New DataPoint
                        dataPointOne.YValue = workResourceCount
                        dataPointOne.LabelText = "Work"
                        dataPointOne.AxisXLabel = "Work"
                        dataSeries.DataPoints.Add(dataPointOne)
                        Dim dataPointTwo As New DataPoint
                        dataPointTwo.YValue = materialResourceCount
                        dataPointTwo.LabelText = "Material"
                        dataPointTwo.AxisXLabel = "Material"
                        dataSeries.DataPoints.Add(dataPointTwo)
                        Dim dataPointThree As New DataPoint
                        dataPointThree.YValue = costResourceCount
                        dataPointThree.LabelText = "Cost"
                        dataPointThree.AxisXLabel = "Cost"
                        dataSeries.DataPoints.Add(dataPointThree)

                        Dim chartTitle As New Title
                        chartTitle.Text = "Portfolio Metric"
                        barChart.Titles.Add(chartTitle)
                        Dim axisLine As New Axis
                        axisLine.Title = "Active Resources By Type"
                        barChart.AxesX.Add(axisLine)

                        dataSeries.LabelEnabled = True
                        barChart.Series.Add(dataSeries)
                        barChart.View3D = True

                        _mainPane.resourcesControlStackPanel.Children.Add(barChart)

                    Catch ex As Exception
                        MessageBox.Show("There Has Been An Error Creating This Chart. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Chart Creation Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
                    End Try
                End If

            ' Shows a list of per-project document counts instead of a chart, sized to match the
            ' charts on the other tabs.
            Case "documentsTabItem"
                If _detailSetting = "Open" Then
                    Try
                        _mainPane.documentsControlStackPanel.Children.Clear()
                        Dim theListBox As New ListBox
                        theListBox.Height = 320
                        theListBox.Width = 260
                        ' Disabling the list box makes it display-only, with no selection or
                        ' keyboard focus on the rows.
                        theListBox.IsEnabled = False
                        ' Thickness is a structure, so each Padding assignment below copies these
                        ' values into the TextBlock.
                        Dim textPadding As New Thickness
                        textPadding.Bottom = 2
                        textPadding.Top = 2
                        textPadding.Left = 5
                        textPadding.Right = 5

                        Dim myChartCalculator As New ChartCalculator
                        ' Each WorkSpaceCounter becomes one row. An empty list produces an empty
                        ' list box, while a Nothing result throws in the loop and is reported by
                        ' the Catch.
                        Dim projectList As List(Of WorkSpaceCounter) = myChartCalculator.documentsChartCalculator

                        ' Each row is a horizontal StackPanel with the bold project name on the
                        ' left and its count on the right.
                        For Each item As WorkSpaceCounter In projectList
                            Dim stackControl As New StackPanel()
                            stackControl.Orientation = Orientation.Horizontal
                            Dim newTextProjectBlock As New TextBlock()
                            newTextProjectBlock.Padding = textPadding
                            newTextProjectBlock.FontSize = 9
                            newTextProjectBlock.FontWeight = FontWeights.Bold
                            newTextProjectBlock.Text = item.projectName
                            newTextProjectBlock.TextWrapping = TextWrapping.Wrap
                            ' The fixed 160-unit width with wrapping keeps every count starting at
                            ' the same horizontal position, even for long project names.
                            newTextProjectBlock.Width = 160
                            Dim newTextCountBlock As New TextBlock()
                            newTextCountBlock.Padding = textPadding
                            newTextCountBlock.FontSize = 9
                            ' & converts the count to text, so a documentCount of 3 shows as "3
                            ' Document(s)".
                            newTextCountBlock.Text = item.documentCount & " Document(s)"

                            stackControl.Children.Add(newTextProjectBlock)
                            stackControl.Children.Add(newTextCountBlock)

                            ' A non-ListBoxItem element added to Items is wrapped by the ListBox
                            ' in its own ListBoxItem container.
                            theListBox.Items.Add(stackControl)
                        Next

                        ' Like the chart branches, the list is attached only after every row is
                        ' built.
                        _mainPane.documentsControlStackPanel.Children.Add(theListBox)

                    Catch ex As Exception
                        MessageBox.Show("There Has Been An Error Creating This Chart. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Chart Creation Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
                    End Try
                End If
        End Select

    End Sub
#End Region

End Class
