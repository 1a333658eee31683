''' <summary>
''' A document of a folder: its name and the address of its ACL feed.
''' </summary>
Public Class gDocument

    Public Property Name As String
    Public Property Acl As String

End Class
