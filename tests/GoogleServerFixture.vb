Imports System.Configuration
Imports System.Diagnostics

''' <summary>
''' Starts the stand-in Google server on the port of the tests' settings, with a project manager's
''' and a team member's account, and stops it when the test class is done.
''' </summary>
Public Class GoogleServerFixture
    Implements IDisposable

    Public Const ManagerEmail As String = "pm@projectgoo.test"
    Public Const ManagerPassword As String = "pm-secret"
    Public Const MemberEmail As String = "tm@projectgoo.test"
    Public Const MemberPassword As String = "tm-secret"

    Private ReadOnly _server As Process

    Public Sub New()
        Dim port = New Uri(ConfigurationManager.AppSettings("ClientLoginURI")).Port
        Dim start As New ProcessStartInfo("mono", String.Format("GoogleServer.exe {0} {1}:{2} {3}:{4}", port, ManagerEmail, ManagerPassword, MemberEmail, MemberPassword))
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        start.RedirectStandardError = True
        start.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory
        _server = Process.Start(start)
        _server.StandardOutput.ReadLine()
        _server.BeginErrorReadLine()
        Try
            SignIn(ManagerEmail, ManagerPassword)
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    Public Shared Sub SignIn(ByVal email As String, ByVal password As String)
        Assert.True(New AuthManager().Authenticate(email, password, "PMBasicClient"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _server.Kill()
        _server.WaitForExit()
        Call New AuthManager().SignOut()
    End Sub

End Class

''' <summary>
''' The server after the Configurator's first run: the Config sheets are uploaded, so the lists
''' exist.
''' </summary>
Public Class SeededServerFixture
    Inherits GoogleServerFixture

    Public Sub New()
        Try
            Call New GoogleConfigurationManager().UploadConfigFiles()
        Catch
            Dispose()
            Throw
        End Try
    End Sub

End Class

''' <summary>
''' The settings are read-only, so a test that needs another value runs its code in a second
''' application domain with its own configuration file, and reads back what that code stored.
''' </summary>
Public Module OtherSettings

    Public Function RunWith(ByVal key As String, ByVal value As String, ByVal code As CrossAppDomainDelegate, ByVal ParamArray data() As String) As AppDomain
        Dim config = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", key & ".config")
        File.WriteAllText(config, String.Format("<configuration><appSettings><add key=""{0}"" value=""{1}"" /></appSettings></configuration>", key, value))
        Dim domain = AppDomain.CreateDomain(key, Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = config})
        For i = 0 To data.Length - 1
            domain.SetData("data" & i, data(i))
        Next
        domain.DoCallBack(code)
        Return domain
    End Function

End Module
