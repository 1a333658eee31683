''' <summary>
''' Assigns the Xceed DataGrid license key at startup, then runs the base startup processing.
''' </summary>
Class Application
    Protected Overrides Sub OnStartup(ByVal e As StartupEventArgs)
        Xceed.Wpf.DataGrid.Licenser.LicenseKey = "YOUR-XCEED-LICENSE-KEY"
        MyBase.OnStartup(e)
    End Sub
End Class
