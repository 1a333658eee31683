''' <summary>
''' The project manager's portfolio charts (004's ChartCalculator) count what the lists hold.
''' </summary>
Public Class PortfolioChartTests
    Implements IClassFixture(Of SeededServerFixture)

    Private Shared Function Defect(ByVal severity As String, ByVal status As String) As DefectItem
        ' Every defect belongs to project Atlas; only severity and status vary.
        Return New DefectItem With {.projName = "Atlas", .defectReporter = "", .reproducibility = "", .severity = severity, .defectType = "",
            .defectOS = "", .projBuild = "", .defectAssignedTo = "", .defectSummary = "", .defectDesc = "", .defectReproduceSteps = "",
            .defectAdditionalInfo = "", .defectReportDate = Date.Today, .defectStatus = status, .defectTaskID = ""}
    End Function

    Private Shared Function Project(ByVal id As String, ByVal cost As String, ByVal actualCost As String) As PortfolioItem
        ' Costs are passed as strings, and a blank actual cost is allowed.
        Return New PortfolioItem With {.Timestamp = "", .ProjectID = id, .ProjName = id, .ProjectStartDate = "", .ProjectFinishDate = "",
            .ActualProjectStartDate = "", .ActualProjectFinishDate = "", .Cost = cost, .ActualCost = actualCost, .ProjectPercentComplete = "",
            .ProjectManager = ""}
    End Function

    <Fact>
    Public Sub ChartsCountOpenDefectsBySeverityAndSumPlannedAndActualCosts()
        ' Saves and chart counts run as the manager account.
        GoogleServerFixture.SignIn(GoogleServerFixture.ManagerEmail, GoogleServerFixture.ManagerPassword)
        Dim defects As New DefectManager
        ' Of these five, only the Open Major and Open Blocker defects count: Closed, blank status
        ' and the Unknown severity add nothing.
        For Each item In {Defect("Major", "Open"), Defect("Major", "Closed"), Defect("Blocker", "Open"), Defect("Minor", ""), Defect("Unknown", "Open")}
            defects.SaveItem(item)
        Next
        Dim portfolio As New PortfolioManager
        portfolio.SaveItem(Project("p-1", "1000", ""))
        portfolio.SaveItem(Project("p-2", "500", "700"))
        portfolio.GetItems("", False)

        Dim charts As New ProjectGooRTM.ChartCalculator
        ' Eight pipe-separated severity counts; the two counted defects give the two 1s, and every
        ' other slot stays 0.
        Assert.Equal("1|0|1|0|0|0|0|0", charts.defectsChartCalculator())
        ' Planned cost 1000 + 500 = 1500; actual cost is 700, the blank on p-1 adding nothing.
        Assert.Equal("1500|700", charts.portfolioChartCalculator())
    End Sub

End Class
