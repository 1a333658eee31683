Imports ProjectGooManager
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports System.IO
Imports System.Windows
Imports System.Windows.Media


''' <summary>
''' Sign-in window that checks Google credentials through AuthManager and can remember the user name
''' between runs.
''' </summary>
Public Class SignIn

    'Set the app type and app version to send when authenticating with Google.
    Private _clientType = "TeamBasicClient"
    ''' <summary>
    ''' Declared without a type, so both fields are Object.
    ''' </summary>
    Private _clientVersion = "1.0.1"

    Private googleUsername As String
    Private googlePassword As String

    Public Sub New()

        MyBase.New()

        ' Add any initialization after the InitializeComponent() call.

        '============================================================================
        'Load the sign in window form.
        InitializeComponent()

        '============================================================================
        'Set focus to the password box if the user name has been saved previously.
        If String.IsNullOrEmpty(My.Settings.savedUserName) = False Then

            Me.googleUsernameTextBox.Text = My.Settings.savedUserName

            ' With the user name filled in, the cursor starts in the password box.
            Me.googlePasswordBox.Focus()

        End If
        '============================================================================

    End Sub

    ''' <summary>
    ''' IsDefault on the button means Enter also runs this. If either field is empty, nothing
    ''' happens and no message is shown.
    ''' </summary>
    Private Sub signInButton_Click(sender As Object, e As RoutedEventArgs) Handles signInButton.Click
        '============================================================================
        'If textboxes for username and password are not null or empty, then proceed.
        If String.IsNullOrEmpty(googleUsernameTextBox.Text) = False And String.IsNullOrEmpty(googlePasswordBox.Password) = False Then

            'First check to see if the user only submitted their first name and not the whole google account
            'as they should be submitting their full google username.
            If googleUsernameTextBox.Text.Contains("@") = False Then

                ' The only format check is for an "@", so any text containing one passes.
                MessageBox.Show("Please Sign In With Your Full Google User Account Information (e.g. username@gmail.com)", "Use Full Google User Account", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)

                Exit Sub

            Else

                'Assign the username and password to the string variables to be used to authenticate.
                Me.googleUsername = googleUsernameTextBox.Text
                ' The password stays in this String field for the life of the window.
                Me.googlePassword = googlePasswordBox.Password

                '============================================================================
                'If the user chose file save their username then save it to file so the next time 
                'the application is opened it will not need to be entered again.
                If rememberSignInInfoCheckBox.IsChecked = True Then

                    'Save the username to the file.
                    My.Settings.savedUserName = googleUsernameTextBox.Text
                    ' The name is saved before authentication, so it is kept even when sign-in
                    ' fails. Unchecking the box does not clear a name saved earlier.
                    My.Settings.Save()

                End If
                '============================================================================

                'Create an instance of the authentication manager.
                Dim authManager As New ProjectGooManager.AuthManager

                'Call the authenticate method in the auth manager pasing the username and password.
                If authManager.Authenticate(googleUsername, googlePassword, _clientType) = True Then
                    '============================================================================
                    'If the authentication was successfully validated against Google then
                    'close the sign in window.
                    Me.Close()
                    '============================================================================
                Else
                    '============================================================================
                    'If the authentication could not be validated against Google then
                    'display a message to the user
                    MessageBox.Show("ProjectGoo is unable to login with the provided credentials. Please check your username and password and try to authenticate again.", _
                                    "Authentication Failed", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
                    ' Nothing here resets these red borders, so they stay on later attempts.
                    googleUsernameTextBox.BorderBrush = Brushes.DarkRed
                    googlePasswordBox.BorderBrush = Brushes.DarkRed
                    ' The window stays open so the user can correct the details and retry.
                    Exit Sub
                    '============================================================================
                End If

            End If
            '============================================================================

        End If
        '============================================================================

    End Sub

End Class
