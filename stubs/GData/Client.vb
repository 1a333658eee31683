' Stands in for the Google GData .NET client (namespaces Google.GData.Client, .Client.ResumableUpload and
' .Extensions): only the members ProjectGoo calls. It speaks Atom over HTTP to the address it is given.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml

Namespace Google.GData.Client

    Friend Module AtomXml
        Public ReadOnly Atom As XNamespace = "http://www.w3.org/2005/Atom"
        Public ReadOnly Gd As XNamespace = "http://schemas.google.com/g/2005"
        Public ReadOnly BatchNs As XNamespace = "http://schemas.google.com/gdata/batch"
        Public ReadOnly App As XNamespace = "http://www.w3.org/2007/app"
        Public ReadOnly Gsx As XNamespace = "http://schemas.google.com/spreadsheets/2006/extended"
        Public ReadOnly GCal As XNamespace = "http://schemas.google.com/gCal/2005"

        Public Function ToRfc(d As Date) As String
            Return d.ToUniversalTime.ToString("yyyy-MM-dd'T'HH:mm:ss.fff'Z'", Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Function FromRfc(s As String) As Date
            If String.IsNullOrEmpty(s) Then Return Date.MinValue
            Return XmlConvert.ToDateTime(s, XmlDateTimeSerializationMode.Local)
        End Function

        Public Function Attr(e As XElement, name As String) As String
            If e Is Nothing OrElse e.Attribute(name) Is Nothing Then Return Nothing
            Return e.Attribute(name).Value
        End Function

        Public Function Text(e As XElement, name As XName) As String
            Dim c = e.Element(name)
            Return If(c Is Nothing, Nothing, c.Value)
        End Function

        Public Function Bytes(x As XElement) As Byte()
            x.SetAttributeValue(XNamespace.Xmlns + "gd", Gd.NamespaceName)
            x.SetAttributeValue(XNamespace.Xmlns + "batch", BatchNs.NamespaceName)
            x.SetAttributeValue(XNamespace.Xmlns + "gsx", Gsx.NamespaceName)
            x.SetAttributeValue(XNamespace.Xmlns + "gCal", GCal.NamespaceName)
            Return Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""UTF-8""?>" & x.ToString(SaveOptions.DisableFormatting))
        End Function
    End Module

    ''' <summary>Base of the three services: holds the token and sends every request.</summary>
    Public Class Service
        Private _token As String

        ''' <summary>
        ''' The application name is ignored in this stub, while the GData client keeps it and sends
        ''' it with each request's user agent.
        ''' </summary>
        Public Sub New(applicationName As String)
        End Sub

        Public Sub SetAuthenticationToken(token As String)
            _token = token
        End Sub

        Friend Overridable Function NewFeed() As AtomFeed
            Return New AtomFeed
        End Function

        ''' <summary>Sends one request with the sign-in token; returns the parsed Atom answer, or Nothing for an empty one.</summary>
        Friend Function Send(method As String, uri As String, body As Byte(), contentType As String, Optional slug As String = Nothing) As XElement
            Dim req As HttpWebRequest = WebRequest.Create(uri)
            req.Method = method
            req.Headers.Add(HttpRequestHeader.Authorization, "GoogleLogin auth=" & _token)
            req.Headers.Add("GData-Version", "2")
            If slug IsNot Nothing Then req.Headers.Add("Slug", System.Uri.EscapeDataString(slug))
            If body IsNot Nothing Then
                req.ContentType = contentType
                req.ContentLength = body.Length
                Using s = req.GetRequestStream()
                    s.Write(body, 0, body.Length)
                End Using
            End If
            Dim answer As String
            Try
                Using resp = req.GetResponse(), sr As New StreamReader(resp.GetResponseStream())
                    answer = sr.ReadToEnd()
                End Using
            Catch ex As WebException When ex.Response IsNot Nothing
                Using sr As New StreamReader(ex.Response.GetResponseStream())
                    Throw New WebException(method & " " & uri & " failed: " & CInt(DirectCast(ex.Response, HttpWebResponse).StatusCode) & " " & sr.ReadToEnd(), ex, ex.Status, Nothing)
                End Using
            End Try
            If String.IsNullOrWhiteSpace(answer) Then Return Nothing
            Return XElement.Parse(answer)
        End Function

        Friend Function QueryFeed(query As FeedQuery, feed As AtomFeed) As AtomFeed
            feed.Load(Send("GET", query.BuildUri(), Nothing, Nothing), Me)
            Return feed
        End Function

        ''' <summary>Posts the entries as one batch feed; each answered entry carries its BatchData.Status.</summary>
        Public Function Batch(feed As AtomFeed, batchUri As Uri) As AtomFeed
            Dim x As New XElement(Atom + "feed")
            Dim n As Integer = 0
            For Each e As AtomEntry In feed.Entries
                n += 1
                If e.BatchData Is Nothing Then e.BatchData = New GDataBatchEntryData(GDataBatchOperationType.insert)
                If String.IsNullOrEmpty(e.BatchData.Id) Then e.BatchData.Id = n.ToString
                x.Add(e.ToXml())
            Next
            Dim result = NewFeed()
            result.Load(Send("POST", batchUri.AbsoluteUri, Bytes(x), "application/atom+xml"), Me)
            Return result
        End Function
    End Class

    Public Class FeedQuery
        Private ReadOnly _base As String

        Public Sub New(baseUri As String)
            _base = baseUri
        End Sub

        ''' <summary>Kept as a plain property: the stand-in server speaks plain HTTP.</summary>
        Public Property UseSSL As Boolean
        Public Property Query As String
        Public Property NumberToRetrieve As Integer

        Friend Overridable Sub AddParameters(p As List(Of String))
            If Not String.IsNullOrEmpty(Query) Then p.Add("q=" & Uri.EscapeDataString(Query))
            If NumberToRetrieve > 0 Then p.Add("max-results=" & NumberToRetrieve)
        End Sub

        ''' <summary>
        ''' UseSSL is never read when the address is built, so the query keeps whatever scheme
        ''' baseUri has; in the GData client, setting UseSSL makes the query go over https.
        ''' </summary>
        Friend Function BuildUri() As String
            Dim p As New List(Of String)
            AddParameters(p)
            If p.Count = 0 Then Return _base
            Return _base & If(_base.Contains("?"), "&", "?") & String.Join("&", p)
        End Function
    End Class

    Public Class AtomFeed
        Friend Service As Service
        Public ReadOnly Property Entries As New AtomEntryCollection
        ''' <summary>The batch address of the feed.</summary>
        Public Property Batch As String
        ''' <summary>The address new entries are posted to.</summary>
        Public Property Post As String

        Friend Sub New()
        End Sub

        ''' <summary>An empty feed that posts and batches where sourceFeed does.</summary>
        Public Sub New(sourceFeed As AtomFeed)
            Service = sourceFeed.Service
            Batch = sourceFeed.Batch
            Post = sourceFeed.Post
        End Sub

        Friend Overridable Function NewEntry() As AtomEntry
            Return New AtomEntry
        End Function

        Friend Sub Load(x As XElement, svc As Service)
            Service = svc
            For Each l In x.Elements(Atom + "link")
                Select Case Attr(l, "rel")
                    Case "http://schemas.google.com/g/2005#post" : Post = Attr(l, "href")
                    Case "http://schemas.google.com/g/2005#batch" : Batch = Attr(l, "href")
                End Select
            Next
            For Each e In x.Elements(Atom + "entry")
                Dim entry = NewEntry()
                entry.Load(e, svc)
                Entries.Add(entry)
            Next
        End Sub

        ''' <summary>POSTs the entry to the feed and returns the entry the server stored.</summary>
        Public Function Insert(entry As AtomEntry) As AtomEntry
            Dim result = NewEntry()
            result.Load(Service.Send("POST", Post, Bytes(entry.ToXml()), "application/atom+xml"), Service)
            Return result
        End Function
    End Class

    Public Class AtomEntryCollection
        Inherits List(Of AtomEntry)
    End Class

    Public Class AtomEntry
        Friend Service As Service
        Public Property Id As New AtomId
        Public Property Title As New AtomTextConstruct
        Public Property Content As New AtomContent
        Public ReadOnly Property Authors As New List(Of AtomPerson)
        Public ReadOnly Property Links As New List(Of AtomLink)
        Public Property IsDraft As Boolean
        Public Property Published As Date
        Public Property BatchData As GDataBatchEntryData

        Public ReadOnly Property AlternateUri As AtomUri
            Get
                Return LinkHref("alternate")
            End Get
        End Property

        Private Function LinkHref(rel As String) As AtomUri
            Dim l = Links.FirstOrDefault(Function(k) k.Rel = rel)
            Return If(l Is Nothing, Nothing, l.HRef)
        End Function

        ''' <summary>PUTs the entry to its edit link and takes back what the server stored.</summary>
        Public Function Update() As AtomEntry
            Load(Service.Send("PUT", LinkHref("edit").ToString, Bytes(ToXml()), "application/atom+xml"), Service)
            Return Me
        End Function

        Public Sub Delete()
            Service.Send("DELETE", LinkHref("edit").ToString, Nothing, Nothing)
        End Sub

        Friend Sub Load(x As XElement, svc As Service)
            Service = svc
            Id = New AtomId(Text(x, Atom + "id"))
            Title = New AtomTextConstruct With {.Text = Text(x, Atom + "title")}
            Content = New AtomContent With {.Content = Text(x, Atom + "content")}
            Published = FromRfc(Text(x, Atom + "published"))
            Authors.Clear()
            For Each a In x.Elements(Atom + "author")
                Authors.Add(New AtomPerson With {.Name = Text(a, Atom + "name"), .Email = Text(a, Atom + "email")})
            Next
            Links.Clear()
            For Each l In x.Elements(Atom + "link")
                Links.Add(New AtomLink With {.Rel = Attr(l, "rel"), .HRef = New AtomUri(Attr(l, "href"))})
            Next
            Dim control = x.Element(App + "control")
            IsDraft = control IsNot Nothing AndAlso Text(control, App + "draft") = "yes"
            Dim status = x.Element(BatchNs + "status")
            If status IsNot Nothing OrElse x.Element(BatchNs + "id") IsNot Nothing Then
                BatchData = New GDataBatchEntryData With {.Id = Text(x, BatchNs + "id")}
                If status IsNot Nothing Then BatchData.Status = New GDataBatchStatus With {.Code = CInt(Attr(status, "code")), .Reason = Attr(status, "reason")}
            End If
            ReadXml(x)
        End Sub

        Friend Function ToXml() As XElement
            Dim x As New XElement(Atom + "entry")
            If Not String.IsNullOrEmpty(Id.AbsoluteUri) Then x.Add(New XElement(Atom + "id", Id.AbsoluteUri))
            If Published <> Date.MinValue Then x.Add(New XElement(Atom + "published", ToRfc(Published)))
            If Title.Text IsNot Nothing Then x.Add(New XElement(Atom + "title", New XAttribute("type", "text"), Title.Text))
            If Content.Content IsNot Nothing Then x.Add(New XElement(Atom + "content", New XAttribute("type", "text"), Content.Content))
            For Each a In Authors
                x.Add(New XElement(Atom + "author", New XElement(Atom + "name", If(a.Name, a.Email)), New XElement(Atom + "email", a.Email)))
            Next
            If IsDraft Then x.Add(New XElement(App + "control", New XElement(App + "draft", "yes")))
            If BatchData IsNot Nothing Then
                x.Add(New XElement(BatchNs + "operation", New XAttribute("type", BatchData.Type.ToString)))
                If BatchData.Id IsNot Nothing Then x.Add(New XElement(BatchNs + "id", BatchData.Id))
            End If
            WriteXml(x)
            Return x
        End Function

        ''' <summary>Reads the elements a kind of entry adds.</summary>
        Friend Overridable Sub ReadXml(x As XElement)
        End Sub

        ''' <summary>Writes the elements a kind of entry adds.</summary>
        Friend Overridable Sub WriteXml(x As XElement)
        End Sub
    End Class

    Public Class AtomUri
        Public Sub New(value As String)
            Content = value
        End Sub
        Public Property Content As String
        Public Overrides Function ToString() As String
            Return Content
        End Function
    End Class

    Public Class AtomId
        Inherits AtomUri
        Public Sub New()
            MyBase.New(Nothing)
        End Sub
        Public Sub New(value As String)
            MyBase.New(value)
        End Sub
        Public ReadOnly Property AbsoluteUri As String
            Get
                Return Content
            End Get
        End Property
    End Class

    Public Class AtomLink
        Public Property Rel As String
        Public Property HRef As AtomUri
    End Class

    Public Class AtomTextConstruct
        Public Property Text As String
    End Class

    Public Class AtomContent
        Public Property Content As String
    End Class

    Public Class AtomPerson
        Public Property Name As String
        Public Property Email As String
    End Class

    Public Enum GDataBatchOperationType
        insert
        update
        delete
    End Enum

    Public Class GDataBatchStatus
        Public Property Code As Integer
        Public Property Reason As String
    End Class

    Public Class GDataBatchEntryData
        Public Sub New()
        End Sub
        Public Sub New(type As GDataBatchOperationType)
            Me.Type = type
        End Sub
        Public Property Type As GDataBatchOperationType
        Public Property Id As String
        Public Property Status As New GDataBatchStatus
    End Class

End Namespace

Namespace Google.GData.Client.ResumableUpload

    ''' <summary>Placeholder: the project imports this namespace but calls nothing in it.</summary>
    Public NotInheritable Class UploadNotUsed
        Private Sub New()
        End Sub
    End Class

End Namespace

Namespace Google.GData.Extensions

    Public Class Who
        Public Property Rel As String
        Public Property Email As String
    End Class

    Public Class [When]
        Public Property StartTime As Date
        Public Property EndTime As Date
    End Class

    Public Class Where
        Public Property Rel As String
        Public Property ValueString As String
    End Class

    Public Class Reminder
        Public Enum ReminderMethod
            unspecified
            alert
            email
            sms
        End Enum
        Public Property Method As ReminderMethod
        Public Property Minutes As Integer
    End Class

    Public Class FeedLink
        Public Property Href As String
    End Class

    Public Class Comments
        Public Property FeedLink As New FeedLink
    End Class

End Namespace
