Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports ProjectGooManager
Partial Public Class PortfolioDetail

    Private _portfolioProject As PortfolioItem

    ''' <summary>
    ''' Builds one row per measure, in this order: cost variance, defects, issues, risks. Each row
    ''' is a coloured icon followed by a label.
    ''' </summary>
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
            ' Thickness is a structure, so each Margin assignment takes its own copy of these
            ' values.
            _spacing = New Thickness

            _spacing.Bottom = 5
            _spacing.Top = 5
            _spacing.Left = 10
            _spacing.Right = 5

            'Calculate Cost Variance
            Dim _cv As New StackPanel

            _cv.Orientation = Orientation.Horizontal

            Dim _cvIcon As New System.Windows.Shapes.Ellipse
            _cvIcon.Height = 20
            _cvIcon.Width = 20
            _cvIcon.Margin = _spacing

            Dim _costOverrun As Double
            ' This is the excess of actual over planned cost as a whole percent of planned cost. For
            ' example, ActualCost 11500 and Cost 10000 give 15. Math.Round sends halves to the
            ' even neighbour.
            _costOverrun = Math.Round(((_portfolioProject.ActualCost - _portfolioProject.Cost) / _portfolioProject.Cost * 100), 0)

            ' Green at 10 or below, orange above 10 up to 20, red for anything else.
            If _costOverrun <= 10.0 Then
                _cvIcon.Fill = Brushes.Green
            ElseIf _costOverrun > 10 And _costOverrun <= 20 Then
                _cvIcon.Fill = Brushes.Orange
            Else
                _cvIcon.Fill = Brushes.Red

            End If

            Dim _cvLabel As New Label
            _cvLabel.FontSize = 10
            _cvLabel.FontWeight = FontWeights.DemiBold
            _cvLabel.Content = _costOverrun & "% Project Cost Variance"
            _cvLabel.Margin = _spacing

            _cv.Children.Add(_cvIcon)
            _cv.Children.Add(_cvLabel)

            projectDetailStackPanel.Children.Add(_cv)

            'Get Project Defects Count
            Dim _defectManager As New DefectManager
            Dim _defects As List(Of DefectItem)
            Dim _openDefects As Integer = 0

            ' Defects, issues and risks are all looked up by project name.
            _defects = _defectManager.GetItems(_projName)

            ' A status must match "Closed" exactly to count as closed. Any other value, including
            ' blank, counts as open.
            For Each _defect As DefectItem In _defects

                'Get "None-Closed" Defects
                If _defect.defectStatus <> "Closed" Then

                    _openDefects += 1

                End If

            Next _defect

            Dim _dc As New StackPanel
            _dc.Orientation = Orientation.Horizontal

            Dim _dcIcon As New System.Windows.Shapes.Ellipse
            _dcIcon.Height = 20
            _dcIcon.Width = 20

            ' OrElse skips the division when there are no defects, so an empty list shows green.
            ' The / operator divides as Double, so 1 open of 8 gives 12.5, which is orange.
            If _defects.Count = 0 OrElse _openDefects / _defects.Count * 100 <= 10 Then
                _dcIcon.Fill = Brushes.Green
            ElseIf _openDefects / _defects.Count * 100 > 10 And _openDefects / _defects.Count * 100 <= 20 Then
                _dcIcon.Fill = Brushes.Orange
            Else
                _dcIcon.Fill = Brushes.Red

            End If

            _dcIcon.Margin = _spacing

            Dim _dcLabel As New Label
            _dcLabel.FontSize = 10
            _dcLabel.FontWeight = FontWeights.DemiBold
            _dcLabel.Content = _openDefects & " Defects Open With " & _defects.Count & " Project Defects Reported"
            _dcLabel.Margin = _spacing

            _dc.Children.Add(_dcIcon)
            _dc.Children.Add(_dcLabel)

            projectDetailStackPanel.Children.Add(_dc)

            'Get Project Issue Count
            Dim _issueManager As New IssueManager
            Dim _issues As List(Of IssueItem)
            Dim _openIssues As Integer = 0

            _issues = _issueManager.GetItems(_projName)

            For Each _issue As IssueItem In _issues

                'Get "None-Closed" Issues
                If _issue.issueStatus <> "Closed" Then

                    _openIssues += 1

                End If

            Next _issue

            Dim _ic As New StackPanel
            _ic.Orientation = Orientation.Horizontal

            Dim _icIcon As New System.Windows.Shapes.Ellipse
            _icIcon.Height = 20
            _icIcon.Width = 20

            ' Same rule as defects: no issues means green, and otherwise the open share of all
            ' issues is used.
            If _issues.Count = 0 OrElse _openIssues / _issues.Count * 100 <= 10 Then
                _icIcon.Fill = Brushes.Green
            ElseIf _openIssues / _issues.Count * 100 > 10 And _openIssues / _issues.Count * 100 <= 20 Then
                _icIcon.Fill = Brushes.Orange
            Else
                _icIcon.Fill = Brushes.Red

            End If

            _icIcon.Margin = _spacing

            Dim _icLabel As New Label
            _icLabel.FontSize = 10
            _icLabel.FontWeight = FontWeights.DemiBold
            _icLabel.Content = _openIssues & " Issues Open With " & _issues.Count & " Project Issues Reported"
            _icLabel.Margin = _spacing

            _ic.Children.Add(_icIcon)
            _ic.Children.Add(_icLabel)

            projectDetailStackPanel.Children.Add(_ic)

            'Get Project Ris Count
            Dim _riskManager As New RiskManager
            Dim _risks As List(Of RiskItem)
            Dim _openRisks As Integer = 0

            _risks = _riskManager.GetItems(_projName)

            For Each _risk As RiskItem In _risks

                'Get "None-Closed" Risks
                If _risk.riskStatus <> "Closed" Then

                    _openRisks += 1

                End If


            Next _risk

            Dim _rc As New StackPanel
            _rc.Orientation = Orientation.Horizontal

            Dim _rcIcon As New System.Windows.Shapes.Ellipse
            _rcIcon.Height = 20
            _rcIcon.Width = 20

            ' Same rule as defects: no risks means green, and otherwise the open share of all
            ' risks is used.
            If _risks.Count = 0 OrElse _openRisks / _risks.Count * 100 <= 10 Then
                _rcIcon.Fill = Brushes.Green
            ElseIf _openRisks / _risks.Count * 100 > 10 And _openRisks / _risks.Count * 100 <= 20 Then
                _rcIcon.Fill = Brushes.Orange
            Else
                _rcIcon.Fill = Brushes.Red

            End If

            _rcIcon.Margin = _spacing

            Dim _rcLabel As New Label
            _rcLabel.FontSize = 10
            _rcLabel.FontWeight = FontWeights.DemiBold
            _rcLabel.Content = _openRisks & " Risks Open With " & _risks.Count & " Project Risks Reported"
            _rcLabel.Margin = _spacing

            _rc.Children.Add(_rcIcon)
            _rc.Children.Add(_rcLabel)

            projectDetailStackPanel.Children.Add(_rc)

        Catch ex As Exception

            ' A failure in any section lands here. Rows added before the failure go away with the
            ' window.
            MessageBox.Show("Retrieving Project Detail Has Failed. Please Select 'View Detail ...' Again To Retry." & Environment.NewLine & ex.Message,
                "Project Detail Not Retrieved", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)

            ' The window closes after the message instead of showing partial health.
            Dispatcher.BeginInvoke(New Action(AddressOf Me.Close))

        End Try

    End Sub

End Class
