''' <summary>
''' One row of the Portfolio sheet, one published project. Every value is kept as text.
''' </summary>
Public Class PortfolioItem

    Public Property Timestamp As String
    Public Property ProjectID As String
    Public Property ProjName As String
    Public Property ProjectStartDate As String
    Public Property ProjectFinishDate As String
    Public Property ActualProjectStartDate As String
    Public Property ActualProjectFinishDate As String
    Public Property Cost As String
    Public Property ActualCost As String
    Public Property ProjectPercentComplete As String
    Public Property ProjectManager As String

End Class
