' Stand-in for the Xceed DatePicker (Xceed.Wpf.Controls): WPF's own DatePicker, which has the same SelectedDate.
Namespace Xceed.Wpf.Controls

    Public Class DatePicker
        Inherits System.Windows.Controls.DatePicker
    End Class

End Namespace
