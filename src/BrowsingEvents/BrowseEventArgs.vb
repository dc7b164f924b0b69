Imports Pelvera.Office.SharePoint.Remoting

''' <summary>
''' Provides data for a browse event.
''' </summary>
Partial Public Class BrowseEventArgs
    Inherits EventArgs


    ''' <summary>
    ''' A handler writes ListId, Cancel and State but cannot read them back; only code inside
    ''' this assembly reads them through these Friend fields.
    ''' </summary>
    Friend _listId As Guid
    Friend _cancelRequested As Boolean
    Friend _browseState As BrowseState
    Friend _baseType As SPBaseType
    Friend _index As Int32
    Friend _path As String


    ''' <summary>
    ''' Friend, so only this assembly creates instances. Guid.Empty and False mean no list and
    ''' no cancellation until a handler sets them.
    ''' </summary>
    Friend Sub New(ByVal context As SourceContext)
        _source = context
        _listId = Guid.Empty
        _cancelRequested = False
    End Sub


    ''' <summary>
    ''' Gets the context that raised the event.
    ''' </summary>
    Public ReadOnly Property Source() As SourceContext
        Get
            Return _source
        End Get
    End Property


    ''' <summary>
    ''' Sets the identifier of the list.
    ''' </summary>
    Public WriteOnly Property ListId() As Guid
        Set(ByVal value As Guid)
            _listId = value
        End Set
    End Property


    ''' <summary>
    ''' Sets a value indicating whether the request must be canceled.
    ''' </summary>
    Public WriteOnly Property Cancel() As Boolean
        Set(ByVal value As Boolean)
            ' The last assignment wins, and the handler cannot read the current value.
            _cancelRequested = value
        End Set
    End Property


    ''' <summary>
    ''' Sets the state of the browse operation.
    ''' </summary>
    Public WriteOnly Property State() As BrowseState
        Set(ByVal value As BrowseState)
            _browseState = value
        End Set
    End Property


    ''' <summary>
    ''' Gets the base type of the list.
    ''' </summary>
    Public ReadOnly Property BaseType() As SPBaseType
        Get
            Return _baseType
        End Get
    End Property


    ''' <summary>
    ''' Gets the index of the item.
    ''' </summary>
    Public ReadOnly Property Index() As Int32
        Get
            Return _index
        End Get
    End Property


    ''' <summary>
    ''' Gets the path of the item.
    ''' </summary>
    Public ReadOnly Property Path() As String
        Get
            ' Nothing unless code in this assembly set _path before raising the event.
            Return _path
        End Get
    End Property
End Class
