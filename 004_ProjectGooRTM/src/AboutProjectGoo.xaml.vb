''' <summary>
''' Declares an empty class, so it adds no behaviour of its own.
''' </summary>
Public Class AboutProjectGoo

End Class
