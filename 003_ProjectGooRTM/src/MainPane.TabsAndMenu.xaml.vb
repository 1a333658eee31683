Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports Xceed.Wpf.DataGrid
Imports ProjectGooManager

Partial Public Class MainPane
    Inherits Window

#Region "Help pop up"
#End Region

#Region "Assignments tab"
#End Region

#Region "Defects tab"
#End Region

#Region "Issues tab"
#End Region

#Region "Risks tab"
#End Region

#Region "Documents tab"
#End Region

#Region "Menu"
#End Region

End Class
