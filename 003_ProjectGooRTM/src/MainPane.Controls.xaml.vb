Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports Xceed.Wpf.DataGrid

''' <summary>
''' MainPane partial class extension. This part of the class declares
''' the following controls: 
'''     - Defects (assignment, reproducibility, severity, additional info, status bar)
'''     - Issues tab
'''     - Risks tab
'''     - Documents tab
''' </summary>
''' <remarks></remarks>
Partial Public Class MainPane
    Inherits System.Windows.Window

#Region "CONTROLS"

#Region "Defects"

#End Region

#Region "Issues"

#End Region

#Region "Risks"

#End Region

#Region "Documents"

#End Region

#End Region

End Class
