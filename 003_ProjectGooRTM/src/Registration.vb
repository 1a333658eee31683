Imports System.Text
Imports System.Windows
Imports System.Windows.Input
Imports ProjectGooManager

Public Class Registration

    ''' <summary>
    ''' Validates the required fields, mails an activation code to the entered address, then opens
    ''' the Activation dialog modally. The code is checked later in EnteredActivationCode by
    ''' deriving it again from the same email text.
    ''' </summary>
    Private Sub registrationSaveButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles registrationSaveButton.Click

        ' Collects one line per failed check. The send path runs only if the builder is still
        ' empty after all checks.
        Dim validateString As New System.Text.StringBuilder
        If String.IsNullOrEmpty(Me.firstNameTextBox.Text) Then
            validateString.AppendLine("First Name Is Required.")
            ' Turns the matching label red to point the user at the missing field.
            Me.firstNameTextBoxLabel.Foreground = Windows.Media.Brushes.Red
        End If

        If String.IsNullOrEmpty(Me.lastNameTextBox.Text) Then
            validateString.AppendLine("Last Name Is Required.")
            Me.lastNameTextBoxLabel.Foreground = Windows.Media.Brushes.Red
        End If

        If String.IsNullOrEmpty(Me.titleNameTextBox.Text) Then
            validateString.AppendLine("Title Is Required.")
            Me.titleNameTextBoxLabel.Foreground = Windows.Media.Brushes.Red
        End If

        If String.IsNullOrEmpty(Me.companyNameTextBox.Text) Then
            validateString.AppendLine("Company Name Is Required.")
            Me.companyNameTextBoxLabel.Foreground = Windows.Media.Brushes.Red
        End If

        If String.IsNullOrEmpty(Me.emailNameTextBox.Text) Then
            validateString.AppendLine("Email Is Required.")
            Me.emailNameTextBoxLabel.Foreground = Windows.Media.Brushes.Red
        End If

        ' This check is separate from the emptiness check above, so an empty email adds both
        ' messages. Only the presence of "@" is tested.
        If Not Me.emailNameTextBox.Text.Contains("@") Then
            validateString.AppendLine("Email Must Be Valid (e.g. username@gmail.com).")
        End If

        ' Any appended line means at least one check failed, so nothing is sent and the form stays
        ' open.
        If Not String.IsNullOrEmpty(validateString.ToString) Then
            MessageBox.Show("The Following Data Is Missing:" & Environment.NewLine & Environment.NewLine & validateString.ToString, "Data Missing", MessageBoxButton.OK, MessageBoxImage.Warning, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
        Else


            'SEND EMAIL
            Dim messageString As New System.Text.StringBuilder
            messageString.AppendLine("Thank you for taking the time to register ProjectGoo. To activate ProjectGoo, please copy and paste activation code below into the Activation form within ProjectGoo. Upon successful activation you will be able to use ProjectGoo freely for an unlimited amount of time as well as be entitled to free email support.")
            messageString.AppendLine("")
            messageString.AppendLine("")
            ' The activation code is EncryptString of the trimmed email, the same value
            ' EnteredActivationCode recomputes. The email field must therefore hold the same text
            ' at both steps.
            messageString.AppendLine("Your activation code is: " & Helper.EncryptString(Me.emailNameTextBox.Text.Trim))
            messageString.AppendLine("")
            messageString.AppendLine("")
            messageString.AppendLine("ProjectGoo Registration Team")

            ' The Try also covers reading the mail settings. A failed decrypt, or a failed
            ' CInt/CBool conversion of the decrypted port or SSL text, lands in the Catch just as
            ' a failed send does.
            Try
            Dim sendFrom As New ProjectGooManager.MailItem
            ' Each SMTP setting is kept encrypted in My.Settings and decrypted just before use.
            sendFrom.smtpUsername = Helper.DecryptString(My.Settings.regFromAddress)
            sendFrom.smtpPassword = Helper.DecryptString(My.Settings.regFromPassword)
            sendFrom.smtpHost = Helper.DecryptString(My.Settings.regFromHost)
            sendFrom.smtpPort = CInt(Helper.DecryptString(My.Settings.regFromPort))
            sendFrom.smtpEnableSSL = CBool(Helper.DecryptString(My.Settings.regFromUseSSL))

                Me.Cursor = Cursors.Wait
                Dim notification As New ProjectGooManager.NotificationManager
                notification.SendEmail(sendFrom, Me.emailNameTextBox.Text.Trim, "ProjectGoo Activation Code", messageString.ToString)
            Catch ex As Exception
                MessageBox.Show("There Was An Error Registering. Please Try Again." & Environment.NewLine & Environment.NewLine & ex.Message & Environment.NewLine & ex.StackTrace, "Error Registering", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Finally
                Me.Cursor = Nothing
            End Try

            ' This is reached whether or not the email went out, because the Catch only shows the
            ' error. Dropping Topmost keeps this window from covering the modal Activation dialog.
            Me.Topmost = False

            Dim activation As New Activation
            ' The handler is attached before ShowDialog, so it is in place for any code the dialog
            ' reports.
            AddHandler activation.EnteredActivationCode, AddressOf EnteredActivationCode
            activation.ShowDialog()


        End If

    End Sub

    ''' <summary>
    ''' Compares a code from the Activation window with the code derived from the current email. On
    ''' a match it mails the form contents to the registration address and marks the application
    ''' registered.
    ''' </summary>
    Private Sub EnteredActivationCode(ByVal activationCode As String)

        ' Restores the Topmost that was cleared before the dialog opened, on both the match and
        ' the mismatch path.
        Me.Topmost = True

        ' This matches only if EncryptString gives the same text for the trimmed email as when the
        ' code was mailed. For example, an email edited after sending gives a different value and
        ' leads to the warning.
        If Helper.EncryptString(Me.emailNameTextBox.Text.Trim) <> activationCode Then
            MessageBox.Show("Invalid Activation Code. Please check your email address in the Registration form for validity and then Select 'Register' again in order to receive a new activation code.", "Invalid Activation Code", MessageBoxButton.OK, MessageBoxImage.Warning, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
        Else

            Dim messageString As New System.Text.StringBuilder
            messageString.AppendLine("Email: " & Me.emailNameTextBox.Text.Trim)
            messageString.AppendLine("First Name: " & Me.firstNameTextBox.Text)
            messageString.AppendLine("Last Name: " & Me.lastNameTextBox.Text)
            messageString.AppendLine("Title: " & Me.titleNameTextBox.Text)
            messageString.AppendLine("Company: " & Me.companyNameTextBox.Text)
            ' Phone and address were never validated, so these lines may carry empty values.
            messageString.AppendLine("Phone: " & Me.phoneNameTextBox.Text)
            messageString.AppendLine("Address: " & Me.addressNameTextBox.Text)
            messageString.AppendLine("")
            ' The question text is read from the label Content, so changing a label changes what
            ' the team receives.
            messageString.AppendLine(CStr(Me.q1TextBoxLabel.Content))
            messageString.AppendLine(Me.a1TextBox.Text)
            messageString.AppendLine("")
            messageString.AppendLine(CStr(Me.q2TextBoxLabel.Content))
            messageString.AppendLine(Me.a2TextBox.Text)
            messageString.AppendLine("")
            messageString.AppendLine(CStr(Me.q3TextBoxLabel.Content))
            messageString.AppendLine(Me.a3TextBox.Text)

            Try
            Dim sendFrom As New ProjectGooManager.MailItem
            sendFrom.smtpUsername = Helper.DecryptString(My.Settings.regFromAddress)
            sendFrom.smtpPassword = Helper.DecryptString(My.Settings.regFromPassword)
            sendFrom.smtpHost = Helper.DecryptString(My.Settings.regFromHost)
            sendFrom.smtpPort = CInt(Helper.DecryptString(My.Settings.regFromPort))
            sendFrom.smtpEnableSSL = CBool(Helper.DecryptString(My.Settings.regFromUseSSL))

                Me.Cursor = Cursors.Wait
                Dim notification As New ProjectGooManager.NotificationManager
                ' This copy goes to the decrypted regToAddress, not to the user.
                notification.SendEmail(sendFrom, Helper.DecryptString(My.Settings.regToAddress), "ProjectGoo Registration (Team Client)", messageString.ToString)

                ' This is written only after SendEmail returns without throwing, so a failed send
                ' leaves the flag unchanged and the user can retry. Save keeps it beyond this
                ' session.
                My.Settings.regRunTimes = Helper.EncryptString("Registered")
                My.Settings.Save()

                MessageBox.Show("Thank You For Registering", "Registration Complete", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
                ' Close is skipped when an exception occurs, which leaves the form open for
                ' another attempt.
                Me.Close()

            Catch ex As Exception
                MessageBox.Show("There Was An Error Registering. Please Try Again." & Environment.NewLine & Environment.NewLine & ex.Message & Environment.NewLine & ex.StackTrace, "Error Registering", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly)
            Finally
                Me.Cursor = Nothing
            End Try

        End If
    End Sub
End Class
