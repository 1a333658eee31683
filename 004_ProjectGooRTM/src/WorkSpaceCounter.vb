''' <summary>
''' Pairs a project name with an integer document count. Both are plain read-write properties with
''' no validation, so any count is accepted.
''' </summary>
Public Class WorkSpaceCounter

    Private _projectName As String
    Private _documentCount As Integer


    Public Property projectName() As String
        Get
            Return _projectName
        End Get
        Set(ByVal value As String)
            _projectName = value
        End Set
    End Property

    Public Property documentCount() As Integer
        Get
            Return _documentCount
        End Get
        Set(ByVal value As Integer)
            _documentCount = value
        End Set
    End Property
End Class
