Imports System.Xml

''' <summary>
''' Reads each resource's calendar to show how much of its time is assigned.
''' </summary>
Public Class AnalysisManager

    ''' <summary>
    ''' One Assignee per resource e-mail with the events of its calendar in the window. A
    ''' ProjectGoo event gives the resource's Units from its TaskData; any other event counts as
    ''' the whole time.
    ''' </summary>
    Public Function GetAssignments(ByVal startDate As Date, ByVal endDate As Date) As List(Of Assignee)
        Dim _assignees As New List(Of Assignee)

        Try
            Dim _gfm As New GoogleFeedManager
            Dim _resourceManager As New ResourceManager

            For Each _resource As ResourceItem In _resourceManager.GetItems(True)
                Dim _assignee As New Assignee
                _assignee.Name = _resource.ResourceEmail

                For Each _event As Google.GData.Calendar.EventEntry In _gfm.GetEventFeed(_resource.ResourceEmail, startDate, endDate).Entries
                    Dim _assignment As New AssigneeAssignment
                    _assignment.StartTime = _event.Times(0).StartTime
                    _assignment.FinishTime = _event.Times(0).EndTime
                    _assignment.ResourcePercent = 1

                    Try
                        Dim _taskData As New XmlDocument
                        _taskData.XmlResolver = Nothing
                        _taskData.LoadXml(_event.Content.Content)
                        Dim _units As XmlNode = _taskData.SelectSingleNode("TaskData/Resources/Resource[@Email='" & _resource.ResourceEmail & "']/@Units")
                        If _units IsNot Nothing Then
                            _assignment.ResourcePercent = CDbl(_units.Value) / 100
                        End If
                    Catch ex As XmlException
                        ' Not a ProjectGoo event.
                    End Try

                    _assignee.Assignments.Add(_assignment)
                Next

                _assignees.Add(_assignee)
            Next

        Catch ex As Exception
            LogManager.LogIt(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try

        Return _assignees
    End Function

End Class
