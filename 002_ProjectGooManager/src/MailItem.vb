''' <summary>
''' The SMTP account mail is sent through.
''' </summary>
Public Class MailItem

    Public Property smtpUsername As String
    Public Property smtpPassword As String
    Public Property smtpHost As String
    Public Property smtpPort As Integer
    Public Property smtpEnableSSL As Boolean

End Class
