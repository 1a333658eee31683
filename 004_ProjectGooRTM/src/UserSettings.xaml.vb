''' <summary>
''' Loads the saved user settings into a WPF window's controls, lets the user edit them, and writes
''' them back. The constructor reads each value from My.MySettings.Default and passes the stored
''' SMTP password through Helper.DecryptString. The save handler reverses this and stores the
''' password through Helper.EncryptString. Saving checks for a numeric port, then all four SMTP text
''' fields, then a portfolio folder, and any failure shows a stop message box and leaves the window
''' open. Cancel closes without saving.
''' </summary>
Public Class UserSettings

#Region "User Defined Constants, Variables And Objects"
#End Region

#Region "Constructors"
#End Region

#Region "Subroutines & Functions"

#Region "UI Only Subroutines"

    '' Sub to opening defaut user settings
    Sub New()
        ' InitializeComponent must run first so the named controls exist before they are filled.
        Me.InitializeComponent()
        Me.portfolioFolderTextBox.Text = My.MySettings.Default.savedPortfolioDirectory
        Me.resourceCalendarComboBox.Text = My.MySettings.Default.defaultResourceBaseCalendar
        ' Exactly one radio button is checked here, so the save handler finds one of the two set.
        If My.MySettings.Default.workWithProjectServer Then
            Me.useProjectServerRadioButton.IsChecked = True
        Else
            Me.dontUseProjectServerRadioButton.IsChecked = True
        End If
        Me.smtpHostTextBox.Text = My.MySettings.Default.smtpHost
        ' The port is stored as a number, so it is shown as text and parsed back on save.
        Me.smtpPortTextBox.Text = CStr(My.MySettings.Default.smtpPort)
        Me.smtpUsernameTextBox.Text = My.MySettings.Default.smtpUsername
        Me.smtpPasswordTextBox.Password = Helper.DecryptString(My.MySettings.Default.smtpPassword)
        ' A stored True appears as "True", which CBool turns back into a Boolean on save.
        Me.smtpUseSSLComboBox.Text = CStr(My.MySettings.Default.smtpUseSSL)
    End Sub

    '' Sub for starting a folder browser dialog
    Private Sub portfolioDirectoryButton_Click(sender As Object, e As RoutedEventArgs) Handles portfolioDirectoryButton.Click
        ' A Windows Forms folder dialog is used from WPF, with browsing rooted at My Documents.
        Dim folderDialog As New System.Windows.Forms.FolderBrowserDialog()
        folderDialog.RootFolder = Environment.SpecialFolder.MyDocuments
        folderDialog.ShowNewFolderButton = True
        folderDialog.Description = "Please Select The Location Of The Portfolio Folder For ProjectGoo."
        folderDialog.ShowDialog()
        ' A cancelled dialog on a new instance leaves SelectedPath empty, so the current text is
        ' kept.
        If Not String.IsNullOrEmpty(folderDialog.SelectedPath) Then
            Me.portfolioFolderTextBox.Text = folderDialog.SelectedPath
        End If
    End Sub

    '' Sub to save user settings
    Private Sub userSettingsSaveButton_Click(sender As Object, e As RoutedEventArgs) Handles userSettingsSaveButton.Click
        Dim parsedPort As Integer
        ' TryParse returns False, which equals 0, when the text is not a whole number in Int32
        ' range, such as "25a" or "99999999999".
        If Int32.TryParse(Me.smtpPortTextBox.Text, parsedPort) = 0 Then
            System.Windows.Forms.MessageBox.Show("SMTP Port Requires Numeric Values. Please Enter A Numeric Value For The Port", "Only Numeric Values Allowed", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Stop, System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxOptions.DefaultDesktopOnly)

        Else

            '' Checks to see if all SMTP settings are input, alert the user and get out if not
            If Not String.IsNullOrEmpty(Me.smtpHostTextBox.Text) And Not String.IsNullOrEmpty(Me.smtpPortTextBox.Text) And Not String.IsNullOrEmpty(Me.smtpUsernameTextBox.Text) And Not String.IsNullOrEmpty(Me.smtpPasswordTextBox.Password) Then
                My.MySettings.Default.smtpHost = Me.smtpHostTextBox.Text
                ' The text parsed above, so this conversion gives the same value as parsedPort.
                My.MySettings.Default.smtpPort = Convert.ToInt32(Me.smtpPortTextBox.Text)
                My.MySettings.Default.smtpUsername = Me.smtpUsernameTextBox.Text
                ' CBool needs text such as True or False, which is what the constructor writes
                ' into this combo box.
                My.MySettings.Default.smtpUseSSL = CBool(Me.smtpUseSSLComboBox.Text)
                My.MySettings.Default.smtpPassword = Helper.EncryptString(Me.smtpPasswordTextBox.Password)
            Else
                System.Windows.Forms.MessageBox.Show("Not All Mail Settings Have Been Set. All Mail Settings Are Required For Notification(s) In ProjectGoo To Work.", "Missing Mail Settings", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Stop, System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxOptions.DefaultDesktopOnly)
                Return
            End If

            '' Checks to make sure a portfolio folder has been selected
            If Not String.IsNullOrEmpty(Me.portfolioFolderTextBox.Text) Then
                My.MySettings.Default.savedPortfolioDirectory = Me.portfolioFolderTextBox.Text
            Else
                System.Windows.Forms.MessageBox.Show("Portfolio Folder Is A Required Field. Please Select A Portfolio Folder Before Selecting 'Save Settings ...'", "Portfolio Folder Is Missing", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Stop, System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxOptions.DefaultDesktopOnly)
                Return
            End If

            My.MySettings.Default.defaultResourceBaseCalendar = Me.resourceCalendarComboBox.Text
            ' If neither button were checked, the stored value would stay as it was.
            If Me.useProjectServerRadioButton.IsChecked = True Then
                My.MySettings.Default.workWithProjectServer = True
            End If
            If Me.dontUseProjectServerRadioButton.IsChecked = True Then
                My.MySettings.Default.workWithProjectServer = False
            End If
            ' Only this call writes the settings to storage. The earlier assignments change just
            ' the in-memory values.
            My.MySettings.Default.Save()
            Me.Close()
        End If
    End Sub

    '' Sub to Cancel current user settings window
    Private Sub userSettingsCancelButton_Click(sender As Object, e As RoutedEventArgs) Handles userSettingsCancelButton.Click
        ' Closing here skips Save, so edits made in the window are not written to storage.
        Me.Close()
    End Sub

#End Region

#End Region

End Class
