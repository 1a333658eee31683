Partial Public Class MainPane
    Inherits Global.System.Windows.Window
    Implements Global.System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Set on the first InitializeComponent call, so later calls return early and the XAML at the
    ''' component URI is loaded into this window only once.
    ''' </summary>
    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub InitializeComponent() Implements Global.System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/ProjectGooTeamUserInterface;component/mainpane.xaml", System.UriKind.Relative)

        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

End Class
