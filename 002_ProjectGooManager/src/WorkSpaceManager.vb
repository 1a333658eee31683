Imports System.Threading
Imports System.Configuration
Imports Google.GData.Documents
Imports Google.GData.Client
Imports Google.GData.Spreadsheets
Imports Google.GData.Extensions

''' <summary>
''' Keeps the workspace document list as spreadsheet rows with columns id, projectname,
''' documentname, documentlink, description and taskid. The files themselves are kept in Documents.
''' </summary>
Public Class WorkSpaceManager
    ''' <summary>
    ''' A Nothing project name is turned into an empty string before it reaches GetListFeed.
    ''' </summary>
    Public Function GetItems(ByVal _projectName As String) As List(Of WorkSpaceItem)
        Dim colItems As New List(Of WorkSpaceItem)

        Try
            Dim gfm As New GoogleFeedManager
            Dim sf As SpreadsheetFeed = gfm.GetSpreadsheetFeed
            'note default spreadsheet file workspaces and mainworksheet workspaces
            Dim wf As WorksheetFeed = gfm.GetWorksheetFeed(sf, ConfigurationManager.AppSettings("WorkSpacesSpreadSheetFile"))
            Dim lf As ListFeed = gfm.GetListFeed(wf, ConfigurationManager.AppSettings("WorkSpacesWorksheetList"), IIf(String.IsNullOrEmpty(_projectName), "", _projectName))

            For Each entry As ListEntry In lf.Entries
                Dim wsItem As New WorkSpaceItem
                ' Each column is found with IndexOf, using an element built with an empty value.
                ' When nothing matches, the index is -1, the access throws, and the whole list
                ' fails.
                wsItem.ID = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("id", ""))).Value
                wsItem.projName = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("projectname", ""))).Value
                wsItem.DocumentName = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("documentname", ""))).Value
                wsItem.DocumentLink = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("documentlink", ""))).Value
                wsItem.Description = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("description", ""))).Value
                wsItem.taskID = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("taskid", ""))).Value
                colItems.Add(wsItem)
            Next

        Catch ex As Exception
            LogManager.LogIt(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try

        Return colItems
    End Function

    ''' <summary>
    ''' Adds the item when no row has its ID and edits it otherwise. Sharing is then done on a
    ''' separate thread.
    ''' </summary>
    Public Sub SaveItem(ByVal _workspaceItem As WorkSpaceItem, ByVal _resourceItems As List(Of ResourceItem))
        Try
            Dim gfm As New GoogleFeedManager
            Dim _am As New AuthManager
            'Do we already have the base spreadsheet?
            Dim sf As SpreadsheetFeed = gfm.GetSpreadsheetFeed
            'note default spreadsheet file workspaces and mainworksheet workspaces
            Dim wf As WorksheetFeed = gfm.GetWorksheetFeed(sf, ConfigurationManager.AppSettings("WorkSpacesSpreadSheetFile"))
            Dim lf As ListFeed = gfm.GetListFeed(wf, ConfigurationManager.AppSettings("WorkSpacesWorksheetList"), _workspaceItem.ID)

            'Already have items? Is this an Add or Edit?  
            Dim workspaceItemToUpdate As ListEntry = Nothing
            For Each entry As ListEntry In lf.Entries
                ' IDs are compared as strings against the id column. A new row gets a fresh Guid,
                ' not the ID passed in, and the item is given it.
                If _workspaceItem.ID.ToString = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("id", ""))).Value Then
                    workspaceItemToUpdate = entry
                    Exit For
                End If
            Next

            Dim docService As New DocumentsService(My.Application.Info.AssemblyName)
            docService.SetAuthenticationToken(_am.DocAuthToken)

            Dim docAcl As String = ""
            If workspaceItemToUpdate Is Nothing Then
                'We don't have this item yet, so upload the document and add the spreadsheet entry
                Dim de As DocumentEntry = docService.UploadDocument(_workspaceItem.LocalPath.ToString, _workspaceItem.DocumentName.ToString & " | " & _workspaceItem.projName)

                'Document is added, so now add spreadsheet entry to hold it together
                Dim newEntry As New ListEntry
                _workspaceItem.ID = Guid.NewGuid.ToString
                newEntry.Elements.Add(Helpers.CreateListEntry("id", _workspaceItem.ID))
                newEntry.Elements.Add(Helpers.CreateListEntry("projectname", _workspaceItem.projName))
                newEntry.Elements.Add(Helpers.CreateListEntry("documentname", _workspaceItem.DocumentName.ToString))
                ' The row stores the document's alternate link. Edits never change this column.
                newEntry.Elements.Add(Helpers.CreateListEntry("documentlink", de.AlternateUri.ToString))
                newEntry.Elements.Add(Helpers.CreateListEntry("description", _workspaceItem.Description.ToString))
                newEntry.Elements.Add(Helpers.CreateListEntry("taskid", _workspaceItem.taskID.ToString))
                lf.Insert(newEntry)

                'Grab Acl Link from document entry for sharing later
                docAcl = de.Id.AbsoluteUri.Replace("/documents/", "/acl/")
            Else
                'Have this item and just editing, so just update the spreadsheet entry fields
                ' The document still has the title it was given from the row's stored values.
                Dim storedTitle As String = workspaceItemToUpdate.Elements(workspaceItemToUpdate.Elements.IndexOf(Helpers.CreateListEntry("documentname", ""))).Value & " | " & workspaceItemToUpdate.Elements(workspaceItemToUpdate.Elements.IndexOf(Helpers.CreateListEntry("projectname", ""))).Value
                workspaceItemToUpdate.Elements.Item(workspaceItemToUpdate.Elements.IndexOf(Helpers.CreateListEntry("projectname", ""))).Value = _workspaceItem.projName.ToString
                workspaceItemToUpdate.Elements.Item(workspaceItemToUpdate.Elements.IndexOf(Helpers.CreateListEntry("documentname", ""))).Value = _workspaceItem.DocumentName.ToString
                workspaceItemToUpdate.Elements.Item(workspaceItemToUpdate.Elements.IndexOf(Helpers.CreateListEntry("description", ""))).Value = _workspaceItem.Description.ToString
                workspaceItemToUpdate.Elements.Item(workspaceItemToUpdate.Elements.IndexOf(Helpers.CreateListEntry("taskid", ""))).Value = _workspaceItem.taskID.ToString
                workspaceItemToUpdate.Update()

                Dim query As New DocumentsListQuery()
                ' The document is found by the title built from the row's values before this edit,
                ' and is then given the title of the item's current values. The first exact match
                ' is used.
                query.Title = storedTitle
                query.TitleExact = True
                query.UseSSL = True
                Dim dlf As DocumentsFeed = docService.Query(query)
                If dlf.Entries.Count > 0 Then
                    Dim de As DocumentEntry = dlf.Entries.Item(0)
                    de.Title.Text = _workspaceItem.DocumentName.ToString & " | " & _workspaceItem.projName.ToString
                    de.Update()
                    docAcl = de.Id.AbsoluteUri.Replace("/documents/", "/acl/")
                Else
                    ' When this throws, the row is already updated and no sharing is started.
                    Throw New System.Exception("Could not find the document.")
                End If
            End If

            ' All given resources get "writer" access. SaveItem returns before this finishes, and
            ' errors on that thread are not caught by this Try.
            Dim sharingHelper As New Helpers
            sharingHelper._resourceItems = _resourceItems
            sharingHelper._docAcl = docAcl
            sharingHelper._permission = "writer"
            Dim sharingThread As New Thread(New ThreadStart(AddressOf sharingHelper.SetDocumentPermissions))
            sharingThread.Start()

        Catch ex As Exception
            LogManager.LogIt(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when no row has the ID. The document is deleted first when found by title, then
    ''' the row.
    ''' </summary>
    Public Sub DeleteItem(ByVal _workspaceItem As WorkSpaceItem)
        Try
            Dim gfm As New GoogleFeedManager
            Dim _am As New AuthManager
            'Do we already have the base spreadsheet?
            Dim sf As SpreadsheetFeed = gfm.GetSpreadsheetFeed
            'note default spreadsheet file workspaces and mainworksheet workspaces
            Dim wf As WorksheetFeed = gfm.GetWorksheetFeed(sf, ConfigurationManager.AppSettings("WorkSpacesSpreadSheetFile"))
            Dim lf As ListFeed = gfm.GetListFeed(wf, ConfigurationManager.AppSettings("WorkSpacesWorksheetList"), _workspaceItem.ID)

            'Already have items? Is this an Add or Edit?  
            Dim workspaceItemToDelete As ListEntry = Nothing
            For Each entry As ListEntry In lf.Entries
                If _workspaceItem.ID.ToString = entry.Elements(entry.Elements.IndexOf(Helpers.CreateListEntry("id", ""))).Value Then
                    workspaceItemToDelete = entry
                    Exit For
                End If
            Next

            ' If no document matches the title, the row is still deleted. If deleting the document
            ' throws, the row stays.
            If Not workspaceItemToDelete Is Nothing Then
                'Delete the Document!
                Dim docService As New DocumentsService(My.Application.Info.AssemblyName)
                docService.SetAuthenticationToken(_am.DocAuthToken)

                Dim query As New DocumentsListQuery()
                query.Title = _workspaceItem.DocumentName.ToString & " | " & _workspaceItem.projName.ToString
                query.TitleExact = True
                query.UseSSL = True
                Dim dlf As DocumentsFeed = docService.Query(query)
                If dlf.Entries.Count > 0 Then
                    Dim de As DocumentEntry = dlf.Entries.Item(0)
                    de.Delete()
                End If

                'Delete the Worksheet Entry
                workspaceItemToDelete.Delete()
            End If


        Catch ex As Exception
            LogManager.LogIt(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty list when no document has the exact title. Otherwise it returns the users
    ''' on the ACL of the first match.
    ''' </summary>
    Public Function GetSharedWith(ByVal _workspaceItem As WorkSpaceItem) As List(Of String)
            Dim usersSharedWith As New List(Of String)
            Try

                Dim _am As New AuthManager
                Dim docAcl As String
                'Build the document service
                Dim docService As New DocumentsService(My.Application.Info.AssemblyName)
                docService.SetAuthenticationToken(_am.DocAuthToken)

                'Find all documents matching the title
                Dim query As New DocumentsListQuery()
                query.Title = _workspaceItem.DocumentName.ToString & " | " & _workspaceItem.projName.ToString
                query.TitleExact = True
                query.UseSSL = True

                docAcl = ""
                Dim dlf As DocumentsFeed = docService.Query(query)
                If dlf.Entries.Count > 0 Then
                    Dim de As DocumentEntry = dlf.Entries.Item(0)
                    docAcl = de.Id.AbsoluteUri.Replace("/documents/", "/acl/")

                    'And get the list of people they are shared with
                    Dim gp As New GoogleProtocolManager
                    usersSharedWith = gp.GetUsersForDocACL(docAcl)
                End If


            Catch ex As Exception
                LogManager.LogIt(System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
                Throw ex
            End Try

            Return usersSharedWith
        End Function

End Class
