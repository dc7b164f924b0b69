Namespace SharePointSync

    Partial Public Class PrincipalEntry

        ''' <summary>
        ''' One list as CollectLists hands it on: title, id, created time, default URL, list URL,
        ''' whether it is a library, its template and its base type.
        ''' </summary>
        Friend Sub New(ByVal name As String, ByVal listId As String, ByVal owner As String, ByVal displayName As String, ByVal email As String, ByVal isActive As Boolean, ByVal level As Integer, ByVal rank As Integer)
            MyBase.New(0)
            _name = name
            _listId = New Guid(listId)
            _owner = owner
            _displayName = displayName
            _email = email
            _isActive = isActive
            _level = level
            _rank = rank
        End Sub

    End Class

    Partial Public Class WebInfo

        Friend Sub New(ByVal webUrl As String, ByVal webIdentifier As String, ByVal rootWeb As Boolean, ByVal hidden As Boolean)
            MyBase.New(0)
            _url = webUrl
            _webId = New Guid(webIdentifier)
            _isRoot = rootWeb
            _isHidden = hidden
        End Sub

    End Class

End Namespace
