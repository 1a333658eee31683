''' <summary>
''' One row of the WorkSpaces sheet. LocalPath is the file to upload.
''' </summary>
Public Class WorkSpaceItem

    Public Property ID As String = ""
    Public Property projName As String = ""
    Public Property DocumentName As String = ""
    Public Property DocumentLink As String
    Public Property Description As String = ""
    Public Property taskID As String = ""
    Public Property LocalPath As String

End Class
