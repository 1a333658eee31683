' Stand-in for MS Project (the host program) and its interop assembly Microsoft.Office.Interop.MSProject:
' a plan with its tasks, resources and assignments, read from a plan saved as MS Project XML. Work is
' in minutes, as the object model gives it.
Imports <xmlns:p="http://schemas.microsoft.com/project">

Namespace Microsoft.Office.Interop.MSProject

    Public Class Project

        Private Shared _lastUniqueID As Integer

        Public ReadOnly Property Name As String
        Public ReadOnly Property UniqueID As Integer
        Public ReadOnly Property Tasks As New Tasks
        Public ReadOnly Property Resources As New Resources
        ''' <summary>
        ''' Task 0 of the plan; a new plan gets one that starts today.
        ''' </summary>
        Public Property ProjectSummaryTask As New Task With {.Guid = System.Guid.NewGuid().ToString().ToUpper(), .Summary = True, .Start = Today, .Finish = Today}

        Friend Sub New(ByVal name As String)
            Me.Name = name
            _lastUniqueID += 1
            UniqueID = _lastUniqueID
            ProjectSummaryTask.Name = name
        End Sub

        Public ReadOnly Property ProjectStart As Object
            Get
                Return ProjectSummaryTask.Start
            End Get
        End Property

        Public ReadOnly Property ProjectFinish As Object
            Get
                Return ProjectSummaryTask.Finish
            End Get
        End Property

        Friend Shared Function Load(ByVal path As String) As Project
            Dim plan = XDocument.Load(path).<p:Project>.FirstOrDefault()
            If plan Is Nothing Then Throw New XmlException(path & " is not a project plan.")
            Dim pj As New Project(If(plan.<p:Name>.Value, If(plan.<p:Title>.Value, IO.Path.GetFileName(path))))
            Dim byUid As New Dictionary(Of String, Task), resByUid As New Dictionary(Of String, Resource)

            For Each t In plan.<p:Tasks>.<p:Task>
                ' A blank row of the plan (IsNull) is Nothing in Tasks, as in the object model.
                If t.<p:IsNull>.Value = "1" Then pj.Tasks.Items.Add(Nothing) : Continue For
                Dim task As New Task With {.UniqueID = CInt(t.<p:UID>.Value), .ID = CInt(t.<p:ID>.Value), .Guid = t.<p:GUID>.Value,
                    .Name = t.<p:Name>.Value, .Project = pj.Name, .Summary = t.<p:Summary>.Value = "1",
                    .Start = AsDate(t.<p:Start>.Value), .Finish = AsDate(t.<p:Finish>.Value),
                    .ActualStart = AsDate(t.<p:ActualStart>.Value), .ActualFinish = AsDate(t.<p:ActualFinish>.Value),
                    .Work = Minutes(t.<p:Work>.Value), .ActualWork = Minutes(t.<p:ActualWork>.Value), .RemainingWork = Minutes(t.<p:RemainingWork>.Value),
                    .PercentWorkComplete = Val(t.<p:PercentWorkComplete>.Value), .PercentComplete = Val(t.<p:PercentComplete>.Value),
                    .Cost = Val(t.<p:Cost>.Value), .ActualCost = Val(t.<p:ActualCost>.Value)}
                byUid(t.<p:UID>.Value) = task
                If task.ID = 0 Then pj.ProjectSummaryTask = task Else pj.Tasks.Items.Add(task)
            Next

            For Each r In plan.<p:Resources>.<p:Resource>
                Dim resource = pj.Resources.Add(r.<p:Name>.Value)
                resource.EMailAddress = r.<p:EmailAddress>.Value
                ' The XML file numbers the types Material 0, Work 1, Cost 2.
                resource.Type = {PjResourceTypes.pjResourceTypeMaterial, PjResourceTypes.pjResourceTypeWork, PjResourceTypes.pjResourceTypeCost}(CInt(Val(If(r.<p:Type>.Value, "1"))))
                resByUid(r.<p:UID>.Value) = resource
            Next

            For Each a In plan.<p:Assignments>.<p:Assignment>
                If byUid.ContainsKey(a.<p:TaskUID>.Value) AndAlso resByUid.ContainsKey(a.<p:ResourceUID>.Value) Then
                    Dim task = byUid(a.<p:TaskUID>.Value)
                    task.Assignments.Items.Add(New Assignment(task, resByUid(a.<p:ResourceUID>.Value), Val(a.<p:Units>.Value),
                        Minutes(a.<p:ActualWork>.Value), Minutes(a.<p:RemainingWork>.Value)))
                End If
            Next
            Return pj
        End Function

        Private Shared Function AsDate(ByVal value As String) As Object
            If value Is Nothing Then Return "NA"
            Return XmlConvert.ToDateTime(value, XmlDateTimeSerializationMode.Unspecified)
        End Function

        ' Durations such as PT8H0M0S.
        Private Shared Function Minutes(ByVal value As String) As Double
            Return If(value Is Nothing, 0, XmlConvert.ToTimeSpan(value).TotalMinutes)
        End Function

    End Class

    ''' <summary>
    ''' A 1-based list, as the object model's collections are.
    ''' </summary>
    Public Class PlanList(Of T)
        Implements IEnumerable

        Friend ReadOnly Items As New List(Of T)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        ''' <summary>
        ''' Index is always converted to a number, so passing a task or resource name throws here,
        ''' whereas MS Project's collections also accept a name as the index.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As T
            Get
                Return Items(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function

    End Class

    Public Class Tasks
        Inherits PlanList(Of Task)
    End Class

    Public Class Assignments
        Inherits PlanList(Of Assignment)
    End Class

    Public Class Resources
        Inherits PlanList(Of Resource)

        Public Function Add(Optional ByVal Name As Object = Nothing) As Resource
            Dim resource As New Resource With {.Name = CStr(Name), .Owner = Me}
            Items.Add(resource)
            Return resource
        End Function

    End Class

    Public Class Task

        Public Property ID As Integer
        Public Property UniqueID As Integer
        Public Property Guid As String
        Public Property Name As String
        ''' <summary>
        ''' The name of the plan the task belongs to.
        ''' </summary>
        Public Property Project As String
        ''' <summary>
        ''' Summary can be set here, as the republish test does; in MS Project it is read-only and
        ''' follows whether the task has subtasks.
        ''' </summary>
        Public Property Summary As Object
        Public Property Start As Object
        Public Property Finish As Object
        Public Property ActualStart As Object = "NA"
        Public Property ActualFinish As Object = "NA"
        Public Property Work As Double
        Public Property ActualWork As Double
        Public Property RemainingWork As Double
        Public Property PercentWorkComplete As Double
        Public Property PercentComplete As Object = 0
        Public Property Cost As Object = 0
        Public Property ActualCost As Object = 0
        Public ReadOnly Property Assignments As New Assignments

        ''' <summary>
        ''' Formatting recorded by Application.Font / FontEx on the task's row.
        ''' </summary>
        Public Property CellColor As PjColor = PjColor.pjColorAutomatic
        Public Property FontColor As PjColor = PjColor.pjColorAutomatic
        Public Property FontBold As Boolean

        ''' <summary>
        ''' Sums the work of the assignments into the task, as Project does after an assignment changes.
        ''' </summary>
        Friend Sub RollUp()
            ActualWork = Assignments.Items.Sum(Function(a) a.ActualWork)
            RemainingWork = Assignments.Items.Sum(Function(a) a.RemainingWork)
            Work = ActualWork + RemainingWork
            PercentWorkComplete = If(Work > 0, Math.Round(ActualWork / Work * 100), 0)
        End Sub

    End Class

    Public Class Resource

        Friend Owner As Resources

        Public Property Name As String
        Public Property EMailAddress As String
        Public Property Type As PjResourceTypes
        Public Property Initials As String
        Public Property Group As String
        Public Property StandardRate As Object
        Public Property OvertimeRate As Object
        Public Property CostPerUse As Object
        Public Property BaseCalendar As String

        ''' <summary>
        ''' Only removes the resource from its list, so assignments made with it keep pointing at
        ''' it; deleting a resource in MS Project also removes its assignments.
        ''' </summary>
        Public Sub Delete()
            Owner.Items.Remove(Me)
        End Sub

    End Class

    ''' <summary>
    ''' Work = ActualWork + RemainingWork. Setting actual, remaining or percent work reworks the
    ''' others and rolls them up into the task.
    ''' </summary>
    Public Class Assignment

        Private ReadOnly _task As Task
        Private ReadOnly _resource As Resource
        Private _actualWork As Double
        Private _remainingWork As Double

        Friend Sub New(ByVal task As Task, ByVal resource As Resource, ByVal units As Double, ByVal actualWork As Double, ByVal remainingWork As Double)
            _task = task
            _resource = resource
            Me.Units = units
            _actualWork = actualWork
            _remainingWork = remainingWork
        End Sub

        Public ReadOnly Property ResourceName As String
            Get
                Return _resource.Name
            End Get
        End Property

        ''' <summary>
        ''' A fraction: 1 is full time.
        ''' </summary>
        Public Property Units As Double

        ''' <summary>
        ''' Work is read-only here and always equals actual plus remaining work, whereas an
        ''' assignment's Work can be set in MS Project.
        ''' </summary>
        Public ReadOnly Property Work As Double
            Get
                Return _actualWork + _remainingWork
            End Get
        End Property

        Public Property ActualWork As Double
            Get
                Return _actualWork
            End Get
            Set(ByVal value As Double)
                SetWork(value, Math.Max(Work - value, 0))
            End Set
        End Property

        Public Property RemainingWork As Double
            Get
                Return _remainingWork
            End Get
            Set(ByVal value As Double)
                SetWork(_actualWork, value)
            End Set
        End Property

        Public Property PercentWorkComplete As Double
            Get
                Return If(Work > 0, Math.Round(_actualWork / Work * 100), 0)
            End Get
            Set(ByVal value As Double)
                SetWork(Work * value / 100, Work - Work * value / 100)
            End Set
        End Property

        Private Sub SetWork(ByVal actualWork As Double, ByVal remainingWork As Double)
            _actualWork = actualWork
            _remainingWork = remainingWork
            _task.RollUp()
        End Sub

    End Class

End Namespace
