' Stand-in for the Xceed group description and group configuration: a WPF property group.
Namespace Xceed.Wpf.DataGrid

    Public Class DataGridGroupDescription
        Inherits System.Windows.Data.PropertyGroupDescription

        Public Property GroupConfiguration As GroupConfiguration

    End Class

    Public Class GroupConfiguration

        Public Property InitiallyExpanded As Boolean

    End Class

End Namespace
