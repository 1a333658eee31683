Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web

''' <summary>
''' Signs in to the document, spreadsheet and calendar services with ClientLogin. The state is
''' shared, so every new instance sees the sign-in and the resource set by Helpers.
''' </summary>
Public Class AuthManager

    ''' <summary>
    ''' All six fields are Shared, so every AuthManager instance reads and writes the same sign-in;
    ''' Authenticate sets them together and SignOut clears them together.
    ''' </summary>
    Private Shared _docAuthToken As String
    Private Shared _spreadsheetAuthToken As String
    Private Shared _calAuthToken As String
    ''' <summary>
    ''' IsAuthenticated is based only on this field, so the tokens matter only once the user name
    ''' has been stored.
    ''' </summary>
    Private Shared _username As String
    Private Shared _resourceName As String
    Private Shared _resourceGroup As String

    Public ReadOnly Property DocAuthToken() As String
        Get
            Return _docAuthToken
        End Get
    End Property

    Public ReadOnly Property SpreadsheetAuthToken() As String
        Get
            Return _spreadsheetAuthToken
        End Get
    End Property

    Public ReadOnly Property CalAuthToken() As String
        Get
            Return _calAuthToken
        End Get
    End Property

    ''' <summary>
    ''' The signed-in account's e-mail.
    ''' </summary>
    Public ReadOnly Property Username() As String
        Get
            Return _username
        End Get
    End Property

    Public ReadOnly Property IsAuthenticated() As Boolean
        Get
            ' Nothing and an empty string both count as signed out.
            Return Not String.IsNullOrEmpty(_username)
        End Get
    End Property

    Public Property ResourceName() As String
        Get
            Return _resourceName
        End Get
        Set(ByVal value As String)
            _resourceName = value
        End Set
    End Property

    Public Property ResourceGroup() As String
        Get
            Return _resourceGroup
        End Get
        Set(ByVal value As String)
            _resourceGroup = value
        End Set
    End Property

    ''' <summary>
    ''' Asks one token for each service. Returns False, and keeps the earlier sign-in, when any
    ''' of them is refused.
    ''' </summary>
    Public Function Authenticate(ByVal user As String, ByVal password As String, ByVal clientType As String) As Boolean
        Try
            ' The tokens are requested one at a time, for writely, wise and cl. If any request
            ' throws, the Catch is reached before any shared field changes, so a partial set of
            ' tokens is never stored.
            Dim docToken As String = GetClientLoginToken(user, password, "writely", clientType)
            Dim spreadsheetToken As String = GetClientLoginToken(user, password, "wise", clientType)
            Dim calToken As String = GetClientLoginToken(user, password, "cl", clientType)

            ' These fields are written only after all three tokens have come back.
            _docAuthToken = docToken
            _spreadsheetAuthToken = spreadsheetToken
            _calAuthToken = calToken
            _username = user
            ' The resource name and group belonged to the previous account, so they are cleared
            ' here. Helpers.SetAuthenticatedUserResourceGroup fills them in again for the new
            ' user.
            _resourceName = Nothing
            _resourceGroup = Nothing
            Return True
        Catch ex As Exception
            ' A refused account, a network failure or a missing Auth line is logged here and
            ' reported only as False; the exception is not passed on.
            LogManager.LogIt(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Return False
        End Try
    End Function

    Public Sub SignOut()
        _docAuthToken = Nothing
        _spreadsheetAuthToken = Nothing
        _calAuthToken = Nothing
        _username = Nothing
        _resourceName = Nothing
        _resourceGroup = Nothing
    End Sub

    ''' <summary>
    ''' Posts the account to the ClientLoginURI address and returns the Auth value of the answer.
    ''' A refused account throws a WebException.
    ''' </summary>
    Private Function GetClientLoginToken(ByVal user As String, ByVal password As String, ByVal service As String, ByVal source As String) As String
        ' The sign-in address is read from the application settings on every call. The WebRequest
        ' result is converted implicitly to HttpWebRequest.
        Dim _httpwebrequest As HttpWebRequest = WebRequest.Create(ConfigurationManager.AppSettings("ClientLoginURI"))
        _httpwebrequest.Method = "POST"
        _httpwebrequest.ContentType = "application/x-www-form-urlencoded"

        ' The user, password and source are URL-encoded. The service code is sent as given, since
        ' Authenticate passes only fixed codes.
        Dim _body As Byte() = Encoding.UTF8.GetBytes("accountType=GOOGLE&Email=" & HttpUtility.UrlEncode(user) & "&Passwd=" & HttpUtility.UrlEncode(password) & _
                                                    "&service=" & service & "&source=" & HttpUtility.UrlEncode(source))
        Dim _postStream As Stream = _httpwebrequest.GetRequestStream()
        _postStream.Write(_body, 0, _body.Length)
        _postStream.Close()

        Dim _response As HttpWebResponse = _httpwebrequest.GetResponse()
        Dim _sr As New StreamReader(_response.GetResponseStream)
        Dim _answer As String = _sr.ReadToEnd
        _sr.Close()
        _response.Close()

        ' The answer is a list of key=value lines. For "SID=x\nLSID=y\nAuth=abc\n" this returns
        ' "abc", and Trim drops a trailing CR when the lines end in CRLF.
        For Each _line As String In _answer.Split(ControlChars.Lf)
            If _line.StartsWith("Auth=") Then
                Return _line.Substring(5).Trim
            End If
        Next
        ' This is reached when no line starts with "Auth=". Authenticate catches the exception and
        ' returns False.
        Throw New Exception("No Auth Token Returned")
    End Function

End Class
