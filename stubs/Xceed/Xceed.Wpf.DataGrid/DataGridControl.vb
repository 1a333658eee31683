' Stand-in for the Xceed DataGridControl: WPF's DataGrid with the Xceed names the project uses.
Imports System.ComponentModel

Namespace Xceed.Wpf.DataGrid

    Public Class DataGridControl
        Inherits System.Windows.Controls.DataGrid
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Sub New()
            CanUserAddRows = False
            CanUserDeleteRows = False
            GroupStyle.Add(System.Windows.Controls.GroupStyle.Default)
        End Sub

        Public Property AutoCreateColumns As Boolean
            Get
                Return AutoGenerateColumns
            End Get
            Set(ByVal value As Boolean)
                AutoGenerateColumns = value
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return IsReadOnly
            End Get
            Set(ByVal value As Boolean)
                IsReadOnly = value
            End Set
        End Property

        Public Property View As Views.ViewBase

        Protected Overrides Sub OnInitialized(ByVal e As EventArgs)
            MyBase.OnInitialized(e)
            ' View is read only once, when the grid initialises, so a TableView assigned later
            ' changes neither the frozen columns nor the row headers, unlike Xceed, where a view
            ' change applies.
            Dim table = TryCast(View, Views.TableView)
            If table IsNot Nothing Then
                FrozenColumnCount = table.FrozenColumnCount
                If Not table.ShowRowSelectorPane Then HeadersVisibility = DataGridHeadersVisibility.Column
            End If
        End Sub

        ' A declared column already shows its field; only the others are created.
        Protected Overrides Sub OnAutoGeneratingColumn(ByVal e As DataGridAutoGeneratingColumnEventArgs)
            If Columns.OfType(Of Column)().Any(Function(c) c.FieldName = e.PropertyName) Then
                e.Cancel = True
                Return
            End If
            MyBase.OnAutoGeneratingColumn(e)
        End Sub

        Protected Overrides Sub OnSelectionChanged(ByVal e As SelectionChangedEventArgs)
            MyBase.OnSelectionChanged(e)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("GlobalSelectedItems"))
        End Sub

    End Class

End Namespace
