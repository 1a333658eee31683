' Drives Microsoft Project through COM interop: it starts one visible Project instance, opens or
' creates a plan, and reads or changes that plan's tasks and resources. The application and the
' active plan live in shared fields, so every instance works on the same plan. The WindowActivate
' and ProjectBeforeClose handlers are bound to whichever instance attached first, so only that
' instance raises ProjectPlanChanged and ProjectPlanClosed. OpenProject or NewProject must run
' before the task and resource methods, which use the shared fields directly. Task keys and
' formatting calls differ by the MSProjectVersion setting, P12 or P11.
Imports Microsoft.Office.Interop.MSProject.Utility
Imports Microsoft.Office.Interop
Imports System.Threading
Imports System.Reflection
Imports System.Configuration

Public Class ProjectManager

    Sub New()
    End Sub

    ''' <summary>
    ''' Nothing until OpenProject or NewProject runs, and Nothing again once the active plan closes.
    ''' It is replaced whenever a Project window is activated.
    ''' </summary>
    Private Shared _activeProject As MSProject.Project
    ''' <summary>
    ''' Set only by AttachApplication and cleared only in ProjectBeforeClose. GetActiveProject and
    ''' GetActiveProjectGuid test it to tell whether Project is attached.
    ''' </summary>
    Private Shared _activeApplication As MSProject.Application

    Public Event ProjectPlanClosed()
    Public Event ProjectPlanChanged()

    ReadOnly Property ActiveProject() As MSProject.Project

        Get
            Return _activeProject
        End Get
    End Property

    ReadOnly Property ActiveApplication() As MSProject.Application
        Get
            Return _activeApplication
        End Get
    End Property

    ''' <summary>
    ''' Raises ProjectPlanChanged on every window activation, even when the activated window shows
    ''' the plan that was already active.
    ''' </summary>
    Private Sub ActiveProjectChange(ByVal _pj As MSProject.Project)
        RaiseEvent ProjectPlanChanged()
    End Sub

    ''' <summary>
    ''' Opens the plan in Project and makes it the active plan. A path Project cannot open throws
    ''' to the caller.
    ''' </summary>
    Public Sub OpenProject(ByVal path As String)
        ' Attaching first ensures _activeApplication is set before FileOpen. The active plan is
        ' then read back from Project rather than derived from the path.
        AttachApplication()
        _activeApplication.FileOpen(Name:=path)
        _activeProject = _activeApplication.ActiveProject
    End Sub

    Public Sub NewProject()
        AttachApplication()
        _activeApplication.FileNew()
        _activeProject = _activeApplication.ActiveProject
    End Sub

    ''' <summary>
    ''' Starts Project once and hooks its events: an activated window makes its plan the active one,
    ''' and closing the active plan detaches Project.
    ''' </summary>
    Private Sub AttachApplication()
        ' Once ProjectBeforeClose has cleared the field, the next call starts a new Project
        ' instance and hooks its events again.
        If _activeApplication Is Nothing Then
            _activeApplication = New MSProject.Application
            _activeApplication.Visible = True
            AddHandler _activeApplication.WindowActivate, AddressOf WindowActivate
            AddHandler _activeApplication.ProjectBeforeClose, AddressOf ProjectBeforeClose
        End If
    End Sub

    Private Sub WindowActivate(ByVal activatedWindow As MSProject.Window)
        _activeProject = _activeApplication.ActiveProject
        ActiveProjectChange(_activeProject)
    End Sub

    Private Sub ProjectBeforeClose(ByVal pj As MSProject.Project, ByRef Cancel As Boolean)
        ' Closing any other plan is ignored. This handler never sets Cancel, so it never stops the
        ' close.
        If pj Is _activeProject Then
            RemoveHandler _activeApplication.WindowActivate, AddressOf WindowActivate
            RemoveHandler _activeApplication.ProjectBeforeClose, AddressOf ProjectBeforeClose
            ' Both fields are cleared before the event is raised, so ProjectPlanClosed handlers
            ' already see no active plan, and GetActiveProject returns an empty string.
            _activeProject = Nothing
            _activeApplication = Nothing
            RaiseEvent ProjectPlanClosed()
        End If
    End Sub

    Public Function GetActiveProject() As String
        If _activeApplication IsNot Nothing Then
            Return ActiveProject.Name
        End If
        Return ""
    End Function

    Public Function GetActiveProjectGuid() As String
        If _activeApplication IsNot Nothing Then
            Return ActiveProject.ProjectSummaryTask.Guid.ToString()
        End If
        Return ""
    End Function


    Public Sub AddResource(ByVal resourceItem As ResourceItem)

        Dim newResource As MSProject.Resource = Nothing
        Try
            'Add Resource
            newResource = ActiveProject.Resources.Add()
            ' A successful call pauses 1000 ms here plus eight 500 ms pauses below, about five
            ' seconds in all.
            Thread.Sleep(1000)

            'Populate resource details
            newResource.Name = resourceItem.ResourceName.ToString()
            Thread.Sleep(500)
            newResource.EMailAddress = resourceItem.ResourceEmail.ToString()
            Thread.Sleep(500)

            'Set MS Project Resource Type to be written against MS Project data structure
            If resourceItem.ResourceType.ToString = "Work" Then
                newResource.Type = MSProject.PjResourceTypes.pjResourceTypeWork
            ElseIf resourceItem.ResourceType.ToString = "Material" Then
                newResource.Type = MSProject.PjResourceTypes.pjResourceTypeMaterial
            ElseIf resourceItem.ResourceType.ToString = "Cost" Then
                newResource.Type = MSProject.PjResourceTypes.pjResourceTypeCost
            End If
            Thread.Sleep(500)
            newResource.Initials = resourceItem.ResourceInitials.ToString()
            Thread.Sleep(500)
            newResource.Group = resourceItem.ResourceGroup.ToString()
            Thread.Sleep(500)
            newResource.StandardRate = resourceItem.ResourceStdRate
            Thread.Sleep(500)
            newResource.OvertimeRate = resourceItem.ResourceOvtRate
            Thread.Sleep(500)
            newResource.CostPerUse = resourceItem.CostUse
            Thread.Sleep(500)
            newResource.BaseCalendar = resourceItem.BaseCalendar.ToString()

        Catch ex As Exception
            LogManager.LogIt(MethodInfo.GetCurrentMethod().Name, ex.Message, ex.StackTrace)
            ' Removes the partly filled resource so that a failed call leaves none behind in the
            ' plan. If Resources.Add itself failed, there is nothing to delete.
            If newResource IsNot Nothing Then
                newResource.Delete()
            End If
            Throw ex
        End Try
    End Sub


    Public Sub HighlightTasks(ByVal _taskItems As List(Of TaskItem), ByVal _color As String)
        ' A colour name that no case matches keeps this initial value, yellow.
        Dim col As Integer = MSProject.PjColor.pjYellow

        Select Case _color
            Case "Aqua"
                col = MSProject.PjColor.pjAqua
            Case "Black"
                col = MSProject.PjColor.pjBlack
            Case "Blue"
                col = MSProject.PjColor.pjBlue
            Case "ColorAutomatic"
                col = MSProject.PjColor.pjColorAutomatic
            Case "Fuchsia"
                col = MSProject.PjColor.pjFuchsia
            Case "Gray"
                col = MSProject.PjColor.pjGray
            Case "Green"
                col = MSProject.PjColor.pjGreen
            Case "Lime"
                col = MSProject.PjColor.pjLime
            Case "Maroon"
                col = MSProject.PjColor.pjMaroon
            Case "Navy"
                col = MSProject.PjColor.pjNavy
            Case "Olive"
                col = MSProject.PjColor.pjOlive
            Case "Purple"
                col = MSProject.PjColor.pjPurple
            Case "Red"
                col = MSProject.PjColor.pjRed
            Case "Silver"
                col = MSProject.PjColor.pjSilver
            Case "Teal"
                col = MSProject.PjColor.pjTeal
            Case "White"
                col = MSProject.PjColor.pjWhite
            Case "Yellow"
                col = MSProject.PjColor.pjYellow
        End Select

        ' Needs an attached application. Each row is selected by the task ID that GetAllTasks or
        ' GetTaskByGuid stored in taskPosition, and the selection is then formatted. With an
        ' MSProjectVersion other than P12 or P11, the rows are selected but left unformatted.
        For Each _taskItem As TaskItem In _taskItems
            _activeApplication.SelectRow(_taskItem.taskPosition, False)
            Select Case ConfigurationManager.AppSettings("MSProjectVersion")
                Case ("P12")
                    ' The colour is the eighth positional argument of FontEx, and the other
                    ' arguments are left out.
                    _activeApplication.FontEx(, , , , , , , col)
                Case ("P11")
                    ' On P11 the text is made bold for every colour except automatic.
                    If col <> MSProject.PjColor.pjColorAutomatic Then
                        _activeApplication.Font(Bold:=True, Color:=col)
                    Else
                        _activeApplication.Font(Bold:=False, Color:=col)
                    End If
            End Select
        Next

    End Sub

    ''' <summary>
    ''' When no non-summary task matches, returns a new TaskItem whose taskName and taskPosition are
    ''' unset. The key must be built as GetAllTasks builds it: the task Guid on P12, or on P11
    ''' UniqueID, an underscore and the task's Project value. For example, UniqueID 7 with Project
    ''' value Build gives 7_Build.
    ''' </summary>
    Public Function GetTaskByGuid(ByVal taskGuid As String) As TaskItem
        Dim returnTask As New TaskItem
        Try
            For Each _task As MSProject.Task In _activeProject.Tasks
                ' Null entries and summary tasks are skipped, so neither can ever be matched.
                If _task IsNot Nothing AndAlso Not Convert.ToBoolean(_task.Summary) Then
                    Select Case ConfigurationManager.AppSettings("MSProjectVersion")
                        Case ("P12")
                            If taskGuid = _task.Guid Then
                                returnTask.taskName = _task.Name
                                returnTask.taskPosition = _task.ID
                                Exit For
                            End If
                        Case ("P11")
                            If taskGuid = _task.UniqueID & "_" & _task.Project Then
                                returnTask.taskName = _task.Name
                                returnTask.taskPosition = _task.ID
                                Exit For
                            End If
                    End Select
                End If
            Next
        Catch ex As Exception
            LogManager.LogIt(MethodInfo.GetCurrentMethod().Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try

        Return returnTask
    End Function

    Public Function GetAllTasks() As List(Of TaskItem)
        Dim taskItems As New List(Of TaskItem)
        Dim taskItem As TaskItem

        Try
            For Each _task As MSProject.Task In _activeProject.Tasks
                If _task IsNot Nothing AndAlso Not Convert.ToBoolean(_task.Summary) Then
                    taskItem = New TaskItem
                    Select Case ConfigurationManager.AppSettings("MSProjectVersion")
                        Case ("P12")
                            taskItem.taskGuid = _task.Guid
                        Case ("P11")
                            ' An MSProjectVersion other than P12 or P11 leaves taskGuid unset, so
                            ' GetTaskByGuid cannot find these tasks again.
                            taskItem.taskGuid = _task.UniqueID & "_" & _task.Project
                    End Select

                    taskItem.taskName = _task.Name
                    ' The ID is the task's row number, which HighlightTasks passes to SelectRow as
                    ' an absolute row.
                    taskItem.taskPosition = _task.ID
                    taskItems.Add(taskItem)
                End If
            Next
        Catch ex As Exception
            LogManager.LogIt(MethodInfo.GetCurrentMethod().Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try

        Return taskItems
    End Function

    ''' <summary>
    ''' Returns only work resources, each with its name and email. There is no Try here, so errors
    ''' reach the caller without being logged.
    ''' </summary>
    Public Function GetProjectResources() As List(Of ResourceItem)
        Dim resourceItems As New List(Of ResourceItem)
        Dim resourceItem As ResourceItem

        For Each _resource As MSProject.Resource In _activeProject.Resources
            If _resource.Type = MSProject.PjResourceTypes.pjResourceTypeWork Then
                resourceItem = New ResourceItem
                resourceItem.ResourceName = _resource.Name
                resourceItem.ResourceEmail = _resource.EMailAddress
                resourceItems.Add(resourceItem)
            End If
        Next

        Return resourceItems
    End Function


End Class
