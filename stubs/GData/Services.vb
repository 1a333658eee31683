' Stands in for the Google GData .NET client (namespaces Google.GData.Spreadsheets, .Documents and .Calendar):
' only the members ProjectGoo calls.
Imports System.Configuration
Imports System.IO
Imports Google.GData.Client
Imports Google.GData.Extensions

Namespace Google.GData.Spreadsheets

    Public Class SpreadsheetsService
        Inherits Service
        Public Sub New(applicationName As String)
            MyBase.New(applicationName)
        End Sub
        Public Function Query(q As SpreadsheetQuery) As SpreadsheetFeed
            Return QueryFeed(q, New SpreadsheetFeed)
        End Function
        Public Function Query(q As WorksheetQuery) As WorksheetFeed
            Return QueryFeed(q, New WorksheetFeed)
        End Function
        Public Function Query(q As ListQuery) As ListFeed
            Return QueryFeed(q, New ListFeed)
        End Function
    End Class

    Public Class SpreadsheetQuery
        Inherits FeedQuery
        Public Sub New(baseUri As String)
            MyBase.New(baseUri)
        End Sub
    End Class

    Public Class WorksheetQuery
        Inherits FeedQuery
        Public Sub New(baseUri As String)
            MyBase.New(baseUri)
        End Sub
    End Class

    Public Class ListQuery
        Inherits FeedQuery
        Public Sub New(baseUri As String)
            MyBase.New(baseUri)
        End Sub
        Public Property OrderByPosition As Boolean
        Public Property Reverse As Boolean
        Friend Overrides Sub AddParameters(p As List(Of String))
            MyBase.AddParameters(p)
            If OrderByPosition Then p.Add("orderby=position")
            If Reverse Then p.Add("reverse=true")
        End Sub
    End Class

    Public Class SpreadsheetFeed
        Inherits AtomFeed
        Friend Overrides Function NewEntry() As AtomEntry
            Return New SpreadsheetEntry
        End Function
    End Class

    Public Class WorksheetsLink
        Public Property Feed As String
    End Class

    Public Class SpreadsheetEntry
        Inherits AtomEntry
        ''' <summary>Feed holds the address of the spreadsheet's worksheets feed.</summary>
        Public Property Worksheets As New WorksheetsLink
        Friend Overrides Sub ReadXml(x As XElement)
            Dim l = Links.FirstOrDefault(Function(k) k.Rel = "http://schemas.google.com/spreadsheets/2006#worksheetsfeed")
            If l IsNot Nothing Then Worksheets.Feed = l.HRef.ToString
        End Sub
    End Class

    Public Class WorksheetFeed
        Inherits AtomFeed
        Friend Overrides Function NewEntry() As AtomEntry
            Return New WorksheetEntry
        End Function
    End Class

    ''' <summary>Its first link is the worksheet's list feed.</summary>
    Public Class WorksheetEntry
        Inherits AtomEntry
        ''' <summary>
        ''' The GData client keeps an entry's links in the order the feed gives them; this stub
        ''' moves the list feed link to the front of Links.
        ''' </summary>
        Friend Overrides Sub ReadXml(x As XElement)
            Dim l = Links.FirstOrDefault(Function(k) k.Rel = "http://schemas.google.com/spreadsheets/2006#listfeed")
            If l IsNot Nothing Then
                Links.Remove(l)
                Links.Insert(0, l)
            End If
        End Sub
    End Class

    Public Class ListFeed
        Inherits AtomFeed
        Friend Overrides Function NewEntry() As AtomEntry
            Return New ListEntry
        End Function
    End Class

    ''' <summary>One row; each cell is a gsx element named after its column.</summary>
    Public Class ListEntry
        Inherits AtomEntry

        Public Class Custom
            Public Property LocalName As String
            Public Property Value As String
        End Class

        Public Class CustomElementCollection
            Inherits List(Of Custom)
            ''' <summary>Matches on LocalName only.</summary>
            Public Shadows Function IndexOf(element As Custom) As Integer
                Return FindIndex(Function(c) c.LocalName = element.LocalName)
            End Function
        End Class

        Public ReadOnly Property Elements As New CustomElementCollection

        Friend Overrides Sub ReadXml(x As XElement)
            Elements.Clear()
            For Each c In x.Elements().Where(Function(e) e.Name.Namespace = Gsx)
                Elements.Add(New Custom With {.LocalName = c.Name.LocalName, .Value = c.Value})
            Next
        End Sub

        Friend Overrides Sub WriteXml(x As XElement)
            For Each c In Elements
                x.Add(New XElement(Gsx + c.LocalName, c.Value))
            Next
        End Sub
    End Class

End Namespace

Namespace Google.GData.Documents

    Public Class DocumentsService
        Inherits Service
        Public Sub New(applicationName As String)
            MyBase.New(applicationName)
        End Sub

        Public Function Query(q As DocumentQuery) As DocumentsFeed
            Return QueryFeed(q, New DocumentsFeed)
        End Function

        ''' <summary>POSTs the file's bytes to the documents feed (the DocFeedURI setting) under the given title.</summary>
        Public Function UploadDocument(fileName As String, documentName As String) As DocumentEntry
            Dim types As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
                {".csv", "text/csv"}, {".txt", "text/plain"}, {".tsv", "text/tab-separated-values"},
                {".htm", "text/html"}, {".html", "text/html"}, {".rtf", "application/rtf"},
                {".doc", "application/msword"}, {".xls", "application/vnd.ms-excel"},
                {".ppt", "application/vnd.ms-powerpoint"}, {".pdf", "application/pdf"},
                {".docx", "application/vnd.openxmlformats-officedocument.wordprocessingml.document"},
                {".xlsx", "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet"},
                {".odt", "application/vnd.oasis.opendocument.text"}, {".ods", "application/x-vnd.oasis.opendocument.spreadsheet"}}
            Dim type As String = Nothing
            ' An extension missing from this table is sent as application/octet-stream in this
            ' stub, while the GData client's UploadDocument throws an ArgumentException for a file
            ' extension it does not recognize.
            If Not types.TryGetValue(Path.GetExtension(fileName), type) Then type = "application/octet-stream"
            Dim entry As New DocumentEntry
            entry.Load(Send("POST", ConfigurationManager.AppSettings("DocFeedURI"), File.ReadAllBytes(fileName), type, documentName), Me)
            Return entry
        End Function
    End Class

    Public Class DocumentQuery
        Inherits FeedQuery
        Public Sub New(baseUri As String)
            MyBase.New(baseUri)
        End Sub
    End Class

    ''' <summary>A query on the documents feed named by the DocFeedURI setting.</summary>
    Public Class DocumentsListQuery
        Inherits DocumentQuery
        Public Sub New()
            MyBase.New(ConfigurationManager.AppSettings("DocFeedURI"))
        End Sub
        Public Property Title As String
        Public Property TitleExact As Boolean
        Friend Overrides Sub AddParameters(p As List(Of String))
            MyBase.AddParameters(p)
            If Title IsNot Nothing Then p.Add("title=" & Uri.EscapeDataString(Title))
            If TitleExact Then p.Add("title-exact=true")
        End Sub
    End Class

    Public Class DocumentsFeed
        Inherits AtomFeed
        Friend Overrides Function NewEntry() As AtomEntry
            Return New DocumentEntry
        End Function
    End Class

    Public Class DocumentEntry
        Inherits AtomEntry
    End Class

End Namespace

Namespace Google.GData.Calendar

    Public Class CalendarService
        Inherits Service
        Public Sub New(applicationName As String)
            MyBase.New(applicationName)
        End Sub
        Public Function Query(q As EventQuery) As EventFeed
            Return QueryFeed(q, New EventFeed)
        End Function
        Friend Overrides Function NewFeed() As AtomFeed
            Return New EventFeed
        End Function
    End Class

    Public Class EventQuery
        Inherits FeedQuery
        Public Sub New(baseUri As String)
            MyBase.New(baseUri)
        End Sub
        Public Property StartTime As Date
        Public Property EndTime As Date
        Friend Overrides Sub AddParameters(p As List(Of String))
            MyBase.AddParameters(p)
            If StartTime <> Date.MinValue Then p.Add("start-min=" & Uri.EscapeDataString(ToRfc(StartTime)))
            If EndTime <> Date.MinValue Then p.Add("start-max=" & Uri.EscapeDataString(ToRfc(EndTime)))
        End Sub
    End Class

    Public Class EventFeed
        Inherits AtomFeed
        Friend Overrides Function NewEntry() As AtomEntry
            Return New EventEntry
        End Function
    End Class

    Public Class EventEntry
        Inherits AtomEntry
        Public Property Notifications As Boolean
        Public ReadOnly Property Times As New List(Of [When])
        Public ReadOnly Property Locations As New List(Of Where)
        Public ReadOnly Property Reminders As New List(Of Reminder)
        Public ReadOnly Property Participants As New List(Of Who)
        Public Property Comments As New Comments

        Friend Overrides Sub ReadXml(x As XElement)
            Times.Clear() : Locations.Clear() : Reminders.Clear() : Participants.Clear()
            For Each w In x.Elements(Gd + "when")
                Times.Add(New [When] With {.StartTime = FromRfc(Attr(w, "startTime")), .EndTime = FromRfc(Attr(w, "endTime"))})
            Next
            For Each w In x.Elements(Gd + "where")
                Locations.Add(New Where With {.Rel = Attr(w, "rel"), .ValueString = Attr(w, "valueString")})
            Next
            For Each w In x.Elements(Gd + "who")
                Participants.Add(New Who With {.Rel = Attr(w, "rel"), .Email = Attr(w, "email")})
            Next
            For Each r In x.Elements(Gd + "reminder")
                Dim m As Reminder.ReminderMethod = Reminder.ReminderMethod.unspecified
                If Attr(r, "method") IsNot Nothing Then [Enum].TryParse(Attr(r, "method"), m)
                Reminders.Add(New Reminder With {.Method = m, .Minutes = CInt(Val(Attr(r, "minutes")))})
            Next
            Dim n = x.Element(GCal + "sendEventNotifications")
            Notifications = n IsNot Nothing AndAlso Attr(n, "value") = "true"
            Comments = New Comments
            Dim fl = x.Element(Gd + "comments")?.Element(Gd + "feedLink")
            If fl IsNot Nothing Then Comments.FeedLink.Href = Attr(fl, "href")
        End Sub

        Friend Overrides Sub WriteXml(x As XElement)
            For Each w In Times
                x.Add(New XElement(Gd + "when", New XAttribute("startTime", ToRfc(w.StartTime)), New XAttribute("endTime", ToRfc(w.EndTime))))
            Next
            For Each w In Locations
                x.Add(New XElement(Gd + "where", New XAttribute("rel", If(w.Rel, "")), New XAttribute("valueString", If(w.ValueString, ""))))
            Next
            For Each w In Participants
                x.Add(New XElement(Gd + "who", New XAttribute("rel", If(w.Rel, "")), New XAttribute("email", If(w.Email, ""))))
            Next
            For Each r In Reminders
                Dim e As New XElement(Gd + "reminder", New XAttribute("minutes", r.Minutes))
                If r.Method <> Reminder.ReminderMethod.unspecified Then e.Add(New XAttribute("method", r.Method.ToString))
                x.Add(e)
            Next
            x.Add(New XElement(GCal + "sendEventNotifications", New XAttribute("value", If(Notifications, "true", "false"))))
            If Comments IsNot Nothing AndAlso Comments.FeedLink IsNot Nothing AndAlso Comments.FeedLink.Href IsNot Nothing Then
                x.Add(New XElement(Gd + "comments", New XElement(Gd + "feedLink", New XAttribute("href", Comments.FeedLink.Href))))
            End If
        End Sub
    End Class

End Namespace
