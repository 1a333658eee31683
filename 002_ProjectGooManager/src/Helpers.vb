Imports Google.GData.Spreadsheets

''' <summary>
''' Builds list cells, shares a document with a list of resources (run on its own thread by
''' WorkSpaceManager) and finds the signed-in user's resource.
''' </summary>
Public Class Helpers

    Public _resourceItems As List(Of ResourceItem)
    Public _docAcl As String
    Public _permission As String

    ''' <summary>
    ''' A cell of a list row. Rows are searched with IndexOf on a cell made here, which matches on
    ''' the column name alone.
    ''' </summary>
    Public Shared Function CreateListEntry(ByVal name As String, ByVal value As String) As ListEntry.Custom
        Dim _custom As New ListEntry.Custom
        _custom.LocalName = name
        _custom.Value = value
        Return _custom
    End Function

    ''' <summary>
    ''' Grants _permission on _docAcl to each resource; a failure is logged and the next resource
    ''' is tried.
    ''' </summary>
    Public Sub SetDocumentPermissions()
        Dim _gpm As New GoogleProtocolManager
        For Each _resource As ResourceItem In _resourceItems
            Try
                _gpm.SetDocumentPermissions(_docAcl, _resource.ResourceEmail, _permission)
            Catch ex As Exception
                LogManager.LogIt(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Keeps the group and name of the resource whose e-mail is the signed-in user's in
    ''' AuthManager.
    ''' </summary>
    Public Sub SetAuthenticatedUserResourceGroup(ByVal resources As List(Of ResourceItem))
        Dim _am As New AuthManager
        For Each _resource As ResourceItem In resources
            If String.Equals(_resource.ResourceEmail, _am.Username, StringComparison.OrdinalIgnoreCase) Then
                _am.ResourceGroup = _resource.ResourceGroup
                _am.ResourceName = _resource.ResourceName
                Exit For
            End If
        Next
    End Sub

End Class
