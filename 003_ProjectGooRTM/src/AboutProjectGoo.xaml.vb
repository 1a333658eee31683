Imports ProjectGooManager
Imports System.Windows

''' <summary>
''' Interaction logic for AboutProjectGoo.xaml
''' </summary>
Public Class AboutProjectGoo
#Region "Constructor"
    ''' <summary>
    ''' InitializeComponent must run first so the named product text blocks exist.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
#End Region
End Class
