Imports System.Windows
Imports Visifire.Charts
Imports ProjectGooManager

''' <summary>
''' Window that charts defects, issues or risks across the portfolio. Each toolbar button replaces
''' the grid's rows with three new charts, and resizing the window re-fits their widths.
''' </summary>
Public Class PortfolioAnalysis
    ''' <summary>
    ''' Holds the charts of the most recent analysis. Each button replaces the list rather than
    ''' clearing it, and the resize handler reads whichever list is current. It starts empty, so it
    ''' is never Nothing.
    ''' </summary>
    Private _charts As List(Of AnalysisChart) = New List(Of AnalysisChart)

    Public Sub New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Builds three defect charts: defects reported per day over the last 30 days, average age of
    ''' open defects by severity, and share of all defects by status. If retrieval fails, the window
    ''' shows the error and closes.
    ''' </summary>
    Private Sub portfolioDefectsAnalysisButton_Click(sender As Object, e As RoutedEventArgs) _
    Handles portfolioDefectsAnalysisButton.Click

        'Reinitialize the chart collection so that if this button is clicked again.
        '   charts are not added to those already created.
        _charts = New List(Of AnalysisChart)

        'Declare the defect manager and initialize a collection of type DefectItems
        '   and pass an empty string to get values for all projects in the portfolio.
        Dim defectManager As DefectManager = New DefectManager()
        Dim defectItems As List(Of DefectItem)

        Try

            ' If this call throws, _charts has already been replaced with an empty list. The
            ' window then closes without adding charts.
            defectItems = defectManager.GetItems("")

        Catch ex As Exception

            MessageBox.Show("Retrieving Portfolio Defects Has Failed. Please Review The Message Below And Try Again." _
                        & System.Environment.NewLine _
                        & System.Environment.NewLine _
                        & ex.Message() _
                       , "Retrieving Defects Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)

            ' Close does not end this handler. Return stops it here, before the chart code reads
            ' defectItems, which was never assigned.
            Me.Close()
            Return

        End Try

        Dim createdOnOpenChart As AnalysisChart = New AnalysisChart()
        createdOnOpenChart.analysisName = "Portfolio Defects Reported Per Day (Last 30 days)"

        Dim createdOnOpenDataPoints As DataPoint
        Dim createdOnOpenDayCount As Double

        Dim createdOnOpenChartControl As Chart = New Chart()
        createdOnOpenChartControl.Height = 200
        createdOnOpenChartControl.Width = 600

        Dim createdOnOpenDateList As List(Of DateTime) = New List(Of DateTime)

        ' The loop bound re-reads DateTime.Now on every pass, so after 30 steps currentDate equals
        ' the first read and still passes the test. The list therefore always holds 31 dates, from
        ' 30 days ago through today, each carrying the current time of day.
        Dim currentDate As DateTime = DateAdd(DateInterval.Day, -30, DateTime.Now)

        'For every 30 days, from 30 days ago, enter each date into a new
        '   collection of DateTimes that we will use to iterate through for
        '   the axis label of each data point being added to the chart.
        Do While currentDate <= DateTime.Now
            createdOnOpenDateList.Add(currentDate)
            currentDate = currentDate.AddDays(1)
        Loop

        Dim createdOnOpenDataSeries As DataSeries = New DataSeries()

        'For each date value in the new collection, get the count of the defects
        '   reported on the corresponding date value.  Add that number to a data
        '   point with the corresponding axis label (date).
        For Each value As DateTime In createdOnOpenDateList

            createdOnOpenDataPoints = New DataPoint()
            ' Reset for each date so a point counts only the defects reported on its own day.
            createdOnOpenDayCount = 0

            createdOnOpenDataPoints.AxisXLabel = value.ToShortDateString()

            For Each dItem As DefectItem In defectItems
                '.defectReportDate is already a date, therefore, no conversion needs to be done.
                'This means that there is a column in the Defect table in the Database that holds
                '   the data type as date.
                With dItem
                    ' Comparing short date strings matches on the calendar day alone and ignores
                    ' the time part. Both sides are formatted with the same culture, so the match
                    ' holds under any short date format. Every date is checked against every
                    ' defect, so the work is 31 times the number of defects.
                    If .defectReportDate.ToShortDateString() = value.ToShortDateString() Then
                        createdOnOpenDayCount = createdOnOpenDayCount + 1
                    End If
                End With

            Next

            ' Points are added in list order, oldest date first, so the area runs left to right in
            ' time.
            createdOnOpenDataPoints.YValue = createdOnOpenDayCount

            createdOnOpenDataSeries.DataPoints.Add(createdOnOpenDataPoints)

        Next

        createdOnOpenDataSeries.RenderAs = RenderAs.Area

        createdOnOpenChartControl.Series.Add(createdOnOpenDataSeries)

        createdOnOpenChart.analysisChart = createdOnOpenChartControl

        _charts.Add(createdOnOpenChart)

        Dim createdClosedChart As AnalysisChart = New AnalysisChart()
        createdClosedChart.analysisName = "Avg. Aging In Days By Defect Severity"

        Dim createdClosedChartControl As Chart = New Chart()
        createdClosedChartControl.View3D = True
        createdClosedChartControl.Height = 200
        createdClosedChartControl.Width = 600

        Dim createdClosedDataSeries As DataSeries = New DataSeries()

        Dim createdClosedDataPoints As DataPoint

        Dim createdClosedBlockerCount As Integer = 0
        Dim createdClosedCrashCount As Integer = 0
        Dim createdClosedMajorCount As Integer = 0
        Dim createdClosedNormalCount As Integer = 0
        Dim createdClosedLowCount As Integer = 0
        Dim createdClosedMinorCount As Integer = 0
        Dim createdClosedMinimalCount As Integer = 0
        Dim createdClosedNoneCount As Integer = 0

        Dim createdClosedBlockerDays As Integer = 0
        Dim createdClosedCrashDays As Integer = 0
        Dim createdClosedMajorDays As Integer = 0
        Dim createdClosedNormalDays As Integer = 0
        Dim createdClosedLowDays As Integer = 0
        Dim createdClosedMinorDays As Integer = 0
        Dim createdClosedMinimalDays As Integer = 0
        Dim createdClosedNoneDays As Integer = 0

        'For this chart, iterate through the rows of data returned from the database,
        '   calculating the aging distance (days between reported date and today) and
        '   adding the value to the distance vs. count for the specific severity
        '   listed for the defect.  At the end of iterating through the rows, calculate
        '   the average aging for each severity and add the value as a data point value
        '   of the data series graph.
        For Each dItem As DefectItem In defectItems

            'Don't pick up closed defects.
            If dItem.defectStatus <> "Closed" Then
                ' Only the eight listed severities count. A value that matches none of them is
                ' skipped and adds to no bar.
                Select Case dItem.severity
                    Case "Blocker"
                        ' DateDiff returns a Long day count, which is added into an Integer sum,
                        ' so each severity's total must stay within Integer range. A defect
                        ' reported today adds 0; one reported 5 days ago adds 5.
                        createdClosedBlockerDays = createdClosedBlockerDays + DateDiff(DateInterval.Day, dItem.defectReportDate, DateTime.Now)
                        createdClosedBlockerCount = createdClosedBlockerCount + 1
                    Case "Crash"
                        createdClosedCrashDays = createdClosedCrashDays + DateDiff(DateInterval.Day, dItem.defectReportDate, DateTime.Now)
                        createdClosedCrashCount = createdClosedCrashCount + 1
                    Case "Major"
                        createdClosedMajorDays = createdClosedMajorDays + DateDiff(DateInterval.Day, dItem.defectReportDate, DateTime.Now)
                        createdClosedMajorCount = createdClosedMajorCount + 1
                    Case "Normal"
                        createdClosedNormalDays = createdClosedNormalDays + DateDiff(DateInterval.Day, dItem.defectReportDate, DateTime.Now)
                        createdClosedNormalCount = createdClosedNormalCount + 1
                    Case "Low"
                        createdClosedLowDays = createdClosedLowDays + DateDiff(DateInterval.Day, dItem.defectReportDate, DateTime.Now)
                        createdClosedLowCount = createdClosedLowCount + 1
                    Case "Minor"
                        createdClosedMinorDays = createdClosedMinorDays + DateDiff(DateInterval.Day, dItem.defectReportDate, DateTime.Now)
                        createdClosedMinorCount = createdClosedMinorCount + 1
                    Case "Minimal"
                        createdClosedMinimalDays = createdClosedMinimalDays + DateDiff(DateInterval.Day, dItem.defectReportDate, DateTime.Now)
                        createdClosedMinimalCount = createdClosedMinimalCount + 1
                    Case "None"
                        createdClosedNoneDays = createdClosedNoneDays + DateDiff(DateInterval.Day, dItem.defectReportDate, DateTime.Now)
                        createdClosedNoneCount = createdClosedNoneCount + 1
                End Select
            End If
        Next

        'For each severity, calculate the average aging and insert it into a data point in the data series,
        '   setting the axis X label to the value of the severity.
        createdClosedDataPoints = New DataPoint()
        createdClosedDataPoints.AxisXLabel = "Blocker"
        ' A severity with no open defects still gets a bar with value 0. This keeps all eight
        ' severities on the X axis, always in this order, and the division below only runs when
        ' the count is not zero.
        If createdClosedBlockerCount <> 0 Then
            ' The / operator on two Integers yields a Double, so 7 days over 2 defects plots 3.5
            ' rather than 3.
            createdClosedDataPoints.YValue = createdClosedBlockerDays / createdClosedBlockerCount
            createdClosedDataSeries.DataPoints.Add(createdClosedDataPoints)
        Else
            createdClosedDataPoints.YValue = 0
            createdClosedDataSeries.DataPoints.Add(createdClosedDataPoints)
        End If

        createdClosedDataPoints = New DataPoint()
        createdClosedDataPoints.AxisXLabel = "Crash"
        If createdClosedCrashCount <> 0 Then
            createdClosedDataPoints.YValue = createdClosedCrashDays / createdClosedCrashCount
            createdClosedDataSeries.DataPoints.Add(createdClosedDataPoints)
        Else
            createdClosedDataPoints.YValue = 0
            createdClosedDataSeries.DataPoints.Add(createdClosedDataPoints)
        End If

        createdClosedDataPoints = New DataPoint()
        createdClosedDataPoints.AxisXLabel = "Major"
        If createdClosedMajorCount <> 0 Then
            createdClosedDataPoints.YValue = createdClosedMajorDays / createdClosedMajorCount
            createdClosedDataSeries.DataPoints.Add(createdClosedDataPoints)
        Else
            createdClosedDataPoints.YValue = 0
            createdClosedDataSeries.DataPoints.Add(createdClosedDataPoints)
        End If

        createdClosedDataPoints = New DataPoint()
        createdClosedDataPoints.AxisXLabel = "Normal"
        If createdClosedNormalCount <> 0 Then
            createdClosedDataPoints.YValue = createdClosedNormalDays / createdClosedNormalCount
            createdClosedDataSeries.DataPoints.Add(createdClosedDataPoints)
        Else
            createdClosedDataPoints.YValue = 0
            createdClosedDataSeries.DataPoints.Add(createdClosedDataPoints)
        End If

        createdClosedDataPoints = New DataPoint()
        createdClosedDataPoints.AxisXLabel = "Low"
        If createdClosedLowCount <> 0 Then
            createdClosedDataPoints.YValue = createdClosedLowDays / createdClosedLowCount
            createdClosedDataSeries.DataPoints.Add(createdClosedDataPoints)
        Else
            createdClosedDataPoints.YValue = 0
            createdClosedDataSeries.DataPoints.Add(createdClosedDataPoints)
        End If

        createdClosedDataPoints = New DataPoint()
        createdClosedDataPoints.AxisXLabel = "Minor"
        If createdClosedMinorCount <> 0 Then
            createdClosedDataPoints.YValue = createdClosedMinorDays / createdClosedMinorCount
            createdClosedDataSeries.DataPoints.Add(createdClosedDataPoints)
        Else
            createdClosedDataPoints.YValue = 0
            createdClosedDataSeries.DataPoints.Add(createdClosedDataPoints)
        End If

        createdClosedDataPoints = New DataPoint()
        createdClosedDataPoints.AxisXLabel = "Minimal"
        If createdClosedMinimalCount <> 0 Then
            createdClosedDataPoints.YValue = createdClosedMinimalDays / createdClosedMinimalCount
            createdClosedDataSeries.DataPoints.Add(createdClosedDataPoints)
        Else
            createdClosedDataPoints.YValue = 0
            createdClosedDataSeries.DataPoints.Add(createdClosedDataPoints)
        End If

        createdClosedDataPoints = New DataPoint()
        createdClosedDataPoints.AxisXLabel = "None"
        If createdClosedNoneCount <> 0 Then
            createdClosedDataPoints.YValue = createdClosedNoneDays / createdClosedNoneCount
            createdClosedDataSeries.DataPoints.Add(createdClosedDataPoints)
        Else
            createdClosedDataPoints.YValue = 0
            createdClosedDataSeries.DataPoints.Add(createdClosedDataPoints)
        End If

        createdClosedChartControl.Series.Add(createdClosedDataSeries)

        createdClosedChart.analysisChart = createdClosedChartControl

        _charts.Add(createdClosedChart)

        Dim createdToCloseChart As AnalysisChart = New AnalysisChart()
        createdToCloseChart.analysisName = "Percent Of Defects By Status"

        Dim createdToCloseChartControl As Chart = New Chart()

        createdToCloseChartControl.View3D = True
        createdToCloseChartControl.Height = 200
        createdToCloseChartControl.Width = 600

        Dim createdToCloseDataPoints As DataPoint

        Dim createdToCloseNewCount As Integer = 0
        Dim createdToCloseFeedbackCount As Integer = 0
        Dim createdToCloseAcknowledgedCount As Integer = 0
        Dim createdToCloseConfirmedCount As Integer = 0
        Dim createdToCloseAssignedCount As Integer = 0
        Dim createdToCloseResolvedCount As Integer = 0
        Dim createdToClosePostponedCount As Integer = 0
        Dim createdToCloseClosedCount As Integer = 0

        'For each status, get the total count and divide it by the total number of defects
        '   on the graph.  Add the value to a data point that also sets the axis X label to
        '   the value of the status.
        For Each dItem As DefectItem In defectItems

            ' Every defect is counted here, Closed ones included, even though the aging chart
            ' leaves them out. A status outside these eight is counted in no slice.
            Select Case dItem.defectStatus
                Case "New"
                    createdToCloseNewCount = createdToCloseNewCount + 1
                Case "Feedback"
                    createdToCloseFeedbackCount = createdToCloseFeedbackCount + 1
                Case "Acknowledged"
                    createdToCloseAcknowledgedCount = createdToCloseAcknowledgedCount + 1
                Case "Confirmed"
                    createdToCloseConfirmedCount = createdToCloseConfirmedCount + 1
                Case "Assigned"
                    createdToCloseAssignedCount = createdToCloseAssignedCount + 1
                Case "Resolved"
                    createdToCloseResolvedCount = createdToCloseResolvedCount + 1
                Case "Postponed"
                    createdToClosePostponedCount = createdToClosePostponedCount + 1
                Case "Closed"
                    createdToCloseClosedCount = createdToCloseClosedCount + 1
            End Select

        Next

        Dim createdToCloseDataSeries As DataSeries = New DataSeries()

        createdToCloseDataSeries.RenderAs = RenderAs.Pie

        createdToCloseDataPoints = New DataPoint()
        ' Values are fractions of all retrieved defects, not percentages: 3 New defects out of 12
        ' plots 0.25. Defects with an unlisted status still count in the denominator, so the
        ' slices can sum to less than 1. With no defects at all, each value is 0 / 0, which the /
        ' operator yields as NaN rather than throwing.
        createdToCloseDataPoints.YValue = createdToCloseNewCount / defectItems.Count()
        createdToCloseDataPoints.AxisXLabel = "New"
        createdToCloseDataSeries.DataPoints.Add(createdToCloseDataPoints)

        createdToCloseDataPoints = New DataPoint()
        createdToCloseDataPoints.YValue = createdToCloseFeedbackCount / defectItems.Count()
        createdToCloseDataPoints.AxisXLabel = "Feedback"
        createdToCloseDataSeries.DataPoints.Add(createdToCloseDataPoints)

        createdToCloseDataPoints = New DataPoint()
        createdToCloseDataPoints.YValue = createdToCloseAcknowledgedCount / defectItems.Count()
        createdToCloseDataPoints.AxisXLabel = "Acknowledged"
        createdToCloseDataSeries.DataPoints.Add(createdToCloseDataPoints)

        createdToCloseDataPoints = New DataPoint()
        createdToCloseDataPoints.YValue = createdToCloseConfirmedCount / defectItems.Count()
        createdToCloseDataPoints.AxisXLabel = "Confirmed"
        createdToCloseDataSeries.DataPoints.Add(createdToCloseDataPoints)

        createdToCloseDataPoints = New DataPoint()
        createdToCloseDataPoints.YValue = createdToCloseAssignedCount / defectItems.Count()
        createdToCloseDataPoints.AxisXLabel = "Assigned"
        createdToCloseDataSeries.DataPoints.Add(createdToCloseDataPoints)

        createdToCloseDataPoints = New DataPoint()
        createdToCloseDataPoints.YValue = createdToCloseResolvedCount / defectItems.Count()
        createdToCloseDataPoints.AxisXLabel = "Resolved"
        createdToCloseDataSeries.DataPoints.Add(createdToCloseDataPoints)

        createdToCloseDataPoints = New DataPoint()
        createdToCloseDataPoints.YValue = createdToClosePostponedCount / defectItems.Count()
        createdToCloseDataPoints.AxisXLabel = "Postponed"
        createdToCloseDataSeries.DataPoints.Add(createdToCloseDataPoints)

        createdToCloseDataPoints = New DataPoint()
        createdToCloseDataPoints.YValue = createdToCloseClosedCount / defectItems.Count()
        createdToCloseDataPoints.AxisXLabel = "Closed"
        createdToCloseDataSeries.DataPoints.Add(createdToCloseDataPoints)

        createdToCloseChartControl.Series.Add(createdToCloseDataSeries)

        createdToCloseChart.analysisChart = createdToCloseChartControl

        _charts.Add(createdToCloseChart)

        'Set the width of each chart to be the width of the actual column.
        For Each chart As AnalysisChart In _charts
            ' The chart width follows the column at index 1, as the grid has already laid it out,
            ' minus 10. This replaces the fixed width of 600 set when each chart was created.
            chart.analysisChart.Width = portfolioAnalysisDataGrid.Columns(1).ActualWidth - 10
        Next

        ' Assigning a new list is what refreshes the grid. A list is never changed after it is
        ' assigned; the next click builds and assigns another one.
        portfolioAnalysisDataGrid.ItemsSource() = _charts

    End Sub

    ''' <summary>
    ''' Builds three issue charts: issues due per day over the next 30 days, average days until due
    ''' for open issues by category, and share of all issues by status. If retrieval fails, the
    ''' window shows the error and closes.
    ''' </summary>
    Private Sub portfolioIssuesAnalysisButton_Click(sender As Object, e As RoutedEventArgs) _
    Handles portfolioIssuesAnalysisButton.Click

        'Reinitialize the chart collection so that if this button is clicked again,
        '   charts are not added to those already created.
        _charts = New List(Of AnalysisChart)

        'Declare the issue manager and initialize a collection of type IssueItems
        'and pass an empty string to get values for all projects in the portfolio.
        Dim issueManager As IssueManager = New IssueManager()
        Dim issueItems As List(Of IssueItem)

        Try

            issueItems = issueManager.GetItems("")

        Catch ex As Exception

            MessageBox.Show("Retrieving Portfolio Issues Has Failed. Please Review The Message Below And Try Again." _
                        & System.Environment.NewLine _
                        & System.Environment.NewLine _
                        & ex.Message() _
                       , "Retrieving Issues Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)

            ' Return stops the handler after Close, so issueItems is never read while unassigned.
            Me.Close()
            Return

        End Try

        Dim dueThirtyDaysChart As AnalysisChart = New AnalysisChart()
        dueThirtyDaysChart.analysisName = "Portfolio Issues Due Per Day (Next 30 days)"

        Dim dueThirtyDaysDataPoints As DataPoint
        Dim dueThirtyDaysDayCount As Double

        Dim dueThirtyDaysChartControl As Chart = New Chart()
        dueThirtyDaysChartControl.Height = 200
        dueThirtyDaysChartControl.Width = 600

        'For this chart, add 30 days from today to a DateTime variable.  Next, add
        '   every day up to 30 days from now into a collection of DateTime.  Pass
        '   the value of each day in the collection to each data point, setting
        '   the dates axis label.  Between adding data points to the chart, the
        '   count of the issues where the due date is equallt to the current
        '   data point's date are added to the chart.
        Dim dueThirtyDateList As List(Of DateTime) = New List(Of DateTime)

        ' dateStop is read before dateStart, so the last step lands on dateStop only when both
        ' reads of DateTime.Now return the same value. The list then holds 31 dates starting
        ' today. Otherwise it holds 30, and the day 30 days ahead is left out.
        Dim dateStop As DateTime = DateAdd(DateInterval.Day, 30, DateTime.Now)
        Dim dateStart As DateTime = DateTime.Now

        Do While dateStart <= dateStop
            dueThirtyDateList.Add(dateStart)
            dateStart = dateStart.AddDays(1)
        Loop

        Dim dueThirtyDaysDataSeries As DataSeries = New DataSeries()

        For Each value As DateTime In dueThirtyDateList

            dueThirtyDaysDataPoints = New DataPoint()
            ' Reset for each date so a point counts only the issues due on its own day.
            dueThirtyDaysDayCount = 0

            dueThirtyDaysDataPoints.AxisXLabel = value.ToShortDateString()

            For Each iItem As IssueItem In issueItems
                '.issueDueDate is already a date, therefore, no conversion needs to be done.
                'This means that there is a column in the Issue table in the Database that holds
                '   the data type as date.
                With iItem
                    ' Only due dates from today through the last listed day are counted. Issues
                    ' that are already overdue, or due later, add to no point.
                    If .issueDueDate.ToShortDateString() = value.ToShortDateString() Then
                        dueThirtyDaysDayCount = dueThirtyDaysDayCount + 1
                    End If
                End With

            Next

            dueThirtyDaysDataPoints.YValue = dueThirtyDaysDayCount

            dueThirtyDaysDataSeries.DataPoints.Add(dueThirtyDaysDataPoints)

        Next

        dueThirtyDaysDataSeries.RenderAs = RenderAs.Area

        dueThirtyDaysChartControl.Series.Add(dueThirtyDaysDataSeries)

        dueThirtyDaysChart.analysisChart = dueThirtyDaysChartControl

        _charts.Add(dueThirtyDaysChart)

        Dim closedOnTimeChart As AnalysisChart = New AnalysisChart()
        closedOnTimeChart.analysisName = "Avg. Days Until Resolution By Issue Category"

        Dim closedOnTimeChartControl As Chart = New Chart()
        closedOnTimeChartControl.View3D = True
        closedOnTimeChartControl.Height = 200
        closedOnTimeChartControl.Width = 600

        'For the next iteration of the chart, declare and intialize variables
        '   to hold counts of each category of issue.
        Dim closedOnTimeDataSeries As DataSeries = New DataSeries()

        Dim closedOnTimeDataPoints As DataPoint

        Dim closedOnTimeCritCount As Integer = 0
        Dim closedOnTimeMajorCount As Integer = 0
        Dim closedOnTimeNormalCount As Integer = 0
        Dim closedOnTimeMinorCount As Integer = 0
        Dim closedOnTimeWarningCount As Integer = 0

        Dim closedOnTimeCritDays As Integer = 0
        Dim closedOnTimeMajorDays As Integer = 0
        Dim closedOnTimeNormalDays As Integer = 0
        Dim closedOnTimeMinorDays As Integer = 0
        Dim closedOnTimeWarningDays As Integer = 0

        'For each row of data returned from the database, show the difference between
        '   today and the issue due date for each category of iusse. Add the value to a
        '   collection that holds the category as a key and accumulation of the differences
        '   between today and the issue's due date.  Pass the average of days until issues
        '   are due to a data point with the axis X label set to the issue category.
        For Each iItem As ProjectGooManager.IssueItem In issueItems

            'Do not pick up closed issues.

            If iItem.issueStatus <> "Closed" Then

                ' Only open issues reach here, and only the five listed categories count. Any
                ' other category is skipped.
                Select Case iItem.issueCategory

                    Case "Critical Issue"

                        ' The difference runs from now to the due date, so it is negative once an
                        ' issue is overdue. A category's average can therefore fall below zero.
                        ' For example, due dates of +4 and -2 days average to 1.
                        closedOnTimeCritDays = closedOnTimeCritDays + DateDiff(DateInterval.Day, DateTime.Now(), iItem.issueDueDate)
                        closedOnTimeCritCount = closedOnTimeCritCount + 1

                    Case "Major Issue"

                        closedOnTimeMajorDays = closedOnTimeMajorDays + DateDiff(DateInterval.Day, DateTime.Now(), iItem.issueDueDate)
                        closedOnTimeMajorCount = closedOnTimeMajorCount + 1

                    Case "Normal Issue"

                        closedOnTimeNormalDays = closedOnTimeNormalDays + DateDiff(DateInterval.Day, DateTime.Now(), iItem.issueDueDate)
                        closedOnTimeNormalCount = closedOnTimeNormalCount + 1

                    Case "Minor Issue"

                        closedOnTimeMinorDays = closedOnTimeMinorDays + DateDiff(DateInterval.Day, DateTime.Now(), iItem.issueDueDate)
                        closedOnTimeMinorCount = closedOnTimeMinorCount + 1

                    Case "Warning Issue"

                        closedOnTimeWarningDays = closedOnTimeWarningDays + DateDiff(DateInterval.Day, DateTime.Now(), iItem.issueDueDate)
                        closedOnTimeWarningCount = closedOnTimeWarningCount + 1

                End Select

            End If
        Next

        'For each category, calculate the average days until due for issues and
        '   add the value to the data point, setting the axis X label to the category value.
        closedOnTimeDataPoints = New DataPoint()
        closedOnTimeDataPoints.AxisXLabel = "Critical Issue"
        ' A category with no open issues still gets a bar with value 0, so all five categories
        ' always appear and the division only runs when the count is not zero.
        If closedOnTimeCritCount <> 0 Then
            ' Integer / Integer yields a Double here, so fractional averages are kept.
            closedOnTimeDataPoints.YValue = closedOnTimeCritDays / closedOnTimeCritCount
            closedOnTimeDataSeries.DataPoints.Add(closedOnTimeDataPoints)
        Else
            closedOnTimeDataPoints.YValue = 0
            closedOnTimeDataSeries.DataPoints.Add(closedOnTimeDataPoints)
        End If

        closedOnTimeDataPoints = New DataPoint()
        closedOnTimeDataPoints.AxisXLabel = "Major Issue"
        If closedOnTimeMajorCount <> 0 Then
            closedOnTimeDataPoints.YValue = closedOnTimeMajorDays / closedOnTimeMajorCount
            closedOnTimeDataSeries.DataPoints.Add(closedOnTimeDataPoints)
        Else
            closedOnTimeDataPoints.YValue = 0
            closedOnTimeDataSeries.DataPoints.Add(closedOnTimeDataPoints)
        End If

        closedOnTimeDataPoints = New DataPoint()
        closedOnTimeDataPoints.AxisXLabel = "Normal Issue"
        If closedOnTimeNormalCount <> 0 Then
            closedOnTimeDataPoints.YValue = closedOnTimeNormalDays / closedOnTimeNormalCount
            closedOnTimeDataSeries.DataPoints.Add(closedOnTimeDataPoints)
        Else
            closedOnTimeDataPoints.YValue = 0
            closedOnTimeDataSeries.DataPoints.Add(closedOnTimeDataPoints)
        End If

        closedOnTimeDataPoints = New DataPoint()
        closedOnTimeDataPoints.AxisXLabel = "Minor Issue"
        If closedOnTimeMinorCount <> 0 Then
            closedOnTimeDataPoints.YValue = closedOnTimeMinorDays / closedOnTimeMinorCount
            closedOnTimeDataSeries.DataPoints.Add(closedOnTimeDataPoints)
        Else
            closedOnTimeDataPoints.YValue = 0
            closedOnTimeDataSeries.DataPoints.Add(closedOnTimeDataPoints)
        End If

        closedOnTimeDataPoints = New DataPoint()
        closedOnTimeDataPoints.AxisXLabel = "Warning Issue"
        If closedOnTimeWarningCount <> 0 Then
            closedOnTimeDataPoints.YValue = closedOnTimeWarningDays / closedOnTimeWarningCount
            closedOnTimeDataSeries.DataPoints.Add(closedOnTimeDataPoints)
        Else
            closedOnTimeDataPoints.YValue = 0
            closedOnTimeDataSeries.DataPoints.Add(closedOnTimeDataPoints)
        End If

        closedOnTimeChartControl.Series.Add(closedOnTimeDataSeries)

        closedOnTimeChart.analysisChart = closedOnTimeChartControl

        _charts.Add(closedOnTimeChart)

        'For this final iuteration, simply calculate the count of each status of
        '   issue and divide it by the total number of issues displayed on the
        '   graph.  Add the value as a data point to the chart, setting the value
        '   of the data point and the axis X label to be the status of issue.
        Dim createdToCloseChart As AnalysisChart = New AnalysisChart()
        createdToCloseChart.analysisName = "Percent Of Issues By Status"

        Dim createdToCloseChartControl As Chart = New Chart()

        createdToCloseChartControl.View3D = True
        createdToCloseChartControl.Height = 200
        createdToCloseChartControl.Width = 600

        Dim createdToCloseDataPoints As DataPoint

        Dim createdToCloseActiveCount As Integer = 0
        Dim createdToCloseEscalatedCount As Integer = 0
        Dim createdToClosePostponedCount As Integer = 0
        Dim createdToCloseClosedCount As Integer = 0

        For Each iItem As ProjectGooManager.IssueItem In issueItems

            ' A status outside these four is counted in no slice, but it still counts in the
            ' denominator below.
            Select Case iItem.issueStatus

                Case "Active"

                    createdToCloseActiveCount = createdToCloseActiveCount + 1

                Case "Escalated"

                    createdToCloseEscalatedCount = createdToCloseEscalatedCount + 1

                Case "Postponed"

                    createdToClosePostponedCount = createdToClosePostponedCount + 1

                Case "Closed"

                    createdToCloseClosedCount = createdToCloseClosedCount + 1

            End Select

        Next

        Dim createdToCloseDataSeries As DataSeries = New DataSeries()

        createdToCloseDataSeries.RenderAs = RenderAs.Pie

        createdToCloseDataPoints = New DataPoint()
        ' Values are fractions of all retrieved issues, not percentages: 2 Active issues out of 8
        ' plots 0.25. With no issues, each value is 0 / 0, which yields NaN rather than throwing.
        createdToCloseDataPoints.YValue = createdToCloseActiveCount / issueItems.Count()
        createdToCloseDataPoints.AxisXLabel = "Active"
        createdToCloseDataSeries.DataPoints.Add(createdToCloseDataPoints)

        createdToCloseDataPoints = New DataPoint()
        createdToCloseDataPoints.YValue = createdToCloseEscalatedCount / issueItems.Count()
        createdToCloseDataPoints.AxisXLabel = "Escalated"
        createdToCloseDataSeries.DataPoints.Add(createdToCloseDataPoints)

        createdToCloseDataPoints = New DataPoint()
        createdToCloseDataPoints.YValue = createdToClosePostponedCount / issueItems.Count()
        createdToCloseDataPoints.AxisXLabel = "Postponed"
        createdToCloseDataSeries.DataPoints.Add(createdToCloseDataPoints)

        createdToCloseDataPoints = New DataPoint()
        createdToCloseDataPoints.YValue = createdToCloseClosedCount / issueItems.Count()
        createdToCloseDataPoints.AxisXLabel = "Closed"
        createdToCloseDataSeries.DataPoints.Add(createdToCloseDataPoints)

        createdToCloseChartControl.Series.Add(createdToCloseDataSeries)

        createdToCloseChart.analysisChart = createdToCloseChartControl

        _charts.Add(createdToCloseChart)

        'Set the width of the chart to be the actual width of the column.
        For Each chart As AnalysisChart In _charts
            chart.analysisChart.Width = portfolioAnalysisDataGrid.Columns(1).ActualWidth - 10
        Next

        portfolioAnalysisDataGrid.ItemsSource() = _charts

    End Sub

    ''' <summary>
    ''' Builds three risk charts: risks due per day over the next 30 days, average days until due
    ''' for open risks by category, and share of all risks by status. If retrieval fails, the window
    ''' shows the error and closes.
    ''' </summary>
    Private Sub portfolioRisksAnalysisButton_Click(sender As Object, e As RoutedEventArgs) _
    Handles portfolioRisksAnalysisButton.Click

        'Set the _charts collection to a new valule that we can add
        'new charts to.
        _charts = New List(Of AnalysisChart)

        Dim riskManager As RiskManager = New RiskManager()
        Dim riskItems As List(Of RiskItem)

        Try

            riskItems = riskManager.GetItems("")

        Catch ex As Exception

            MessageBox.Show("Retrieving Portfolio Risks Has Failed. Please Review The Message Below And Try Again." _
                        & System.Environment.NewLine _
                        & System.Environment.NewLine _
                        & ex.Message() _
                       , "Retrieving Risks Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)

            ' Return stops the handler after Close, so riskItems is never read while unassigned.
            Me.Close()
            Return

        End Try

        Dim dueThirtyDaysChart As AnalysisChart = New AnalysisChart()
        dueThirtyDaysChart.analysisName = "Portfolio Risks Due Per Day (Next 30 days)"

        Dim dueThirtyDaysChartControl As Chart = New Chart()
        dueThirtyDaysChartControl.Height = 200
        dueThirtyDaysChartControl.Width = 600

        Dim dueThirtyDaysDataPoint As DataPoint

        ' As in the issues chart, dateStart is read after dateStop. The list holds 31 dates only
        ' when both reads of DateTime.Now agree, otherwise 30.
        Dim dateStop As DateTime = DateAdd(DateInterval.Day, 30, DateTime.Now)
        Dim dateStart As DateTime = DateTime.Now
        Dim riskDateCollection As List(Of DateTime) = New List(Of DateTime)

        Dim dueThirtyDaysDayCount As Double

        Do While dateStart <= dateStop
            riskDateCollection.Add(dateStart)
            dateStart = dateStart.AddDays(1)
        Loop

        Dim dueThirtyDaysDataSeries As DataSeries = New DataSeries()

        For Each day As DateTime In riskDateCollection

            dueThirtyDaysDataPoint = New DataPoint()
            ' Reset for each day so a point counts only the risks due on that day.
            dueThirtyDaysDayCount = 0

            dueThirtyDaysDataPoint.AxisXLabel = day.ToShortDateString()

            ' Matching on the short date string counts a risk on its due day whatever its time.
            ' Risks due before today or after the last listed day add to no point.
            For Each rItem As ProjectGooManager.RiskItem In riskItems
                Dim riskDueDate As DateTime = rItem.riskDueDate
                'For every item in the collection of risk items, if the due date of the
                '   risk is equal to the day being pointed to by this iteration thorugh
                '   the risk date collections, add 1 to the count, otherwise
                '   it doesn't increment the counter and keeps looking.  Once all
                '   risk items have been checked for the current day,
                '   add a new data point that has the value of the count and add the
                '   day to the axis X label.
                If riskDueDate.ToShortDateString() = day.ToShortDateString() Then
                    dueThirtyDaysDayCount = dueThirtyDaysDayCount + 1
                End If

            Next
            dueThirtyDaysDataPoint.YValue = dueThirtyDaysDayCount
            dueThirtyDaysDataSeries.DataPoints.Add(dueThirtyDaysDataPoint)
        Next

        dueThirtyDaysDataSeries.RenderAs = RenderAs.Area

        dueThirtyDaysChartControl.Series.Add(dueThirtyDaysDataSeries)

        dueThirtyDaysChart.analysisChart = dueThirtyDaysChartControl

        _charts.Add(dueThirtyDaysChart)

        Dim closedOnTimeChart As AnalysisChart = New AnalysisChart()
        closedOnTimeChart.analysisName = "Avg. Days Until Resolution By Risk Category"

        Dim closedOnTimeChartControl As Chart = New Chart()
        closedOnTimeChartControl.View3D = True
        closedOnTimeChartControl.Height = 200
        closedOnTimeChartControl.Width = 600

        Dim closedOnTimeDataSeries As DataSeries = New DataSeries()

        Dim closedOnTimeScheduleCount As Integer = 0
        Dim closedOnTimeCostCount As Integer = 0
        Dim closedOnTimeStaffingCount As Integer = 0
        Dim closedOnTimeImplementationCount As Integer = 0

        Dim closedOnTimeScheduleDays As Integer = 0
        Dim closedOnTimeCostDays As Integer = 0
        Dim closedOnTimeStaffingDays As Integer = 0
        Dim closedOnTimeImplementationDays As Integer = 0

        Dim closedOnTimeDataPoint As DataPoint

        'For each row of data returned from the database, show the difference between
        '   today and the risk due date for each category of iusse. Add the value to a
        '   collection that holds the category as a key and accumulation of the differences
        '   between today and the risk's due date.  Pass the average of days until risks
        '   are due to a data point with the axis X label set to the risks category.
        For Each riskItem As RiskItem In riskItems

            'Don't pick up closed risks.
            If riskItem.riskStatus <> "Closed" Then

                ' Only open risks reach here, and only the four listed categories count. Any other
                ' category is skipped.
                Select Case riskItem.riskCategory

                    Case "Schedule Risk"

                        ' This is negative for a risk past its due date, so a category's average
                        ' can be below zero. For example, due dates of +10 and -4 days average to
                        ' 3.
                        closedOnTimeScheduleDays = closedOnTimeScheduleDays + DateDiff(DateInterval.Day, DateTime.Now, riskItem.riskDueDate)
                        closedOnTimeScheduleCount = closedOnTimeScheduleCount + 1

                    Case "Cost Risk"

                        closedOnTimeCostDays = closedOnTimeCostDays + DateDiff(DateInterval.Day, DateTime.Now, riskItem.riskDueDate)
                        closedOnTimeCostCount = closedOnTimeCostCount + 1

                    Case "Staffing Risk"

                        closedOnTimeStaffingDays = closedOnTimeStaffingDays + DateDiff(DateInterval.Day, DateTime.Now, riskItem.riskDueDate)
                        closedOnTimeStaffingCount = closedOnTimeStaffingCount + 1

                    Case "Implementation Risk"

                        closedOnTimeImplementationDays = closedOnTimeImplementationDays + DateDiff(DateInterval.Day, DateTime.Now, riskItem.riskDueDate)
                        closedOnTimeImplementationCount = closedOnTimeImplementationCount + 1

                End Select

            End If
        Next

        'For each risk category, calculate the average days until resolution for risks
        '   and insert it into a data point in the data series, setting
        '   the axis X label to the value of the risk category.
        closedOnTimeDataPoint = New DataPoint()
        closedOnTimeDataPoint.AxisXLabel = "Schedule Risk"
        ' A category with no open risks still gets a bar with value 0, so all four categories
        ' always appear in this order.
        If closedOnTimeScheduleCount <> 0 Then
            closedOnTimeDataPoint.YValue = closedOnTimeScheduleDays / closedOnTimeScheduleCount
            closedOnTimeDataSeries.DataPoints.Add(closedOnTimeDataPoint)
        Else
            closedOnTimeDataPoint.YValue = 0
            closedOnTimeDataSeries.DataPoints.Add(closedOnTimeDataPoint)
        End If

        closedOnTimeDataPoint = New DataPoint()
        closedOnTimeDataPoint.AxisXLabel = "Cost Risk"
        If closedOnTimeCostCount <> 0 Then
            closedOnTimeDataPoint.YValue = closedOnTimeCostDays / closedOnTimeCostCount
            closedOnTimeDataSeries.DataPoints.Add(closedOnTimeDataPoint)
        Else
            closedOnTimeDataPoint.YValue = 0
            closedOnTimeDataSeries.DataPoints.Add(closedOnTimeDataPoint)
        End If

        closedOnTimeDataPoint = New DataPoint()
        closedOnTimeDataPoint.AxisXLabel = "Staffing Risk"
        If closedOnTimeStaffingCount <> 0 Then
            closedOnTimeDataPoint.YValue = closedOnTimeStaffingDays / closedOnTimeStaffingCount
            closedOnTimeDataSeries.DataPoints.Add(closedOnTimeDataPoint)
        Else
            closedOnTimeDataPoint.YValue = 0
            closedOnTimeDataSeries.DataPoints.Add(closedOnTimeDataPoint)
        End If

        closedOnTimeDataPoint = New DataPoint()
        closedOnTimeDataPoint.AxisXLabel = "Implementation Risk"
        If closedOnTimeImplementationCount <> 0 Then
            closedOnTimeDataPoint.YValue = closedOnTimeImplementationDays / closedOnTimeImplementationCount
            closedOnTimeDataSeries.DataPoints.Add(closedOnTimeDataPoint)
        Else
            closedOnTimeDataPoint.YValue = 0
            closedOnTimeDataSeries.DataPoints.Add(closedOnTimeDataPoint)
        End If

        closedOnTimeChartControl.Series.Add(closedOnTimeDataSeries)

        closedOnTimeChart.analysisChart = closedOnTimeChartControl

        _charts.Add(closedOnTimeChart)

        Dim createdToCloseChart As AnalysisChart = New AnalysisChart()
        createdToCloseChart.analysisName = "Percent Of Risks By Status"

        Dim createdToCloseChartControl As Chart = New Chart()

        createdToCloseChartControl.View3D = True
        createdToCloseChartControl.Height = 200
        createdToCloseChartControl.Width = 600

        Dim createdToCloseDataPoints As DataPoint

        Dim createdToCloseActiveCount As Integer = 0
        Dim createdToCloseEscalatedCount As Integer = 0
        Dim createdToClosePostponedCount As Integer = 0
        Dim createdToCloseClosedCount As Integer = 0

        'For each status, get the total count and divide it by the total number of risks
        '   on the graph.  Add the value to a data point that also sets the axis X label to
        '   the value of the status.
        For Each riskItem As RiskItem In riskItems

            ' Closed risks are counted here even though the category chart leaves them out. A
            ' status outside these four is counted in no slice.
            Select Case riskItem.riskStatus

                Case "Active"

                    createdToCloseActiveCount = createdToCloseActiveCount + 1

                Case "Escalated"

                    createdToCloseEscalatedCount = createdToCloseEscalatedCount + 1

                Case "Postponed"

                    createdToClosePostponedCount = createdToClosePostponedCount + 1

                Case "Closed"

                    createdToCloseClosedCount = createdToCloseClosedCount + 1

            End Select

        Next

        Dim createdToCloseDataSeries As DataSeries = New DataSeries()

        createdToCloseDataSeries.RenderAs = RenderAs.Pie

        createdToCloseDataPoints = New DataPoint()
        ' Values are fractions of all retrieved risks, not percentages: 1 Escalated risk out of 4
        ' plots 0.25. With no risks, each value is 0 / 0, which yields NaN rather than throwing.
        createdToCloseDataPoints.YValue = createdToCloseActiveCount / riskItems.Count()
        createdToCloseDataPoints.AxisXLabel = "Active"
        createdToCloseDataSeries.DataPoints.Add(createdToCloseDataPoints)

        createdToCloseDataPoints = New DataPoint()
        createdToCloseDataPoints.YValue = createdToCloseEscalatedCount / riskItems.Count()
        createdToCloseDataPoints.AxisXLabel = "Escalated"
        createdToCloseDataSeries.DataPoints.Add(createdToCloseDataPoints)

        createdToCloseDataPoints = New DataPoint()
        createdToCloseDataPoints.YValue = createdToClosePostponedCount / riskItems.Count()
        createdToCloseDataPoints.AxisXLabel = "Postponed"
        createdToCloseDataSeries.DataPoints.Add(createdToCloseDataPoints)

        createdToCloseDataPoints = New DataPoint()
        createdToCloseDataPoints.YValue = createdToCloseClosedCount / riskItems.Count()
        createdToCloseDataPoints.AxisXLabel = "Closed"
        createdToCloseDataSeries.DataPoints.Add(createdToCloseDataPoints)

        createdToCloseChartControl.Series.Add(createdToCloseDataSeries)

        createdToCloseChart.analysisChart = createdToCloseChartControl

        _charts.Add(createdToCloseChart)

        'Set the width of each chart to be the width of the actual column.
        For Each chart As AnalysisChart In _charts
            ' As in the other handlers, the width follows the column at index 1 minus 10,
            ' replacing the fixed 600.
            chart.analysisChart.Width = portfolioAnalysisDataGrid.Columns(1).ActualWidth - 10
        Next

        portfolioAnalysisDataGrid.ItemsSource() = _charts

    End Sub

    ''' <summary>
    ''' Re-fits the charts of the last analysis to the current column width. Before any button is
    ''' clicked, _charts is empty, so a resize changes nothing.
    ''' </summary>
    Private Sub PortfolioAnalysis_SizeChanged(sender As Object, e As SizeChangedEventArgs) _
    Handles Me.SizeChanged

        'Set the width of each chart to be the width of the actual column.
        For Each chart As AnalysisChart In _charts
            ' The width comes from the column's ActualWidth as read during this event, less 10.
            chart.analysisChart.Width = portfolioAnalysisDataGrid.Columns(1).ActualWidth - 10
        Next

    End Sub

End Class
