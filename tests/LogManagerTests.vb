''' <summary>
''' Checks that LogManager.LogIt appends each entry to Log.txt in the common application data
''' folder, in call order, with labelled method, message, trace and time lines.
''' </summary>
Public Class LogManagerTests

    <Fact>
    Public Sub LogItAppendsEachEntryAfterTheLast()
        Dim logFile = System.Windows.Forms.Application.CommonAppDataPath & "\Log.txt"
        ' The file may already hold entries from earlier runs, so its length is noted first and
        ' only text past that offset is checked; a missing file counts as length 0.
        Dim before = If(File.Exists(logFile), File.ReadAllText(logFile).Length, 0)

        LogManager.LogIt("FirstMethod", "first message", "first trace")
        LogManager.LogIt("SecondMethod", "second message", "second trace")

        Dim added = File.ReadAllText(logFile).Substring(before)
        Assert.Contains("Method: FirstMethod", added)
        Assert.Contains("Message: first message", added)
        Assert.Contains("Stack Strace: first trace", added)
        Assert.Contains("Date/Time: ", added)
        ' The second entry must come after the first, so LogIt appends rather than overwrites or
        ' prepends.
        Assert.True(added.IndexOf("SecondMethod") > added.IndexOf("FirstMethod"))
    End Sub

End Class
