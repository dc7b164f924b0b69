Imports System.Xml
Imports SharePointSync
Imports Pelvera.Office.SharePoint.Remoting.RequestManagement

Namespace App.SharePointFiles

    ''' <summary>
    ''' One web of a SharePoint site: its URL and title, its server version, its lists and users,
    ''' and the request client that reaches it.
    ''' </summary>
    Partial Public Class ServerConnection
        Implements IRemoteItem, IDisposable

#Region " Fields "
        Private ReadOnly _client As SharePointRequestClient
        Private ReadOnly _title As String
        Private ReadOnly _webUrl As String
        Private ReadOnly _parent As ServerConnection
        Private _version As SiteInfo
        Private _lists As ListRegistry
        Private _users As XmlElement
        Private ReadOnly _timeVerified As DateTime = DateTime.Now
#End Region

#Region " Constructors "
        ''' <summary>The web described by a Webs.GetWeb element, with its server version already known.</summary>
        Public Sub New(ByVal webElement As XmlElement, ByVal version As SiteInfo, ByVal client As SharePointRequestClient)
            Me.New(webElement, client)
            _version = version
        End Sub

        ''' <summary>The web described by a Webs.GetWeb element; its version is read on first use.</summary>
        Public Sub New(ByVal webElement As XmlElement, ByVal client As SharePointRequestClient)
            _client = client
            _title = webElement.GetAttribute("Title")
            _webUrl = webElement.GetAttribute("Url").TrimEnd("/"c)
        End Sub

        ''' <summary>A sub-web of parent, by its title and URL.</summary>
        Public Sub New(ByVal title As String, ByVal url As String, ByVal parent As ServerConnection)
            _client = parent.RequestManager
            _title = title
            _webUrl = url.TrimEnd("/"c)
            _parent = parent
            _version = parent._version
        End Sub
#End Region

#Region " Properties "
        Public ReadOnly Property RequestManager() As SharePointRequestClient Implements IRemoteItem.RequestManager
            Get
                Return _client
            End Get
        End Property

        Public ReadOnly Property TimeVerified() As DateTime Implements IRemoteItem.TimeVerified
            Get
                Return _timeVerified
            End Get
        End Property

        Public ReadOnly Property Title() As String
            Get
                Return _title
            End Get
        End Property

        Public ReadOnly Property WebUrl() As String
            Get
                Return _webUrl
            End Get
        End Property

        Public ReadOnly Property Parent() As ServerConnection
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>The server version, read through the RPC client when it was not given.</summary>
        Public ReadOnly Property VersionInfo() As SiteInfo
            Get
                If _version Is Nothing Then _version = _client.Authenticator.ReadClientVersion(_webUrl)
                Return _version
            End Get
        End Property

        ''' <summary>The lists of this web by id, each read once.</summary>
        Public ReadOnly Property Lists() As ListRegistry
            Get
                If _lists Is Nothing Then _lists = New ListRegistry(Me)
                Return _lists
            End Get
        End Property

#End Region

#Region " Users "
        ''' <summary>The users of this web (UserGroup.GetUserCollectionFromWeb), read once.</summary>
        Private Function FindUser(ByVal attributeName As String, ByVal value As String) As XmlElement
            If _users Is Nothing Then
                Using service As New Pelvera.Office.SharePoint.Remoting.UserGroupManagement.UserGroup()
                    service.Url = SharePointRequestClient.BuildManagementUrl(_webUrl, SharePointRequestClient.ManagementType.UserGroup)
                    service.Credentials = _client.Credentials
                    _client.ApplyFormsCookie(service)
                    _users = CType(service.GetUserCollectionFromWeb(), XmlElement)
                End Using
            End If
            For Each user As XmlElement In _users.GetElementsByTagName("User")
                If String.Equals(user.GetAttribute(attributeName), value, StringComparison.OrdinalIgnoreCase) Then Return user
            Next
            Return Nothing
        End Function

        ''' <summary>The display name of the user with this login, or the login itself when unknown.</summary>
        Public Function ResolveUserName(ByVal loginName As String, ByVal type As UserNameQueryType) As String
            Dim user As XmlElement = FindUser("LoginName", loginName)
            Return If(user Is Nothing, loginName, user.GetAttribute("Name"))
        End Function

        ''' <summary>The display name of the user with this id, or "" when unknown.</summary>
        Public Function ResolveUserName(ByVal userId As String) As String
            Dim user As XmlElement = FindUser("ID", userId)
            Return If(user Is Nothing, String.Empty, user.GetAttribute("Name"))
        End Function

        ''' <summary>
        ''' The id of the user with this login (or display name), or the "not found" text that the
        ''' callers compare with.
        ''' </summary>
        Public Function ResolveUserId(ByVal value As String, ByVal type As UserNameQueryType) As String
            Dim user As XmlElement = FindUser(If(type = UserNameQueryType.DisplayName, "Name", "LoginName"), value)
            Return If(user Is Nothing, App.Embedded.StringTable.Ш(), user.GetAttribute("ID"))
        End Function
#End Region

#Region " Items "
        ''' <summary>The list item id of the object at url (0 when the server names none).</summary>
        Public Sub ResolveItemId(ByVal url As String, ByRef id As Integer)
            Dim listId As String = Nothing
            Dim itemId As String = Nothing
            If _client.RequestCollector.TryGetUrlSegments(_webUrl, url, listId, itemId) Then Integer.TryParse(itemId, id)
        End Sub

        ''' <summary>Drops what was read from the server, so the next use reads it again.</summary>
        Public Sub CloseConnection()
            _lists = Nothing
            _users = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            CloseConnection()
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' The lists of one web by id: each list is read from the Lists service on first use.
    ''' </summary>
    Public Class ListRegistry
        Private ReadOnly _web As ServerConnection
        Private ReadOnly _lists As New Dictionary(Of Guid, ListContext)()

        Friend Sub New(ByVal web As ServerConnection)
            _web = web
        End Sub

        Default Public ReadOnly Property Item(ByVal listId As Guid) As ListContext
            Get
                Dim list As ListContext = Nothing
                If Not _lists.TryGetValue(listId, list) Then
                    list = New ListContext(_web.RequestManager.RequestCollector.GetListElement(_web.WebUrl, listId), _web)
                    _lists(listId) = list
                End If
                Return list
            End Get
        End Property
    End Class

End Namespace
