' Stand-in for the Xceed Column and Cell: a bound column whose cells show the field's value
' (text, or the element itself when the value is a UIElement, e.g. a chart).
Imports System.Windows.Data

Namespace Xceed.Wpf.DataGrid

    Public Class Column
        Inherits DataGridBoundColumn

        Private _fieldName As String

        Public Property FieldName As String
            Get
                Return _fieldName
            End Get
            Set(ByVal value As String)
                _fieldName = value
                Binding = New Binding(value)
                SortMemberPath = value
                If Header Is Nothing Then Header = value
            End Set
        End Property

        Public Property Title As Object
            Get
                Return Header
            End Get
            Set(ByVal value As Object)
                Header = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return Visibility = Visibility.Visible
            End Get
            Set(ByVal value As Boolean)
                Visibility = If(value, Visibility.Visible, Visibility.Collapsed)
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

        Public Property ShowInGroupBy As Boolean = True

        Protected Overrides Function GenerateElement(ByVal cell As DataGridCell, ByVal dataItem As Object) As FrameworkElement
            Dim presenter As New ContentPresenter()
            presenter.VerticalAlignment = Xceed.Wpf.DataGrid.Cell.GetContentVerticalAlignment(Me)
            presenter.HorizontalAlignment = Xceed.Wpf.DataGrid.Cell.GetHorizontalContentAlignment(Me)
            If Binding IsNot Nothing Then BindingOperations.SetBinding(presenter, ContentPresenter.ContentProperty, Binding)
            Return presenter
        End Function

        ''' <summary>
        ''' Editing always uses a plain TextBox bound to the field, whatever the field's type,
        ''' whereas Xceed picks a cell editor by the data type.
        ''' </summary>
        Protected Overrides Function GenerateEditingElement(ByVal cell As DataGridCell, ByVal dataItem As Object) As FrameworkElement
            Dim box As New TextBox()
            If Binding IsNot Nothing Then BindingOperations.SetBinding(box, TextBox.TextProperty, Binding)
            Return box
        End Function

    End Class

    Public NotInheritable Class Cell

        Public Shared ReadOnly ContentVerticalAlignmentProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("ContentVerticalAlignment", GetType(VerticalAlignment), GetType(Cell), New PropertyMetadata(VerticalAlignment.Stretch))

        Public Shared ReadOnly HorizontalContentAlignmentProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("HorizontalContentAlignment", GetType(HorizontalAlignment), GetType(Cell), New PropertyMetadata(HorizontalAlignment.Stretch))

        Public Shared Function GetContentVerticalAlignment(ByVal element As DependencyObject) As VerticalAlignment
            Return CType(element.GetValue(ContentVerticalAlignmentProperty), VerticalAlignment)
        End Function

        Public Shared Sub SetContentVerticalAlignment(ByVal element As DependencyObject, ByVal value As VerticalAlignment)
            element.SetValue(ContentVerticalAlignmentProperty, value)
        End Sub

        Public Shared Function GetHorizontalContentAlignment(ByVal element As DependencyObject) As HorizontalAlignment
            Return CType(element.GetValue(HorizontalContentAlignmentProperty), HorizontalAlignment)
        End Function

        Public Shared Sub SetHorizontalContentAlignment(ByVal element As DependencyObject, ByVal value As HorizontalAlignment)
            element.SetValue(HorizontalContentAlignmentProperty, value)
        End Sub

    End Class

End Namespace
