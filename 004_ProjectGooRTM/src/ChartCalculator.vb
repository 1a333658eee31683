Imports ProjectGooManager
Public Class ChartCalculator
    ''' <summary>
    ''' Calculates the Portfolio Chart data
    ''' </summary>
    ''' <returns>Returns a string value seperating each valud with a | character</returns>
    Public Function portfolioChartCalculator() As String
        Dim actualCost As Double
        Dim plannedCost As Double
        Dim portfolioManager As New PortfolioManager()
        Dim listOfItems As List(Of PortfolioItem) = portfolioManager.GetItems("", True)
        For Each item As PortfolioItem In listOfItems
            If Not String.IsNullOrEmpty(item.Cost) Then
                ' The running total keeps its fractions, so costs 2.5 and 2.5 add up to 5. A
                ' non-numeric cost throws on CDbl.
                plannedCost = CDbl(item.Cost) + plannedCost
            Else
                plannedCost = plannedCost
            End If
            If Not String.IsNullOrEmpty(item.ActualCost) Then
                ' Actual cost is summed in the same way as planned cost.
                actualCost = CDbl(item.ActualCost) + actualCost
            Else
                actualCost = actualCost
            End If
        Next
        ' Planned cost comes first and actual cost second, for example "1500|1200". Each total
        ' is rounded once, with banker's rounding, and one beyond the Integer range throws on CInt.
        Dim returnString As String = CStr(CInt(plannedCost)) & "|" & CStr(CInt(actualCost))
        Return returnString
    End Function
    ''' <summary>
    ''' Calcultes the Defect Chart data
    ''' </summary>
    ''' <returns>Returns a string value seperating each valud with a | character</returns>
    Public Function defectsChartCalculator() As String
        Dim blockerCount As Integer = 0
        Dim crashCount As Integer = 0
        Dim majorCount As Integer = 0
        Dim normalCount As Integer = 0
        Dim lowCount As Integer = 0
        Dim minorCount As Integer = 0
        Dim minimalCount As Integer = 0
        Dim noneCount As Integer = 0
        Dim defectManager As New DefectManager()
        Dim listOfItems As List(Of DefectItem) = defectManager.GetItems("")
        For Each item As DefectItem In listOfItems
            ' Defects with no status are skipped, but risks and issues with no status are counted.
            ' Severities not listed below are ignored.
            If Not String.IsNullOrEmpty(item.severity) And Not String.IsNullOrEmpty(item.defectStatus) And item.defectStatus <> ("Closed") Then
                Select Case item.severity
                    Case "Blocker"
                        blockerCount += 1
                    Case "Crash"
                        crashCount += 1
                    Case "Major"
                        ' The third field of the result counts "Major" severity.
                        majorCount += 1
                    Case "Normal"
                        normalCount += 1
                    Case "Low"
                        lowCount += 1
                    Case "Minor"
                        minorCount += 1
                    Case "Minimal"
                        minimalCount += 1
                    Case "None"
                        noneCount += 1
                End Select
            End If
        Next
        ' Fields are Blocker, Crash, Major, Normal, Low, Minor, Minimal and None, in that order.
        ' Any reader splitting on "|" depends on this order.
        Dim returnString As String = CStr(blockerCount) & "|" & CStr(crashCount) & "|" & CStr(majorCount) & "|" & CStr(normalCount) & "|" & CStr(lowCount) & "|" & CStr(minorCount) & "|" & CStr(minimalCount) & "|" & CStr(noneCount)
        Return returnString
    End Function
    ''' <summary>
    ''' Calculates Risks data for Chart
    ''' </summary>
    ''' <returns>Returns a String seperating values with a | character</returns>
    Public Function risksChartCalculator() As String
        Dim scheduleCount As Integer = 0
        Dim costCount As Integer = 0
        Dim staffingCount As Integer = 0
        Dim implementationCount As Integer = 0
        Dim riskManager As New RiskManager()
        Dim listOfItems As List(Of RiskItem) = riskManager.GetItems("")
        For Each item As RiskItem In listOfItems
            ' A Nothing status compares unequal to "Closed", so such risks are still counted.
            If Not String.IsNullOrEmpty(item.riskCategory) And item.riskStatus <> ("Closed") Then
                Select Case item.riskCategory
                    Case "Schedule Risk"
                        scheduleCount += 1
                    Case "Cost Risk"
                        costCount += 1
                    Case "Staffing Risk"
                        staffingCount += 1
                    Case "Implementation Risk"
                        implementationCount += 1
                End Select
            End If
        Next
        ' Fields are Schedule, Cost, Staffing and Implementation, in that order.
        Dim returnString As String = CStr(scheduleCount) & "|" & CStr(costCount) & "|" & CStr(staffingCount) & "|" & CStr(implementationCount)
        Return returnString
    End Function
    ''' <summary>
    ''' Calculates Issues data for Chart
    ''' </summary>
    ''' <returns>Returns a String seperating values with a | character</returns>
    Public Function issuesChartCalculator() As String
        Dim criticalCount As Integer
        Dim majorCount As Integer
        Dim normalCount As Integer
        Dim minorCount As Integer
        Dim warningCount As Integer
        Dim issueManager As New IssueManager()
        Dim listOfItems As List(Of IssueItem) = issueManager.GetItems("")
        For Each item As IssueItem In listOfItems
            ' Only the exact text "Closed" excludes an issue. Categories not listed below are
            ' ignored.
            If Not String.IsNullOrEmpty(item.issueCategory) And item.issueStatus <> "Closed" Then
                Select Case item.issueCategory
                    Case "Critical Issue"
                        criticalCount += 1
                    Case "Major Issue"
                        majorCount += 1
                    Case "Normal Issue"
                        normalCount += 1
                    Case "Minor Issue"
                        minorCount += 1
                    Case "Warning Issue"
                        warningCount += 1
                End Select
            End If
        Next
        ' Fields are Critical, Major, Normal, Minor and Warning, in that order.
        Dim returnstring As String = CStr(criticalCount) & "|" & CStr(majorCount) & "|" & CStr(normalCount) & "|" & CStr(minorCount) & "|" & CStr(warningCount)
        Return returnstring
    End Function
    ''' <summary>
    ''' Calculates Resources data for Chart.
    ''' </summary>
    ''' <returns>Returns a String seperating values with a | character</returns>
    Public Function resourcesChartCalculator() As String
        Dim workResourcesCount As Integer
        Dim materialResourcesCount As Integer
        Dim costResourcesCount As Integer
        Dim resourceManager As New ResourceManager()
        Dim listOfItems As List(Of ResourceItem) = resourceManager.GetItems(True)
        For Each item As ResourceItem In listOfItems
            ' Only "Inactive" excludes a resource, so any other status, including none, is
            ' counted.
            If Not String.IsNullOrEmpty(item.ResourceType) And item.ResourceStatus <> "Inactive" Then
                Select Case item.ResourceType
                    Case "Work"
                        workResourcesCount += 1
                    Case "Material"
                        materialResourcesCount += 1
                    Case "Cost"
                        costResourcesCount += 1
                End Select
            End If
        Next
        ' Fields are Work, Material and Cost, in that order.
        Dim returnstring As String = CStr(workResourcesCount) & "|" & CStr(materialResourcesCount) & "|" & CStr(costResourcesCount)
        Return returnstring
    End Function
    ''' <summary>
    ''' Calcultes Documents data for Chart
    ''' </summary>
    ''' <returns>Returns a List of WorkSpaceCounters. Used to produce all the data required for the chart</returns>
    Public Function documentsChartCalculator() As List(Of WorkSpaceCounter)
        Dim workSpaceManager As New WorkSpaceManager()
        ' Counters are kept in the order each project is first seen. No documents gives an empty
        ' list.
        Dim listOfWorkSpaceCounters As New List(Of WorkSpaceCounter)
        Dim listOfItems As List(Of WorkSpaceItem) = workSpaceManager.GetItems("")
        For Each item As WorkSpaceItem In listOfItems
            ' This does a linear search per document, so the time grows with documents times
            ' projects.
            Dim workSpaceCounter As WorkSpaceCounter = findWorkSpaceCounter(item.projName, listOfWorkSpaceCounters)
            If Not workSpaceCounter Is Nothing Then
                workSpaceCounter.documentCount += 1
            Else
                Dim newWorkSpaceCounter As New WorkSpaceCounter()
                newWorkSpaceCounter.projectName = item.projName
                newWorkSpaceCounter.documentCount += 1
                listOfWorkSpaceCounters.Add(newWorkSpaceCounter)
            End If
        Next
        Return listOfWorkSpaceCounters
    End Function
    ''' <summary>
    ''' Used to find the WorkSpaceCounter used to increase the document count
    ''' </summary>
    ''' <param name="projectname">The Project Name of the Document</param>
    ''' <param name="workSpaceCounters">List of WorkSpaceCounters</param>
    ''' <returns>Returns a WorkSpaceCounter</returns>
    Private Function findWorkSpaceCounter(projectname As String, workSpaceCounters As List(Of WorkSpaceCounter)) As WorkSpaceCounter
        For Each counter As WorkSpaceCounter In workSpaceCounters
            ' VB string equality treats Nothing and "" as equal, so documents with no project name
            ' share one counter.
            If counter.projectName = projectname Then
                Return counter
            End If
        Next
        ' Nothing tells the caller to create a new counter for this project.
        Return Nothing
    End Function

End Class
