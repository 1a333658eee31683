' Builds a health window for one portfolio item. The constructor adds four rows to
' projectDetailStackPanel, in this order: cost variance, open defects, open issues and open risks.
' Each row is a horizontal panel holding a coloured circle and a label. Defects, issues and risks
' are fetched by the project's name, and their open share sets the circle colour. Any exception
' along the way shows an error box and closes the window.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports ProjectGooManager
Partial Public Class PortfolioDetail

    ''' <summary>
    ''' Set once in the constructor before any row is built. Only ProjName, Cost and ActualCost are
    ''' read from it.
    ''' </summary>
    Private _portfolioProject As PortfolioItem

    Public Sub New(ByVal _portfolioItem As PortfolioItem)

        InitializeComponent()

        _portfolioProject = _portfolioItem

        'Build out Portfolio Project Health Grid


        Try
            'Get the Project Name
            Dim _projName As String
            _projName = _portfolioProject.ProjName

            'Set Window Title
            Me.Title = "Project Health:  " & _projName

            'Define These Here So We Don't Duplicate Later On
            Dim _spacing As Thickness
            ' One margin value shared by every circle and label. Thickness is a structure, so each
            ' Margin assignment gets its own copy.
            _spacing = New Thickness

            _spacing.Bottom = 5
            _spacing.Top = 5
            _spacing.Left = 10
            _spacing.Right = 5

            'Calculate Cost Variance
            Dim _costVarianceRow As New StackPanel

            _costVarianceRow.Orientation = Orientation.Horizontal

            Dim _costVarianceIcon As New System.Windows.Shapes.Ellipse
            _costVarianceIcon.Height = 20
            _costVarianceIcon.Width = 20
            _costVarianceIcon.Margin = _spacing

            Dim _costOverrun As Double
            ' This is the excess of actual over planned cost as a whole percent of planned cost. For
            ' example, ActualCost 11500 and Cost 10000 give 15. Math.Round sends halves to the
            ' even neighbour.
            _costOverrun = Math.Round(((_portfolioProject.ActualCost - _portfolioProject.Cost) / _portfolioProject.Cost * 100), 0)

            ' Every zero or negative overrun counts as green. For example, ActualCost 9000 and
            ' Cost 10000 give -10, which is green. An overrun of exactly 20 is orange, and 21 is
            ' red.
            If _costOverrun <= 10.0 Then
                _costVarianceIcon.Fill = Brushes.Green
            ElseIf _costOverrun > 10 And _costOverrun <= 20 Then
                _costVarianceIcon.Fill = Brushes.Orange
            Else
                _costVarianceIcon.Fill = Brushes.Red

            End If

            Dim _costVarianceLabel As New Label
            _costVarianceLabel.FontSize = 10
            _costVarianceLabel.FontWeight = FontWeights.DemiBold
            ' Shows the rounded whole number, for example "15% Project Cost Variance".
            _costVarianceLabel.Content = _costOverrun & "% Project Cost Variance"
            _costVarianceLabel.Margin = _spacing

            _costVarianceRow.Children.Add(_costVarianceIcon)
            _costVarianceRow.Children.Add(_costVarianceLabel)

            projectDetailStackPanel.Children.Add(_costVarianceRow)

            'Get Project Defects Count
            Dim _defectManager As New DefectManager
            Dim _defects As List(Of DefectItem)
            Dim _openDefects As Integer = 0

            ' Items are looked up by the project name string, not by the PortfolioItem itself.
            _defects = _defectManager.GetItems(_projName)

            ' Any status other than exactly "Closed" counts as open, including an empty status.
            For Each _defect As DefectItem In _defects

                'Get "None-Closed" Defects
                If _defect.defectStatus <> "Closed" Then

                    _openDefects += 1

                End If

            Next _defect

            Dim _defectRow As New StackPanel
            _defectRow.Orientation = Orientation.Horizontal

            Dim _defectIcon As New System.Windows.Shapes.Ellipse
            _defectIcon.Height = 20
            _defectIcon.Width = 20

            ' The Count = 0 test comes first with OrElse, so the division is skipped when nothing
            ' was reported and an empty list shows green. Otherwise 0/0 would give NaN, which
            ' fails both comparisons and falls through to red. Example: 3 open of 20 is 15
            ' percent, which is orange.
            If _defects.Count = 0 OrElse _openDefects / _defects.Count * 100 <= 10 Then
                _defectIcon.Fill = Brushes.Green
            ElseIf _openDefects / _defects.Count * 100 > 10 And _openDefects / _defects.Count * 100 <= 20 Then
                _defectIcon.Fill = Brushes.Orange
            Else
                _defectIcon.Fill = Brushes.Red

            End If

            _defectIcon.Margin = _spacing

            Dim _defectLabel As New Label
            _defectLabel.FontSize = 10
            _defectLabel.FontWeight = FontWeights.DemiBold
            ' For example, "3 Defects Open With 20 Project Defects Reported".
            _defectLabel.Content = _openDefects & " Defects Open With " & _defects.Count & " Project Defects Reported"
            _defectLabel.Margin = _spacing

            _defectRow.Children.Add(_defectIcon)
            _defectRow.Children.Add(_defectLabel)

            projectDetailStackPanel.Children.Add(_defectRow)

            'Get Project Issue Count
            Dim _issueManager As New IssueManager
            Dim _issues As List(Of IssueItem)
            Dim _openIssues As Integer = 0

            ' Issues are counted exactly as defects are: anything not "Closed" is open.
            _issues = _issueManager.GetItems(_projName)

            For Each _issue As IssueItem In _issues

                'Get "None-Closed" Issues
                If _issue.issueStatus <> "Closed" Then

                    _openIssues += 1

                End If

            Next _issue

            Dim _issueRow As New StackPanel
            _issueRow.Orientation = Orientation.Horizontal

            Dim _issueIcon As New System.Windows.Shapes.Ellipse
            _issueIcon.Height = 20
            _issueIcon.Width = 20

            ' Same thresholds and empty-list rule as the defect row.
            If _issues.Count = 0 OrElse _openIssues / _issues.Count * 100 <= 10 Then
                _issueIcon.Fill = Brushes.Green
            ElseIf _openIssues / _issues.Count * 100 > 10 And _openIssues / _issues.Count * 100 <= 20 Then
                _issueIcon.Fill = Brushes.Orange
            Else
                _issueIcon.Fill = Brushes.Red

            End If

            _issueIcon.Margin = _spacing

            Dim _issueLabel As New Label
            _issueLabel.FontSize = 10
            _issueLabel.FontWeight = FontWeights.DemiBold
            _issueLabel.Content = _openIssues & " Issues Open With " & _issues.Count & " Project Issues Reported"
            _issueLabel.Margin = _spacing

            _issueRow.Children.Add(_issueIcon)
            _issueRow.Children.Add(_issueLabel)

            projectDetailStackPanel.Children.Add(_issueRow)

            'Get Project Ris Count
            Dim _riskManager As New RiskManager
            Dim _risks As List(Of RiskItem)
            Dim _openRisks As Integer = 0

            ' Risks are also fetched by name, with the same open rule.
            _risks = _riskManager.GetItems(_projName)

            For Each _risk As RiskItem In _risks

                'Get "None-Closed" Risks
                If _risk.riskStatus <> "Closed" Then

                    _openRisks += 1

                End If


            Next _risk

            Dim _riskRow As New StackPanel
            _riskRow.Orientation = Orientation.Horizontal

            Dim _riskIcon As New System.Windows.Shapes.Ellipse
            _riskIcon.Height = 20
            _riskIcon.Width = 20

            ' Same thresholds and empty-list rule as the defect and issue rows.
            If _risks.Count = 0 OrElse _openRisks / _risks.Count * 100 <= 10 Then
                _riskIcon.Fill = Brushes.Green
            ElseIf _openRisks / _risks.Count * 100 > 10 And _openRisks / _risks.Count * 100 <= 20 Then
                _riskIcon.Fill = Brushes.Orange
            Else
                _riskIcon.Fill = Brushes.Red

            End If

            _riskIcon.Margin = _spacing

            Dim _riskLabel As New Label
            _riskLabel.FontSize = 10
            _riskLabel.FontWeight = FontWeights.DemiBold
            _riskLabel.Content = _openRisks & " Risks Open With " & _risks.Count & " Project Risks Reported"
            _riskLabel.Margin = _spacing

            _riskRow.Children.Add(_riskIcon)
            _riskRow.Children.Add(_riskLabel)

            ' The order of these Add calls sets the top-to-bottom order of the rows.
            projectDetailStackPanel.Children.Add(_riskRow)

        Catch ex As Exception

            ' Rows added before the failure stay in the panel, but the window is closed anyway.
            MessageBox.Show("Retrieving Project Detail Has Failed. Please Select 'View Detail ...' Again To Retry." & Environment.NewLine & ex.Message,
                "Project Detail Not Retrieved", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)

            ' The close is queued on the dispatcher, so it runs after the constructor has returned
            ' rather than during construction.
            Dispatcher.BeginInvoke(New Action(AddressOf Me.Close))

        End Try

    End Sub

End Class
