' Stand-in for the Xceed grid views: the settings the grid takes from its TableView.
Namespace Xceed.Wpf.DataGrid.Views

    Public MustInherit Class ViewBase
    End Class

    Public Class TableView
        Inherits ViewBase

        Public Property ShowRowSelectorPane As Boolean = True

        Public Property FrozenColumnCount As Integer

    End Class

End Namespace
