' Runs queries and batch posts against Google Calendar, Documents and Spreadsheets for the
' signed-in user. Each method builds a fresh service object, gives it the matching token from the
' shared AuthManager, and turns on SSL for its query; nothing else is kept between calls.
' Spreadsheet reads are chained: GetSpreadsheetFeed lists spreadsheets, GetWorksheetFeed picks one
' by title and reads its worksheets, and GetListFeed or GetListFeedEx picks a worksheet by title
' and reads its rows. Calendar feed addresses come from the CalFeedURI setting with its userID
' placeholder filled in.
Imports Google.GData.Client
Imports Google.GData.Spreadsheets
Imports Google.GData.Client.ResumableUpload
Imports Google.GData.Documents
Imports Google.GData.Calendar
Imports System.Configuration
Imports System.IO
Imports Google.GData.Extensions
Imports System.Web


Public Class GoogleFeedManager

    Private _authManager As New AuthManager

    ''' <summary>
    ''' Failing here means no method can run without a signed-in AuthManager.
    ''' </summary>
    Public Sub New()
        If _authManager.IsAuthenticated = False Then
            Throw New Exception("Please Sign In First")
        End If
    End Sub

    ''' <summary>
    ''' Queries whatever event feed address the caller passes, unchanged apart from SSL.
    ''' </summary>
    Public Function GetCommentFeed(ByVal href As String) As EventFeed

        Dim gCalendarService As New CalendarService(My.Application.Info.AssemblyName)
        Dim query As New EventQuery(href)

        gCalendarService.SetAuthenticationToken(_authManager.CalAuthToken)
        query.UseSSL = True

        Dim feed As EventFeed = gCalendarService.Query(query)
        Return feed

    End Function

    ''' <summary>
    ''' Searches the signed-in user's own calendar by full text, capped at 9999 events.
    ''' </summary>
    Public Function GetEventFeed(ByVal searchString As String) As EventFeed
        Dim gCalendarService As New CalendarService(My.Application.Info.AssemblyName)
        Dim query As New EventQuery(ConfigurationManager.AppSettings("CalFeedURI").Replace("userID", _authManager.Username))
        query.Query = searchString
        query.NumberToRetrieve = 9999
        gCalendarService.SetAuthenticationToken(_authManager.CalAuthToken)
        query.UseSSL = True
        ' Make a request to the API and get all events with particular text.

        Dim feed As EventFeed = gCalendarService.Query(query)
        Return feed

    End Function
    ''' <summary>
    ''' Reads the calendar of the given email, which replaces userID in CalFeedURI, for events in
    ''' the start to finish range.
    ''' </summary>
    Public Function GetEventFeed(ByVal _email As String, ByVal _startTime As Date, ByVal _finishTime As Date) As EventFeed

        Dim gCalendarService As New CalendarService(My.Application.Info.AssemblyName)
        Dim query As New EventQuery(ConfigurationManager.AppSettings("CalFeedURI").Replace("userID", _email))
        query.StartTime = _startTime
        query.EndTime = _finishTime
        query.NumberToRetrieve = 9999
        gCalendarService.SetAuthenticationToken(_authManager.CalAuthToken)
        query.UseSSL = True

        Dim feed As EventFeed = gCalendarService.Query(query)
        Return feed

    End Function

    ''' <summary>
    ''' Posts the batch to the batch address carried by the given event feed, so that feed must come
    ''' from an earlier query.
    ''' </summary>
    Public Function SubmitEventBatch(ByVal _batchFeed As AtomFeed, ByVal _eventFeed As EventFeed) As EventFeed
        Dim retVal As EventFeed
        Dim gCalendarService As New CalendarService(My.Application.Info.AssemblyName)
        gCalendarService.SetAuthenticationToken(_authManager.CalAuthToken)
        retVal = gCalendarService.Batch(_batchFeed, New Uri(_eventFeed.Batch))
        Return retVal
    End Function


    Public Function GetDocumentFeed() As DocumentsFeed
        Dim retVal As DocumentsFeed

        Dim service As New DocumentsService(My.Application.Info.AssemblyName)
        Dim query As New DocumentQuery(ConfigurationManager.AppSettings("DocFeedURI"))
        service.SetAuthenticationToken(_authManager.DocAuthToken)
        query.UseSSL = True

        retVal = service.Query(query)
        Return retVal
    End Function

    Public Function GetSpreadsheetFeed() As SpreadsheetFeed
        Dim retVal As SpreadsheetFeed
        Dim service As New SpreadsheetsService(My.Application.Info.AssemblyName)
        Dim query As New SpreadsheetQuery(ConfigurationManager.AppSettings("SpreadFeedURI"))

        service.SetAuthenticationToken(_authManager.SpreadsheetAuthToken)
        query.UseSSL = True
        retVal = service.Query(query)
        Return retVal

    End Function
    ''' <summary>
    ''' Returns Nothing when no spreadsheet has exactly that title; with duplicate titles the first
    ''' one wins.
    ''' </summary>
    Public Function GetWorksheetFeed(ByVal feed As SpreadsheetFeed, ByVal [file] As String) As WorksheetFeed
        Dim service As SpreadsheetsService = New SpreadsheetsService(My.Application.Info.AssemblyName)
        Dim wfeed As WorksheetFeed = Nothing

        service.SetAuthenticationToken(_authManager.SpreadsheetAuthToken)

        For Each entry As SpreadsheetEntry In feed.Entries
            If entry.Title.Text = [file] Then
                Dim query As WorksheetQuery = New WorksheetQuery(entry.Worksheets.Feed)
                query.UseSSL = True
                wfeed = service.Query(query)
                Exit For
            End If
        Next
        Return wfeed
    End Function

    ''' <summary>
    ''' Returns Nothing when no worksheet matches; an empty searchString reads all rows.
    ''' </summary>
    Public Function GetListFeed(ByVal _feed As WorksheetFeed, ByVal sheet As String, Optional ByVal searchString As String = "") As ListFeed
        Dim service As SpreadsheetsService = New SpreadsheetsService(My.Application.Info.AssemblyName)
        Dim lfeed As ListFeed = Nothing

        service.SetAuthenticationToken(_authManager.SpreadsheetAuthToken)

        For Each entry As WorksheetEntry In _feed.Entries

            If entry.Title.Text = sheet Then

                Dim linkURI As String
                ' The worksheet's first link is used as the list feed address.
                linkURI = entry.Links.Item(0).HRef.ToString()
                If Not String.IsNullOrEmpty(searchString) Then
                    ' A non-empty search adds a full-text q filter, URL-encoded.
                    linkURI = linkURI & "?q=" & HttpUtility.UrlEncode(searchString)
                End If

                Dim lquery As ListQuery = New ListQuery(linkURI)
                lquery.UseSSL = True
                lfeed = service.Query(lquery)
                Exit For
            End If
        Next
        Return lfeed
    End Function

    ''' <summary>
    ''' Picks the worksheet like GetListFeed, but can filter one column and reverse row order.
    ''' </summary>
    Public Function GetListFeedEx(ByVal _feed As WorksheetFeed, ByVal sheet As String, Optional ByVal columnName As String = "", Optional ByVal searchString As String = "", Optional ByVal reverseOrder As Boolean = False) As ListFeed
        Dim service As SpreadsheetsService = New SpreadsheetsService(My.Application.Info.AssemblyName)
        Dim lfeed As ListFeed = Nothing

        service.SetAuthenticationToken(_authManager.SpreadsheetAuthToken)

        For Each entry As WorksheetEntry In _feed.Entries

            If entry.Title.Text = sheet Then

                Dim linkURI As String
                linkURI = entry.Links.Item(0).HRef.ToString()
                ' With both a column and a value, it builds a structured sq query: column "Status"
                ' and value "Open" give "?sq=" plus the encoded "status=Open", so the column name
                ' is always lowercased. A column with no value falls back to full text or no
                ' filter.
                If Not String.IsNullOrEmpty(columnName) And Not String.IsNullOrEmpty(searchString) Then
                    linkURI = linkURI & "?sq=" & HttpUtility.UrlEncode(columnName.ToLower & "=" & searchString)
                ElseIf Not String.IsNullOrEmpty(searchString) Then
                    linkURI = linkURI & "?q=" & HttpUtility.UrlEncode(searchString)
                End If

                Dim lquery As ListQuery = New ListQuery(linkURI)

                lquery.UseSSL = True
                If reverseOrder = True Then
                    ' Reverse order applies only together with ordering by row position, giving
                    ' the last row first.
                    lquery.OrderByPosition = True
                    lquery.Reverse = True
                End If
                lfeed = service.Query(lquery)
                Exit For
            End If
        Next
        Return lfeed
    End Function


End Class
