Imports System.Windows
Imports System.Windows.Controls
Imports Xceed.Wpf.DataGrid
Imports ProjectGooManager

''' <summary>
''' This window builds three charts for one item type per button click and lists them in the grid.
''' Each AnalysisChart must expose analysisName and analysisChart, because those are the FieldName
''' values the grid columns bind to.
''' </summary>
Public Class ProjectAnalysis
    ''' <summary>
    ''' This holds the charts currently shown in the grid. The SizeChanged handler reads it, so it
    ''' is initialised up front and never left as Nothing.
    ''' </summary>
    Dim _charts As New List(Of AnalysisChart)

    Private Sub projectDefectsAnalysisButton_Click(sender As Object, e As RoutedEventArgs) Handles projectDefectsAnalysisButton.Click
        ' The list is replaced before data is fetched, so resizing from now on only affects this
        ' click's charts. The grid keeps showing the previous list until ItemsSource is reassigned
        ' at the end.
        _charts = New List(Of AnalysisChart)

        'RETRIEVE ALL DEFECTS ASSOCIATED WITH THE ACTIVE PROJECT
        Dim defectManager As New DefectManager
        Dim projectDefects As List(Of DefectItem)
        Dim projectManager As New ProjectManager
        Try
            ' GetActiveProject and GetItems run inside the same Try. A failure in either one lands
            ' in the same message and closes the window.
            projectDefects = defectManager.GetItems(projectManager.GetActiveProject())
        Catch ex As Exception
            ' The error text appends ex.Message after a blank line, so the user sees the
            ' underlying cause.
            MessageBox.Show("Retrieving Project Defects Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & _
                            Environment.NewLine & _
                            ex.Message, "Retrieving Defects Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            ' The window closes and the handler returns before any chart is built, so a failed
            ' fetch never leaves a partial set in the grid.
            Me.Close()
            Exit Sub
        End Try
        'CREATE A NEW CHART TO HOLD LIST OF DEFECTS
        Dim defectsByDateChart As New AnalysisChart
        defectsByDateChart.analysisName = "Project Defects Reported Per Day (Last 30 days)"
        'CREATE CHART OBJECT VIA VISIFIRE TO BE USED DOING THE ANALYSIS
        Dim defectsByDateGraph As New Visifire.Charts.Chart
        defectsByDateGraph.Height = 200
        defectsByDateGraph.Width = 600

        'LIMIT DEFECTS TO THE LAST 30 DAYS. FIND ALL DATES STARTING WITH 30 DAYS PRIOR TO TODAY UNTIL TODAY
        Dim chartDays As New List(Of Date)
        ' The window starts 30 days before now and steps one day at a time while still at or
        ' before now, so it yields 31 points ending today. Each step keeps the same time of day.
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

            ' This is a Double because YValue takes a Double, which avoids a conversion per point.
            Dim defectsForDay As Double = 0

            ' The label uses the same short date format as the comparison below, so each axis
            ' label names exactly the day being counted.
            dayDataPoint.AxisXLabel = day.ToShortDateString

            For Each defect In projectDefects
                ' Days are matched on their short date strings, so the time of day on both sides
                ' is ignored. An item counts toward every axis day that formats to the same
                ' calendar date.
                If defect.defectReportDate.ToShortDateString = day.ToShortDateString Then
                    defectsForDay = defectsForDay + 1
                End If
            Next

            ' A day with no matching defect still gets a point with a value of 0, so the line has
            ' one point for every day in the window.
            dayDataPoint.YValue = defectsForDay
            defectsByDateDataSeries.DataPoints.Add(dayDataPoint)
        Next
        'FINISH BY CONFIGURING ITEMS WE'RE DISPLAYING BACK TO THE USER
        defectsByDateDataSeries.RenderAs = Visifire.Charts.RenderAs.Line
        defectsByDateGraph.Series.Add(defectsByDateDataSeries)
        defectsByDateChart.analysisChart = defectsByDateGraph
        'ADD CHART TO ACTIVE LIST THAT WILL BE DISPLAYED IN DATAGRID
        _charts.Add(defectsByDateChart)

        'CREATE A NEW CHART TO HOLD DEFECT AGING
        Dim defectAgeingChart As New AnalysisChart
        defectAgeingChart.analysisName = "Avg. Aging In Days By Defect Severity"
        'CREATE CHART OBJECT VIA VISIFIRE TO BE USED DOING THE ANALYSIS
        Dim defectAgeingGraph As New Visifire.Charts.Chart
        ' Only the bar and pie charts are drawn in 3D. The per-day line charts keep the default
        ' view.
        defectAgeingGraph.View3D = True
        defectAgeingGraph.Height = 200
        defectAgeingGraph.Width = 600
        'CHART WILL BE BROKEN DOWN BY DEFECT SEVERITY. DETERMINE THE AVERAGE AGE OF OPEN DEFECTS BY SEVERITY AND LABEL IT ACCORDINGLY
        Dim defectAgeingDataSeries As New Visifire.Charts.DataSeries
        Dim defectCount1 As Integer = 0
        Dim defectCount2 As Integer = 0
        Dim defectCount3 As Integer = 0
        Dim defectCount4 As Integer = 0
        Dim defectCount5 As Integer = 0
        Dim defectCount6 As Integer = 0
        Dim defectCount7 As Integer = 0
        Dim defectCount8 As Integer = 0
        Dim defectAge1 As Integer = 0
        Dim defectAge2 As Integer = 0
        Dim defectAge3 As Integer = 0
        Dim defectAge4 As Integer = 0
        Dim defectAge5 As Integer = 0
        Dim defectAge6 As Integer = 0
        Dim defectAge7 As Integer = 0
        Dim defectAge8 As Integer = 0
        ' Closed defects are left out of the age averages but still count in the status pie
        ' further down. Severities not listed in the cases are skipped without any point.
        For Each defect In projectDefects
            'DETERMINE IF DEFECT IS CLOSED
            If Not defect.defectStatus = "Closed" Then
                'DETERMINE DEFECT SEVERITY
                Select Case defect.severity
                    Case "Blocker"
                        ' DateDiff counts whole days from the report date to now. For example, two
                        ' open "Major" defects reported 3 and 6 days ago give (3 + 6) / 2 = 4.5.
                        defectAge1 = defectAge1 + DateDiff(DateInterval.Day, defect.defectReportDate, Date.Now)
                        defectCount1 = defectCount1 + 1
                    Case "Crash"
                        defectAge2 = defectAge2 + DateDiff(DateInterval.Day, defect.defectReportDate, Date.Now)
                        defectCount2 = defectCount2 + 1
                    Case "Major"
                        defectAge3 = defectAge3 + DateDiff(DateInterval.Day, defect.defectReportDate, Date.Now)
                        defectCount3 = defectCount3 + 1
                    Case "Normal"
                        defectAge4 = defectAge4 + DateDiff(DateInterval.Day, defect.defectReportDate, Date.Now)
                        defectCount4 = defectCount4 + 1
                    Case "Low"
                        defectAge5 = defectAge5 + DateDiff(DateInterval.Day, defect.defectReportDate, Date.Now)
                        defectCount5 = defectCount5 + 1
                    Case "Minor"
                        defectAge6 = defectAge6 + DateDiff(DateInterval.Day, defect.defectReportDate, Date.Now)
                        defectCount6 = defectCount6 + 1
                    Case "Minimal"
                        defectAge7 = defectAge7 + DateDiff(DateInterval.Day, defect.defectReportDate, Date.Now)
                        defectCount7 = defectCount7 + 1
                    Case "None"
                        defectAge8 = defectAge8 + DateDiff(DateInterval.Day, defect.defectReportDate, Date.Now)
                        defectCount8 = defectCount8 + 1
                End Select
            End If
        Next
        Dim defectAvgAge1 As New Visifire.Charts.DataPoint
        defectAvgAge1.AxisXLabel = "Blocker"
        ' Every severity gets a point, and a 0 stands in when it has no open defects. This keeps
        ' all eight labels on the axis in a fixed order. A 0 therefore cannot be told apart from
        ' defects reported earlier today.
        If Not defectCount1 = 0 Then
            defectAvgAge1.YValue = defectAge1 / defectCount1
            defectAgeingDataSeries.DataPoints.Add(defectAvgAge1)
        Else
            defectAvgAge1.YValue = 0
            defectAgeingDataSeries.DataPoints.Add(defectAvgAge1)
        End If

        Dim defectAvgAge2 As New Visifire.Charts.DataPoint
        defectAvgAge2.AxisXLabel = "Crash"
        If Not defectCount2 = 0 Then
            defectAvgAge2.YValue = defectAge2 / defectCount2
            defectAgeingDataSeries.DataPoints.Add(defectAvgAge2)
        Else
            defectAvgAge2.YValue = 0
            defectAgeingDataSeries.DataPoints.Add(defectAvgAge2)
        End If

        Dim defectAvgAge3 As New Visifire.Charts.DataPoint
        defectAvgAge3.AxisXLabel = "Major"
        If Not defectCount3 = 0 Then
            defectAvgAge3.YValue = defectAge3 / defectCount3
            defectAgeingDataSeries.DataPoints.Add(defectAvgAge3)
        Else
            defectAvgAge3.YValue = 0
            defectAgeingDataSeries.DataPoints.Add(defectAvgAge3)
        End If

        Dim defectAvgAge4 As New Visifire.Charts.DataPoint
        defectAvgAge4.AxisXLabel = "Normal"
        If Not defectCount4 = 0 Then
            defectAvgAge4.YValue = defectAge4 / defectCount4
            defectAgeingDataSeries.DataPoints.Add(defectAvgAge4)
        Else
            defectAvgAge4.YValue = 0
            defectAgeingDataSeries.DataPoints.Add(defectAvgAge4)
        End If

        Dim defectAvgAge5 As New Visifire.Charts.DataPoint
        defectAvgAge5.AxisXLabel = "Low"
        If Not defectCount5 = 0 Then
            defectAvgAge5.YValue = defectAge5 / defectCount5
            defectAgeingDataSeries.DataPoints.Add(defectAvgAge5)
        Else
            defectAvgAge5.YValue = 0
            defectAgeingDataSeries.DataPoints.Add(defectAvgAge5)
        End If

        Dim defectAvgAge6 As New Visifire.Charts.DataPoint
        defectAvgAge6.AxisXLabel = "Minor"
        If Not defectCount6 = 0 Then
            defectAvgAge6.YValue = defectAge6 / defectCount6
            defectAgeingDataSeries.DataPoints.Add(defectAvgAge6)
        Else
            defectAvgAge6.YValue = 0
            defectAgeingDataSeries.DataPoints.Add(defectAvgAge6)
        End If

        Dim defectAvgAge7 As New Visifire.Charts.DataPoint
        defectAvgAge7.AxisXLabel = "Minimal"
        If Not defectCount7 = 0 Then
            defectAvgAge7.YValue = defectAge7 / defectCount7
            defectAgeingDataSeries.DataPoints.Add(defectAvgAge7)
        Else
            defectAvgAge7.YValue = 0
            defectAgeingDataSeries.DataPoints.Add(defectAvgAge7)
        End If

        Dim defectAvgAge8 As New Visifire.Charts.DataPoint
        defectAvgAge8.AxisXLabel = "None"
        If Not defectCount8 = 0 Then
            defectAvgAge8.YValue = defectAge8 / defectCount8
            defectAgeingDataSeries.DataPoints.Add(defectAvgAge8)
        Else
            defectAvgAge8.YValue = 0
            defectAgeingDataSeries.DataPoints.Add(defectAvgAge8)
        End If

        defectAgeingGraph.Series.Add(defectAgeingDataSeries)
        defectAgeingChart.analysisChart = defectAgeingGraph
        _charts.Add(defectAgeingChart)

        'CREATE A NEW CHART TO HOLD DEFECT STATUS
        Dim defectStatusChart As New AnalysisChart
        defectStatusChart.analysisName = "Percent Of Defects By Status"
        'CREATE CHART OBJECT VIA VISIFIRE TO BE USED DOING THE ANALYSIS
        Dim defectStatusGraph As New Visifire.Charts.Chart
        defectStatusGraph.View3D = True
        defectStatusGraph.Height = 200
        defectStatusGraph.Width = 600
        'CHART WILL BE BROKEN DOWN BY DEFECT STATUS. DETERMINE THE SHARE OF DEFECTS IN EACH STATUS AND LABEL IT ACCORDINGLY
        Dim defectStatusCount1 As Integer = 0
        Dim defectStatusCount2 As Integer = 0
        Dim defectStatusCount3 As Integer = 0
        Dim defectStatusCount4 As Integer = 0
        Dim defectStatusCount5 As Integer = 0
        Dim defectStatusCount6 As Integer = 0
        Dim defectStatusCount7 As Integer = 0
        Dim defectStatusCount8 As Integer = 0
        For Each defect In projectDefects
            'DETERMINE DEFECT STATUS
            Select Case defect.defectStatus
                Case "New"
                    defectStatusCount1 = defectStatusCount1 + 1
                Case "Feedback"
                    defectStatusCount2 = defectStatusCount2 + 1
                Case "Acknowledged"
                    defectStatusCount3 = defectStatusCount3 + 1
                Case "Confirmed"
                    defectStatusCount4 = defectStatusCount4 + 1
                Case "Assigned"
                    defectStatusCount5 = defectStatusCount5 + 1
                Case "Resolved"
                    defectStatusCount6 = defectStatusCount6 + 1
                Case "Postponed"
                    defectStatusCount7 = defectStatusCount7 + 1
                Case "Closed"
                    defectStatusCount8 = defectStatusCount8 + 1
            End Select
        Next
        Dim defectStatusDS As New Visifire.Charts.DataSeries
        ' Rendering as a pie turns the eight fractions into slices of one whole, shown only when
        ' every defect has one of the eight listed statuses.
        defectStatusDS.RenderAs = Visifire.Charts.RenderAs.Pie
        Dim defectStatus1 As New Visifire.Charts.DataPoint
        ' In VB, / on two Integers gives a Double, so each slice is a fraction rather than a
        ' truncated count. For example, 3 "New" defects out of 8 gives 0.375. The denominator
        ' counts every defect, including those whose status matches no case, so the slices then
        ' sum to less than 1.
        defectStatus1.YValue = defectStatusCount1 / projectDefects.Count
        defectStatus1.AxisXLabel = "New"
        defectStatusDS.DataPoints.Add(defectStatus1)

        Dim defectStatus2 As New Visifire.Charts.DataPoint
        defectStatus2.YValue = defectStatusCount2 / projectDefects.Count
        defectStatus2.AxisXLabel = "Feedback"
        defectStatusDS.DataPoints.Add(defectStatus2)

        Dim defectStatus3 As New Visifire.Charts.DataPoint
        defectStatus3.YValue = defectStatusCount3 / projectDefects.Count
        defectStatus3.AxisXLabel = "Acknowledged"
        defectStatusDS.DataPoints.Add(defectStatus3)

        Dim defectStatus4 As New Visifire.Charts.DataPoint
        defectStatus4.YValue = defectStatusCount4 / projectDefects.Count
        defectStatus4.AxisXLabel = "Confirmed"
        defectStatusDS.DataPoints.Add(defectStatus4)

        Dim defectStatus5 As New Visifire.Charts.DataPoint
        defectStatus5.YValue = defectStatusCount5 / projectDefects.Count
        defectStatus5.AxisXLabel = "Assigned"
        defectStatusDS.DataPoints.Add(defectStatus5)

        Dim defectStatus6 As New Visifire.Charts.DataPoint
        defectStatus6.YValue = defectStatusCount6 / projectDefects.Count
        defectStatus6.AxisXLabel = "Resolved"
        defectStatusDS.DataPoints.Add(defectStatus6)

        Dim defectStatus7 As New Visifire.Charts.DataPoint
        defectStatus7.YValue = defectStatusCount7 / projectDefects.Count
        defectStatus7.AxisXLabel = "Postponed"
        defectStatusDS.DataPoints.Add(defectStatus7)

        Dim defectStatus8 As New Visifire.Charts.DataPoint
        defectStatus8.YValue = defectStatusCount8 / projectDefects.Count
        defectStatus8.AxisXLabel = "Closed"
        defectStatusDS.DataPoints.Add(defectStatus8)

        defectStatusGraph.Series.Add(defectStatusDS)
        defectStatusChart.analysisChart = defectStatusGraph
        _charts.Add(defectStatusChart)


        ' Widths are set after all three charts exist, so every row matches the Details column
        ' before the grid shows them.
        For Each chart In _charts
            'SET THE WIDTH OF THE GRAPH TO MATCH THE DETAILS COLUMN IN THE DATAGRID
            chart.analysisChart.Width = projectAnalysisDataGrid.Columns(1).ActualWidth - 10
        Next

        'SHOW THE DATA IN DATAGRID
        projectAnalysisDataGrid.ItemsSource = _charts
    End Sub

    ''' <summary>
    ''' Issues are charted by due date over the next 30 days rather than by report date over the
    ''' past 30, unlike defects.
    ''' </summary>
    Private Sub projectIssuesAnalysisButton_Click(sender As Object, e As RoutedEventArgs) Handles projectIssuesAnalysisButton.Click
        _charts = New List(Of AnalysisChart)

        'RETRIEVE ALL ISSUES ASSOCIATED WITH THE ACTIVE PROJECT
        Dim issueManager As New IssueManager
        Dim projectIssues As List(Of IssueItem)
        Dim projectManager As New ProjectManager
        Try
            ' If the active project has no issues, the per-day and category charts show all zeros.
            projectIssues = issueManager.GetItems(projectManager.GetActiveProject())
        Catch ex As Exception
            MessageBox.Show("Retrieving Project Issues Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & _
                            Environment.NewLine & _
                            ex.Message, "Retrieving Issues Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Me.Close()
            Exit Sub
        End Try
        'CREATE A NEW CHART TO HOLD LIST OF ISSUES
        Dim issuesByDateChart As New AnalysisChart
        issuesByDateChart.analysisName = "Project Issues Due Per Day (Next 30 days)"
        'CREATE CHART OBJECT VIA VISIFIRE TO BE USED DOING THE ANALYSIS
        Dim issuesByDateGraph As New Visifire.Charts.Chart
        issuesByDateGraph.Height = 200
        issuesByDateGraph.Width = 600

        'LIMIT ISSUES TO THE NEXT 30 DAYS. FIND ALL DATES STARTING NOW UNTIL 30 DAYS FROM TODAY
        Dim chartDays As New List(Of Date)
        ' futureDate reads the clock before currentDate does. Day 30 is kept only when both
        ' Date.Now reads return the same value; otherwise the axis holds 30 points, today through
        ' day 29.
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

            Dim issueCount As Double = 0

            dayDataPoint.AxisXLabel = day.ToShortDateString

            For Each issue In projectIssues
                ' Issues are matched on the calendar day of their due date. Dates already past
                ' today fall outside the window and are not plotted on this chart.
                If issue.issueDueDate.ToShortDateString = day.ToShortDateString Then
                    issueCount = issueCount + 1
                End If
            Next

            dayDataPoint.YValue = issueCount
            issuesByDateDataSeries.DataPoints.Add(dayDataPoint)
        Next
        'FINISH BY CONFIGURING ITEMS WE'RE DISPLAYING BACK TO THE USER
        issuesByDateDataSeries.RenderAs = Visifire.Charts.RenderAs.Line
        issuesByDateGraph.Series.Add(issuesByDateDataSeries)
        issuesByDateChart.analysisChart = issuesByDateGraph
        'ADD CHART TO ACTIVE LIST THAT WILL BE DISPLAYED IN DATAGRID
        _charts.Add(issuesByDateChart)

        'CREATE A NEW CHART TO HOLD ISSUE DUE DATE BY CATEGORY
        Dim issueDateChart As New AnalysisChart
        issueDateChart.analysisName = "Avg. Days Until Resolution By Issue Category"
        'CREATE CHART OBJECT VIA VISIFIRE TO BE USED DOING THE ANALYSIS
        Dim issueDateGraph As New Visifire.Charts.Chart
        issueDateGraph.View3D = True
        issueDateGraph.Height = 200
        issueDateGraph.Width = 600
        'CHART WILL BE BROKEN DOWN BY ISSUE CATEGORY. DETERMINE THE AVERAGE DAYS TO PLANNED RESOLUTION BY ISSUE AND LABEL IT ACCORDINGLY
        Dim issueDateDataSeries As New Visifire.Charts.DataSeries
        Dim issueCount1 As Integer = 0
        Dim issueCount2 As Integer = 0
        Dim issueCount3 As Integer = 0
        Dim issueCount4 As Integer = 0
        Dim issueCount5 As Integer = 0
        Dim issueAge1 As Integer = 0
        Dim issueAge2 As Integer = 0
        Dim issueAge3 As Integer = 0
        Dim issueAge4 As Integer = 0
        Dim issueAge5 As Integer = 0
        ' Only open issues feed the due-date averages. Categories outside the five listed cases
        ' are ignored here but still counted in the status pie.
        For Each issue In projectIssues
            'DETERMINE IF ISSUE IS CLOSED
            If Not issue.issueStatus = "Closed" Then
                'DETERMINE ISSUE CATEGORY
                Select Case issue.issueCategory
                    Case "Critical Issue"
                        ' The sign is the reverse of defect aging, because this counts days from
                        ' now to the due date. Overdue issues add negative days, so a category's
                        ' average can be zero or below. For example, one issue due in 10 days and
                        ' one 4 days overdue give (10 + -4) / 2 = 3.
                        issueAge1 = issueAge1 + DateDiff(DateInterval.Day, Date.Now, issue.issueDueDate)
                        issueCount1 = issueCount1 + 1
                    Case "Major Issue"
                        issueAge2 = issueAge2 + DateDiff(DateInterval.Day, Date.Now, issue.issueDueDate)
                        issueCount2 = issueCount2 + 1
                    Case "Normal Issue"
                        issueAge3 = issueAge3 + DateDiff(DateInterval.Day, Date.Now, issue.issueDueDate)
                        issueCount3 = issueCount3 + 1
                    Case "Minor Issue"
                        issueAge4 = issueAge4 + DateDiff(DateInterval.Day, Date.Now, issue.issueDueDate)
                        issueCount4 = issueCount4 + 1
                    Case "Warning Issue"
                        issueAge5 = issueAge5 + DateDiff(DateInterval.Day, Date.Now, issue.issueDueDate)
                        issueCount5 = issueCount5 + 1
                End Select
            End If
        Next
        Dim issueAge1Avg As New Visifire.Charts.DataPoint
        issueAge1Avg.AxisXLabel = "Critical Issue"
        ' Each category always gets a point, with 0 when it has no open issues. Because overdue
        ' items can also average to 0, the value alone does not show whether a category is empty.
        If Not issueCount1 = 0 Then
            issueAge1Avg.YValue = issueAge1 / issueCount1
            issueDateDataSeries.DataPoints.Add(issueAge1Avg)
        Else
            issueAge1Avg.YValue = 0
            issueDateDataSeries.DataPoints.Add(issueAge1Avg)
        End If

        Dim issueAge2Avg As New Visifire.Charts.DataPoint
        issueAge2Avg.AxisXLabel = "Major Issue"
        If Not issueCount2 = 0 Then
            issueAge2Avg.YValue = issueAge2 / issueCount2
            issueDateDataSeries.DataPoints.Add(issueAge2Avg)
        Else
            issueAge2Avg.YValue = 0
            issueDateDataSeries.DataPoints.Add(issueAge2Avg)
        End If

        Dim issueAge3Avg As New Visifire.Charts.DataPoint
        issueAge3Avg.AxisXLabel = "Normal Issue"
        If Not issueCount3 = 0 Then
            issueAge3Avg.YValue = issueAge3 / issueCount3
            issueDateDataSeries.DataPoints.Add(issueAge3Avg)
        Else
            issueAge3Avg.YValue = 0
            issueDateDataSeries.DataPoints.Add(issueAge3Avg)
        End If

        Dim issueAge4Avg As New Visifire.Charts.DataPoint
        issueAge4Avg.AxisXLabel = "Minor Issue"
        If Not issueCount4 = 0 Then
            issueAge4Avg.YValue = issueAge4 / issueCount4
            issueDateDataSeries.DataPoints.Add(issueAge4Avg)
        Else
            issueAge4Avg.YValue = 0
            issueDateDataSeries.DataPoints.Add(issueAge4Avg)
        End If

        Dim issueAge5Avg As New Visifire.Charts.DataPoint
        issueAge5Avg.AxisXLabel = "Warning Issue"
        If Not issueCount5 = 0 Then
            issueAge5Avg.YValue = issueAge5 / issueCount5
            issueDateDataSeries.DataPoints.Add(issueAge5Avg)
        Else
            issueAge5Avg.YValue = 0
            issueDateDataSeries.DataPoints.Add(issueAge5Avg)
        End If

        issueDateGraph.Series.Add(issueDateDataSeries)
        issueDateChart.analysisChart = issueDateGraph
        _charts.Add(issueDateChart)

        'CREATE A NEW CHART TO HOLD ISSUE STATUS DISTRIBUTION
        Dim issueStatusChart As New AnalysisChart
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
        ' The denominator is every issue, not just those in the four statuses below. For example,
        ' 2 "Active" issues out of 5 give 0.4. Issues with other statuses widen the denominator
        ' without adding a slice.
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
        issueStatus4.YValue = issueClosedCount / projectIssues.Count
        issueStatus4.AxisXLabel = "Closed"
        issueStatusDS.DataPoints.Add(issueStatus4)

        issueStatusGraph.Series.Add(issueStatusDS)
        issueStatusChart.analysisChart = issueStatusGraph
        _charts.Add(issueStatusChart)

        ' Widths are set from the column's current width, and the SizeChanged handler keeps them
        ' in step afterwards.
        For Each chart In _charts
            'SET THE WIDTH OF THE GRAPH TO MATCH THE DETAILS COLUMN IN THE DATAGRID
            chart.analysisChart.Width = projectAnalysisDataGrid.Columns(1).ActualWidth - 10
        Next

        'SHOW THE DATA IN DATAGRID
        projectAnalysisDataGrid.ItemsSource = _charts
    End Sub

    ''' <summary>
    ''' Risks follow the same three charts as issues: due dates over the next 30 days, average days
    ''' to the due date by category, and share by status.
    ''' </summary>
    Private Sub projectRisksAnalysisButton_Click(sender As Object, e As RoutedEventArgs) Handles projectRisksAnalysisButton.Click
        _charts = New List(Of AnalysisChart)

        'RETRIEVE ALL RISKS ASSOCIATED WITH THE ACTIVE PROJECT
        Dim riskManager As New RiskManager
        Dim projectRisks As List(Of RiskItem)
        Dim projectManager As New ProjectManager
        Try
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
        risksByDateChart.analysisName = "Project Risks Due Per Day (Next 30 days)"
        'CREATE CHART OBJECT VIA VISIFIRE TO BE USED DOING THE ANALYSIS
        Dim risksByDateGraph As New Visifire.Charts.Chart
        risksByDateGraph.Height = 200
        risksByDateGraph.Width = 600

        'LIMIT RISKS TO THE NEXT 30 DAYS. FIND ALL DATES STARTING NOW UNTIL 30 DAYS FROM TODAY
        Dim chartDays As New List(Of Date)
        ' The due-date window runs forward from now. An item's due date must land on one of these
        ' calendar days to be counted.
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
                ' A risk counts on a day only when its due date's short date string matches that
                ' day's.
                If risk.riskDueDate.ToShortDateString = day.ToShortDateString Then
                    riskCount = riskCount + 1
                End If
            Next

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
        riskDateChart.analysisName = "Avg. Days Until Resolution By Risk Category"
        'CREATE CHART OBJECT VIA VISIFIRE TO BE USED DOING THE ANALYSIS
        Dim riskDateGraph As New Visifire.Charts.Chart
        riskDateGraph.View3D = True
        riskDateGraph.Height = 200
        riskDateGraph.Width = 600
        'CHART WILL BE BROKEN DOWN BY RISK CATEGORY. DETERMINE THE AVERAGE DAYS TO PLANNED RESOLUTION BY RISK AND LABEL IT ACCORDINGLY
        Dim riskDateDataSeries As New Visifire.Charts.DataSeries
        Dim riskCount1 As Integer = 0
        Dim riskCount2 As Integer = 0
        Dim riskCount3 As Integer = 0
        Dim riskCount4 As Integer = 0
        Dim riskAge1 As Integer = 0
        Dim riskAge2 As Integer = 0
        Dim riskAge3 As Integer = 0
        Dim riskAge4 As Integer = 0
        ' Only open risks are averaged by category. Risks in unlisted categories are skipped here
        ' but remain in the status pie's denominator.
        For Each risk In projectRisks
            'DETERMINE IF RISK IS CLOSED
            If Not risk.riskStatus = "Closed" Then
                'DETERMINE RISK CATEGORY
                Select Case risk.riskCategory
                    Case "Schedule Risk"
                        ' Days run from now to the due date, so overdue risks pull the category
                        ' average down, possibly below zero. For example, risks due in 6 days and
                        ' 2 days overdue give (6 + -2) / 2 = 2.
                        riskAge1 = riskAge1 + DateDiff(DateInterval.Day, Date.Now, risk.riskDueDate)
                        riskCount1 = riskCount1 + 1
                    Case "Cost Risk"
                        riskAge2 = riskAge2 + DateDiff(DateInterval.Day, Date.Now, risk.riskDueDate)
                        riskCount2 = riskCount2 + 1
                    Case "Staffing Risk"
                        riskAge3 = riskAge3 + DateDiff(DateInterval.Day, Date.Now, risk.riskDueDate)
                        riskCount3 = riskCount3 + 1
                    Case "Implementation Risk"
                        riskAge4 = riskAge4 + DateDiff(DateInterval.Day, Date.Now, risk.riskDueDate)
                        riskCount4 = riskCount4 + 1
                End Select
            End If
        Next
        Dim riskAge1Avg As New Visifire.Charts.DataPoint
        riskAge1Avg.AxisXLabel = "Schedule Risk"
        ' A point is added for every category, with 0 when no open risk falls in it. The four
        ' labels therefore always appear in the same order.
        If Not riskCount1 = 0 Then
            riskAge1Avg.YValue = riskAge1 / riskCount1
            riskDateDataSeries.DataPoints.Add(riskAge1Avg)
        Else
            riskAge1Avg.YValue = 0
            riskDateDataSeries.DataPoints.Add(riskAge1Avg)
        End If

        Dim riskAge2Avg As New Visifire.Charts.DataPoint
        riskAge2Avg.AxisXLabel = "Cost Risk"
        If Not riskCount2 = 0 Then
            riskAge2Avg.YValue = riskAge2 / riskCount2
            riskDateDataSeries.DataPoints.Add(riskAge2Avg)
        Else
            riskAge2Avg.YValue = 0
            riskDateDataSeries.DataPoints.Add(riskAge2Avg)
        End If

        Dim riskAge3Avg As New Visifire.Charts.DataPoint
        riskAge3Avg.AxisXLabel = "Staffing Risk"
        If Not riskCount3 = 0 Then
            riskAge3Avg.YValue = riskAge3 / riskCount3
            riskDateDataSeries.DataPoints.Add(riskAge3Avg)
        Else
            riskAge3Avg.YValue = 0
            riskDateDataSeries.DataPoints.Add(riskAge3Avg)
        End If

        Dim riskAge4Avg As New Visifire.Charts.DataPoint
        riskAge4Avg.AxisXLabel = "Implementation Risk"
        If Not riskCount4 = 0 Then
            riskAge4Avg.YValue = riskAge4 / riskCount4
            riskDateDataSeries.DataPoints.Add(riskAge4Avg)
        Else
            riskAge4Avg.YValue = 0
            riskDateDataSeries.DataPoints.Add(riskAge4Avg)
        End If

        riskDateGraph.Series.Add(riskDateDataSeries)
        riskDateChart.analysisChart = riskDateGraph
        _charts.Add(riskDateChart)

        'CREATE A NEW CHART TO HOLD RISK STATUS DISTRIBUTION
        Dim riskStatusChart As New AnalysisChart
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
        ' Status counting covers all risks, open or closed, unlike the category averages above.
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
        ' Shares divide by the total risk count, so statuses outside the four cases lower every
        ' slice. For example, 1 "Active" risk out of 4 gives 0.25.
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

        ' This does the same sizing pass as the other two buttons, so all three analyses share one
        ' layout rule.
        For Each chart In _charts
            'SET THE WIDTH OF THE GRAPH TO MATCH THE DETAILS COLUMN IN THE DATAGRID
            chart.analysisChart.Width = projectAnalysisDataGrid.Columns(1).ActualWidth - 10
        Next

        'SHOW THE DATA IN DATAGRID
        projectAnalysisDataGrid.ItemsSource = _charts
    End Sub

    ''' <summary>
    ''' Charts are resized to follow the Details column whenever the window changes size. Only
    ''' charts from the most recent button click are in _charts, so earlier sets are not touched.
    ''' </summary>
    Private Sub ProjectAnalysis_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles MyBase.SizeChanged
        ' _charts starts as an empty list, so a resize before any button click has nothing to
        ' adjust.
        For Each chart In _charts
            'SET THE WIDTH OF THE GRAPH TO MATCH THE DETAILS COLUMN IN THE DATAGRID
            chart.analysisChart.Width = projectAnalysisDataGrid.Columns(1).ActualWidth - 10
        Next
    End Sub
End Class
