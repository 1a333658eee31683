' Sends account-activation and calendar-sharing emails over SMTP when a resource is added, and
' also sends plain one-off emails. notifyNewEnterpriseResource first collects the active project
' managers and portfolio administrators with GetPMsAndAdmins, then mails the new resource. For any
' group other than "Team Member", it then mails each of those managers through notifyPM. Host,
' port, SSL flag and credentials come from the MailItem passed in, and each message builds and
' disposes its own SmtpClient. Send failures are logged, and only SendEmail passes them on to its
' caller.
Imports System.Text
Imports System.Net.Mail

Public Class NotificationManager

    ''' <summary>
    ''' Returns True only when the mail to the new resource was sent. The manager notifications that
    ''' follow do not change the result.
    ''' </summary>
    Public Function notifyNewEnterpriseResource(ByVal newResource As ResourceItem,
                                       ByVal mailObject As MailItem) As Boolean

        ' Fetched before the message is built, because the same list fills the body and drives the
        ' follow-up notifications.
        Dim activePMsAdmins As List(Of ResourceItem) = GetPMsAndAdmins()

        Dim mail As New MailMessage()
        Dim authMan As New AuthManager
        ' The sender is the AuthManager username, while the SMTP login comes from mailObject.
        mail.From = New MailAddress(authMan.Username)
        mail.To.Add(newResource.ResourceEmail)
        mail.Subject = "ProjecGoo Account Activation"

        Dim msg As New StringBuilder

        ' This is an exact, case-sensitive match on "Team Member". Any other group value gets the
        ' project-manager text, the manager list and the later notifyPM mails.
        If newResource.ResourceGroup = "Team Member" Then
            msg.AppendLine(newResource.ResourceName & ": You Have Been Added As A ProjectGoo Resource " & _
                           "With " & newResource.ResourceGroup & " Privileges By: " & authMan.Username & ".")
            msg.AppendLine("")
            msg.AppendLine("Please Ensure That The ProjectGoo Team Client Is Installed On The Local Computer And " & _
                           "Then LogIn To Verify Access To Project Information.")
            msg.AppendLine("")
            msg.AppendLine("Download The ProjectGoo Team Client At: http://www.vendor-downloads.example/projectgoo-center/download-projectgoo")
        Else
            msg.AppendLine(newResource.ResourceName & ": You Have Been Added As A ProjectGoo Resource " & _
                           "With " & newResource.ResourceGroup & " Privileges By: " & authMan.Username & ".")
            msg.AppendLine("")
            msg.AppendLine("Please Ensure That The ProjectGoo ProjectManager Client Is Installed On The Local Computer And " & _
                           "Then LogIn To Verify Access To Portfolio And Project Information.")
            msg.AppendLine("")
            msg.AppendLine("Download The ProjectGoo ProjectManager Client At: http://www.vendor-downloads.example/projectgoo-center/download-projectgoo")
            ' Example: with active managers A and B and a new manager C already stored as active,
            ' the body lists A and B, and C is skipped by the email comparison below.
            If activePMsAdmins.Count > 0 Then
                msg.AppendLine("")
                msg.AppendLine("Please Share Your Calendar With The Following Project Manager(s) / Portfolio Administrator(s):")
                msg.AppendLine("")
                For Each ri As ResourceItem In activePMsAdmins
                    If Not ri.ResourceEmail = newResource.ResourceEmail Then msg.AppendLine(ri.ResourceName & " ( " & ri.ResourceEmail & " )")
                Next
            End If
        End If
        mail.Body = msg.ToString

        Dim smtpMail As New SmtpClient

        smtpMail.Credentials = New System.Net.NetworkCredential(mailObject.smtpUsername, mailObject.smtpPassword)
        smtpMail.Host = mailObject.smtpHost
        smtpMail.Port = mailObject.smtpPort
        smtpMail.EnableSsl = mailObject.smtpEnableSSL

        Try
            smtpMail.Send(mail)
            ' Assigning to the function name sets the return value. If a failure left it
            ' unassigned, the Boolean default would be False.
            notifyNewEnterpriseResource = True
        Catch serr As Exception
            notifyNewEnterpriseResource = False
            Call LogManager.LogIt(System.Reflection.MethodBase.GetCurrentMethod.Name, serr.Message, serr.StackTrace)
        End Try
        ' Both objects are disposed after the send attempt, whether or not it succeeded.
        mail.Dispose()
        smtpMail.Dispose()

        ' This runs even when the mail to the new resource failed, so managers can be notified
        ' about a resource who got no activation mail.
        If newResource.ResourceGroup <> "Team Member" Then

            For Each pmr As ResourceItem In activePMsAdmins
                If Not pmr.ResourceEmail = newResource.ResourceEmail Then Call notifyPM(newResource, pmr, mailObject)
            Next

        End If

    End Function

    ''' <summary>
    ''' Asks one manager to share their calendar with the new resource. Send failures are only
    ''' logged, so one bad address does not stop the caller's loop.
    ''' </summary>
    Private Sub notifyPM(ByVal _newResource As ResourceItem, _pmResource As ResourceItem, ByVal mailObject As MailItem)

        Dim mail As New MailMessage()
        Dim authMan As New AuthManager
        mail.From = New MailAddress(authMan.Username)
        mail.To.Add(_pmResource.ResourceEmail)
        mail.Subject = "New ProjectGoo PM Added To Your Portfolio. Please Share Your Calendar"

        Dim msg As New StringBuilder

        msg.AppendLine("Share Your Calendar With: " & _newResource.ResourceName & " ( " & _newResource.ResourceEmail & " )")
        mail.Body = msg.ToString

        Dim smtpMail As New SmtpClient

        smtpMail.Credentials = New System.Net.NetworkCredential(mailObject.smtpUsername, mailObject.smtpPassword)
        smtpMail.Host = mailObject.smtpHost
        smtpMail.Port = mailObject.smtpPort
        smtpMail.EnableSsl = mailObject.smtpEnableSSL

        Try
            smtpMail.Send(mail)
        Catch serr As Exception
            Call LogManager.LogIt(System.Reflection.MethodBase.GetCurrentMethod.Name, serr.Message, serr.StackTrace)
        End Try
        mail.Dispose()
        smtpMail.Dispose()

    End Sub

    ''' <summary>
    ''' Keeps resources from ResourceManager.GetItems(True) whose status is exactly "Active" and
    ''' whose group is "Portfolio Administrator" or "Project Manager". On error it logs the
    ''' exception and returns whatever it had gathered so far, possibly nothing, and the caller goes
    ''' on without a complete list.
    ''' </summary>
    Private Function GetPMsAndAdmins() As List(Of ResourceItem)

        Dim PMsAndAdmins As New List(Of ResourceItem)

        Dim rman As New ResourceManager

        Try

            Dim allResources As List(Of ResourceItem) = rman.GetItems(True)

            For Each resource As ResourceItem In allResources
                If resource.ResourceStatus = "Active" And (resource.ResourceGroup = "Portfolio Administrator" Or resource.ResourceGroup = "Project Manager") Then
                    PMsAndAdmins.Add(resource)
                End If
            Next

        Catch ex As Exception
            Call LogManager.LogIt(System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
        End Try

        Return PMsAndAdmins

    End Function

    ''' <summary>
    ''' Sends one message with the address, subject and body the caller supplies. Unlike the methods
    ''' above, the sender is the SMTP username, and send failures are rethrown after logging.
    ''' </summary>
    Public Sub SendEmail(ByVal mailObject As MailItem,
                         ByVal _toAddress As String,
                         ByVal _toSubject As String,
                         ByVal _toBody As String)

        Dim mail As New MailMessage
        mail.From = New MailAddress(mailObject.smtpUsername)
        mail.To.Add(_toAddress)
        mail.Subject = _toSubject
        mail.Body = _toBody

        Dim smtpMail As New SmtpClient

        smtpMail.Credentials = New System.Net.NetworkCredential(mailObject.smtpUsername, mailObject.smtpPassword)
        smtpMail.Host = mailObject.smtpHost
        smtpMail.Port = mailObject.smtpPort
        smtpMail.EnableSsl = mailObject.smtpEnableSSL

        Try
            smtpMail.Send(mail)
        Catch ex As Exception
            Call LogManager.LogIt(System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try

    End Sub


End Class
