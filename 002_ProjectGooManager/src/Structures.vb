Namespace Structures

    ''' <summary>
    ''' The kinds of entity a discussion is kept under.
    ''' </summary>
    Public Enum EntityType
        Project
        Defect
        Issue
        Risk
        Document
        Task
        ScheduleChange
    End Enum

End Namespace
