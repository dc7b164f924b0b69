Imports SharePointSync

Namespace App.SharePointFiles

    ''' <summary>
    ''' The versions of one document, each as a DocumentInfo.
    ''' </summary>
    Public Class FileVersionCollector
        Inherits CollectRequest
        Implements IDisposable

        Private ReadOnly _owner As ListItemInfo
        Private ReadOnly _versions As New List(Of DocumentInfo)()

        Public Sub New(ByVal owner As ListItemInfo)
            _owner = owner
        End Sub

#Region " Request "
        Public Overrides ReadOnly Property Url() As String
            Get
                Return _owner.Site.WebUrl
            End Get
        End Property

        Public Overrides ReadOnly Property RelativeUrl() As String
            Get
                Return _owner.ItemPath
            End Get
        End Property

        Public Overrides ReadOnly Property ServerRelativeUrl() As String
            Get
                Return _owner.List.ServerRelativeUrl
            End Get
        End Property

        Public Overrides ReadOnly Property ListGuid() As Guid
            Get
                Return _owner.List.ListGuid
            End Get
        End Property

        Public Overrides ReadOnly Property ItemID() As Integer
            Get
                ' The item's id comes with its row, which Values reads on first use.
                If _owner.Values Is Nothing Then Return 0
                Return _owner.Id
            End Get
        End Property

        Public Overrides ReadOnly Property FolderUrl() As String
            Get
                Return _owner.Folder.FullPath
            End Get
        End Property

        Public Overrides ReadOnly Property ListTemplate() As Integer
            Get
                Return _owner.List.ServerTemplate
            End Get
        End Property

        Public Overrides Sub OnCollect(ByVal result As ResultBase)
            Dim version As PropertyMapXml = CType(result, PropertyMapXml)
            _versions.Add(New DocumentInfo(version.Element, version.Properties, _owner))
        End Sub
#End Region

#Region " Versions "
        Public ReadOnly Property Count() As Integer
            Get
                Return _versions.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As DocumentInfo
            Get
                Return _versions(index)
            End Get
        End Property

        ' Each version's DocumentInfo already holds its URL, label, comment, size and time (Url,
        ' FileVersion, Name, Size, Modified), read with its row of Versions.GetVersions; a version read
        ' through the list's version collection holds its label and time. The Collect... calls that
        ' ListItemInfo makes have nothing more to read.
        Public Sub CollectVersionRelativeUrl()
        End Sub

        Public Sub CollectVersionLabel()
        End Sub

        Public Sub CollectVersionCheckinComment()
        End Sub

        Public Sub CollectVersionSize()
        End Sub

        Public Sub CollectVersionModified()
        End Sub

        Public Sub CollectCheckinType()
        End Sub

        Public Sub CollectVersionRelativeUrl_2010ListItem()
        End Sub

        Public Sub CollectVersionLabel_2010ListItem()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each version As DocumentInfo In _versions
                version.Dispose()
            Next
            _versions.Clear()
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' The attachment URLs of one list item.
    ''' </summary>
    Public Class AttachmentCollector
        Inherits ListAttachmentRequest

        Private ReadOnly _owner As RemoteListItem
        Private ReadOnly _urls As New List(Of String)()

        Public Sub New(ByVal owner As RemoteListItem)
            _owner = owner
        End Sub

        Public Overrides ReadOnly Property Url() As String
            Get
                Return _owner.Connection.WebUrl
            End Get
        End Property

        Public Overrides ReadOnly Property ListGuid() As String
            Get
                Return _owner.ListContext.ListGuid.ToString()
            End Get
        End Property

        Public Overrides ReadOnly Property ListItemID() As Integer
            Get
                Return _owner.ListId
            End Get
        End Property

        Public Overrides Sub OnCollect(ByVal result As ResultBase)
            _urls.Add(CType(result, TextResult).Text)
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return _urls.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As String
            Get
                Return _urls(index)
            End Get
        End Property
    End Class

    ''' <summary>The files kept for a folder item. Nothing fills it yet; RemoteListItem only releases it.</summary>
    Public Class ItemCache
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
