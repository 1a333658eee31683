' Stand-in for MS Project (the host program) and its interop assembly Microsoft.Office.Interop.MSProject:
' the application object, which holds the open plans in memory, opens and closes them, raises the
' window and close events, and records row formatting on the task of the selected row.
Namespace Microsoft.Office.Interop.MSProject

    Public Enum PjColor
        pjBlack = 0
        pjRed = 1
        pjYellow = 2
        pjLime = 3
        pjAqua = 4
        pjBlue = 5
        pjFuchsia = 6
        pjWhite = 7
        pjMaroon = 8
        pjGreen = 9
        pjOlive = 10
        pjNavy = 11
        pjPurple = 12
        pjTeal = 13
        pjGray = 14
        pjSilver = 15
        pjColorAutomatic = 16
    End Enum

    Public Enum PjResourceTypes
        pjResourceTypeWork = 0
        pjResourceTypeMaterial = 1
        pjResourceTypeCost = 2
    End Enum

    ''' <summary>
    ''' The window of a plan, passed with WindowActivate.
    ''' </summary>
    Public Class Window
    End Class

    Public Class Application

        ' The last plan in the list is the active one.
        Private ReadOnly _projects As New List(Of Project)
        Private _newCount As Integer
        Private _row As Integer

        Public Event WindowActivate(ByVal activatedWindow As Window)
        Public Event ProjectBeforeClose(ByVal pj As Project, ByRef Cancel As Boolean)

        Public Property Visible As Boolean

        Public ReadOnly Property ActiveProject As Project
            Get
                Return _projects.LastOrDefault()
            End Get
        End Property

        ''' <summary>
        ''' Opens a plan saved as MS Project XML. A path that cannot be read as a plan throws.
        ''' </summary>
        Public Function FileOpen(Optional ByVal Name As Object = Nothing) As Boolean
            Activate(Project.Load(CStr(Name)))
            Return True
        End Function

        Public Function FileNew() As Boolean
            _newCount += 1
            Activate(New Project("Project" & _newCount))
            Return True
        End Function

        ''' <summary>
        ''' Closes the active plan unless a ProjectBeforeClose handler cancels; the plan opened
        ''' before it becomes active again.
        ''' </summary>
        Public Function FileClose(Optional ByVal Save As Object = Nothing) As Boolean
            Dim pj = ActiveProject, cancel = False
            If pj Is Nothing Then Return False
            RaiseEvent ProjectBeforeClose(pj, cancel)
            If cancel Then Return False
            _projects.Remove(pj)
            If ActiveProject IsNot Nothing Then RaiseEvent WindowActivate(New Window)
            Return True
        End Function

        Private Sub Activate(ByVal pj As Project)
            _projects.Add(pj)
            _row = 1
            RaiseEvent WindowActivate(New Window)
        End Sub

        ''' <summary>
        ''' Rows are task IDs; RowRelative moves from the selected row.
        ''' </summary>
        Public Function SelectRow(Optional ByVal Row As Object = 0, Optional ByVal RowRelative As Object = True) As Boolean
            _row = If(CBool(RowRelative), _row, 0) + CInt(Row)
            Return True
        End Function

        Public Function Font(Optional ByVal Bold As Object = Nothing, Optional ByVal Color As Object = Nothing) As Boolean
            Dim t = ActiveProject.Tasks(_row)
            If Bold IsNot Nothing Then t.FontBold = CBool(Bold)
            If Color IsNot Nothing Then t.FontColor = CType(Color, PjColor)
            Return True
        End Function

        Public Function FontEx(Optional ByVal Name As Object = Nothing, Optional ByVal Size As Object = Nothing, Optional ByVal Bold As Object = Nothing,
                               Optional ByVal Italic As Object = Nothing, Optional ByVal Underline As Object = Nothing, Optional ByVal Color As Object = Nothing,
                               Optional ByVal Reset As Object = Nothing, Optional ByVal CellColor As Object = Nothing, Optional ByVal Pattern As Object = Nothing) As Boolean
            Font(Bold, Color)
            If CellColor IsNot Nothing Then ActiveProject.Tasks(_row).CellColor = CType(CellColor, PjColor)
            Return True
        End Function

    End Class

End Namespace

Namespace Microsoft.Office.Interop.MSProject.Utility

    ''' <summary>
    ''' Keeps the namespace the callers import; nothing in it is used.
    ''' </summary>
    Public NotInheritable Class UtilityMarker
    End Class

End Namespace
