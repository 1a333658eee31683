' Stand-in for the Xceed DataGrid licenser: the key is kept as a plain property; no key, no licence logic.
Namespace Xceed.Wpf.DataGrid

    Public NotInheritable Class Licenser

        Public Shared Property LicenseKey As String

    End Class

End Namespace
