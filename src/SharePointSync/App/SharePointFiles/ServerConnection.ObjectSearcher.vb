Imports SharePointSync
Imports Pelvera.Office.SharePoint.Remoting.RequestManagement

Namespace App.SharePointFiles

    Partial Public Class ServerConnection

        ''' <summary>
        ''' Finds what an absolute URL in a web names: a list, a folder, a file or a list item. The
        ''' server's URL segments give the list and the item; the item's own type tells a folder
        ''' from a file or a list item.
        ''' </summary>
        Public Class ObjectSearcher
            Implements ISearchable

            ''' <summary>
            ''' Stays Unknown when Search finds no list id in the URL or the item has no row, so
            ''' callers should check it before reading the other results.
            ''' </summary>
            Private ReadOnly _web As ServerConnection
            Private ReadOnly _location As String
            Private _objectType As RemoteObjectType = RemoteObjectType.Unknown
            ''' <summary>
            ''' After Search, at most one of the folder, file and list item fields is set, matching
            ''' ObjectType; the list is set whenever a list id was found.
            ''' </summary>
            Private _list As ListContext
            Private _folder As RemoteItem
            Private _file As ListItemInfo
            Private _listItem As RemoteListItem

            ''' <summary>
            ''' Nothing is resolved here; the results stay empty until Search runs.
            ''' </summary>
            Public Sub New(ByVal web As ServerConnection, ByVal location As String)
                _web = web
                _location = location
            End Sub

            ''' <summary>
            ''' Only the list's connection is kept; the List property is filled by Search, not from
            ''' this argument.
            ''' </summary>
            Public Sub New(ByVal list As ListContext, ByVal location As String)
                Me.New(list.Connection, location)
            End Sub

            Public Sub Search(Optional ByVal searchLevel As SearchType = SearchType.Any) Implements ISearchable.Search
                Dim listId As String = Nothing
                Dim itemId As String = Nothing
                ' Fills listId and itemId by reference from the web URL and the location; an empty
                ' listId means the URL names no list.
                _web.RequestManager.RequestCollector.TryGetUrlSegments(_web.WebUrl, _location, listId, itemId)
                If String.IsNullOrEmpty(listId) Then Return

                ' The list id must be GUID text; New Guid throws otherwise.
                _list = _web.Lists(New Guid(listId))
                Dim path As String = Uri.UnescapeDataString(New Uri(_location).AbsolutePath).TrimEnd("/"c)
                If String.IsNullOrEmpty(itemId) Then
                    ' Without an item id, a path equal to the list's root folder (ignoring case
                    ' and a trailing slash) is the list itself; any other path is taken as a
                    ' folder in it.
                    If String.Equals(path, _list.RootFolder.FullPath.TrimEnd("/"c), StringComparison.OrdinalIgnoreCase) Then
                        _objectType = RemoteObjectType.List
                    Else
                        _folder = New RemoteItem(path, Nothing, _list)
                        _objectType = RemoteObjectType.Folder
                    End If
                    Return
                End If

                ' Example: "/sites/a/Docs/r.txt" gives "r.txt"; a path with no slash yields the
                ' whole path.
                Dim name As String = path.Substring(path.LastIndexOf("/"c) + 1)
                Dim item As New RemoteListItem(name, _location, Nothing, _list)
                ' The item's row is read first: its type comes from the row.
                If item.FieldValues Is Nothing Then Return
                _objectType = item.ObjectType
                Select Case _objectType
                    Case RemoteObjectType.Folder
                        _folder = New RemoteItem(path, Nothing, _list)
                    Case RemoteObjectType.File
                        _file = New ListItemInfo(name, path, Nothing, _list)
                    ' Any other type, Unknown included, keeps the list item built above.
                    Case Else
                        _listItem = item
                End Select
            End Sub

            Public ReadOnly Property ObjectType() As RemoteObjectType
                Get
                    Return _objectType
                End Get
            End Property

            Public ReadOnly Property List() As ListContext
                Get
                    Return _list
                End Get
            End Property

            Public ReadOnly Property Folder() As RemoteItem
                Get
                    Return _folder
                End Get
            End Property

            Public ReadOnly Property File() As ListItemInfo
                Get
                    Return _file
                End Get
            End Property

            Public ReadOnly Property ListItem() As RemoteListItem
                Get
                    Return _listItem
                End Get
            End Property
        End Class

    End Class

End Namespace
