' Builds three kinds of project analysis (defects, issues and risks) and shows each as rows of a
' data grid, one analysis per button click. Each click handler fetches the active project's items
' through the matching manager class. It turns them into three Visifire charts (a per-day line of
' counts, a per-category average of day spans, and a pie of status shares) and wraps each chart
' with its title in an AnalysisChart. It then binds the resulting list to projectAnalysisDataGrid.
' The _charts field holds the list currently on screen, so the resize handler can keep every chart
' as wide as the grid's second column. A failed fetch shows the error and closes the window
' instead of drawing anything.
Imports System.Windows
Imports System.Windows.Controls
Imports Xceed.Wpf.DataGrid
Imports ProjectGooManager

Public Class ProjectAnalysis
    ''' <summary>
    ''' Charts currently bound to the grid. Each analysis button replaces this with a fresh list,
    ''' and the resize handler reads it. It starts as an empty list, so a resize before any button
    ''' click walks nothing and cannot fail on a missing list.
    ''' </summary>
    Dim _charts As New List(Of AnalysisChart)

    ''' <summary>
    ''' Builds the defect charts in this order: reports per day over the last 30 days, average age
    ''' of open defects per severity, and share of all defects per status. It then binds them to the
    ''' grid. Each chart is fully assembled before it joins _charts, because the width step at the
    ''' end reads analysisChart from every item.
    ''' </summary>
    Private Sub projectDefectsAnalysisButton_Click(sender As Object, e As RoutedEventArgs) Handles projectDefectsAnalysisButton.Click
        ' A new list instance rather than clearing the old one: the grid may still hold the
        ' previous list as its ItemsSource, and assigning a different list at the end makes it
        ' show the new rows.
        _charts = New List(Of AnalysisChart)

        'RETRIEVE ALL DEFECTS ASSOCIATED WITH THE ACTIVE PROJECT
        Dim defectManager As New DefectManager
        Dim projectDefects As List(Of DefectItem)
        Dim projectManager As New ProjectManager
        ' GetActiveProject runs first and its result goes straight into GetItems, so an exception
        ' from either call lands in the same Catch.
        Try
            projectDefects = defectManager.GetItems(projectManager.GetActiveProject())
        Catch ex As Exception
            ' The user sees a fixed explanation, a blank line, then the exception's own message,
            ' so the underlying cause is shown without a separate log.
            MessageBox.Show("Retrieving Project Defects Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & _
                            Environment.NewLine & _
                            ex.Message, "Retrieving Defects Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            ' On failure the window closes, and Exit Sub keeps the rest of the handler from
            ' running with projectDefects never assigned.
            Me.Close()
            Exit Sub
        End Try
        'CREATE A NEW CHART TO HOLD LIST OF DEFECTS
        Dim defectsByDateChart As New AnalysisChart
        ' Label carried with the chart in the AnalysisChart item that becomes one grid row.
        defectsByDateChart.analysisName = "Project Defects Reported Per Day (Last 30 days)"
        'CREATE CHART OBJECT VIA VISIFIRE TO BE USED DOING THE ANALYSIS
        Dim defectsByDateGraph As New Visifire.Charts.Chart
        ' Starting size only: the height stays at 200, but the width of 600 is replaced at the end
        ' of the handler by the grid column's width.
        defectsByDateGraph.Height = 200
        defectsByDateGraph.Width = 600

        'LIMIT DEFECTS TO THE LAST 30 DAYS. FIND ALL DATES STARTING WITH 30 DAYS PRIOR TO TODAY UNTIL TODAY
        Dim chartDays As New List(Of Date)
        ' Starts exactly 30 days back at the current time of day. The loop steps one day at a time
        ' while the date is not later than now, so the 30 previous days plus today give 31
        ' entries. The time-of-day part is harmless because matching below compares dates only.
        Dim currentDate = DateAdd(DateInterval.Day, (30 * -1), Date.Now)
        While currentDate <= Date.Now
            chartDays.Add(currentDate)
            currentDate = currentDate.AddDays(1)
        End While
        Dim defectsByDateDataSeries As New Visifire.Charts.DataSeries
        'LOOP THROUGH EACH DAY AND LOOP THROUGH EACH DEFECT AND SEE HOW MANY DEFECTS ARE ASSIGNED TO THAT DAY
        For Each day As Date In chartDays
            'CREATE A NEW DATAPOINT FOR THIS DAY
            Dim dayDataPoint As New Visifire.Charts.DataPoint

            ' Kept as Double because it is assigned straight to the point's YValue.
            Dim defectsForDay As Double = 0

            ' The culture's short date format, which is also the text compared in the inner loop,
            ' so the label and the match always agree.
            dayDataPoint.AxisXLabel = day.ToShortDateString

            ' Every defect is tested against every day, so the work is the number of defects times
            ' 31; no sorting or grouping is assumed.
            For Each defect In projectDefects
                ' Comparing short date strings matches on calendar day alone: a defect reported at
                ' 09:15 on a given date counts for that date's entry even though the entry holds
                ' the current time. Defects reported before the first entry match no day and are
                ' left out of this chart.
                If defect.defectReportDate.ToShortDateString = day.ToShortDateString Then
                    defectsForDay = defectsForDay + 1
                End If
            Next

            ' A day with no reports still gets a point at 0, so the line spans every day of the
            ' range without gaps.
            dayDataPoint.YValue = defectsForDay
            defectsByDateDataSeries.DataPoints.Add(dayDataPoint)
        Next
        'FINISH BY CONFIGURING ITEMS WE'RE DISPLAYING BACK TO THE USER
        defectsByDateDataSeries.RenderAs = Visifire.Charts.RenderAs.Line
        ' The series must be added to the chart and the chart stored on the item before the item
        ' is added to the list, because the final width loop reaches the chart through each item.
        defectsByDateGraph.Series.Add(defectsByDateDataSeries)
        defectsByDateChart.analysisChart = defectsByDateGraph
        'ADD CHART TO ACTIVE LIST THAT WILL BE DISPLAYED IN DATAGRID
        _charts.Add(defectsByDateChart)

        'CREATE A NEW CHART TO HOLD DEFECT AGING
        Dim defectAgeingChart As New AnalysisChart
        ' Second row: average age of defects still open, grouped by severity.
        defectAgeingChart.analysisName = "Avg. Aging In Days By Defect Severity"
        'CREATE CHART OBJECT VIA VISIFIRE TO BE USED DOING THE ANALYSIS
        Dim defectAgeingGraph As New Visifire.Charts.Chart
        ' 3D view is on, and the series below sets no RenderAs, so it draws with Visifire's
        ' default chart type.
        defectAgeingGraph.View3D = True
        defectAgeingGraph.Height = 200
        defectAgeingGraph.Width = 600
        'CHART WILL BE BROKEN DOWN BY DEFECT SEVERITY. DETERMINE THE AVERAGE AGE OF OPEN DEFECTS BY SEVERITY AND LABEL IT ACCORDINGLY
        Dim defectAgeingDataSeries As New Visifire.Charts.DataSeries
        ' One count and one running day total per severity. The totals are divided by the counts
        ' after the loop to get averages, so each pair must be updated together.
        Dim defectBlockerCount As Integer = 0
        Dim defectCrashCount As Integer = 0
        Dim defectMajorCount As Integer = 0
        Dim defectNormalCount As Integer = 0
        Dim defectLowCount As Integer = 0
        Dim defectMinorCount As Integer = 0
        Dim defectMinimalCount As Integer = 0
        Dim defectNoneCount As Integer = 0
        Dim defectBlockerAge As Integer = 0
        Dim defectCrashAge As Integer = 0
        Dim defectMajorAge As Integer = 0
        Dim defectNormalAge As Integer = 0
        Dim defectLowAge As Integer = 0
        Dim defectMinorAge As Integer = 0
        Dim defectMinimalAge As Integer = 0
        Dim defectNoneAge As Integer = 0
        ' Only defects whose status is not "Closed" take part. A severity matching none of the
        ' eight cases is skipped silently and appears in no bar.
        For Each defect In projectDefects
            'DETERMINE IF DEFECT IS CLOSED
            If Not defect.defectStatus = "Closed" Then
                'DETERMINE DEFECT SEVERITY
                Select Case defect.severity
                    Case "Blocker"
                        ' DateDiff by day from the report date to now gives the defect's age in
                        ' whole days. For example, a Blocker reported ten days ago adds 10 to the
                        ' Blocker total and 1 to its count.
                        defectBlockerAge = defectBlockerAge + DateDiff(DateInterval.Day, defect.defectReportDate, Date.Now)
                        defectBlockerCount = defectBlockerCount + 1
                    Case "Crash"
                        defectCrashAge = defectCrashAge + DateDiff(DateInterval.Day, defect.defectReportDate, Date.Now)
                        defectCrashCount = defectCrashCount + 1
                    Case "Major"
                        defectMajorAge = defectMajorAge + DateDiff(DateInterval.Day, defect.defectReportDate, Date.Now)
                        defectMajorCount = defectMajorCount + 1
                    Case "Normal"
                        defectNormalAge = defectNormalAge + DateDiff(DateInterval.Day, defect.defectReportDate, Date.Now)
                        defectNormalCount = defectNormalCount + 1
                    Case "Low"
                        defectLowAge = defectLowAge + DateDiff(DateInterval.Day, defect.defectReportDate, Date.Now)
                        defectLowCount = defectLowCount + 1
                    Case "Minor"
                        defectMinorAge = defectMinorAge + DateDiff(DateInterval.Day, defect.defectReportDate, Date.Now)
                        defectMinorCount = defectMinorCount + 1
                    Case "Minimal"
                        defectMinimalAge = defectMinimalAge + DateDiff(DateInterval.Day, defect.defectReportDate, Date.Now)
                        defectMinimalCount = defectMinimalCount + 1
                    Case "None"
                        defectNoneAge = defectNoneAge + DateDiff(DateInterval.Day, defect.defectReportDate, Date.Now)
                        defectNoneCount = defectNoneCount + 1
                End Select
            End If
        Next
        ' Every severity gets a point even when it has no open defects, so the axis always shows
        ' all eight labels in this fixed order, Blocker first.
        Dim defectBlockerAvgAge As New Visifire.Charts.DataPoint
        defectBlockerAvgAge.AxisXLabel = "Blocker"
        If Not defectBlockerCount = 0 Then
            ' VB's / operator returns a Double, so ages of 3 and 4 days average to 3.5 rather than
            ' being cut to 3.
            defectBlockerAvgAge.YValue = defectBlockerAge / defectBlockerCount
            defectAgeingDataSeries.DataPoints.Add(defectBlockerAvgAge)
        Else
            ' With no open defects of this severity, dividing would be 0 / 0, so the point is set
            ' to 0 directly.
            defectBlockerAvgAge.YValue = 0
            defectAgeingDataSeries.DataPoints.Add(defectBlockerAvgAge)
        End If

        ' Same pattern as Blocker: label, guarded average, then the point is added whichever
        ' branch runs. The remaining severities repeat it.
        Dim defectCrashAvgAge As New Visifire.Charts.DataPoint
        defectCrashAvgAge.AxisXLabel = "Crash"
        If Not defectCrashCount = 0 Then
            defectCrashAvgAge.YValue = defectCrashAge / defectCrashCount
            defectAgeingDataSeries.DataPoints.Add(defectCrashAvgAge)
        Else
            defectCrashAvgAge.YValue = 0
            defectAgeingDataSeries.DataPoints.Add(defectCrashAvgAge)
        End If

        Dim defectMajorAvgAge As New Visifire.Charts.DataPoint
        defectMajorAvgAge.AxisXLabel = "Major"
        If Not defectMajorCount = 0 Then
            defectMajorAvgAge.YValue = defectMajorAge / defectMajorCount
            defectAgeingDataSeries.DataPoints.Add(defectMajorAvgAge)
        Else
            defectMajorAvgAge.YValue = 0
            defectAgeingDataSeries.DataPoints.Add(defectMajorAvgAge)
        End If

        Dim defectNormalAvgAge As New Visifire.Charts.DataPoint
        defectNormalAvgAge.AxisXLabel = "Normal"
        If Not defectNormalCount = 0 Then
            ' Example: three open Normal defects aged 2, 5 and 11 days give 18 / 3 = 6.
            defectNormalAvgAge.YValue = defectNormalAge / defectNormalCount
            defectAgeingDataSeries.DataPoints.Add(defectNormalAvgAge)
        Else
            defectNormalAvgAge.YValue = 0
            defectAgeingDataSeries.DataPoints.Add(defectNormalAvgAge)
        End If

        Dim defectLowAvgAge As New Visifire.Charts.DataPoint
        defectLowAvgAge.AxisXLabel = "Low"
        If Not defectLowCount = 0 Then
            defectLowAvgAge.YValue = defectLowAge / defectLowCount
            defectAgeingDataSeries.DataPoints.Add(defectLowAvgAge)
        Else
            defectLowAvgAge.YValue = 0
            defectAgeingDataSeries.DataPoints.Add(defectLowAvgAge)
        End If

        Dim defectMinorAvgAge As New Visifire.Charts.DataPoint
        defectMinorAvgAge.AxisXLabel = "Minor"
        If Not defectMinorCount = 0 Then
            defectMinorAvgAge.YValue = defectMinorAge / defectMinorCount
            defectAgeingDataSeries.DataPoints.Add(defectMinorAvgAge)
        Else
            defectMinorAvgAge.YValue = 0
            defectAgeingDataSeries.DataPoints.Add(defectMinorAvgAge)
        End If

        Dim defectMinimalAvgAge As New Visifire.Charts.DataPoint
        defectMinimalAvgAge.AxisXLabel = "Minimal"
        If Not defectMinimalCount = 0 Then
            defectMinimalAvgAge.YValue = defectMinimalAge / defectMinimalCount
            defectAgeingDataSeries.DataPoints.Add(defectMinimalAvgAge)
        Else
            defectMinimalAvgAge.YValue = 0
            defectAgeingDataSeries.DataPoints.Add(defectMinimalAvgAge)
        End If

        Dim defectNoneAvgAge As New Visifire.Charts.DataPoint
        defectNoneAvgAge.AxisXLabel = "None"
        If Not defectNoneCount = 0 Then
            ' The last of the eight points. The series now holds exactly one point per severity
            ' regardless of the data.
            defectNoneAvgAge.YValue = defectNoneAge / defectNoneCount
            defectAgeingDataSeries.DataPoints.Add(defectNoneAvgAge)
        Else
            defectNoneAvgAge.YValue = 0
            defectAgeingDataSeries.DataPoints.Add(defectNoneAvgAge)
        End If

        ' Attach the finished series, store the chart on its item, and queue the item as the
        ' second grid row.
        defectAgeingGraph.Series.Add(defectAgeingDataSeries)
        defectAgeingChart.analysisChart = defectAgeingGraph
        _charts.Add(defectAgeingChart)

        'CREATE A NEW CHART TO HOLD DEFECT STATUS
        Dim defectStatusChart As New AnalysisChart
        ' Third row: a pie of how all defects, open or closed, split across statuses.
        defectStatusChart.analysisName = "Percent Of Defects By Status"
        'CREATE CHART OBJECT VIA VISIFIRE TO BE USED DOING THE ANALYSIS
        Dim defectStatusGraph As New Visifire.Charts.Chart
        defectStatusGraph.View3D = True
        defectStatusGraph.Height = 200
        defectStatusGraph.Width = 600
        'CHART WILL BE BROKEN DOWN BY DEFECT STATUS. DETERMINE THE SHARE OF DEFECTS IN EACH STATUS AND LABEL IT ACCORDINGLY
        Dim defectNewCount As Integer = 0
        Dim defectFeedbackCount As Integer = 0
        Dim defectAcknowledgedCount As Integer = 0
        Dim defectConfirmedCount As Integer = 0
        Dim defectAssignedCount As Integer = 0
        Dim defectResolvedCount As Integer = 0
        Dim defectPostponedCount As Integer = 0
        Dim defectClosedCount As Integer = 0
        ' A status outside these eight cases is counted nowhere, so in that case the slices add up
        ' to less than the whole list.
        For Each defect In projectDefects
            'DETERMINE DEFECT STATUS
            Select Case defect.defectStatus
                Case "New"
                    defectNewCount = defectNewCount + 1
                Case "Feedback"
                    defectFeedbackCount = defectFeedbackCount + 1
                Case "Acknowledged"
                    defectAcknowledgedCount = defectAcknowledgedCount + 1
                Case "Confirmed"
                    defectConfirmedCount = defectConfirmedCount + 1
                Case "Assigned"
                    defectAssignedCount = defectAssignedCount + 1
                Case "Resolved"
                    defectResolvedCount = defectResolvedCount + 1
                Case "Postponed"
                    defectPostponedCount = defectPostponedCount + 1
                Case "Closed"
                    defectClosedCount = defectClosedCount + 1
            End Select
        Next
        Dim defectStatusDS As New Visifire.Charts.DataSeries
        ' Pie rendering makes each point a slice sized by its YValue relative to the other points.
        defectStatusDS.RenderAs = Visifire.Charts.RenderAs.Pie
        Dim defectStatus1 As New Visifire.Charts.DataPoint
        ' A fraction of all defects, not a percentage: 2 New out of 8 defects gives 0.25. The /
        ' operator keeps the fractional part even though both operands are Integer.
        defectStatus1.YValue = defectNewCount / projectDefects.Count
        defectStatus1.AxisXLabel = "New"
        defectStatusDS.DataPoints.Add(defectStatus1)

        Dim defectStatus2 As New Visifire.Charts.DataPoint
        defectStatus2.YValue = defectFeedbackCount / projectDefects.Count
        defectStatus2.AxisXLabel = "Feedback"
        defectStatusDS.DataPoints.Add(defectStatus2)

        Dim defectStatus3 As New Visifire.Charts.DataPoint
        defectStatus3.YValue = defectAcknowledgedCount / projectDefects.Count
        defectStatus3.AxisXLabel = "Acknowledged"
        defectStatusDS.DataPoints.Add(defectStatus3)

        Dim defectStatus4 As New Visifire.Charts.DataPoint
        defectStatus4.YValue = defectConfirmedCount / projectDefects.Count
        defectStatus4.AxisXLabel = "Confirmed"
        defectStatusDS.DataPoints.Add(defectStatus4)

        Dim defectStatus5 As New Visifire.Charts.DataPoint
        defectStatus5.YValue = defectAssignedCount / projectDefects.Count
        defectStatus5.AxisXLabel = "Assigned"
        defectStatusDS.DataPoints.Add(defectStatus5)

        Dim defectStatus6 As New Visifire.Charts.DataPoint
        defectStatus6.YValue = defectResolvedCount / projectDefects.Count
        defectStatus6.AxisXLabel = "Resolved"
        defectStatusDS.DataPoints.Add(defectStatus6)

        Dim defectStatus7 As New Visifire.Charts.DataPoint
        defectStatus7.YValue = defectPostponedCount / projectDefects.Count
        defectStatus7.AxisXLabel = "Postponed"
        defectStatusDS.DataPoints.Add(defectStatus7)

        Dim defectStatus8 As New Visifire.Charts.DataPoint
        ' Closed is the last slice, so the slice order matches the order of the Select Case above.
        defectStatus8.YValue = defectClosedCount / projectDefects.Count
        defectStatus8.AxisXLabel = "Closed"
        defectStatusDS.DataPoints.Add(defectStatus8)

        defectStatusGraph.Series.Add(defectStatusDS)
        defectStatusChart.analysisChart = defectStatusGraph
        _charts.Add(defectStatusChart)


        ' Runs only after all three charts exist, so each takes the current width of the grid's
        ' second column less a 10-unit margin. For example, a 610-wide column gives 600-wide
        ' charts. The list is then bound to the grid, one row per chart, in the order they were
        ' added.
        For Each chart In _charts
            'SET THE WIDTH OF THE GRAPH TO MATCH THE DETAILS COLUMN IN THE DATAGRID
            chart.analysisChart.Width = projectAnalysisDataGrid.Columns(1).ActualWidth - 10
        Next

        'SHOW THE DATA IN DATAGRID
        projectAnalysisDataGrid.ItemsSource = _charts
    End Sub

    ''' <summary>
    ''' Builds the issue charts with the same three-row layout, but looking forward: issues due per
    ''' day over the next 30 days, average days until due per category for open issues, and share of
    ''' all issues per status.
    ''' </summary>
    Private Sub projectIssuesAnalysisButton_Click(sender As Object, e As RoutedEventArgs) Handles projectIssuesAnalysisButton.Click
        ' Fresh list for the same reason as in the defect handler: the grid picks up the new
        ' instance when it is bound at the end.
        _charts = New List(Of AnalysisChart)

        'RETRIEVE ALL ISSUES ASSOCIATED WITH THE ACTIVE PROJECT
        Dim issueManager As New IssueManager
        Dim projectIssues As List(Of IssueItem)
        Dim projectManager As New ProjectManager
        Try
            ' Same fetch-and-guard shape as for defects, but through IssueManager; any exception
            ' here ends the handler.
            projectIssues = issueManager.GetItems(projectManager.GetActiveProject())
        Catch ex As Exception
            MessageBox.Show("Retrieving Project Issues Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & _
                            Environment.NewLine & _
                            ex.Message, "Retrieving Issues Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            ' The window closes and the handler stops, leaving projectIssues unused.
            Me.Close()
            Exit Sub
        End Try
        'CREATE A NEW CHART TO HOLD LIST OF ISSUES
        Dim issuesByDateChart As New AnalysisChart
        ' First row: count of issues whose due date falls on each day of the coming 30 days.
        issuesByDateChart.analysisName = "Project Issues Due Per Day (Next 30 days)"
        'CREATE CHART OBJECT VIA VISIFIRE TO BE USED DOING THE ANALYSIS
        Dim issuesByDateGraph As New Visifire.Charts.Chart
        issuesByDateGraph.Height = 200
        issuesByDateGraph.Width = 600

        'LIMIT ISSUES TO THE NEXT 30 DAYS. FIND ALL DATES STARTING NOW UNTIL 30 DAYS FROM TODAY
        Dim chartDays As New List(Of Date)
        ' The range runs forward: the cutoff is fixed 30 days from now before the loop, and the
        ' entries start at the current moment and step by whole days up to that cutoff.
        Dim futureDate = DateAdd(DateInterval.Day, 30, Date.Now)
        Dim currentDate = Date.Now
        While currentDate <= futureDate
            chartDays.Add(currentDate)
            currentDate = currentDate.AddDays(1)
        End While
        Dim issuesByDateDataSeries As New Visifire.Charts.DataSeries
        'LOOP THROUGH EACH DAY AND LOOP THROUGH EACH ISSUE AND SEE HOW MANY ISSUES ARE ASSIGNED TO THAT DAY
        For Each day As Date In chartDays
            'CREATE A NEW DATAPOINT FOR THIS DAY
            Dim dayDataPoint As New Visifire.Charts.DataPoint

            ' Double because it becomes the point's YValue directly.
            Dim issueCount As Double = 0

            dayDataPoint.AxisXLabel = day.ToShortDateString

            For Each issue In projectIssues
                ' Due dates are matched, not report dates. Issues already overdue, or due after
                ' the cutoff, match no entry and are left out of this line.
                If issue.issueDueDate.ToShortDateString = day.ToShortDateString Then
                    issueCount = issueCount + 1
                End If
            Next

            ' A day with nothing due still gets a zero point, keeping the line continuous.
            dayDataPoint.YValue = issueCount
            issuesByDateDataSeries.DataPoints.Add(dayDataPoint)
        Next
        'FINISH BY CONFIGURING ITEMS WE'RE DISPLAYING BACK TO THE USER
        issuesByDateDataSeries.RenderAs = Visifire.Charts.RenderAs.Line
        ' Series, chart and item are linked before the item joins the list, because the final
        ' width loop reaches the chart through the item.
        issuesByDateGraph.Series.Add(issuesByDateDataSeries)
        issuesByDateChart.analysisChart = issuesByDateGraph
        'ADD CHART TO ACTIVE LIST THAT WILL BE DISPLAYED IN DATAGRID
        _charts.Add(issuesByDateChart)

        'CREATE A NEW CHART TO HOLD ISSUE DUE DATE BY CATEGORY
        Dim issueDateChart As New AnalysisChart
        ' Second row: for open issues, the average number of days from now until the due date,
        ' grouped by category.
        issueDateChart.analysisName = "Avg. Days Until Resolution By Issue Category"
        'CREATE CHART OBJECT VIA VISIFIRE TO BE USED DOING THE ANALYSIS
        Dim issueDateGraph As New Visifire.Charts.Chart
        ' 3D view with no RenderAs set on the series, so it uses the library's default chart type.
        issueDateGraph.View3D = True
        issueDateGraph.Height = 200
        issueDateGraph.Width = 600
        'CHART WILL BE BROKEN DOWN BY ISSUE CATEGORY. DETERMINE THE AVERAGE DAYS TO PLANNED RESOLUTION BY ISSUE AND LABEL IT ACCORDINGLY
        Dim issueDateDataSeries As New Visifire.Charts.DataSeries
        ' Paired count and day total per category; the totals become averages after the loop.
        Dim issueCriticalCount As Integer = 0
        Dim issueMajorCount As Integer = 0
        Dim issueNormalCount As Integer = 0
        Dim issueMinorCount As Integer = 0
        Dim issueWarningCount As Integer = 0
        Dim issueCriticalAge As Integer = 0
        Dim issueMajorAge As Integer = 0
        Dim issueNormalAge As Integer = 0
        Dim issueMinorAge As Integer = 0
        Dim issueWarningAge As Integer = 0
        ' Closed issues are left out, and a category other than the five listed is skipped without
        ' being counted.
        For Each issue In projectIssues
            'DETERMINE IF ISSUE IS CLOSED
            If Not issue.issueStatus = "Closed" Then
                'DETERMINE ISSUE CATEGORY
                Select Case issue.issueCategory
                    Case "Critical Issue"
                        ' The arguments are the reverse of the defect ageing: from now to the due
                        ' date. An issue due in 5 days adds 5, while one overdue by 2 days adds
                        ' -2, so a category's average can be negative.
                        issueCriticalAge = issueCriticalAge + DateDiff(DateInterval.Day, Date.Now, issue.issueDueDate)
                        issueCriticalCount = issueCriticalCount + 1
                    Case "Major Issue"
                        issueMajorAge = issueMajorAge + DateDiff(DateInterval.Day, Date.Now, issue.issueDueDate)
                        issueMajorCount = issueMajorCount + 1
                    Case "Normal Issue"
                        issueNormalAge = issueNormalAge + DateDiff(DateInterval.Day, Date.Now, issue.issueDueDate)
                        issueNormalCount = issueNormalCount + 1
                    Case "Minor Issue"
                        issueMinorAge = issueMinorAge + DateDiff(DateInterval.Day, Date.Now, issue.issueDueDate)
                        issueMinorCount = issueMinorCount + 1
                    Case "Warning Issue"
                        issueWarningAge = issueWarningAge + DateDiff(DateInterval.Day, Date.Now, issue.issueDueDate)
                        issueWarningCount = issueWarningCount + 1
                End Select
            End If
        Next
        ' All five categories always get a point, in this fixed order, even when a category has no
        ' open issues.
        Dim issueCriticalAvgAge As New Visifire.Charts.DataPoint
        issueCriticalAvgAge.AxisXLabel = "Critical Issue"
        If Not issueCriticalCount = 0 Then
            ' Fractional result: two open critical issues due in 6 and 9 days average 7.5.
            issueCriticalAvgAge.YValue = issueCriticalAge / issueCriticalCount
            issueDateDataSeries.DataPoints.Add(issueCriticalAvgAge)
        Else
            ' An empty category is shown as 0 instead of dividing by a zero count.
            issueCriticalAvgAge.YValue = 0
            issueDateDataSeries.DataPoints.Add(issueCriticalAvgAge)
        End If

        Dim issueMajorAvgAge As New Visifire.Charts.DataPoint
        issueMajorAvgAge.AxisXLabel = "Major Issue"
        If Not issueMajorCount = 0 Then
            issueMajorAvgAge.YValue = issueMajorAge / issueMajorCount
            issueDateDataSeries.DataPoints.Add(issueMajorAvgAge)
        Else
            issueMajorAvgAge.YValue = 0
            issueDateDataSeries.DataPoints.Add(issueMajorAvgAge)
        End If

        Dim issueNormalAvgAge As New Visifire.Charts.DataPoint
        issueNormalAvgAge.AxisXLabel = "Normal Issue"
        If Not issueNormalCount = 0 Then
            issueNormalAvgAge.YValue = issueNormalAge / issueNormalCount
            issueDateDataSeries.DataPoints.Add(issueNormalAvgAge)
        Else
            issueNormalAvgAge.YValue = 0
            issueDateDataSeries.DataPoints.Add(issueNormalAvgAge)
        End If

        Dim issueMinorAvgAge As New Visifire.Charts.DataPoint
        issueMinorAvgAge.AxisXLabel = "Minor Issue"
        If Not issueMinorCount = 0 Then
            issueMinorAvgAge.YValue = issueMinorAge / issueMinorCount
            issueDateDataSeries.DataPoints.Add(issueMinorAvgAge)
        Else
            issueMinorAvgAge.YValue = 0
            issueDateDataSeries.DataPoints.Add(issueMinorAvgAge)
        End If

        Dim issueWarningAvgAge As New Visifire.Charts.DataPoint
        issueWarningAvgAge.AxisXLabel = "Warning Issue"
        If Not issueWarningCount = 0 Then
            issueWarningAvgAge.YValue = issueWarningAge / issueWarningCount
            issueDateDataSeries.DataPoints.Add(issueWarningAvgAge)
        Else
            issueWarningAvgAge.YValue = 0
            issueDateDataSeries.DataPoints.Add(issueWarningAvgAge)
        End If

        ' Attach the finished series and queue the second row.
        issueDateGraph.Series.Add(issueDateDataSeries)
        issueDateChart.analysisChart = issueDateGraph
        _charts.Add(issueDateChart)

        'CREATE A NEW CHART TO HOLD ISSUE STATUS DISTRIBUTION
        Dim issueStatusChart As New AnalysisChart
        ' Third row: pie of how all issues split across the four statuses.
        issueStatusChart.analysisName = "Percent Of Issues By Status"
        'CREATE CHART OBJECT VIA VISIFIRE TO BE USED DOING THE ANALYSIS
        Dim issueStatusGraph As New Visifire.Charts.Chart
        issueStatusGraph.View3D = True
        issueStatusGraph.Height = 200
        issueStatusGraph.Width = 600
        'CHART WILL BE BROKEN DOWN BY ISSUE STATUS. DETERMINE THE AVERAGE % OF EACH ISSUE STATUS AND LABEL IT ACCORDINGLY
        Dim issueActiveCount As Integer = 0
        Dim issueEscalatedCount As Integer = 0
        Dim issuePostponedCount As Integer = 0
        Dim issueClosedCount As Integer = 0
        ' A status other than these four is not counted, and the slices then cover less than the
        ' whole list.
        For Each issue In projectIssues
            'DETERMINE ISSUE STATUS
            Select Case issue.issueStatus
                Case "Active"
                    issueActiveCount = issueActiveCount + 1
                Case "Escalated"
                    issueEscalatedCount = issueEscalatedCount + 1
                Case "Postponed"
                    issuePostponedCount = issuePostponedCount + 1
                Case "Closed"
                    issueClosedCount = issueClosedCount + 1
            End Select
        Next
        Dim issueStatusDS As New Visifire.Charts.DataSeries
        issueStatusDS.RenderAs = Visifire.Charts.RenderAs.Pie
        Dim issueStatus1 As New Visifire.Charts.DataPoint
        ' Share of all issues as a fraction: 3 Active out of 12 issues gives 0.25.
        issueStatus1.YValue = issueActiveCount / projectIssues.Count
        issueStatus1.AxisXLabel = "Active"
        issueStatusDS.DataPoints.Add(issueStatus1)

        Dim issueStatus2 As New Visifire.Charts.DataPoint
        issueStatus2.YValue = issueEscalatedCount / projectIssues.Count
        issueStatus2.AxisXLabel = "Escalated"
        issueStatusDS.DataPoints.Add(issueStatus2)

        Dim issueStatus3 As New Visifire.Charts.DataPoint
        issueStatus3.YValue = issuePostponedCount / projectIssues.Count
        issueStatus3.AxisXLabel = "Postponed"
        issueStatusDS.DataPoints.Add(issueStatus3)

        Dim issueStatus4 As New Visifire.Charts.DataPoint
        ' The Closed share sits last so the slice order follows the Select Case above.
        issueStatus4.YValue = issueClosedCount / projectIssues.Count
        issueStatus4.AxisXLabel = "Closed"
        issueStatusDS.DataPoints.Add(issueStatus4)

        issueStatusGraph.Series.Add(issueStatusDS)
        issueStatusChart.analysisChart = issueStatusGraph
        _charts.Add(issueStatusChart)

        ' Same final step as the defect handler: fit every chart to the second column less 10,
        ' then bind the list as the grid's rows.
        For Each chart In _charts
            'SET THE WIDTH OF THE GRAPH TO MATCH THE DETAILS COLUMN IN THE DATAGRID
            chart.analysisChart.Width = projectAnalysisDataGrid.Columns(1).ActualWidth - 10
        Next

        'SHOW THE DATA IN DATAGRID
        projectAnalysisDataGrid.ItemsSource = _charts
    End Sub

    ''' <summary>
    ''' Builds the risk charts, mirroring the issue handler with risk fields: risks due per day over
    ''' the next 30 days, average days until due per category for open risks, and share of all risks
    ''' per status.
    ''' </summary>
    Private Sub projectRisksAnalysisButton_Click(sender As Object, e As RoutedEventArgs) Handles projectRisksAnalysisButton.Click
        ' Fresh list, bound to the grid at the end so the new rows replace the previous analysis.
        _charts = New List(Of AnalysisChart)

        'RETRIEVE ALL RISKS ASSOCIATED WITH THE ACTIVE PROJECT
        Dim riskManager As New RiskManager
        Dim projectRisks As List(Of RiskItem)
        Dim projectManager As New ProjectManager
        Try
            ' Fetch through RiskManager for the active project. A failure shows the message and
            ' closes the window, as in the other handlers.
            projectRisks = riskManager.GetItems(projectManager.GetActiveProject())
        Catch ex As Exception
            MessageBox.Show("Retrieving Project Risks Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & _
                            Environment.NewLine & _
                            ex.Message, "Retrieving Risks Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Me.Close()
            Exit Sub
        End Try
        'CREATE A NEW CHART TO HOLD LIST OF RISKS
        Dim risksByDateChart As New AnalysisChart
        ' First row: count of risks due on each day of the coming 30 days.
        risksByDateChart.analysisName = "Project Risks Due Per Day (Next 30 days)"
        'CREATE CHART OBJECT VIA VISIFIRE TO BE USED DOING THE ANALYSIS
        Dim risksByDateGraph As New Visifire.Charts.Chart
        risksByDateGraph.Height = 200
        risksByDateGraph.Width = 600

        'LIMIT RISKS TO THE NEXT 30 DAYS. FIND ALL DATES STARTING NOW UNTIL 30 DAYS FROM TODAY
        Dim chartDays As New List(Of Date)
        ' Forward range: the cutoff is computed once, 30 days ahead, and entries step a day at a
        ' time from now up to it.
        Dim futureDate = DateAdd(DateInterval.Day, 30, Date.Now)
        Dim currentDate = Date.Now
        While currentDate <= futureDate
            chartDays.Add(currentDate)
            currentDate = currentDate.AddDays(1)
        End While
        Dim risksByDateDataSeries As New Visifire.Charts.DataSeries
        'LOOP THROUGH EACH DAY AND LOOP THROUGH EACH RISK AND SEE HOW MANY RISKS ARE ASSIGNED TO THAT DAY
        For Each day As Date In chartDays
            'CREATE A NEW DATAPOINT FOR THIS DAY
            Dim dayDataPoint As New Visifire.Charts.DataPoint

            Dim riskCount As Double = 0

            dayDataPoint.AxisXLabel = day.ToShortDateString

            For Each risk In projectRisks
                ' Matches on calendar day by comparing short date strings, so the time part of
                ' either date is ignored. Overdue risks fall outside every entry.
                If risk.riskDueDate.ToShortDateString = day.ToShortDateString Then
                    riskCount = riskCount + 1
                End If
            Next

            ' Days with no risks due still get a zero point.
            dayDataPoint.YValue = riskCount
            risksByDateDataSeries.DataPoints.Add(dayDataPoint)
        Next
        'FINISH BY CONFIGURING ITEMS WE'RE DISPLAYING BACK TO THE USER
        risksByDateDataSeries.RenderAs = Visifire.Charts.RenderAs.Line
        risksByDateGraph.Series.Add(risksByDateDataSeries)
        risksByDateChart.analysisChart = risksByDateGraph
        'ADD CHART TO ACTIVE LIST THAT WILL BE DISPLAYED IN DATAGRID
        _charts.Add(risksByDateChart)

        'CREATE A NEW CHART TO HOLD RISK DUE DATE BY CATEGORY
        Dim riskDateChart As New AnalysisChart
        ' Second row: average days from now to the due date for open risks, per category.
        riskDateChart.analysisName = "Avg. Days Until Resolution By Risk Category"
        'CREATE CHART OBJECT VIA VISIFIRE TO BE USED DOING THE ANALYSIS
        Dim riskDateGraph As New Visifire.Charts.Chart
        riskDateGraph.View3D = True
        riskDateGraph.Height = 200
        riskDateGraph.Width = 600
        'CHART WILL BE BROKEN DOWN BY RISK CATEGORY. DETERMINE THE AVERAGE DAYS TO PLANNED RESOLUTION BY RISK AND LABEL IT ACCORDINGLY
        Dim riskDateDataSeries As New Visifire.Charts.DataSeries
        ' Paired count and day total for each of the four categories; they are divided into
        ' averages after the loop.
        Dim riskScheduleCount As Integer = 0
        Dim riskCostCount As Integer = 0
        Dim riskStaffingCount As Integer = 0
        Dim riskImplementationCount As Integer = 0
        Dim riskScheduleAge As Integer = 0
        Dim riskCostAge As Integer = 0
        Dim riskStaffingAge As Integer = 0
        Dim riskImplementationAge As Integer = 0
        ' Closed risks are skipped, and so is any category outside the four listed.
        For Each risk In projectRisks
            'DETERMINE IF RISK IS CLOSED
            If Not risk.riskStatus = "Closed" Then
                'DETERMINE RISK CATEGORY
                Select Case risk.riskCategory
                    Case "Schedule Risk"
                        ' From now to the due date, so a risk due in 4 days adds 4 and one overdue
                        ' adds a negative number, which can pull the category average below zero.
                        riskScheduleAge = riskScheduleAge + DateDiff(DateInterval.Day, Date.Now, risk.riskDueDate)
                        riskScheduleCount = riskScheduleCount + 1
                    Case "Cost Risk"
                        riskCostAge = riskCostAge + DateDiff(DateInterval.Day, Date.Now, risk.riskDueDate)
                        riskCostCount = riskCostCount + 1
                    Case "Staffing Risk"
                        riskStaffingAge = riskStaffingAge + DateDiff(DateInterval.Day, Date.Now, risk.riskDueDate)
                        riskStaffingCount = riskStaffingCount + 1
                    Case "Implementation Risk"
                        riskImplementationAge = riskImplementationAge + DateDiff(DateInterval.Day, Date.Now, risk.riskDueDate)
                        riskImplementationCount = riskImplementationCount + 1
                End Select
            End If
        Next
        ' Every category gets a point, in this order, whether or not it has open risks.
        Dim riskScheduleAvgAge As New Visifire.Charts.DataPoint
        riskScheduleAvgAge.AxisXLabel = "Schedule Risk"
        If Not riskScheduleCount = 0 Then
            ' Example: open schedule risks due in 2, 4 and 9 days give 15 / 3 = 5.
            riskScheduleAvgAge.YValue = riskScheduleAge / riskScheduleCount
            riskDateDataSeries.DataPoints.Add(riskScheduleAvgAge)
        Else
            ' No open risks in this category, so the point is 0 rather than a division by zero.
            riskScheduleAvgAge.YValue = 0
            riskDateDataSeries.DataPoints.Add(riskScheduleAvgAge)
        End If

        Dim riskCostAvgAge As New Visifire.Charts.DataPoint
        riskCostAvgAge.AxisXLabel = "Cost Risk"
        If Not riskCostCount = 0 Then
            riskCostAvgAge.YValue = riskCostAge / riskCostCount
            riskDateDataSeries.DataPoints.Add(riskCostAvgAge)
        Else
            riskCostAvgAge.YValue = 0
            riskDateDataSeries.DataPoints.Add(riskCostAvgAge)
        End If

        Dim riskStaffingAvgAge As New Visifire.Charts.DataPoint
        riskStaffingAvgAge.AxisXLabel = "Staffing Risk"
        If Not riskStaffingCount = 0 Then
            riskStaffingAvgAge.YValue = riskStaffingAge / riskStaffingCount
            riskDateDataSeries.DataPoints.Add(riskStaffingAvgAge)
        Else
            riskStaffingAvgAge.YValue = 0
            riskDateDataSeries.DataPoints.Add(riskStaffingAvgAge)
        End If

        Dim riskImplementationAvgAge As New Visifire.Charts.DataPoint
        riskImplementationAvgAge.AxisXLabel = "Implementation Risk"
        If Not riskImplementationCount = 0 Then
            riskImplementationAvgAge.YValue = riskImplementationAge / riskImplementationCount
            riskDateDataSeries.DataPoints.Add(riskImplementationAvgAge)
        Else
            riskImplementationAvgAge.YValue = 0
            riskDateDataSeries.DataPoints.Add(riskImplementationAvgAge)
        End If

        ' Attach the series and queue the second row.
        riskDateGraph.Series.Add(riskDateDataSeries)
        riskDateChart.analysisChart = riskDateGraph
        _charts.Add(riskDateChart)

        'CREATE A NEW CHART TO HOLD RISK STATUS DISTRIBUTION
        Dim riskStatusChart As New AnalysisChart
        ' Third row: pie of how all risks split across the four statuses.
        riskStatusChart.analysisName = "Percent Of Risks By Status"
        'CREATE CHART OBJECT VIA VISIFIRE TO BE USED DOING THE ANALYSIS
        Dim riskStatusGraph As New Visifire.Charts.Chart
        riskStatusGraph.View3D = True
        riskStatusGraph.Height = 200
        riskStatusGraph.Width = 600
        'CHART WILL BE BROKEN DOWN BY RISK STATUS. DETERMINE THE AVERAGE % OF EACH RISK STATUS AND LABEL IT ACCORDINGLY
        Dim riskActiveCount As Integer = 0
        Dim riskEscalatedCount As Integer = 0
        Dim riskPostponedCount As Integer = 0
        Dim riskClosedCount As Integer = 0
        ' Statuses other than these four are not counted, leaving the slices short of the full
        ' list.
        For Each risk In projectRisks
            'DETERMINE RISK STATUS
            Select Case risk.riskStatus
                Case "Active"
                    riskActiveCount = riskActiveCount + 1
                Case "Escalated"
                    riskEscalatedCount = riskEscalatedCount + 1
                Case "Postponed"
                    riskPostponedCount = riskPostponedCount + 1
                Case "Closed"
                    riskClosedCount = riskClosedCount + 1
            End Select
        Next
        Dim riskStatusDS As New Visifire.Charts.DataSeries
        riskStatusDS.RenderAs = Visifire.Charts.RenderAs.Pie
        Dim riskStatus1 As New Visifire.Charts.DataPoint
        ' Fraction of all risks: 1 Active out of 4 risks gives 0.25.
        riskStatus1.YValue = riskActiveCount / projectRisks.Count
        riskStatus1.AxisXLabel = "Active"
        riskStatusDS.DataPoints.Add(riskStatus1)

        Dim riskStatus2 As New Visifire.Charts.DataPoint
        riskStatus2.YValue = riskEscalatedCount / projectRisks.Count
        riskStatus2.AxisXLabel = "Escalated"
        riskStatusDS.DataPoints.Add(riskStatus2)

        Dim riskStatus3 As New Visifire.Charts.DataPoint
        riskStatus3.YValue = riskPostponedCount / projectRisks.Count
        riskStatus3.AxisXLabel = "Postponed"
        riskStatusDS.DataPoints.Add(riskStatus3)

        Dim riskStatus4 As New Visifire.Charts.DataPoint
        riskStatus4.YValue = riskClosedCount / projectRisks.Count
        riskStatus4.AxisXLabel = "Closed"
        riskStatusDS.DataPoints.Add(riskStatus4)

        riskStatusGraph.Series.Add(riskStatusDS)
        riskStatusChart.analysisChart = riskStatusGraph
        _charts.Add(riskStatusChart)

        ' Same closing step as the other handlers: fit each chart to the second column less 10,
        ' then bind the list to the grid.
        For Each chart In _charts
            'SET THE WIDTH OF THE GRAPH TO MATCH THE DETAILS COLUMN IN THE DATAGRID
            chart.analysisChart.Width = projectAnalysisDataGrid.Columns(1).ActualWidth - 10
        Next

        'SHOW THE DATA IN DATAGRID
        projectAnalysisDataGrid.ItemsSource = _charts
    End Sub

    ''' <summary>
    ''' Keeps the charts as wide as the grid's details column whenever the window changes size. It
    ''' touches only what _charts holds, so it does nothing until an analysis has been run.
    ''' </summary>
    Private Sub ProjectAnalysis_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles MyBase.SizeChanged
        ' Same width rule as the button handlers: the second column's actual width minus 10. For
        ' example, a column that grows to 810 makes every chart 800 wide.
        For Each chart In _charts
            'SET THE WIDTH OF THE GRAPH TO MATCH THE DETAILS COLUMN IN THE DATAGRID
            chart.analysisChart.Width = projectAnalysisDataGrid.Columns(1).ActualWidth - 10
        Next
    End Sub
End Class
