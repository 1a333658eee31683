''' <summary>
''' An empty class with no members or behavior.
''' </summary>
Public Class PositionController

End Class
