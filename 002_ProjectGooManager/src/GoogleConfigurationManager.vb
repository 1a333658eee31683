' Makes sure the configuration documents for the system folder named by the ProjectGooName setting
' exist in Google Docs and sets each resource's access to them. UploadConfigFiles finds or creates
' that folder, uploads any local Config file that isn't found by title, and moves the found or
' uploaded documents into the folder. SetPermissionsOnConfigFiles works from the public fields,
' which the caller fills first: it removes _resourceCurrentEmail's permissions on every document
' in the folder, then grants _resourceItem.ResourceEmail roles by document name and group.
Imports Google.GData.Documents
Imports System.Windows
Imports System.Configuration
Imports System.Threading
Imports System.Reflection
Imports System.IO

Public Class GoogleConfigurationManager

    Private _authManager As New AuthManager
    ''' <summary>
    ''' Read only by SetPermissionsOnConfigFiles and must be set before it runs; _resourceDeleted
    ''' switches that method to removal only.
    ''' </summary>
    Public _resourceItem As ResourceItem
    Public _resourceDeleted As Boolean

    Public _resourceCurrentEmail As String

    Public Sub New()

    End Sub


    ''' <summary>
    ''' Errors are logged, not raised, so a caller can't tell a full update from a partial one.
    ''' </summary>
    Public Sub SetPermissionsOnConfigFiles()
        Try
            ' Portfolio Administrators are left untouched: nothing is removed and nothing granted.
            If _resourceItem.ResourceGroup = "Portfolio Administrator" Then
                Return
            End If

            Dim httpClient As New GoogleProtocolManager
            Dim systemFolderId As String
            systemFolderId = httpClient.GetFolderIdViaFolderName(ConfigurationManager.AppSettings("ProjectGooName"))
            ' This exception goes to the Catch below, so a missing folder only logs and changes
            ' nothing.
            If String.IsNullOrEmpty(systemFolderId) Then
                Throw New Exception("System folder does not exist")
            End If



            ' get files in config folder
            Dim systemFiles As List(Of gDocument)
            systemFiles = httpClient.GetDocumentsInFolderId(systemFolderId)

            ' delete permissions on all files
            For Each doc As gDocument In systemFiles
                ' Permissions are removed for _resourceCurrentEmail, which can differ from the
                ' ResourceEmail granted below.
                httpClient.DeleteDocumentPermissions(doc.Acl, _resourceCurrentEmail)
            Next
            ' All removals finish, then a 15-second pause, before any grant, so a grant to the
            ' same email is not undone by its own removal.
            Thread.Sleep(15000)
            ' apply new permission
            For Each doc As gDocument In systemFiles

                If Not _resourceDeleted Then
                    ' Defects, Discussions, Issues, Risks and ScheduleChanges give writer to any
                    ' group; Portfolio gives writer only to Project Manager; Resources gives
                    ' reader to Project Manager and Team Member; WorkSpaces gives writer to
                    ' Project Manager and reader to Team Member. A Team Member thus gets five
                    ' writer and two reader grants, and names not listed get none.
                    Select Case doc.Name
                        Case "ProjectGoo Defects"
                            httpClient.SetDocumentPermissions(doc.Acl, _resourceItem.ResourceEmail, "writer")
                        Case "ProjectGoo Discussions"
                            httpClient.SetDocumentPermissions(doc.Acl, _resourceItem.ResourceEmail, "writer")
                        Case "ProjectGoo Issues"
                            httpClient.SetDocumentPermissions(doc.Acl, _resourceItem.ResourceEmail, "writer")
                        Case "ProjectGoo Portfolio"
                            If _resourceItem.ResourceGroup = "Project Manager" Then
                                httpClient.SetDocumentPermissions(doc.Acl, _resourceItem.ResourceEmail, "writer")
                            End If
                        Case "ProjectGoo Resources"
                            If _resourceItem.ResourceGroup = "Project Manager" Or _resourceItem.ResourceGroup = "Team Member" Then
                                httpClient.SetDocumentPermissions(doc.Acl, _resourceItem.ResourceEmail, "reader")
                            End If

                        Case "ProjectGoo Risks"
                            httpClient.SetDocumentPermissions(doc.Acl, _resourceItem.ResourceEmail, "writer")
                        Case "ProjectGoo ScheduleChanges"
                            httpClient.SetDocumentPermissions(doc.Acl, _resourceItem.ResourceEmail, "writer")
                        Case "ProjectGoo WorkSpaces"
                            If _resourceItem.ResourceGroup = "Project Manager" Then
                                httpClient.SetDocumentPermissions(doc.Acl, _resourceItem.ResourceEmail, "writer")
                            End If
                            If _resourceItem.ResourceGroup = "Team Member" Then
                                httpClient.SetDocumentPermissions(doc.Acl, _resourceItem.ResourceEmail, "reader")
                            End If
                    End Select


                End If

            Next
        Catch ex As Exception
            Dim method As MethodBase = System.Reflection.MethodBase.GetCurrentMethod
            LogManager.LogIt(method.Name, ex.Message, ex.StackTrace)
        End Try
    End Sub


    ''' <summary>
    ''' Returns True only when at least one file was uploaded; errors are logged and rethrown.
    ''' </summary>
    Public Function UploadConfigFiles() As Boolean
        Dim thingsChanged As Boolean = False
        Dim docService As DocumentsService
        Try
            Dim httpClient As New GoogleProtocolManager
            docService = New DocumentsService(My.Application.Info.AssemblyName)
            docService.SetAuthenticationToken(_authManager.DocAuthToken)

            Dim systemFolderId As String
            ' The folder is created when not found; if creation also gives no id, the method stops
            ' before touching any file.
            systemFolderId = httpClient.GetFolderIdViaFolderName(ConfigurationManager.AppSettings("ProjectGooName"))
            If String.IsNullOrEmpty(systemFolderId) Then
                systemFolderId = httpClient.CreateFolder(ConfigurationManager.AppSettings("ProjectGooName"))
            End If
            If String.IsNullOrEmpty(systemFolderId) Then
                Throw New Exception("Cannot create system folder: " & ConfigurationManager.AppSettings("ProjectGooName"))
            End If


            Dim systemFiles As List(Of gDocument)
            systemFiles = httpClient.GetDocumentsInFolderId(systemFolderId)

            Dim FileEntries As New List(Of String)
            ' Source files are the top-level files of the Config folder beside the executable;
            ' each title is matched without its extension.
            Dim filePaths() As String = System.IO.Directory.GetFiles(Application.StartupPath & "\Config\", "*", IO.SearchOption.TopDirectoryOnly)

            For Each Path As String In filePaths
                Dim fiInfo As New FileInfo(Path)
                ' Drops the extension, e.g. "ProjectGoo Risks.xls" gives "ProjectGoo Risks".
                Dim fileTitle As String = IO.Path.GetFileNameWithoutExtension(fiInfo.Name)
                If Not ExistsInGoogleDocuments(systemFiles, fileTitle) Then
                    Dim query As New DocumentsListQuery
                    query.Title = fileTitle
                    query.TitleExact = True
                    query.UseSSL = True
                    ' A file missing from the system folder is searched for across all documents
                    ' by exact title before uploading, so a copy kept elsewhere is moved rather
                    ' than duplicated.
                    Dim AllDocsFeed As DocumentsFeed = docService.Query(query)
                    If AllDocsFeed.Entries.Count > 0 Then
                        Dim oDocEntry As DocumentEntry
                        ' With several documents of that title, the first returned is taken.
                        oDocEntry = DirectCast(AllDocsFeed.Entries.Item(0), DocumentEntry)
                        FileEntries.Add(oDocEntry.Id.AbsoluteUri)
                    Else
                        ' Each upload is followed by a half-second pause and marks the run as
                        ' changed.
                        Dim entry = docService.UploadDocument(Path, fileTitle)
                        FileEntries.Add(entry.Id.AbsoluteUri)
                        Thread.Sleep(500)
                        thingsChanged = True
                    End If
                End If

            Next

            ' An extra second of waiting happens only after uploads, before the moves start.
            If FileEntries.Count > 0 And thingsChanged = True Then

                Thread.Sleep(1000)
            End If

            ' Both reused and newly uploaded documents end up in the system folder.
            For Each documentId As String In FileEntries

                httpClient.MoveDocumentToFolder(documentId, systemFolderId)

            Next

            ' Example: Risks already in the folder and Issues found elsewhere give one move and
            ' False; a new upload of Defects would make it True.
            Return thingsChanged
        Catch ex As Exception
            Dim method As MethodBase = System.Reflection.MethodBase.GetCurrentMethod
            LogManager.LogIt(method.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Compares names exactly with =; an empty list returns False.
    ''' </summary>
    Private Function ExistsInGoogleDocuments(ByVal _gDocuments As List(Of gDocument), ByVal docName As String)
        Dim retVal As Boolean = False
        For Each oGDocument As gDocument In _gDocuments
            If oGDocument.Name = docName Then
                retVal = True
                Exit For
            End If
        Next
        Return retVal
    End Function

End Class
