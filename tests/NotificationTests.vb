Imports System.Diagnostics
Imports System.Net.Sockets

''' <summary>
''' Mail goes to a real SMTP server on this machine (Debian's aiosmtpd), whose printout of each
''' message the tests read back.
''' </summary>
Public Class NotificationTests
    Implements IClassFixture(Of SeededServerFixture), IDisposable

    ''' <summary>
    ''' The fixed port the local server listens on; Mailbox(SmtpPort + 1) points one port higher,
    ''' where nothing listens, for the failure tests.
    ''' </summary>
    Private Const SmtpPort As Integer = 18025
    Private ReadOnly _smtp As Process
    ''' <summary>
    ''' Collects the server's printed output; it is filled on the process reader thread and read by
    ''' Received, so both sides lock it.
    ''' </summary>
    Private ReadOnly _printout As New Text.StringBuilder

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test signs in as the manager and starts
    ''' its own server; notifyNewEnterpriseResource mail is expected to come from that signed-in
    ''' account.
    ''' </summary>
    Public Sub New()
        GoogleServerFixture.SignIn(GoogleServerFixture.ManagerEmail, GoogleServerFixture.ManagerPassword)
        ' The Debugging handler prints each received message to standard output, and -u keeps
        ' Python from buffering it so lines arrive while the test waits.
        Dim start As New ProcessStartInfo("/usr/bin/python3", "-u -m aiosmtpd -n -c aiosmtpd.handlers.Debugging -l 127.0.0.1:" & SmtpPort)
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        _smtp = Process.Start(start)
        ' The handler is attached before BeginOutputReadLine so no printed line is missed.
        AddHandler _smtp.OutputDataReceived, Sub(s, e)
                                                 SyncLock _printout
                                                     _printout.AppendLine(e.Data)
                                                 End SyncLock
                                             End Sub
        _smtp.BeginOutputReadLine()
        ' Tries to connect up to 50 times, 100 ms apart (about five seconds), so no test sends
        ' before the server listens; if it never answers, the loop just ends and the sends fail
        ' later.
        For attempt = 1 To 50
            Try
                ' Only whether the connection opens matters, so it is closed at once.
                Using New TcpClient("127.0.0.1", SmtpPort)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Kill then WaitForExit, so the process has ended before the next test starts a server on the
    ''' same port.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _smtp.Kill()
        _smtp.WaitForExit()
    End Sub

    Private Shared Function Mailbox(Optional ByVal port As Integer = SmtpPort) As MailItem
        ' No SSL and an empty password suit the local server; only the port varies between
        ' callers.
        Return New MailItem With {.smtpUsername = "mailer@projectgoo.test", .smtpPassword = "", .smtpHost = "127.0.0.1", .smtpPort = port, .smtpEnableSSL = False}
    End Function

    ''' <summary>The messages received so far, once the server has printed the expected count.</summary>
    Private Function Received(ByVal count As Integer) As String()
        ' Polls for about five seconds; if the count never arrives, an empty array is returned so
        ' Assert.Single or a length check fails instead of hanging.
        For attempt = 1 To 50
            SyncLock _printout
                ' Text before the first separator is startup output, so Skip(1) drops it; two
                ' printed messages give three pieces and two results.
                Dim messages = _printout.ToString.Split(New String() {"---------- MESSAGE FOLLOWS ----------"}, StringSplitOptions.None).Skip(1).ToArray
                ' Every piece must already show END MESSAGE, so a message still being printed is
                ' not returned half done; more than count messages also passes, leaving the exact
                ' check to the caller.
                If messages.Length >= count AndAlso messages.All(Function(m) m.Contains("END MESSAGE")) Then Return messages
            End SyncLock
            Threading.Thread.Sleep(100)
        Next
        Return New String() {}
    End Function

    Private Shared Function Resource(ByVal name As String, ByVal email As String, ByVal group As String, ByVal status As String) As ResourceItem
        ' Only name, email, group and status vary; the other fields are fixed blanks, zeros and
        ' the Standard calendar.
        Return New ResourceItem With {.ResourceName = name, .ResourceEmail = email, .ResourcePhone = "", .ResourceIM = "", .ResourceType = "Work",
            .ResourceInitials = "", .ResourceGroup = group, .ResourceStdRate = 0, .ResourceOvtRate = 0, .CostUse = 0, .BaseCalendar = "Standard", .ResourceStatus = status}
    End Function

    <Fact>
    Public Sub NewResourcesGetTheirGroupsMailAndManagersAreAskedToShare()
        Dim resources As New ResourceManager
        ' An active administrator, an inactive manager and the new manager are saved, so the
        ' manager mail can be checked to list only active administrators other than the recipient.
        resources.SaveItem(Resource("Ada Admin", "ada@projectgoo.test", "Portfolio Administrator", "Active"), "")
        resources.SaveItem(Resource("Ian Idle", "ian@projectgoo.test", "Project Manager", "Inactive"), "")
        Dim newManager = Resource("Max Manager", "max@projectgoo.test", "Project Manager", "Active")
        resources.SaveItem(newManager, "")
        resources.GetItems(False)

        Dim notifier As New NotificationManager
        ' A team member gets exactly one mail, addressed to them and sent from the signed-in
        ' manager.
        Assert.True(notifier.notifyNewEnterpriseResource(Resource("Tim Team", "tim@projectgoo.test", "Team Member", "Active"), Mailbox()))
        Dim teamMail = Assert.Single(Received(1))
        Assert.Contains("To: tim@projectgoo.test", teamMail)
        Assert.Contains("From: " & GoogleServerFixture.ManagerEmail, teamMail)
        Assert.Contains("ProjectGoo Team Client", teamMail)

        Assert.True(notifier.notifyNewEnterpriseResource(newManager, Mailbox()))
        ' The printout is never cleared within a test, so mails(0) is still the team member's
        ' mail; the new manager adds mails(1), their own client mail, and mails(2), the
        ' calendar-share request to the administrator.
        Dim mails = Received(3)
        Assert.Equal(3, mails.Length)
        Assert.Contains("ProjectGoo ProjectManager Client", mails(1))
        Assert.Contains("Ada Admin ( ada@projectgoo.test )", mails(1))
        Assert.DoesNotContain("Max Manager ( max@projectgoo.test )", mails(1))
        Assert.DoesNotContain("ian@projectgoo.test", mails(1))
        Assert.Contains("To: ada@projectgoo.test", mails(2))
        Assert.Contains("Please Share Your Calendar", mails(2))
    End Sub

    <Fact>
    Public Sub UnreachableServerIsReportedNotThrown()
        Dim notifier As New NotificationManager
        ' With no server on that port the failure comes back as False rather than an exception.
        Assert.False(notifier.notifyNewEnterpriseResource(Resource("Tim Team", "tim@projectgoo.test", "Team Member", "Active"), Mailbox(SmtpPort + 1)))
    End Sub

    <Fact>
    Public Sub SendEmailSendsFromTheSmtpUserAndThrowsWhenItFails()
        Dim notifier As New NotificationManager
        ' SendEmail uses the SMTP username as the sender, not the signed-in account.
        notifier.SendEmail(Mailbox(), "ada@projectgoo.test", "Status", "All on track")
        Dim mail = Assert.Single(Received(1))
        Assert.Contains("From: mailer@projectgoo.test", mail)
        Assert.Contains("Subject: Status", mail)
        Assert.Contains("All on track", mail)

        ' Unlike notifyNewEnterpriseResource, SendEmail lets the connection failure reach the
        ' caller.
        Assert.ThrowsAny(Of Exception)(Sub() notifier.SendEmail(Mailbox(SmtpPort + 1), "ada@projectgoo.test", "Status", "lost"))
    End Sub

End Class
