''' <summary>
''' One comment of the Discussions sheet, kept under the entity it discusses.
''' </summary>
Public Class DiscussionItem

    Public Property ID As String = ""
    Public Property EntityID As String = ""
    Public Property EntityType As String = ""
    Public Property EnteredDate As Date = Date.Now
    Public Property Author As String = ""
    Public Property Comment As String = ""

End Class
