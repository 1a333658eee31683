' Shows the discussion thread for one entity and lets the user add entries to it. The constructor
' loads the entity's items once through DiscussionManager and writes them into a text box. Each
' submit saves one new item, then appends that item's formatted text to the box instead of
' reloading the thread. Both paths use FormatDiscussionEntry and the same blank-line spacing, so
' loaded and newly added entries look alike.
Imports System.Windows
Imports System.Windows.Input
Imports ProjectGooManager

Public Class Discussion
    ''' <summary>
    ''' Set once in the constructor and copied onto every item the submit handler saves.
    ''' </summary>
    Dim _entityID As String
    Dim _entityType As String

    Public Sub New(ByVal entityID As String, _
                   ByVal entityType As String)
        InitializeComponent()

        _entityID = entityID
        _entityType = entityType

        ' Insert code required on object creation below this point.
        Dim dMgr As New DiscussionManager
        Dim discussionThreads As List(Of DiscussionItem)

        ' Items are fetched by entity ID alone; the entity type is only used when a new item is
        ' saved.
        discussionThreads = dMgr.GetItems(_entityID)

        Dim discussionThreadString As New System.Text.StringBuilder

        For Each dItem As DiscussionItem In discussionThreads
            ' Each entry is followed by an empty AppendLine, leaving a blank line between entries;
            ' the submit handler matches this with two NewLines.
            discussionThreadString.AppendLine(FormatDiscussionEntry(dItem))
            discussionThreadString.AppendLine()
        Next

        discussionThreadTextBox.Text = discussionThreadString.ToString

        ' Puts the caret in the new-entry box so the user can start typing at once.
        newdiscussionEntryTextBox.Focus()
    End Sub

    ''' <summary>
    ''' Puts the author and entered date on one line and the quoted comment on the next, e.g. author
    ''' A and comment hi give A (&lt;date&gt;): followed by "hi" on the next line.
    ''' </summary>
    Private Function FormatDiscussionEntry(ByVal _discussionItem As DiscussionItem) As String
        Return _discussionItem.Author & " (" & _discussionItem.EnteredDate & "):" & Environment.NewLine & """" & _discussionItem.Comment & """"
    End Function


    Private Sub submitDiscussionEntryButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles submitDiscussionEntryButton.Click
        ' Only null or empty text is rejected, so whitespace-only text passes and is saved.
        If String.IsNullOrEmpty(newdiscussionEntryTextBox.Text) Then
            MessageBox.Show("New Discussion Is Required. Please Enter In Required Data and Retry 'Submit'.", _
                        "Missing Required Field(s)", _
                        MessageBoxButton.OK, _
                        MessageBoxImage.Error, _
                        MessageBoxResult.OK, _
                        MessageBoxOptions.None)
            Exit Sub
        End If

        Dim authMgr As New AuthManager
        Dim discussionEntry As New DiscussionItem

        Try
            Me.Cursor = Cursors.Wait

            ' When no resource name is known yet, the authenticated user's resource group is set
            ' up from ResourceManager first, because the Author assignment below reads
            ' ResourceName.
            If String.IsNullOrEmpty(authMgr.ResourceName) Then
                Dim resources = New ResourceManager
                Dim resourcesHelper = New Helpers
                resourcesHelper.SetAuthenticatedUserResourceGroup(resources.GetItems(True))
            End If

            discussionEntry.EntityID = _entityID
            discussionEntry.EntityType = _entityType
            discussionEntry.Author = authMgr.ResourceName
            discussionEntry.Comment = newdiscussionEntryTextBox.Text

            Dim dMgr As New DiscussionManager
            dMgr.SaveItem(discussionEntry)

            ' The box is appended to rather than reloaded, so entries saved by others after the
            ' window opened only show when it is reopened.
            discussionThreadTextBox.Text = discussionThreadTextBox.Text & _
                                           FormatDiscussionEntry(discussionEntry) & _
                                           Environment.NewLine & Environment.NewLine

            discussionThreadTextBox.ScrollToEnd()

            ' The input is cleared only after a successful save, so a failure leaves the text in
            ' place for a retry.
            newdiscussionEntryTextBox.Clear()
        Catch ex As Exception
            MessageBox.Show("Saving The New Discussion Has Failed. Please Review The Message Below And Try Again." & _
                    Environment.NewLine & Environment.NewLine & ex.Message, _
                    "Saving New Discussion Failed", _
                    MessageBoxButton.OK, _
                    MessageBoxImage.Error, _
                    MessageBoxResult.OK, _
                    MessageBoxOptions.DefaultDesktopOnly)
        Finally
            ' Runs on success and on failure, so the wait cursor never stays on.
            Me.Cursor = Nothing
        End Try

    End Sub

    Private Sub Discussion_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Scrolls on Loaded so the newest entries are visible when the window first appears.
        discussionThreadTextBox.ScrollToEnd()
    End Sub
End Class
