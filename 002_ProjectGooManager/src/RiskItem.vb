''' <summary>
''' One row of the Risks sheet.
''' </summary>
Public Class RiskItem

    ''' <summary>
    ''' Each text property starts as "". riskDueDate, riskProbability and riskCost keep their type
    ''' defaults (Date.MinValue, 0 and 0) until they are set.
    ''' </summary>
    Public Property ID As String = ""
    Public Property projName As String = ""
    Public Property riskReporter As String = ""
    Public Property riskOwner As String = ""
    Public Property riskStatus As String = ""
    Public Property riskCategory As String = ""
    Public Property riskDueDate As Date
    ''' <summary>
    ''' The probability is stored as a whole number, while riskImpact is kept as text.
    ''' </summary>
    Public Property riskProbability As Integer
    Public Property riskImpact As String = ""
    Public Property riskCost As Double
    Public Property riskDesc As String = ""
    Public Property riskMitigationPlan As String = ""
    Public Property riskContingencyPlan As String = ""
    Public Property riskTriggerDesc As String = ""
    Public Property riskTrigger As String = ""
    Public Property riskTaskID As String = ""

End Class
