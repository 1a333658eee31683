' Implements a registration window that checks required contact fields and the first three yes/no
' questions, then emails the answers and closes. The save handler collects every problem into one
' message, turning each failing field's label red. If nothing is missing it builds a plain-text
' body from the contact fields and all twelve questions and passes it to SendEmail. SendEmail
' reads its recipient, SMTP host, port, SSL flag and credentials from settings through
' Helper.DecryptString. The closing handler reads the _registered flag, which the save handler
' sets only after a send succeeds.
Imports System.Text
Imports System.ComponentModel
Imports System.Net.Mail
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media

Public Class Registration
    ''' <summary>
    ''' Set to True only after SendEmail returns without throwing; the Closing handler reads it to
    ''' decide whether to ask before the window closes.
    ''' </summary>
    Private _registered = False

    Public Sub New()

        MyBase.New()

        Me.InitializeComponent()

        ' Insert code required on object creation below this point.

    End Sub

    ''' <summary>
    ''' Runs every check before reporting, so the user sees all problems in one message box instead
    ''' of fixing them one at a time.
    ''' </summary>
    Private Sub footerSaveButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles footerSaveButton.Click

        Dim missingSB As New StringBuilder

        ' Each message is built from the label text with "*" and ":" removed, so a label such as
        ' "Name:*" becomes "Name Is Required."; changing label wording changes these messages.
        If String.IsNullOrEmpty(Me.nameTextBox.Text) Then
            missingSB.AppendLine(Me.nameTextBoxLabel.Content.ToString().Replace("*", "").Replace(":", "") + " Is Required.")
            Me.nameTextBoxLabel.Foreground = Brushes.Red
        End If

        If String.IsNullOrEmpty(Me.titleNameTextBox.Text) Then
            missingSB.AppendLine(Me.titleNameTextBoxLabel.Content.ToString().Replace("*", "").Replace(":", "") + " Is Required.")
            Me.titleNameTextBoxLabel.Foreground = Brushes.Red
        End If

        If String.IsNullOrEmpty(Me.companyNameTextBox.Text) Then
            missingSB.AppendLine(Me.companyNameTextBoxLabel.Content.ToString().Replace("*", "").Replace(":", "") + " Is Required.")
            Me.companyNameTextBoxLabel.Foreground = Brushes.Red
        End If

        If String.IsNullOrEmpty(Me.emailNameTextBox.Text) Then
            missingSB.AppendLine(Me.emailNameTextBoxLabel.Content.ToString().Replace("*", "").Replace(":", "") + " Is Required.")
            Me.emailNameTextBoxLabel.Foreground = Brushes.Red
        End If

        If String.IsNullOrEmpty(Me.emailRetypeNameTextBox.Text) Then
            missingSB.AppendLine(Me.emailRetypeNameTextBoxLabel.Content.ToString().Replace("*", "").Replace(":", "") + " Is Required.")
            Me.emailRetypeNameTextBoxLabel.Foreground = Brushes.Red
        End If

        ' An empty email fails both this check and the required check above, so it produces two
        ' lines in the message.
        If Me.emailNameTextBox.Text.Contains("@") = False Then
            missingSB.AppendLine(Me.emailNameTextBoxLabel.Content.ToString().Replace("*", "").Replace(":", "") + " Must Be Valid (e.g. username@gmail.com).")
            Me.emailNameTextBoxLabel.Foreground = Brushes.Red
        End If

        If Me.emailNameTextBox.Text <> Me.emailRetypeNameTextBox.Text Then
            missingSB.AppendLine("Re-Type Email Does Not Match Email")
            Me.emailNameTextBoxLabel.Foreground = Brushes.Red
            Me.emailRetypeNameTextBoxLabel.Foreground = Brushes.Red
        End If

        ' Only questions one to three are required here; questions four to twelve may be left
        ' blank and are reported as "Not Answered" in the email.
        If Me.a01RadioButtonYes.IsChecked = False And Me.a01RadioButtonNo.IsChecked = False Then
            missingSB.AppendLine(Me.q01TextBoxLabel.Content.ToString().Replace("*", "").Replace(":", "") + " Is Required.")
            Me.q01TextBoxLabel.Foreground = Brushes.Red
        End If

        If Me.a02RadioButtonYes.IsChecked = False And Me.a02RadioButtonNo.IsChecked = False Then
            missingSB.AppendLine(Me.q02TextBoxLabel.Content.ToString().Replace("*", "").Replace(":", "") + " Is Required.")
            Me.q02TextBoxLabel.Foreground = Brushes.Red
        End If

        If Me.a03RadioButtonYes.IsChecked = False And Me.a03RadioButtonNo.IsChecked = False Then
            missingSB.AppendLine(Me.q03TextBoxLabel.Content.ToString().Replace("*", "").Replace(":", "") + " Is Required.")
            Me.q03TextBoxLabel.Foreground = Brushes.Red
        End If

        ' Any non-empty text in the StringBuilder means at least one check failed, and nothing is
        ' sent.
        If String.IsNullOrEmpty(missingSB.ToString) = False Then
            MessageBox.Show("The Following Data Is Missing:" + Environment.NewLine + Environment.NewLine + missingSB.ToString, "Data Missing", MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
        Else
            ' The body has one "Label: value" line per contact field, a blank line, then one line
            ' per question made of the label's content followed by the answer.
            Dim emailSB As New StringBuilder

            emailSB.AppendLine("Email: " + Me.emailNameTextBox.Text.Trim)
            emailSB.AppendLine("Name: " + Me.nameTextBox.Text)
            emailSB.AppendLine("Title: " + Me.titleNameTextBox.Text)
            emailSB.AppendLine("Company: " + Me.companyNameTextBox.Text)
            emailSB.AppendLine("Phone: " + Me.phoneNameTextBox.Text)
            emailSB.AppendLine("Address: " + Me.addressNameTextBox.Text)
            emailSB.AppendLine("")

            ' Append takes the label's Content object and writes its string form, so the question
            ' text appears with its "*" and ":" kept, unlike the validation messages.
            emailSB.Append(Me.q01TextBoxLabel.Content)
            If Me.a01RadioButtonYes.IsChecked Then
                emailSB.AppendLine(" Yes")
            End If
            If Me.a01RadioButtonNo.IsChecked Then
                emailSB.AppendLine(" No")
            End If
            If Me.a01RadioButtonYes.IsChecked = False And Me.a01RadioButtonNo.IsChecked = False Then
                emailSB.AppendLine(" Not Answered")
            End If

            emailSB.Append(Me.q02TextBoxLabel.Content)
            If Me.a02RadioButtonYes.IsChecked Then
                emailSB.AppendLine(" Yes")
            End If
            If Me.a02RadioButtonNo.IsChecked Then
                emailSB.AppendLine(" No")
            End If
            If Me.a02RadioButtonYes.IsChecked = False And Me.a02RadioButtonNo.IsChecked = False Then
                emailSB.AppendLine(" Not Answered")
            End If

            emailSB.Append(Me.q03TextBoxLabel.Content)
            If Me.a03RadioButtonYes.IsChecked Then
                emailSB.AppendLine(" Yes")

            End If
            If Me.a03RadioButtonNo.IsChecked Then
                emailSB.AppendLine(" No")
            End If
            If Me.a03RadioButtonYes.IsChecked = False And Me.a03RadioButtonNo.IsChecked = False Then
                emailSB.AppendLine(" Not Answered")
            End If

            ' From here on the same pattern repeats for questions four to twelve, none of which
            ' were validated above.
            emailSB.Append(Me.q04TextBoxLabel.Content)
            If Me.a04RadioButtonYes.IsChecked Then
                emailSB.AppendLine(" Yes")
            End If
            If Me.a04RadioButtonNo.IsChecked Then
                emailSB.AppendLine(" No")
            End If
            If Me.a04RadioButtonYes.IsChecked = False And Me.a04RadioButtonNo.IsChecked = False Then
                emailSB.AppendLine(" Not Answered")
            End If

            emailSB.Append(Me.q05TextBoxLabel.Content)
            If Me.a05RadioButtonYes.IsChecked Then
                emailSB.AppendLine(" Yes")
            End If
            If Me.a05RadioButtonNo.IsChecked Then
                emailSB.AppendLine(" No")
            End If
            If Me.a05RadioButtonYes.IsChecked = False And Me.a05RadioButtonNo.IsChecked = False Then
                emailSB.AppendLine(" Not Answered")
            End If

            emailSB.Append(Me.q06TextBoxLabel.Content)
            If Me.a06RadioButtonYes.IsChecked Then
                emailSB.AppendLine(" Yes")
            End If
            If Me.a06RadioButtonNo.IsChecked Then
                emailSB.AppendLine(" No")
            End If
            If Me.a06RadioButtonYes.IsChecked = False And Me.a06RadioButtonNo.IsChecked = False Then
                emailSB.AppendLine(" Not Answered")
            End If

            emailSB.Append(Me.q07TextBoxLabel.Content)
            If Me.a07RadioButtonYes.IsChecked Then
                emailSB.AppendLine(" Yes")
            End If
            If Me.a07RadioButtonNo.IsChecked Then
                emailSB.AppendLine(" No")
            End If
            If Me.a07RadioButtonYes.IsChecked = False And Me.a07RadioButtonNo.IsChecked = False Then
                emailSB.AppendLine(" Not Answered")
            End If

            emailSB.Append(Me.q08TextBoxLabel.Content)
            If Me.a08RadioButtonYes.IsChecked Then
                emailSB.AppendLine(" Yes")
            End If
            If Me.a08RadioButtonNo.IsChecked Then
                emailSB.AppendLine(" No")
            End If
            If Me.a08RadioButtonYes.IsChecked = False And Me.a08RadioButtonNo.IsChecked = False Then
                emailSB.AppendLine(" Not Answered")
            End If

            emailSB.Append(Me.q09TextBoxLabel.Content)
            If Me.a09RadioButtonYes.IsChecked Then
                emailSB.AppendLine(" Yes")
            End If
            If Me.a09RadioButtonNo.IsChecked Then
                emailSB.AppendLine(" No")
            End If
            If Me.a09RadioButtonYes.IsChecked = False And Me.a09RadioButtonNo.IsChecked = False Then
                emailSB.AppendLine(" Not Answered")
            End If

            emailSB.Append(Me.q10TextBoxLabel.Content)
            If Me.a10RadioButtonYes.IsChecked Then
                emailSB.AppendLine(" Yes")
            End If
            If Me.a10RadioButtonNo.IsChecked Then
                emailSB.AppendLine(" No")
            End If
            If Me.a10RadioButtonYes.IsChecked = False And Me.a10RadioButtonNo.IsChecked = False Then
                emailSB.AppendLine(" Not Answered")
            End If

            emailSB.Append(Me.q11TextBoxLabel.Content)
            If Me.a11RadioButtonYes.IsChecked Then
                emailSB.AppendLine(" Yes")
            End If
            If Me.a11RadioButtonNo.IsChecked Then
                emailSB.AppendLine(" No")
            End If
            If Me.a11RadioButtonYes.IsChecked = False And Me.a11RadioButtonNo.IsChecked = False Then
                emailSB.AppendLine(" Not Answered")
            End If

            emailSB.Append(Me.q12TextBoxLabel.Content)
            If Me.a12RadioButtonYes.IsChecked Then
                emailSB.AppendLine(" Yes")
            End If
            If Me.a12RadioButtonNo.IsChecked Then
                emailSB.AppendLine(" No")
            End If
            If Me.a12RadioButtonYes.IsChecked = False And Me.a12RadioButtonNo.IsChecked = False Then
                emailSB.AppendLine(" Not Answered")
            End If

            ' The wait cursor is set inside the Try so that Finally restores it whether the send
            ' succeeds or throws.
            Try
                Me.Cursor = Cursors.Wait
                ' The trimmed user email is the sender address; the recipient comes from a setting
                ' passed through Helper.DecryptString.
                SendEmail(Me.emailNameTextBox.Text.Trim, Helper.DecryptString(My.Settings.regToAddress), "ProjectGoo Registration (PM Client)", emailSB.ToString)
                ' The flag must be set before Close is called; otherwise Close would raise Closing
                ' with the flag still False and show the cancel prompt after a successful
                ' registration.
                Me._registered = True

                MessageBox.Show("Thank You For Registering", "Registration Complete", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
                Me.Close()

            Catch ex As Exception
                ' _registered stays False on failure and the window stays open, so the user can
                ' press save again.
                MessageBox.Show("There Was An Error Registering. Please Try Again." + Environment.NewLine + Environment.NewLine + ex.Message + Environment.NewLine + ex.StackTrace, "Error Registering", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Finally
                ' Setting Cursor to Nothing clears the local override so the window falls back to
                ' its inherited cursor.
                Me.Cursor = Nothing
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Handles every way the window can close, including the Close call after a successful send.
    ''' </summary>
    Private Sub Registration_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        If Not Me._registered Then
            ' The default button is No, so pressing Enter keeps the window open.
            Dim returnValue As MessageBoxResult = MessageBox.Show("If you do not register you cannot use ProjectGoo. Are you sure you want to cancel the registration/configuration?", "Registration Is Required", MessageBoxButton.YesNo, MessageBoxImage.Exclamation, MessageBoxResult.No, MessageBoxOptions.DefaultDesktopOnly)
            Select Case returnValue
                ' Setting Cancel keeps the window open, leaving the form and its entries as they
                ' were.
                Case MessageBoxResult.No
                    e.Cancel = True
                    Return
                ' The VB End statement ends the whole process at once, not just this window.
                Case Else
                    End
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Sends one message over SMTP with every connection detail read from settings through
    ''' Helper.DecryptString; exceptions are not caught here and reach the caller's Try block.
    ''' </summary>
    Private Sub SendEmail(ByVal _fromAddress As String, ByVal _toAddress As String, ByVal _toSubject As String, ByVal _toBody As String)
        Dim mail As New MailMessage

        ' MailAddress throws a FormatException for text it cannot parse as an address, which the
        ' caller then shows as a registration error.
        mail.From = New MailAddress(_fromAddress)
        mail.To.Add(_toAddress)
        mail.Subject = _toSubject
        mail.Body = _toBody

        Dim smtpclient As New SmtpClient
        ' The login credentials come from settings, not from the user's entered email, which is
        ' used only as the From address.
        smtpclient.Credentials = New System.Net.NetworkCredential(Helper.DecryptString(My.Settings.regFromAddress), Helper.DecryptString(My.Settings.regFromPassword))
        smtpclient.Host = Helper.DecryptString(My.Settings.regFromHost)
        ' CInt and CBool throw if the decrypted port or SSL text cannot be converted, before any
        ' connection is attempted.
        smtpclient.Port = CInt(Helper.DecryptString(My.Settings.regFromPort))
        smtpclient.EnableSsl = CBool(Helper.DecryptString(My.Settings.regFromUseSSL))

        ' Finally disposes both the client and the message whether Send succeeds or throws, and
        ' the exception still reaches the caller.
        Try
            smtpclient.Send(mail)
        Finally
            smtpclient.Dispose()
            mail.Dispose()
        End Try
    End Sub

End Class
