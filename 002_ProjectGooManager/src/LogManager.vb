Public Class LogManager

    ''' <summary>
    ''' Writes An Exception To The Log File On The AppData Path
    ''' </summary>
    ''' <param name="_method">The Method Name That Caused The Exception</param>
    ''' <param name="_message">The Exception Message</param>
    ''' <param name="_stacktrace">The Exception Stack Trace</param>
    Public Shared Sub LogIt(ByVal _method As String, ByVal _message As String, ByVal _stacktrace As String)

        ' Any failure while logging is swallowed, so it never replaces the exception the caller is
        ' logging and rethrowing.
        Try

            ' Append writes at the end and creates the file if absent. Entries build up across
            ' runs, each preceded by a blank line.
            Dim fs As New IO.FileStream(Application.CommonAppDataPath & "\Log.txt", IO.FileMode.Append, IO.FileAccess.Write)
            Dim sr As New IO.StreamWriter(fs)

            sr.WriteLine("")
            sr.WriteLine("Date/Time: " & Date.Now.ToShortDateString & " " & Date.Now.ToShortTimeString)
            sr.WriteLine("Method: " & _method)
            sr.WriteLine("Message: " & _message)
            sr.WriteLine("Stack Strace: " & _stacktrace)

            sr.Close()

        Catch ex As Exception

        End Try

    End Sub

End Class
