' Builds one bar chart per assignee that compares allocated hours with working-day hours for each
' date in a chosen range, then lists the charts in a data grid. The button handler checks the
' input and fetches assignments from AnalysisManager and resources from ResourceManager. It then
' swaps matching assignee names for resource names and sums each day's hours across that
' assignee's assignments. The resulting AvailabilityChart list is also kept in _resizedCharts, so
' the window's SizeChanged handler can keep chart widths matched to the grid's second column.
Imports Xceed.Wpf.DataGrid
Imports Visifire.Charts
Imports ProjectGooManager
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents

Public Class ResourceAvailability
    ''' <summary>
    ''' Shared with the SizeChanged handler, and replaced on each analysis run by the same list that
    ''' becomes the grid's ItemsSource.
    ''' </summary>
    Dim _resizedCharts As New List(Of AvailabilityChart)
    Public Sub New()


        InitializeComponent()
        ' The defaults give an 8-hour working day starting at 8:00, and the start time text must
        ' keep its hours-colon-minutes shape because the click handler splits it on the colon.
        workingDayLengthTextBox.Text = 8
        workingDayStartTimeComboBox.Text = "8:00"
    End Sub
    Private Sub startResourceAvailabilityAnalysisButton_Click(sender As Object, e As RoutedEventArgs) Handles startResourceAvailabilityAnalysisButton.Click
        ' Both dates must be picked, and a working day length, when given, must be a number.
        If Not resourceAvailabilityStartDatePicker.SelectedDate.HasValue Or Not resourceAvailabilityEndDatePicker.SelectedDate.HasValue Or _
                (Not String.IsNullOrEmpty(workingDayLengthTextBox.Text) AndAlso Not Double.TryParse(workingDayLengthTextBox.Text, Nothing)) Then
            MessageBox.Show("Start Date And End Date Are Required, And Working Day Length Must Be A Number. Please Enter In Required Data and Retry.", "Missing Required Fields", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
            Exit Sub
        End If
        Dim availabilityManager As New AnalysisManager
        Dim assignments As List(Of Assignee)
        Dim startDate As Date = resourceAvailabilityStartDatePicker.SelectedDate
        Dim endDate As Date = resourceAvailabilityEndDatePicker.SelectedDate
        ' Stays 0 when the box is empty, which makes the working-day bars zero and removes the
        ' start-day and mid-range contributions.
        Dim workingDayLength As Double
        If Not String.IsNullOrEmpty(workingDayLengthTextBox.Text) Then
        workingDayLength = Convert.ToDouble(workingDayLengthTextBox.Text)
        End If
        Dim workingDayStartHours As Integer = Split(workingDayStartTimeComboBox.Text, ":")(0)
        ' For 9:30 this yields hours 9 and minutes 30, while text without a colon throws on the
        ' (1) index here, outside the Try block.
        Dim workingDayStartMinutes As Integer = Split(workingDayStartTimeComboBox.Text, ":")(1)
        Dim dateList As New List(Of Date)
        Dim currentDate As Date = startDate
        ' Collects every calendar day from start to end inclusive, and an end date before the
        ' start date leaves the list empty, so the charts get no points.
        While currentDate <= endDate
            dateList.Add(currentDate)
            currentDate = currentDate.AddDays(1)
        End While
        Try
            assignments = availabilityManager.GetAssignments(startDate, endDate)
            Dim assignmentCharts As New List(Of AvailabilityChart)
            ' Assigning the list before it is filled works because both names refer to the same
            ' list object, so later additions appear in _resizedCharts too.
            _resizedCharts = assignmentCharts
            Dim resourceItemManager As New ResourceManager
            Dim resources As List(Of ResourceItem) = resourceItemManager.GetItems(True)
            'Creates chart with actually assigned values.
            For Each assigneeItem In assignments
                Dim chartObject As New AvailabilityChart()
                For Each resource In resources
                    ' An assignee name equal to a resource's ResourceEmail is replaced by that
                    ' resource's ResourceName, and an unmatched name is kept unchanged.
                    If resource.ResourceEmail = assigneeItem.Name Then
                        assigneeItem.Name = resource.ResourceName
                    End If
                Next
                chartObject.assigneeName = assigneeItem.Name
                Dim chartControl As New Visifire.Charts.Chart()
                chartControl.Width = 600
                chartControl.Height = 200
                Dim assignedValues As New DataSeries()
                assignedValues.RenderAs = RenderAs.Bar
                Dim workingDayValue As New DataSeries()
                workingDayValue.RenderAs = RenderAs.Bar
                For Each day As Date In dateList
                    Dim dayUsedHours As New DataPoint()
                    Dim dayWorkingHours As New DataPoint()
                    dayWorkingHours.YValue = workingDayLength
                    dayUsedHours.YValue = 0
                    For Each assignmentItem In assigneeItem.Assignments
                        ' For a same-day assignment, DateDiff counts the hour boundaries crossed,
                        ' so 9:00 to 13:30 gives 4, which adds 2 when ResourcePercent is 0.5.
                        If day.ToShortDateString() = assignmentItem.StartTime.ToShortDateString() And day.ToShortDateString() = assignmentItem.FinishTime.ToShortDateString() Then
                            dayUsedHours.YValue = dayUsedHours.YValue + DateDiff(DateInterval.Hour, assignmentItem.StartTime, assignmentItem.FinishTime) * (assignmentItem.ResourcePercent)
                        ElseIf day.ToShortDateString() = assignmentItem.StartTime.ToShortDateString() Then
                            ' On the start day of a multi-day assignment, a full working day times
                            ' ResourcePercent is added, whatever the actual start time.
                            dayUsedHours.YValue = dayUsedHours.YValue + (workingDayLength * (assignmentItem.ResourcePercent))
                        ElseIf day.ToShortDateString() = assignmentItem.FinishTime.ToShortDateString() Then
                            Dim workingDayStartTime As New DateTime(day.Year, day.Month, day.Day, workingDayStartHours, workingDayStartMinutes, 0)
                            ' On the finish day, hours run from the configured working-day start
                            ' to the finish time, so 8:00 to 12:00 adds 4 times ResourcePercent.
                            dayUsedHours.YValue = dayUsedHours.YValue + DateDiff(DateInterval.Hour, workingDayStartTime, assignmentItem.FinishTime) * (assignmentItem.ResourcePercent)
                        ElseIf day > New Date(assignmentItem.StartTime.Year, assignmentItem.StartTime.Month, assignmentItem.StartTime.Day) And day < New Date(assignmentItem.FinishTime.Year, assignmentItem.FinishTime.Month, assignmentItem.FinishTime.Day) Then
                            dayUsedHours.YValue = dayUsedHours.YValue + (workingDayLength * (assignmentItem.ResourcePercent))
                        End If
                    Next
                    dayUsedHours.AxisXLabel = day.ToShortDateString
                    assignedValues.DataPoints.Add(dayUsedHours)
                    workingDayValue.DataPoints.Add(dayWorkingHours)
                Next
                assignedValues.LegendText = "Allocated Hours By Day"
                workingDayValue.LegendText = "Working Day In Hours"
                chartControl.Series.Add(assignedValues)
                chartControl.Series.Add(workingDayValue)
                chartObject.assigneeChart = chartControl

                assignmentCharts.Add(chartObject)
            Next


            'Resizes charts.
            For Each chartItem In _resizedCharts
                ' Each chart is set to the grid's second-column width minus a 10-pixel margin.
                chartItem.assigneeChart.Width = resourceAvailabilityDataGridControl.Columns(1).ActualWidth - 10
            Next
            ' The grid's source is set last, so the grid shows the finished, already-sized charts.
            resourceAvailabilityDataGridControl.ItemsSource = assignmentCharts
        Catch ex As Exception
            MessageBox.Show("Retrieving Resource Availability Has Failed. Please Review The Message Below And Try Again." & Environment.NewLine & Environment.NewLine & ex.Message, "Retrieving Resource Availability Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            ' Any failure while fetching data or building charts closes the window after the
            ' message.
            Me.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Reapplies the column-based width to the charts from the latest run whenever the window
    ''' resizes, and before any run the list is empty, so nothing changes.
    ''' </summary>
    Private Sub ResourceAvailability_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles MyBase.SizeChanged
        'Resizes charts.
        For Each chartItem In _resizedCharts
            chartItem.assigneeChart.Width = resourceAvailabilityDataGridControl.Columns(1).ActualWidth - 10
        Next

    End Sub
End Class
