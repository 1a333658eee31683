Imports ProjectGooManager
Imports ProjectGooManager.Structures
Imports System.Windows

''' <summary>
''' Interaction logic for Activation.xaml
''' </summary>
Public Class Activation

    ''' <summary>
    ''' Carries the trimmed code, which is an empty string if only spaces were entered.
    ''' </summary>
    Public Event EnteredActivationCode(ByVal activationCode As String)

#Region "Constructor"
    Public Sub New()
        InitializeComponent()
    End Sub
#End Region

    ''' <summary>
    ''' Handlers run before Close, so callers receive the code while this window is still open.
    ''' </summary>
    Private Sub activateButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles activateButton.Click

        ' Raise the Activate Event
        RaiseEvent EnteredActivationCode(activationCodeTextBox.Text.Trim())

        ' Close the Activation Form
        Close()

    End Sub

End Class
