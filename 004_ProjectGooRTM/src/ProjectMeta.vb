''' <summary>
''' Holds a project's name and its creation and modification times. The creation time is stored as a
''' DateTime. The modification time is stored as text via CStr and parsed back with CDate on every
''' read, so it round-trips through current-culture text.
''' </summary>
Public Class ProjectMeta

    Private _projectName As String
    Private _projDateCreated As DateTime
    Private _projDateModified As String

    Public Property projectName() As String
        Get
            Return _projectName
        End Get
        Set(ByVal value As String)
            _projectName = value
        End Set
    End Property

    Public Property projDateCreated() As DateTime
        Get
            Return _projDateCreated
        End Get
        Set(ByVal value As DateTime)
            _projDateCreated = value
        End Set
    End Property

    Public Property projDateModified() As DateTime
        Get
            Return CDate(_projDateModified)
        End Get
        Set(ByVal value As DateTime)
            _projDateModified = CStr(value)
        End Set
    End Property

End Class
