' Manages folders, documents and sharing rules on a Google Docs feed service by sending HTTP
' requests that carry Atom XML, with every request sending the GData-Version 2 header and an
' authorization header built from the token held by the shared AuthManager. Read methods GET a
' feed, split it into Atom entries and pull out titles, URIs, roles or scopes. Write methods POST
' a hand-built Atom entry or send DELETE requests. The folder contents URI returned by
' GetFolderIdViaFolderName is what GetDocumentsInFolderId and MoveDocumentToFolder expect as
' folderId, and the Acl URI filled in by GetDocumentsInFolderId is what the permission methods
' expect as docACL. The folder and document methods log failures and carry on with a default
' result, while the permission methods log failures and rethrow them.
Imports System.Net
Imports System.IO
Imports System.Text
Imports System.Xml

Public Class GoogleProtocolManager

    ''' <summary>
    ''' One AuthManager per GoogleProtocolManager instance; every request reads DocAuthToken from it
    ''' at the moment the request is built.
    ''' </summary>
    Private _authManager As New AuthManager

    ''' <summary>
    ''' Despite its name, folderId must be a full feed URI, such as the one from
    ''' GetFolderIdViaFolderName. The method builds one gDocument per Atom entry in that feed. If
    ''' any step fails, the list built so far is returned after logging, so a caller can get a
    ''' partial or empty list without seeing an exception.
    ''' </summary>
    Public Function GetDocumentsInFolderId(ByVal folderId As String) As List(Of gDocument)

        Dim _returnList As New List(Of gDocument)

        Try

            ' The implicit cast to HttpWebRequest only succeeds for http or https URIs; any other
            ' URI raises an exception that ends in the Catch.
            Dim _httpwebrequest As HttpWebRequest = WebRequest.Create(folderId)
            ' Every request in this class sends the same "GoogleLogin auth=<token>" header format.
            _httpwebrequest.Headers.Add(HttpRequestHeader.Authorization, "GoogleLogin auth=" & _authManager.DocAuthToken)
            _httpwebrequest.Headers.Add("GData-Version", "2")

            ' A non-success HTTP status makes GetResponse throw a WebException, which goes to the
            ' Catch, so no entries are read.
            Dim _response As HttpWebResponse = _httpwebrequest.GetResponse
            Dim _sr As New StreamReader(_response.GetResponseStream)
            Dim _metaDoc As New XmlDocument

            ' The whole body is read into the XmlDocument before the reader and response are
            ' closed, so the XML stays usable after the connection is released.
            _metaDoc.LoadXml(_sr.ReadToEnd)

            _sr.Close()
            _response.Close()

            ' Use a namespace manager to get the correct answer
            Dim _nsmgr As New XmlNamespaceManager(_metaDoc.NameTable)
            ' Atom elements live in a default namespace. An XPath name without a prefix matches
            ' only elements outside any namespace, so the prefix "top" is bound here and used in
            ' every query.
            _nsmgr.AddNamespace("top", "http://www.w3.org/2005/Atom")

            ' Find all entries.
            Dim _xmlNodeList As XmlNodeList = _metaDoc.SelectNodes("//top:entry", _nsmgr)

            For Each _node As XmlNode In _xmlNodeList

                Dim _gdoc As New gDocument

                Dim _entryDoc As New XmlDocument
                ' Each entry is copied into its own document so that the "//" searches below only
                ' look inside this entry. Against the full feed, //top:title would return the
                ' feed's own title for every entry.
                _entryDoc.LoadXml(_node.OuterXml)

                ' Use a namespace manager to get the correct answer
                Dim _nsmgrInner As New XmlNamespaceManager(_entryDoc.NameTable)
                _nsmgrInner.AddNamespace("top", "http://www.w3.org/2005/Atom")

                Dim _gdNsmgr As New XmlNamespaceManager(_entryDoc.NameTable)
                ' The gd prefix is needed to find the feedLink element, whose href points at the
                ' document's sharing rules.
                _gdNsmgr.AddNamespace("gd", "http://schemas.google.com/g/2005")

                ' The first title in the entry becomes the name. An entry without a title throws a
                ' NullReferenceException, which stops the loop and leaves only the documents
                ' gathered before it.
                _gdoc.Name = _entryDoc.SelectSingleNode("//top:title", _nsmgrInner).InnerText

                ' Entries without a feedLink, for example folders, are still added, but with Acl
                ' left unset.
                If Not _entryDoc.SelectSingleNode("//gd:feedLink", _gdNsmgr) Is Nothing Then
                    ' When an entry has several feedLink elements, only the first one in document
                    ' order is used.
                    _gdoc.Acl = _entryDoc.SelectSingleNode("//gd:feedLink", _gdNsmgr).Attributes("href").Value
                End If

                _returnList.Add(_gdoc)

            Next

        Catch ex As Exception
            ' The name of the calling method comes from reflection. The exception is logged and
            ' swallowed here.
            LogManager.LogIt(Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
        End Try

        Return _returnList

    End Function

    ''' <summary>
    ''' Returns the contents URI of the first folder whose title equals folderName exactly. If
    ''' several folders share a name, the first one in feed order wins. An empty string means no
    ''' match or a logged failure.
    ''' </summary>
    Public Function GetFolderIdViaFolderName(ByVal folderName As String) As String

        Dim _returnValue As String = ""

        Try

            ' The DocFeedURI app setting is the base feed, and the suffix asks for folder entries
            ' only. If the setting is missing, only the suffix remains, Create rejects it, and ""
            ' is returned.
            Dim _httpwebrequest As HttpWebRequest = _
               WebRequest.Create(Global.System.Configuration.ConfigurationManager.AppSettings("DocFeedURI") & "/-/folder?showfolders=true")
            _httpwebrequest.Headers.Add(HttpRequestHeader.Authorization, "GoogleLogin auth=" & _authManager.DocAuthToken)
            _httpwebrequest.Headers.Add("GData-Version", "2")

            Dim _response As HttpWebResponse = _httpwebrequest.GetResponse
            Dim _sr As New StreamReader(_response.GetResponseStream)
            Dim _metaDoc As New XmlDocument

            _metaDoc.LoadXml(_sr.ReadToEnd)

            _sr.Close()
            _response.Close()

            ' Use a namespace manager to get the correct answer
            Dim _nsmgr As New XmlNamespaceManager(_metaDoc.NameTable)
            _nsmgr.AddNamespace("top", "http://www.w3.org/2005/Atom")

            ' Find all entries.
            Dim _xmlNodeList As XmlNodeList = _metaDoc.SelectNodes("//top:entry", _nsmgr)

            For Each _node As XmlNode In _xmlNodeList

                Dim _entryDoc As New XmlDocument
                _entryDoc.LoadXml(_node.OuterXml)

                ' Use a namespace manager to get the correct answer
                Dim _nsmgrInner As New XmlNamespaceManager(_entryDoc.NameTable)
                _nsmgrInner.AddNamespace("top", "http://www.w3.org/2005/Atom")

                ' Titles are compared against the whole folderName with no trimming, so "Reports "
                ' does not match "Reports".
                If _entryDoc.SelectSingleNode("//top:title", _nsmgrInner).InnerText = folderName Then
                    ' The content element's src attribute is the URI of the folder's contents
                    ' feed. GetDocumentsInFolderId and MoveDocumentToFolder use that value as
                    ' folderId.
                    _returnValue = _entryDoc.SelectSingleNode("//top:content", _nsmgrInner).Attributes("src").Value
                    ' Stops at the first match, so later folders with the same title are never
                    ' considered.
                    Exit For
                End If

            Next

        Catch ex As Exception
            LogManager.LogIt(Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
        End Try

        Return _returnValue

    End Function

    ''' <summary>
    ''' Sends a folder-kind Atom entry to the base feed, then finds the folder by name with a second
    ''' request. The return value comes from that lookup, not from the POST response. If several
    ''' folders share the name, the first one in the feed is returned, which need not be the one
    ''' just created.
    ''' </summary>
    Public Function CreateFolder(ByVal folderName As String) As String

        Try

            'create a post request
            Dim _httpwebrequest As HttpWebRequest = WebRequest.Create(Global.System.Configuration.ConfigurationManager.AppSettings("DocFeedURI"))

            'the http method should be POST
            _httpwebrequest.Method = "POST"
            ' The body is sent as an Atom entry, matching the XML built below.
            _httpwebrequest.ContentType = "application/atom+xml"
            _httpwebrequest.Headers.Add(HttpRequestHeader.Authorization, "GoogleLogin auth=" & _authManager.DocAuthToken)
            ' Google Docs requires this newly added header
            _httpwebrequest.Headers.Add("GData-Version", "2")

            'create a xml string to be posted
            Dim _sb As StringBuilder = New StringBuilder()

            ' Append the entry data to the body of the request
            _sb.Append("<?xml version='1.0' encoding='UTF-8'?>")
            _sb.Append("<atom:entry xmlns:atom=""http://www.w3.org/2005/Atom"">")
            _sb.Append("<atom:category scheme=""http://schemas.google.com/g/2005#kind""")
            ' This category term marks the new entry as a folder rather than a document.
            _sb.Append(" term=""http://schemas.google.com/docs/2007#folder"" label=""folder""/>")
            ' Escape turns XML special characters into entities, so a name like "R&D" is sent as
            ' "R&amp;D" and the XML stays well formed.
            _sb.Append("<atom:title>" & System.Security.SecurityElement.Escape(folderName) & "</atom:title>")
            _sb.Append("</atom:entry>")

            'convert the xml string to bytes
            Dim _bytedata() As Byte = Encoding.UTF8.GetBytes(_sb.ToString)

            'write the xml data 
            Dim _postStream As Stream = _httpwebrequest.GetRequestStream()
            ' The body has to be written and its stream closed before GetResponse is called,
            ' because the request is only complete once the stream is closed.
            _postStream.Write(_bytedata, 0, _bytedata.Length)
            _postStream.Close()

            Dim _response As HttpWebResponse = _httpwebrequest.GetResponse()
            Dim _sr As New StreamReader(_response.GetResponseStream)
            Dim _metaDoc As New XmlDocument

            ' The response is parsed but never read afterwards. A response that is not XML raises
            ' an error that is only logged.
            _metaDoc.LoadXml(_sr.ReadToEnd)

            _sr.Close()
            _response.Close()

        Catch ex As Exception
            LogManager.LogIt(Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
        End Try

        ' Runs even when the POST failed, so an existing folder with the same name can still be
        ' returned. Failures inside the lookup come back as "".
        Return GetFolderIdViaFolderName(folderName)

    End Function

    ''' <summary>
    ''' Adds an existing document to a folder by posting an entry that carries the document's id to
    ''' the folder's contents URI. Errors are logged and swallowed, so callers cannot tell whether
    ''' the move happened.
    ''' </summary>
    Public Sub MoveDocumentToFolder(ByVal docId As String, ByVal folderId As String)

        Try

            'create a post request
            Dim _httpwebrequest As HttpWebRequest = WebRequest.Create(folderId)

            'the http method should be POST
            _httpwebrequest.Method = "POST"
            _httpwebrequest.ContentType = "application/atom+xml"
            _httpwebrequest.Headers.Add(HttpRequestHeader.Authorization, "GoogleLogin auth=" & _authManager.DocAuthToken)
            ' Google Docs requires this newly added header
            _httpwebrequest.Headers.Add("GData-Version", "2")

            'create a xml string to be posted
            Dim _sb As StringBuilder = New StringBuilder()

            ' Append the entry data to the body of the request
            _sb.Append("<?xml version='1.0' encoding='UTF-8'?>")
            _sb.Append("<atom:entry xmlns:atom=""http://www.w3.org/2005/Atom"">")
            ' The atom:id tells the folder feed which existing document to take in.
            _sb.Append("<atom:id>" & docId & "</atom:id>")
            _sb.Append("<atom:category scheme=""http://schemas.google.com/g/2005#kind""")
            ' The category term marks the posted entry as a document.
            _sb.Append(" term=""http://schemas.google.com/docs/2007#document"" />")
            _sb.Append("</atom:entry>")

            'convert the xml string to bytes
            Dim _bytedata() As Byte = Encoding.UTF8.GetBytes(_sb.ToString)

            'write the xml data 
            Dim _postStream As Stream = _httpwebrequest.GetRequestStream()
            _postStream.Write(_bytedata, 0, _bytedata.Length)
            _postStream.Close()

            Dim _response As HttpWebResponse = _httpwebrequest.GetResponse()
            Dim _sr As New StreamReader(_response.GetResponseStream)
            ' The response body is read only to finish the exchange; its content is discarded.
            _sr.ReadToEnd()

            _sr.Close()
            _response.Close()

        Catch ex As Exception
            LogManager.LogIt(Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Adds one sharing rule, giving permission as the role and email as a user scope, by posting
    ''' an access-rule entry to the document's Acl URI. Unlike the folder methods, failures are
    ''' logged and then rethrown.
    ''' </summary>
    Public Sub SetDocumentPermissions(ByVal docACL As String, ByVal email As String, ByVal permission As String)

        Try

            'create a post request
            Dim _httpwebrequest As HttpWebRequest = WebRequest.Create(docACL)

            'the http method should be POST
            _httpwebrequest.Method = "POST"
            _httpwebrequest.ContentType = "application/atom+xml"
            _httpwebrequest.Headers.Add(HttpRequestHeader.Authorization, "GoogleLogin auth=" & _authManager.DocAuthToken)
            ' Google Docs requires this newly added header
            _httpwebrequest.Headers.Add("GData-Version", "2")

            'create a xml string to be posted
            Dim _sb As StringBuilder = New StringBuilder()

            ' Append the entry data to the body of the request
            _sb.Append("<?xml version='1.0' encoding='UTF-8'?>")
            ' Atom is the default namespace here, and gAcl is the prefix for the sharing elements.
            _sb.Append("<entry xmlns=""http://www.w3.org/2005/Atom"" xmlns:gAcl='http://schemas.google.com/acl/2007'>")
            _sb.Append(" <category scheme='http://schemas.google.com/g/2005#kind'")
            _sb.Append(" term='http://schemas.google.com/acl/2007#accessRule'/>")
            ' The role and scope values sit inside single-quoted attributes. Escape also turns
            ' apostrophes into entities, so a value with an apostrophe cannot close the attribute
            ' early.
            _sb.Append(" <gAcl:role value='" & System.Security.SecurityElement.Escape(permission) & "'/>")
            ' The scope type is always user here, so the email identifies the person who gets the
            ' role.
            _sb.Append(" <gAcl:scope type='user' value='" & System.Security.SecurityElement.Escape(email) & "'/>")
            _sb.Append("</entry>")

            'convert the xml string to bytes
            Dim _bytedata() As Byte = Encoding.UTF8.GetBytes(_sb.ToString)

            'write the xml data 
            Dim _postStream As Stream = _httpwebrequest.GetRequestStream()
            _postStream.Write(_bytedata, 0, _bytedata.Length)
            _postStream.Close()

            Dim _response As HttpWebResponse = _httpwebrequest.GetResponse()
            Dim _sr As New StreamReader(_response.GetResponseStream)
            _sr.ReadToEnd()

            _sr.Close()
            _response.Close()

        Catch ex As Exception
            LogManager.LogIt(Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every non-owner sharing rule of the document, one DELETE per edit link. For a feed
    ''' with owner, writer and reader rules, two DELETEs are sent. The first failure stops the loop
    ''' and is rethrown, and deletions already made are not undone.
    ''' </summary>
    Public Sub DeleteDocumentPermissions(ByVal docACL As String)

        Try

            ' Get the edit Links
            Dim _editLinks As List(Of String) = GetEditLinkForDocACL(docACL)

            For Each _link As String In _editLinks

                'create a Delete request
                Dim _httpwebrequest As HttpWebRequest = WebRequest.Create(_link)

                'the http method should be DELETE
                _httpwebrequest.Method = "DELETE"
                ' A content type is set even though the body is empty.
                _httpwebrequest.ContentType = "application/atom+xml"
                _httpwebrequest.Headers.Add(HttpRequestHeader.Authorization, "GoogleLogin auth=" & _authManager.DocAuthToken)

                ' Google Docs requires this newly added header
                _httpwebrequest.Headers.Add("GData-Version", "2")

                'create an empty body to be posted
                Dim _emptyBody As Byte() = Encoding.UTF8.GetBytes("")

                'write the data 
                Dim _postStream As Stream = _httpwebrequest.GetRequestStream()
                ' Writing zero bytes gives the DELETE an empty request body before the response is
                ' read.
                _postStream.Write(_emptyBody, 0, _emptyBody.Length)
                _postStream.Close()

                Dim _response As HttpWebResponse = _httpwebrequest.GetResponse()
                Dim _sr As New StreamReader(_response.GetResponseStream)
                _sr.ReadToEnd()

                _sr.Close()
                _response.Close()

            Next

        Catch ex As Exception
            LogManager.LogIt(Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the single non-owner rule whose scope equals the given email. Owner rules are never
    ''' matched, so the owner cannot be removed this way.
    ''' </summary>
    Public Sub DeleteDocumentPermissions(ByVal docACL As String, ByVal _email As String)

        Try

            ' Get the edit Link
            Dim _editLink As String = GetEditLinkForDocACLByEmail(docACL, _email)

            ' When no matching rule exists, nothing is sent and no error is raised.
            If Not String.IsNullOrEmpty(_editLink) Then

                'create a Delete request
                Dim _httpwebrequest As HttpWebRequest = WebRequest.Create(_editLink)

                'the http method should be DELETE
                _httpwebrequest.Method = "DELETE"
                _httpwebrequest.ContentType = "application/atom+xml"
                _httpwebrequest.Headers.Add(HttpRequestHeader.Authorization, "GoogleLogin auth=" & _authManager.DocAuthToken)

                ' Google Docs requires this newly added header
                _httpwebrequest.Headers.Add("GData-Version", "2")

                'create an empty body to be posted
                Dim _emptyBody As Byte() = Encoding.UTF8.GetBytes("")

                'write the data 
                Dim _postStream As Stream = _httpwebrequest.GetRequestStream()
                _postStream.Write(_emptyBody, 0, _emptyBody.Length)
                _postStream.Close()

                Dim _response As HttpWebResponse = _httpwebrequest.GetResponse()
                Dim _sr As New StreamReader(_response.GetResponseStream)
                _sr.ReadToEnd()

                _sr.Close()
                _response.Close()

            End If

        Catch ex As Exception
            LogManager.LogIt(Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Reads the document's sharing feed and returns the edit URI of the first non-owner rule whose
    ''' scope value equals email exactly, or "" if none matches.
    ''' </summary>
    Private Function GetEditLinkForDocACLByEmail(ByVal docACL As String, ByVal email As String) As String

        Dim _returnValue As String = ""

        Try

            Dim _httpwebrequest As HttpWebRequest = WebRequest.Create(docACL)
            _httpwebrequest.Headers.Add(HttpRequestHeader.Authorization, "GoogleLogin auth=" & _authManager.DocAuthToken)
            _httpwebrequest.Headers.Add("GData-Version", "2")

            Dim _response As HttpWebResponse = _httpwebrequest.GetResponse
            Dim _sr As New StreamReader(_response.GetResponseStream)
            Dim _metaDoc As New XmlDocument

            _metaDoc.LoadXml(_sr.ReadToEnd)

            _sr.Close()
            _response.Close()

            ' Use a namespace manager to get the correct answer
            Dim _nsmgr As New XmlNamespaceManager(_metaDoc.NameTable)
            _nsmgr.AddNamespace("top", "http://www.w3.org/2005/Atom")

            ' Find all entries.
            Dim _xmlNodeList As XmlNodeList = _metaDoc.SelectNodes("//top:entry", _nsmgr)

            For Each _node As XmlNode In _xmlNodeList

                Dim _entryDoc As New XmlDocument
                _entryDoc.LoadXml(_node.OuterXml)

                ' Use a namespace manager to get the correct answer
                Dim _nsmgrInner As New XmlNamespaceManager(_entryDoc.NameTable)
                _nsmgrInner.AddNamespace("top", "http://www.w3.org/2005/Atom")

                Dim _nsmgrDoc As New XmlNamespaceManager(_entryDoc.NameTable)
                _nsmgrDoc.AddNamespace("gAcl", "http://schemas.google.com/acl/2007")

                ' An entry missing gAcl:role, gAcl:scope or their value attribute throws here. The
                ' error is logged and rethrown, which stops the whole search.
                Dim _role As String = _entryDoc.SelectSingleNode("//gAcl:role", _nsmgrDoc).Attributes("value").Value
                Dim _scope As String = _entryDoc.SelectSingleNode("//gAcl:scope", _nsmgrDoc).Attributes("value").Value

                ' In VB, comparison binds tighter than Not, and Not binds tighter than And, so
                ' this reads as (role is not "owner") And (scope equals email).
                If Not _role = "owner" And _scope = email Then

                    Dim _links As XmlNodeList = _entryDoc.SelectNodes("//top:link", _nsmgrInner)

                    For Each _linkNode As XmlNode In _links
                        ' A link without a rel attribute throws here, because Attributes("rel") is
                        ' Nothing.
                        If _linkNode.Attributes("rel").Value = "edit" Then
                            ' Returning inside the Try leaves both loops at once with the first
                            ' edit link found.
                            Return _linkNode.Attributes("href").Value
                        End If
                    Next

                End If

            Next

        Catch ex As Exception
            LogManager.LogIt(Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try

        Return _returnValue

    End Function

    ''' <summary>
    ''' Collects the edit URI of every non-owner rule in the sharing feed, one per rule, in feed
    ''' order. An empty list means only owner rules exist or the feed has no entries.
    ''' </summary>
    Private Function GetEditLinkForDocACL(ByVal docACL As String) As List(Of String)

        Dim _returnList As New List(Of String)

        Try

            Dim _httpwebrequest As HttpWebRequest = WebRequest.Create(docACL)
            _httpwebrequest.Headers.Add(HttpRequestHeader.Authorization, "GoogleLogin auth=" & _authManager.DocAuthToken)
            _httpwebrequest.Headers.Add("GData-Version", "2")

            Dim _response As HttpWebResponse = _httpwebrequest.GetResponse
            Dim _sr As New StreamReader(_response.GetResponseStream)
            Dim _metaDoc As New XmlDocument

            _metaDoc.LoadXml(_sr.ReadToEnd)

            _sr.Close()
            _response.Close()

            ' Use a namespace manager to get the correct answer
            Dim _nsmgr As New XmlNamespaceManager(_metaDoc.NameTable)
            _nsmgr.AddNamespace("top", "http://www.w3.org/2005/Atom")

            ' Find all entries.
            Dim _xmlNodeList As XmlNodeList = _metaDoc.SelectNodes("//top:entry", _nsmgr)

            For Each _node As XmlNode In _xmlNodeList

                Dim _entryDoc As New XmlDocument
                _entryDoc.LoadXml(_node.OuterXml)

                ' Use a namespace manager to get the correct answer
                Dim _nsmgrInner As New XmlNamespaceManager(_entryDoc.NameTable)
                _nsmgrInner.AddNamespace("top", "http://www.w3.org/2005/Atom")

                Dim _nsmgrDoc As New XmlNamespaceManager(_entryDoc.NameTable)
                _nsmgrDoc.AddNamespace("gAcl", "http://schemas.google.com/acl/2007")

                ' Only the role is read here, so entries are not checked for a scope element.
                Dim _role As String = _entryDoc.SelectSingleNode("//gAcl:role", _nsmgrDoc).Attributes("value").Value

                If Not _role = "owner" Then

                    Dim _links As XmlNodeList = _entryDoc.SelectNodes("//top:link", _nsmgrInner)

                    For Each _linkNode As XmlNode In _links
                        If _linkNode.Attributes("rel").Value = "edit" Then
                            _returnList.Add(_linkNode.Attributes("href").Value)
                            ' Exit For leaves only the inner link loop; the outer loop goes on to
                            ' the next rule.
                            Exit For
                        End If
                    Next

                End If

            Next


        Catch ex As Exception
            LogManager.LogIt(Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try

        Return _returnList

    End Function

    ''' <summary>
    ''' Returns the scope value of every non-owner sharing rule in feed order, keeping duplicates.
    ''' For rules added by SetDocumentPermissions this value is the email.
    ''' </summary>
    Public Function GetUsersForDocACL(ByVal docACL As String) As List(Of String)

        Dim _returnList As New List(Of String)

        Try

            Dim _httpwebrequest As HttpWebRequest = WebRequest.Create(docACL)
            _httpwebrequest.Headers.Add(HttpRequestHeader.Authorization, "GoogleLogin auth=" & _authManager.DocAuthToken)
            _httpwebrequest.Headers.Add("GData-Version", "2")

            Dim _response As HttpWebResponse = _httpwebrequest.GetResponse
            Dim _sr As New StreamReader(_response.GetResponseStream)
            Dim _metaDoc As New XmlDocument

            _metaDoc.LoadXml(_sr.ReadToEnd)

            _sr.Close()
            _response.Close()

            ' Use a namespace manager to get the correct answer
            Dim _nsmgr As New XmlNamespaceManager(_metaDoc.NameTable)
            _nsmgr.AddNamespace("top", "http://www.w3.org/2005/Atom")

            ' Find all entries.
            Dim _xmlNodeList As XmlNodeList = _metaDoc.SelectNodes("//top:entry", _nsmgr)

            For Each _node As XmlNode In _xmlNodeList

                Dim _entryDoc As New XmlDocument
                _entryDoc.LoadXml(_node.OuterXml)

                ' Use a namespace manager to get the correct answer
                Dim _nsmgrInner As New XmlNamespaceManager(_entryDoc.NameTable)
                _nsmgrInner.AddNamespace("top", "http://www.w3.org/2005/Atom")

                Dim _nsmgrDoc As New XmlNamespaceManager(_entryDoc.NameTable)
                _nsmgrDoc.AddNamespace("gAcl", "http://schemas.google.com/acl/2007")

                Dim _role As String = _entryDoc.SelectSingleNode("//gAcl:role", _nsmgrDoc).Attributes("value").Value
                ' The scope is read for every entry, including owner entries that are skipped, so
                ' an owner entry without a scope value still throws.
                Dim _scope As String = _entryDoc.SelectSingleNode("//gAcl:scope", _nsmgrDoc).Attributes("value").Value

                If Not _role = "owner" Then
                    _returnList.Add(_scope)
                End If

            Next

        Catch ex As Exception
            LogManager.LogIt(Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, ex.StackTrace)
            Throw ex
        End Try

        Return _returnList

    End Function

End Class
