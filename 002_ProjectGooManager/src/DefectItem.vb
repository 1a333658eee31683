''' <summary>
''' One row of the Defects sheet.
''' </summary>
Public Class DefectItem

    ''' <summary>
    ''' Each text property starts as "", so a new row never holds Nothing. defectReportDate has no
    ''' initializer and starts at Date.MinValue until it is set.
    ''' </summary>
    Public Property ID As String = ""
    Public Property projName As String = ""
    Public Property defectReporter As String = ""
    Public Property reproducibility As String = ""
    Public Property severity As String = ""
    Public Property defectType As String = ""
    Public Property defectOS As String = ""
    Public Property projBuild As String = ""
    ''' <summary>
    ''' MainPane stores a ResourceName here and maps it back with ListSorter.findResourceItem.
    ''' </summary>
    Public Property defectAssignedTo As String = ""
    Public Property defectSummary As String = ""
    Public Property defectDesc As String = ""
    Public Property defectReproduceSteps As String = ""
    Public Property defectAdditionalInfo As String = ""
    Public Property defectReportDate As Date
    Public Property defectStatus As String = ""
    Public Property defectTaskID As String = ""

End Class
