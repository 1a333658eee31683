''' <summary>
''' One row of the Issues sheet.
''' </summary>
Public Class IssueItem

    ''' <summary>
    ''' The text properties start empty, and issueDueDate starts at Date.MinValue until it is set.
    ''' </summary>
    Public Property ID As String = ""
    Public Property projName As String = ""
    Public Property issueReporter As String = ""
    ''' <summary>
    ''' MainPane writes a resource's name here and looks it up again with
    ''' ListSorter.findResourceItem.
    ''' </summary>
    Public Property issueOwner As String = ""
    Public Property issueStatus As String = ""
    Public Property issueCategory As String = ""
    Public Property issuePriority As String = ""
    Public Property issueDueDate As Date
    Public Property issueDiscussion As String = ""
    Public Property issueResolution As String = ""
    Public Property issueTaskID As String = ""

End Class
