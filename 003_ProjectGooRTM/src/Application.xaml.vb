' Registers the Xceed DataGrid license key as the WPF application starts up.
Imports ProjectGooManager
Imports ProjectGooManager.Structures
Imports Xceed.Wpf.DataGrid
Imports System.Windows

''' <summary>
''' Class File for Application.xaml
''' </summary>
Public Class Application

    Protected Overrides Sub OnStartup(ByVal e As StartupEventArgs)
        ' Set before the base call, so the key is in place before Startup event handlers run.
        Licenser.LicenseKey = "YOUR-XCEED-DATAGRID-LICENSE-KEY"
        MyBase.OnStartup(e)
    End Sub

End Class
