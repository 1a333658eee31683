' Stands in for Google's sign-in (ClientLogin), Spreadsheets, Documents and Calendar servers: a small Atom server
' on HttpListener, bound to 127.0.0.1, that keeps everything the clients write in memory while it runs.
' A document's link (docs/{key}) is served without a token, as a signed-in browser sees it; every other route checks it.
' Usage: GoogleServer.exe PORT email:password [email:password ...]
Imports System.Collections.Specialized
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports System.Xml

Module GoogleServer

    ReadOnly Atom As XNamespace = "http://www.w3.org/2005/Atom"
    ReadOnly Gd As XNamespace = "http://schemas.google.com/g/2005"
    ReadOnly BatchNs As XNamespace = "http://schemas.google.com/gdata/batch"
    ReadOnly Gs As XNamespace = "http://schemas.google.com/spreadsheets/2006"
    ReadOnly Gsx As XNamespace = "http://schemas.google.com/spreadsheets/2006/extended"
    ReadOnly GAcl As XNamespace = "http://schemas.google.com/acl/2007"
    ReadOnly GCal As XNamespace = "http://schemas.google.com/gCal/2005"
    Const PostRel = "http://schemas.google.com/g/2005#post"
    Const BatchRel = "http://schemas.google.com/g/2005#batch"

    Class Doc
        Public Key, Title, Owner, Kind, ContentType As String
        Public Data As Byte() = {}
        Public Published, Updated As Date
        Public Acl As New List(Of Rule)
        Public Folders As New HashSet(Of String)
        Public Sheets As New List(Of Sheet)
    End Class

    Class Rule
        Public Key, Role, Email As String
    End Class

    Class Sheet
        Public Key, Title As String
        Public Updated As Date
        Public Columns As New List(Of String)
        Public Rows As New List(Of Row)
    End Class

    Class Row
        Public Key As String
        Public Updated As Date
        Public Cells As New Dictionary(Of String, String)
    End Class

    Class CalEvent
        Public Key, Creator, Title, Content As String
        Public Published, Updated As Date
        ''' <summary>The gd: and gCal: elements the client sent (when, where, who, reminder, notifications).</summary>
        Public Extras As New List(Of XElement)
        Public Comments As New List(Of Comment)
    End Class

    Class Comment
        Public Key, Author, Title, Content As String
        Public Published As Date
    End Class

    Class Req
        Public Method, User, ContentType, Slug, Auth As String
        Public Query As Dictionary(Of String, String)
        Public Body As Byte()
        Function Q(name As String) As String
            Dim v As String = Nothing
            Query.TryGetValue(name, v)
            Return v
        End Function
        Function Xml() As XElement
            Return XElement.Parse(Encoding.UTF8.GetString(Body))
        End Function
    End Class

    Class Reply
        Public Code As Integer, Type As String, Data As Byte()
    End Class

    Class Fault
        Inherits Exception
        Public Code As Integer
        Sub New(code As Integer, message As String)
            MyBase.New(message)
            Me.Code = code
        End Sub
    End Class

    Dim Base As String
    ReadOnly Accounts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    ReadOnly Tokens As New Dictionary(Of String, String)
    ReadOnly Docs As New List(Of Doc)
    ReadOnly Events As New List(Of CalEvent)
    ReadOnly Lock As New Object
    Dim LastKey As Integer

    Sub Main(args As String())
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: GoogleServer.exe PORT email:password [email:password ...]")
            Environment.Exit(2)
        End If
        Base = "http://127.0.0.1:" & CInt(args(0))
        For Each a In args.Skip(1)
            Dim i = a.IndexOf(":"c)
            Accounts(a.Substring(0, i)) = a.Substring(i + 1)
        Next
        Dim listener As New HttpListener
        listener.Prefixes.Add(Base & "/")
        listener.Start()
        Console.WriteLine("Listening on " & Base & "/")
        Do
            ThreadPool.QueueUserWorkItem(AddressOf Handle, listener.GetContext())
        Loop
    End Sub

    Sub Handle(state As Object)
        Dim ctx = DirectCast(state, HttpListenerContext)
        Dim rep As Reply
        Try
            Dim raw = ctx.Request.RawUrl, qi = raw.IndexOf("?"c)
            Dim r As New Req With {.Method = ctx.Request.HttpMethod, .ContentType = If(ctx.Request.ContentType, ""),
                .Slug = ctx.Request.Headers("Slug"), .Auth = ctx.Request.Headers("Authorization"),
                .Query = ParseForm(If(qi < 0, "", raw.Substring(qi + 1)))}
            Using ms As New MemoryStream
                ctx.Request.InputStream.CopyTo(ms)
                r.Body = ms.ToArray
            End Using
            Dim seg = If(qi < 0, raw, raw.Substring(0, qi)).Trim("/"c).Split("/"c).Select(Function(s) Uri.UnescapeDataString(s)).ToArray
            SyncLock Lock
                rep = Route(r, seg)
            End SyncLock
        Catch f As Fault
            rep = TextReply(f.Code, f.Message)
        Catch ex As XmlException
            rep = TextReply(400, ex.Message)
        Catch ex As Exception
            rep = TextReply(500, ex.ToString)
        End Try
        If rep.Code >= 400 Then Console.Error.WriteLine(ctx.Request.HttpMethod & " " & ctx.Request.RawUrl & " -> " & rep.Code & " " & Encoding.UTF8.GetString(rep.Data))
        Try
            ' No keep-alive: a client that idles between calls never reuses a connection the listener has dropped.
            ctx.Response.KeepAlive = False
            ctx.Response.StatusCode = rep.Code
            ctx.Response.ContentType = rep.Type
            ctx.Response.ContentLength64 = rep.Data.Length
            ctx.Response.OutputStream.Write(rep.Data, 0, rep.Data.Length)
            ctx.Response.Close()
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        End Try
    End Sub

    ''' <summary>True when "METHOD path/with/*" fits the request; the * segments are returned in v.</summary>
    Function M(r As Req, seg As String(), spec As String, ByRef v As String()) As Boolean
        Dim parts = spec.Split(" "c)
        Dim p = parts(1).Split("/"c)
        If parts(0) <> r.Method OrElse p.Length <> seg.Length Then Return False
        Dim caps As New List(Of String)
        For i = 0 To p.Length - 1
            If p(i) = "*" Then
                caps.Add(seg(i))
            ElseIf p(i) <> seg(i) Then
                Return False
            End If
        Next
        v = caps.ToArray
        Return True
    End Function

    Function Route(r As Req, seg As String()) As Reply
        Dim v As String() = Nothing
        If M(r, seg, "POST accounts/ClientLogin", v) Then Return Login(r)
        ' A document's link opens in a browser, which sends no token: it is served by its key alone.
        If M(r, seg, "GET docs/*", v) Then
            Dim d = Docs.FirstOrDefault(Function(x) x.Key = v(0))
            If d Is Nothing Then Throw New Fault(404, "No such document")
            Return New Reply With {.Code = 200, .Type = d.ContentType, .Data = d.Data}
        End If
        ' Any Authorization header that holds auth= is accepted, whatever its scheme. Google's
        ' servers take a ClientLogin token only in the GoogleLogin auth= form.
        If r.Auth Is Nothing OrElse r.Auth.IndexOf("auth=") < 0 OrElse
           Not Tokens.TryGetValue(r.Auth.Substring(r.Auth.IndexOf("auth=") + 5).Trim.Trim(""""c), r.User) Then
            Throw New Fault(401, "Token invalid")
        End If
        ' Spreadsheets
        If M(r, seg, "GET feeds/spreadsheets/private/full", v) Then Return Spreadsheets(r)
        If M(r, seg, "GET feeds/worksheets/*/private/full", v) Then Return Worksheets(r, v(0))
        If M(r, seg, "GET feeds/list/*/*/private/full", v) Then Return ListRows(r, v(0), v(1))
        If M(r, seg, "POST feeds/list/*/*/private/full", v) Then Return SaveRow(r, v(0), v(1), Nothing)
        If M(r, seg, "PUT feeds/list/*/*/private/full/*", v) Then Return SaveRow(r, v(0), v(1), v(2))
        If M(r, seg, "DELETE feeds/list/*/*/private/full/*", v) Then Return DeleteRow(r, v(0), v(1), v(2))
        ' Documents, folders, ACL
        If M(r, seg, "GET feeds/documents/private/full", v) Then Return ListDocs(r, False)
        If M(r, seg, "GET feeds/documents/private/full/-/folder", v) Then Return ListDocs(r, True)
        If M(r, seg, "POST feeds/documents/private/full", v) Then Return CreateDoc(r)
        If M(r, seg, "PUT feeds/documents/private/full/*", v) Then Return RenameDoc(r, v(0))
        If M(r, seg, "DELETE feeds/documents/private/full/*", v) Then Return DeleteDoc(r, v(0))
        If M(r, seg, "GET feeds/folders/private/full/*", v) Then Return FolderContents(r, v(0))
        If M(r, seg, "POST feeds/folders/private/full/*", v) Then Return MoveIntoFolder(r, v(0))
        If M(r, seg, "GET feeds/acl/private/full/*", v) Then Return ListRules(r, v(0))
        If M(r, seg, "POST feeds/acl/private/full/*", v) Then Return AddRule(r, v(0))
        If M(r, seg, "DELETE feeds/acl/private/full/*/*", v) Then Return DeleteRule(r, v(0), v(1))
        ' Calendar
        If M(r, seg, "GET calendar/feeds/*/private/full", v) Then Return ListEvents(r, v(0))
        If M(r, seg, "POST calendar/feeds/*/private/full", v) Then Return InsertEvent(r, v(0))
        If M(r, seg, "POST calendar/feeds/*/private/full/batch", v) Then Return BatchEvents(r, v(0))
        If M(r, seg, "GET calendar/feeds/*/private/full/*/comments", v) Then Return ListComments(r, v(0), v(1))
        If M(r, seg, "POST calendar/feeds/*/private/full/*/comments", v) Then Return AddComment(r, v(0), v(1))
        Throw New Fault(404, "Not found")
    End Function

    ' ---- sign-in ----

    Function Login(r As Req) As Reply
        ' Only Email and Passwd are read: the service, accountType and source fields that
        ' ClientLogin takes are ignored. So one token here opens every route, while a Google
        ' ClientLogin token is tied to the service it was requested for.
        Dim f = ParseForm(Encoding.UTF8.GetString(r.Body))
        Dim email As String = Nothing, pass As String = Nothing, known As String = Nothing
        f.TryGetValue("Email", email)
        f.TryGetValue("Passwd", pass)
        If email Is Nothing OrElse Not Accounts.TryGetValue(email, known) OrElse known <> pass Then
            Return TextReply(403, "Error=BadAuthentication" & vbLf)
        End If
        Dim token = Guid.NewGuid.ToString("N") & Guid.NewGuid.ToString("N")
        ' Tokens stay valid until the process exits, unlike ClientLogin tokens issued by Google,
        ' which lapse after a time.
        Tokens(token) = email
        Return TextReply(200, "SID=" & Guid.NewGuid.ToString("N") & vbLf & "LSID=" & Guid.NewGuid.ToString("N") & vbLf & "Auth=" & token & vbLf)
    End Function

    ' ---- spreadsheets ----

    Function Spreadsheets(r As Req) As Reply
        Dim feed = Base & "/feeds/spreadsheets/private/full"
        Return AtomReply(FeedXml(feed, "Available Spreadsheets", Visible(r).Where(Function(d) d.Kind = "spreadsheet").Select(
            Function(d)
                Dim ws = Base & "/feeds/worksheets/" & d.Key & "/private/full"
                Return EntryXml(feed & "/" & d.Key, d.Title, d.Published, d.Updated, d.Owner,
                    New XElement(Atom + "content", New XAttribute("type", "application/atom+xml;type=feed"), New XAttribute("src", ws)),
                    Link("http://schemas.google.com/spreadsheets/2006#worksheetsfeed", ws), Link("alternate", Base & "/docs/" & d.Key, "text/html"), Link("self", feed & "/" & d.Key))
            End Function)))
    End Function

    Function Worksheets(r As Req, key As String) As Reply
        Dim d = FindDoc(r, key, False)
        Dim feed = Base & "/feeds/worksheets/" & d.Key & "/private/full"
        Return AtomReply(FeedXml(feed, d.Title, d.Sheets.Select(
            Function(s) EntryXml(feed & "/" & s.Key, s.Title, d.Published, s.Updated, Nothing,
                Link("http://schemas.google.com/spreadsheets/2006#listfeed", ListUrl(d, s)), Link("self", feed & "/" & s.Key),
                New XElement(Gs + "rowCount", s.Rows.Count + 1), New XElement(Gs + "colCount", s.Columns.Count)))))
    End Function

    Function ListUrl(d As Doc, s As Sheet) As String
        Return Base & "/feeds/list/" & d.Key & "/" & s.Key & "/private/full"
    End Function

    Function FindSheet(d As Doc, key As String) As Sheet
        Dim s = d.Sheets.FirstOrDefault(Function(x) x.Key = key)
        If s Is Nothing Then Throw New Fault(404, "No such worksheet")
        Return s
    End Function

    Function Cell(row As Row, column As String) As String
        Dim v As String = Nothing
        row.Cells.TryGetValue(column, v)
        Return If(v, "")
    End Function

    ''' <summary>q: any cell contains the text; sq: column=value; reverse=true: last row first.</summary>
    Function ListRows(r As Req, key As String, sheetKey As String) As Reply
        Dim d = FindDoc(r, key, False), s = FindSheet(d, sheetKey)
        Dim rows As IEnumerable(Of Row) = s.Rows
        Dim q = r.Q("q"), sq = r.Q("sq")
        If Not String.IsNullOrEmpty(q) Then rows = rows.Where(Function(x) x.Cells.Values.Any(Function(c) c IsNot Nothing AndAlso c.IndexOf(q, StringComparison.OrdinalIgnoreCase) >= 0))
        If Not String.IsNullOrEmpty(sq) Then
            ' Here sq is a single column=value equality, compared ignoring case, with surrounding
            ' quotes trimmed from the value. Google's list feed takes a full structured query with
            ' comparison operators and and/or.
            Dim i = sq.IndexOf("="c)
            If i < 0 Then Throw New Fault(400, "sq must be column=value")
            Dim col = sq.Substring(0, i).Trim.ToLowerInvariant, val = sq.Substring(i + 1).Trim.Trim(""""c)
            rows = rows.Where(Function(x) String.Equals(Cell(x, col), val, StringComparison.OrdinalIgnoreCase))
        End If
        If r.Q("reverse") = "true" Then rows = rows.Reverse()
        Return AtomReply(FeedXml(ListUrl(d, s), s.Title, rows.Select(Function(x) RowXml(d, s, x)).ToList, True))
    End Function

    Function RowXml(d As Doc, s As Sheet, row As Row) As XElement
        Dim id = ListUrl(d, s) & "/" & row.Key
        Dim e = EntryXml(id, If(s.Columns.Count > 0, Cell(row, s.Columns(0)), ""), row.Updated, row.Updated, Nothing,
            New XElement(Atom + "content", New XAttribute("type", "text"), String.Join(", ", s.Columns.Skip(1).Select(Function(c) c & ": " & Cell(row, c)))),
            Link("self", id), Link("edit", id))
        For Each c In s.Columns
            e.Add(New XElement(Gsx + c, Cell(row, c)))
        Next
        Return e
    End Function

    ''' <summary>Inserts a row (rowKey Nothing) or replaces one; cells of unknown columns are dropped.</summary>
    Function SaveRow(r As Req, key As String, sheetKey As String, rowKey As String) As Reply
        Dim d = FindDoc(r, key, True), s = FindSheet(d, sheetKey)
        Dim x = r.Xml()
        Dim row As Row
        If rowKey Is Nothing Then
            row = New Row With {.Key = NewKey("r")}
            s.Rows.Add(row)
        Else
            row = s.Rows.FirstOrDefault(Function(w) w.Key = rowKey)
            If row Is Nothing Then Throw New Fault(404, "No such row")
        End If
        For Each c In s.Columns
            Dim e = x.Element(Gsx + c)
            row.Cells(c) = If(e Is Nothing, "", e.Value)
        Next
        row.Updated = Date.UtcNow
        s.Updated = row.Updated
        Return AtomReply(RowXml(d, s, row), If(rowKey Is Nothing, 201, 200))
    End Function

    Function DeleteRow(r As Req, key As String, sheetKey As String, rowKey As String) As Reply
        Dim s = FindSheet(FindDoc(r, key, True), sheetKey)
        If s.Rows.RemoveAll(Function(w) w.Key = rowKey) = 0 Then Throw New Fault(404, "No such row")
        Return TextReply(200, "")
    End Function

    ''' <summary>An uploaded csv: the header row names the columns the way the list feed does (lower-cased).</summary>
    Function SheetFromCsv(data As Byte()) As Sheet
        Dim text As String
        Using sr As New StreamReader(New MemoryStream(data), Encoding.UTF8, True)
            text = sr.ReadToEnd
        End Using
        Dim rows = ParseCsv(text).Where(Function(x) x.Any(Function(c) c <> "")).ToList
        Dim s As New Sheet With {.Key = NewKey("w"), .Title = "Sheet1", .Updated = Date.UtcNow}
        If rows.Count = 0 Then Return s
        For i = 0 To rows(0).Count - 1
            Dim n = New String(rows(0)(i).ToLowerInvariant.Where(Function(c) Char.IsLetterOrDigit(c) OrElse c = "."c OrElse c = "-"c).ToArray)
            If n = "" Then n = "_c" & (i + 1)
            If Not Char.IsLetter(n(0)) AndAlso n(0) <> "_"c Then n = "_" & n
            Dim unique = n, k = 1
            While s.Columns.Contains(unique)
                k += 1
                unique = n & "_" & k
            End While
            s.Columns.Add(unique)
        Next
        For Each cells In rows.Skip(1)
            Dim row As New Row With {.Key = NewKey("r"), .Updated = s.Updated}
            For i = 0 To s.Columns.Count - 1
                row.Cells(s.Columns(i)) = If(i < cells.Count, cells(i), "")
            Next
            s.Rows.Add(row)
        Next
        Return s
    End Function

    Function ParseCsv(text As String) As List(Of List(Of String))
        Dim rows As New List(Of List(Of String)), row As New List(Of String), cellText As New StringBuilder
        Dim quoted = False, i = 0
        While i < text.Length
            Dim c = text(i)
            If quoted Then
                If c <> """"c Then
                    cellText.Append(c)
                ElseIf i + 1 < text.Length AndAlso text(i + 1) = """"c Then
                    cellText.Append(c)
                    i += 1
                Else
                    quoted = False
                End If
            ElseIf c = """"c Then
                quoted = True
            ElseIf c = ","c Then
                row.Add(cellText.ToString)
                cellText.Clear()
            ElseIf c = vbCr OrElse c = vbLf Then
                If c = vbCr AndAlso i + 1 < text.Length AndAlso text(i + 1) = vbLf Then i += 1
                row.Add(cellText.ToString)
                cellText.Clear()
                rows.Add(row)
                row = New List(Of String)
            Else
                cellText.Append(c)
            End If
            i += 1
        End While
        If cellText.Length > 0 OrElse row.Count > 0 Then
            row.Add(cellText.ToString)
            rows.Add(row)
        End If
        Return rows
    End Function

    ' ---- documents, folders, ACL ----

    Function RoleOf(d As Doc, user As String) As String
        If String.Equals(d.Owner, user, StringComparison.OrdinalIgnoreCase) Then Return "owner"
        Dim rule = d.Acl.FirstOrDefault(Function(x) String.Equals(x.Email, user, StringComparison.OrdinalIgnoreCase))
        Return If(rule Is Nothing, Nothing, rule.Role)
    End Function

    Function Visible(r As Req) As IEnumerable(Of Doc)
        Return Docs.Where(Function(d) RoleOf(d, r.User) IsNot Nothing)
    End Function

    Function FindDoc(r As Req, key As String, write As Boolean) As Doc
        Dim d = Docs.FirstOrDefault(Function(x) x.Key = key)
        If d Is Nothing OrElse RoleOf(d, r.User) Is Nothing Then Throw New Fault(404, "No such document")
        If write AndAlso RoleOf(d, r.User) <> "owner" AndAlso RoleOf(d, r.User) <> "writer" Then Throw New Fault(403, "No write access")
        Return d
    End Function

    Function DocXml(d As Doc) As XElement
        Dim id = Base & "/feeds/documents/private/full/" & d.Key
        Dim content = If(d.Kind = "folder",
            New XElement(Atom + "content", New XAttribute("type", "application/atom+xml;type=feed"), New XAttribute("src", Base & "/feeds/folders/private/full/" & d.Key)),
            New XElement(Atom + "content", New XAttribute("type", d.ContentType), New XAttribute("src", Base & "/docs/" & d.Key)))
        Return EntryXml(id, d.Title, d.Published, d.Updated, d.Owner,
            New XElement(Atom + "category", New XAttribute("scheme", "http://schemas.google.com/g/2005#kind"), New XAttribute("term", "http://schemas.google.com/docs/2007#" & d.Kind), New XAttribute("label", d.Kind)),
            content, Link("alternate", Base & "/docs/" & d.Key, "text/html"), Link("self", id), Link("edit", id),
            New XElement(Gd + "feedLink", New XAttribute("rel", "http://schemas.google.com/acl/2007#accessControlList"), New XAttribute("href", Base & "/feeds/acl/private/full/" & d.Key)))
    End Function

    ''' <summary>Documents (or folders) the user sees; title, with title-exact=true an exact title.</summary>
    Function ListDocs(r As Req, folders As Boolean) As Reply
        Dim title = r.Q("title")
        Dim found = Visible(r).Where(Function(d) (d.Kind = "folder") = folders)
        If title IsNot Nothing Then
            If r.Q("title-exact") = "true" Then
                found = found.Where(Function(d) String.Equals(d.Title, title, StringComparison.OrdinalIgnoreCase))
            Else
                found = found.Where(Function(d) d.Title.IndexOf(title, StringComparison.OrdinalIgnoreCase) >= 0)
            End If
        End If
        Return AtomReply(FeedXml(Base & "/feeds/documents/private/full", "Available Documents", found.Select(AddressOf DocXml).ToList, True))
    End Function

    ''' <summary>An Atom entry makes a folder (category ...#folder) or an empty document; other bodies are uploads.</summary>
    Function CreateDoc(r As Req) As Reply
        Dim d As New Doc With {.Key = NewKey("d"), .Owner = r.User, .Published = Date.UtcNow, .Updated = Date.UtcNow}
        Dim type = r.ContentType.Split(";"c)(0).Trim.ToLowerInvariant
        If type = "application/atom+xml" Then
            Dim x = r.Xml()
            d.Title = If(x.Element(Atom + "title")?.Value, "Untitled")
            d.Kind = If(x.Elements(Atom + "category").Any(Function(c) CStr(c.Attribute("term")).EndsWith("#folder")), "folder", "document")
            d.ContentType = "text/plain"
        Else
            d.Title = If(r.Slug Is Nothing, "Untitled", Uri.UnescapeDataString(r.Slug))
            d.ContentType = type
            d.Data = r.Body
            ' Only text/csv becomes a spreadsheet with a worksheet here. Google also converts
            ' uploaded spreadsheet files such as xls and ods into spreadsheets.
            d.Kind = If(type = "text/csv", "spreadsheet", "document")
            If d.Kind = "spreadsheet" Then d.Sheets.Add(SheetFromCsv(r.Body))
        End If
        Docs.Add(d)
        Return AtomReply(DocXml(d), 201)
    End Function

    ''' <summary>A PUT entry gives the document its title.</summary>
    Function RenameDoc(r As Req, key As String) As Reply
        Dim d = FindDoc(r, key, True)
        d.Title = If(r.Xml().Element(Atom + "title")?.Value, d.Title)
        d.Updated = Date.UtcNow
        Return AtomReply(DocXml(d))
    End Function

    Function DeleteDoc(r As Req, key As String) As Reply
        Dim d = FindDoc(r, key, True)
        ' The document is dropped from memory at once. Google's documents feed moves a deleted
        ' document to the trash unless delete=true is given.
        Docs.Remove(d)
        For Each x In Docs
            x.Folders.Remove(d.Key)
        Next
        Return TextReply(200, "")
    End Function

    Function FindFolder(r As Req, key As String, write As Boolean) As Doc
        Dim f = FindDoc(r, key, write)
        If f.Kind <> "folder" Then Throw New Fault(404, "Not a folder")
        Return f
    End Function

    Function FolderContents(r As Req, key As String) As Reply
        Dim f = FindFolder(r, key, False)
        Return AtomReply(FeedXml(Base & "/feeds/folders/private/full/" & f.Key, f.Title,
            Visible(r).Where(Function(d) d.Folders.Contains(f.Key)).Select(AddressOf DocXml).ToList, True))
    End Function

    ''' <summary>The posted entry's atom:id names the document to put into the folder.</summary>
    Function MoveIntoFolder(r As Req, key As String) As Reply
        Dim f = FindFolder(r, key, True)
        Dim id = If(r.Xml().Element(Atom + "id")?.Value, "").Trim
        Dim d = FindDoc(r, id.Substring(id.LastIndexOf("/"c) + 1), False)
        d.Folders.Add(f.Key)
        Return AtomReply(DocXml(d), 201)
    End Function

    Function RuleXml(d As Doc, key As String, role As String, email As String) As XElement
        Dim id = Base & "/feeds/acl/private/full/" & d.Key & "/" & key
        Return EntryXml(id, "Document Permission - " & email, d.Published, d.Updated, Nothing,
            New XElement(Atom + "category", New XAttribute("scheme", "http://schemas.google.com/g/2005#kind"), New XAttribute("term", "http://schemas.google.com/acl/2007#accessRule")),
            Link("self", id), Link("edit", id),
            New XElement(GAcl + "role", New XAttribute("value", role)),
            New XElement(GAcl + "scope", New XAttribute("type", "user"), New XAttribute("value", email)))
    End Function

    Function ListRules(r As Req, key As String) As Reply
        Dim d = FindDoc(r, key, False)
        Dim rules As New List(Of XElement) From {RuleXml(d, "owner", "owner", d.Owner)}
        rules.AddRange(d.Acl.Select(Function(a) RuleXml(d, a.Key, a.Role, a.Email)))
        Return AtomReply(FeedXml(Base & "/feeds/acl/private/full/" & d.Key, "Document Permissions", rules, True))
    End Function

    ''' <summary>Adds a user rule, or changes the role of the user's existing one; the owner keeps the owner rule.</summary>
    Function AddRule(r As Req, key As String) As Reply
        Dim d = FindDoc(r, key, True)
        Dim x = r.Xml()
        Dim role = CStr(x.Element(GAcl + "role")?.Attribute("value")), email = CStr(x.Element(GAcl + "scope")?.Attribute("value"))
        If role <> "reader" AndAlso role <> "writer" Then Throw New Fault(400, "Role must be reader or writer")
        If String.IsNullOrEmpty(email) Then Throw New Fault(400, "Scope value missing")
        If RoleOf(d, email) = "owner" Then Return AtomReply(RuleXml(d, "owner", "owner", d.Owner))
        Dim rule = d.Acl.FirstOrDefault(Function(a) String.Equals(a.Email, email, StringComparison.OrdinalIgnoreCase))
        Dim code = 200
        If rule Is Nothing Then
            rule = New Rule With {.Key = NewKey("a"), .Email = email}
            d.Acl.Add(rule)
            code = 201
        End If
        rule.Role = role
        Return AtomReply(RuleXml(d, rule.Key, rule.Role, rule.Email), code)
    End Function

    Function DeleteRule(r As Req, key As String, ruleKey As String) As Reply
        Dim d = FindDoc(r, key, True)
        If ruleKey = "owner" Then Throw New Fault(403, "The owner rule cannot be deleted")
        If d.Acl.RemoveAll(Function(a) a.Key = ruleKey) = 0 Then Throw New Fault(404, "No such rule")
        Return TextReply(200, "")
    End Function

    ' ---- calendar ----

    Function EventUrl(feedUser As String) As String
        Return Base & "/calendar/feeds/" & feedUser & "/private/full"
    End Function

    Function Sees(ev As CalEvent, user As String) As Boolean
        Return String.Equals(ev.Creator, user, StringComparison.OrdinalIgnoreCase) OrElse
            ev.Extras.Any(Function(x) x.Name = Gd + "who" AndAlso String.Equals(CStr(x.Attribute("email")), user, StringComparison.OrdinalIgnoreCase))
    End Function

    Function EventTime(ev As CalEvent, name As String) As Date?
        Dim w = ev.Extras.FirstOrDefault(Function(x) x.Name = Gd + "when" AndAlso x.Attribute(name) IsNot Nothing)
        If w Is Nothing Then Return Nothing
        Return XmlConvert.ToDateTime(w.Attribute(name).Value, XmlDateTimeSerializationMode.Utc)
    End Function

    Function EventXml(ev As CalEvent, feedUser As String) As XElement
        Dim id = EventUrl(feedUser) & "/" & ev.Key
        Return EntryXml(id, ev.Title, ev.Published, ev.Updated, ev.Creator,
            New XElement(Atom + "category", New XAttribute("scheme", "http://schemas.google.com/g/2005#kind"), New XAttribute("term", "http://schemas.google.com/g/2005#event")),
            New XElement(Atom + "content", New XAttribute("type", "text"), ev.Content), Link("self", id), Link("edit", id),
            ev.Extras.Select(Function(x) New XElement(x)),
            New XElement(Gd + "comments", New XElement(Gd + "feedLink", New XAttribute("href", id & "/comments"))))
    End Function

    Sub ApplyEvent(ev As CalEvent, x As XElement)
        ev.Title = If(x.Element(Atom + "title")?.Value, "")
        ev.Content = If(x.Element(Atom + "content")?.Value, "")
        ev.Extras = x.Elements.Where(Function(e) (e.Name.Namespace = Gd AndAlso e.Name.LocalName <> "comments") OrElse e.Name.Namespace = GCal).Select(Function(e) New XElement(e)).ToList
        ev.Updated = Date.UtcNow
    End Sub

    Function NewEvent(r As Req, x As XElement) As CalEvent
        Dim ev As New CalEvent With {.Key = NewKey("e"), .Creator = r.User, .Published = Date.UtcNow}
        ApplyEvent(ev, x)
        Events.Add(ev)
        Return ev
    End Function

    ''' <summary>The events the user created or takes part in; q over title, content and where; start-min/start-max overlap.</summary>
    Function ListEvents(r As Req, feedUser As String) As Reply
        ' The path's user segment is compared as given against each event's creator and gd:who
        ' emails. Google's calendar feeds also accept default for the signed-in user, and that
        ' value finds no events here.
        Dim found = Events.Where(Function(ev) Sees(ev, feedUser))
        Dim q = r.Q("q"), min = r.Q("start-min"), max = r.Q("start-max"), count = r.Q("max-results")
        If Not String.IsNullOrEmpty(q) Then
            found = found.Where(Function(ev) ev.Title.IndexOf(q, StringComparison.OrdinalIgnoreCase) >= 0 OrElse ev.Content.IndexOf(q, StringComparison.OrdinalIgnoreCase) >= 0 OrElse
                ev.Extras.Any(Function(x) x.Name = Gd + "where" AndAlso If(CStr(x.Attribute("valueString")), "").IndexOf(q, StringComparison.OrdinalIgnoreCase) >= 0))
        End If
        If Not String.IsNullOrEmpty(min) Then
            Dim t = XmlConvert.ToDateTime(min, XmlDateTimeSerializationMode.Utc)
            found = found.Where(Function(ev) EventTime(ev, "endTime").HasValue AndAlso EventTime(ev, "endTime").Value > t)
        End If
        If Not String.IsNullOrEmpty(max) Then
            Dim t = XmlConvert.ToDateTime(max, XmlDateTimeSerializationMode.Utc)
            found = found.Where(Function(ev) EventTime(ev, "startTime").HasValue AndAlso EventTime(ev, "startTime").Value < t)
        End If
        If Not String.IsNullOrEmpty(count) Then found = found.Take(CInt(count))
        Return AtomReply(FeedXml(EventUrl(feedUser), feedUser, found.Select(Function(ev) EventXml(ev, feedUser)).ToList, True, True))
    End Function

    Function InsertEvent(r As Req, feedUser As String) As Reply
        Return AtomReply(EventXml(NewEvent(r, r.Xml()), feedUser), 201)
    End Function

    ''' <summary>Each entry's batch:operation is carried out; the answer holds one batch:status per entry.</summary>
    Function BatchEvents(r As Req, feedUser As String) As Reply
        Dim answers As New List(Of XElement)
        For Each x In r.Xml().Elements(Atom + "entry")
            Dim op = If(CStr(x.Element(BatchNs + "operation")?.Attribute("type")), "insert")
            Dim id = If(x.Element(Atom + "id")?.Value, "").Trim
            Dim ev = Events.FirstOrDefault(Function(e) id <> "" AndAlso e.Key = id.Substring(id.LastIndexOf("/"c) + 1))
            Dim code = 200, reason = "Success"
            Dim answer As XElement = Nothing
            If op = "insert" Then
                ev = NewEvent(r, x)
                code = 201
                reason = "Created"
            ElseIf op <> "update" AndAlso op <> "delete" Then
                code = 400
                reason = "Unknown operation"
            ElseIf ev Is Nothing Then
                code = 404
                reason = "Not Found"
            ElseIf Not String.Equals(ev.Creator, r.User, StringComparison.OrdinalIgnoreCase) Then
                code = 403
                reason = "Forbidden"
            ElseIf op = "update" Then
                ApplyEvent(ev, x)
            Else
                Events.Remove(ev)
                ev = Nothing
            End If
            If code < 300 AndAlso ev IsNot Nothing Then
                answer = EventXml(ev, feedUser)
            Else
                answer = New XElement(Atom + "entry", New XElement(Atom + "id", id), New XElement(Atom + "title", If(x.Element(Atom + "title")?.Value, "")))
            End If
            answer.Add(New XElement(BatchNs + "id", If(x.Element(BatchNs + "id")?.Value, "")),
                New XElement(BatchNs + "operation", New XAttribute("type", op)),
                New XElement(BatchNs + "status", New XAttribute("code", code), New XAttribute("reason", reason)))
            answers.Add(answer)
        Next
        Return AtomReply(FeedXml(EventUrl(feedUser) & "/batch", "Batch Feed", answers))
    End Function

    Function FindEvent(r As Req, key As String) As CalEvent
        Dim ev = Events.FirstOrDefault(Function(e) e.Key = key)
        If ev Is Nothing OrElse Not Sees(ev, r.User) Then Throw New Fault(404, "No such event")
        Return ev
    End Function

    Function CommentXml(c As Comment, url As String) As XElement
        Return EntryXml(url & "/" & c.Key, c.Title, c.Published, c.Published, c.Author, New XElement(Atom + "content", New XAttribute("type", "text"), c.Content))
    End Function

    Function ListComments(r As Req, feedUser As String, key As String) As Reply
        Dim ev = FindEvent(r, key), url = EventUrl(feedUser) & "/" & key & "/comments"
        Return AtomReply(FeedXml(url, "Comments for: " & ev.Title, ev.Comments.Select(Function(c) CommentXml(c, url)).ToList, True))
    End Function

    ''' <summary>A comment's author is the signed-in user.</summary>
    Function AddComment(r As Req, feedUser As String, key As String) As Reply
        Dim ev = FindEvent(r, key), x = r.Xml()
        Dim c As New Comment With {.Key = NewKey("c"), .Author = r.User, .Published = Date.UtcNow,
            .Title = If(x.Element(Atom + "title")?.Value, ""), .Content = If(x.Element(Atom + "content")?.Value, "")}
        ev.Comments.Add(c)
        Return AtomReply(CommentXml(c, EventUrl(feedUser) & "/" & key & "/comments"), 201)
    End Function

    ' ---- Atom and HTTP helpers ----

    Function NewKey(prefix As String) As String
        LastKey += 1
        Return prefix & LastKey
    End Function

    Function Rfc(d As Date) As String
        Return d.ToUniversalTime.ToString("yyyy-MM-dd'T'HH:mm:ss.fff'Z'", Globalization.CultureInfo.InvariantCulture)
    End Function

    Function Link(rel As String, href As String, Optional type As String = "application/atom+xml") As XElement
        Return New XElement(Atom + "link", New XAttribute("rel", rel), New XAttribute("type", type), New XAttribute("href", href))
    End Function

    Function EntryXml(id As String, title As String, published As Date, updated As Date, author As String, ParamArray more As Object()) As XElement
        Dim e As New XElement(Atom + "entry", New XElement(Atom + "id", id), New XElement(Atom + "published", Rfc(published)),
            New XElement(Atom + "updated", Rfc(updated)), New XElement(Atom + "title", New XAttribute("type", "text"), If(title, "")))
        If author IsNot Nothing Then e.Add(New XElement(Atom + "author", New XElement(Atom + "name", author.Split("@"c)(0)), New XElement(Atom + "email", author)))
        e.Add(more)
        Return e
    End Function

    Function FeedXml(url As String, title As String, entries As IEnumerable(Of XElement), Optional post As Boolean = False, Optional batch As Boolean = False) As XElement
        Dim f As New XElement(Atom + "feed", New XElement(Atom + "id", url), New XElement(Atom + "updated", Rfc(Date.UtcNow)),
            New XElement(Atom + "title", New XAttribute("type", "text"), title), Link("self", url), Link("http://schemas.google.com/g/2005#feed", url))
        If post Then f.Add(Link(PostRel, url))
        If batch Then f.Add(Link(BatchRel, url & "/batch"))
        f.Add(entries)
        Return f
    End Function

    Function AtomReply(x As XElement, Optional code As Integer = 200) As Reply
        For Each ns In {("gd", Gd), ("batch", BatchNs), ("gs", Gs), ("gsx", Gsx), ("gAcl", GAcl), ("gCal", GCal)}
            x.SetAttributeValue(XNamespace.Xmlns + ns.Item1, ns.Item2.NamespaceName)
        Next
        Return New Reply With {.Code = code, .Type = "application/atom+xml; charset=UTF-8",
            .Data = Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""UTF-8""?>" & x.ToString(SaveOptions.DisableFormatting))}
    End Function

    Function TextReply(code As Integer, text As String) As Reply
        Return New Reply With {.Code = code, .Type = "text/plain; charset=UTF-8", .Data = Encoding.UTF8.GetBytes(text)}
    End Function

    Function ParseForm(s As String) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each p In s.Split("&"c).Where(Function(x) x <> "")
            Dim i = p.IndexOf("="c)
            Dim k = If(i < 0, p, p.Substring(0, i)), v = If(i < 0, "", p.Substring(i + 1))
            d(Uri.UnescapeDataString(k.Replace("+", " "))) = Uri.UnescapeDataString(v.Replace("+", " "))
        Next
        Return d
    End Function

End Module
