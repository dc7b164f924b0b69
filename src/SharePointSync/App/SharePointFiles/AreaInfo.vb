' Holds one area's id, title and url, together with the request client and server connection it
' was created with. Both constructors store their arguments unchanged; the second copies id, title
' and url from an ItemReference. Child areas load lazily. The first read of SubAreas builds an
' empty collection tied to this area and passes it to the client as the target of a CollectSubArea
' request. Later reads return that same cached instance.
Namespace App.SharePointFiles
    Public Class AreaInfo
        Private _areaGuid As Guid
        Private _name As String
        Private _url As String

        Private _webServiceHelper As SharePointSync.SharePointRequestClient
        Private _web As ServerConnection
        Private _subAreas As AreaInfoCollection

        Public Sub New(ByVal helper As SharePointSync.SharePointRequestClient, ByVal web As ServerConnection, ByVal areaId As Guid, ByVal areaName As String, ByVal areaUrl As String)
            Me._webServiceHelper = helper
            Me._web = web
            Me._areaGuid = areaId
            Me._name = areaName
            Me._url = areaUrl
        End Sub
        Public Sub New(ByVal helper As SharePointSync.SharePointRequestClient, ByVal web As ServerConnection, ByVal area As SharePointSync.ItemReference)
            Me._webServiceHelper = helper
            Me._web = web
            Me._areaGuid = area.Id
            Me._name = area.Title
            Me._url = area.Url
        End Sub

        Public ReadOnly Property AreaGuid() As Guid
            Get
                Return _areaGuid
            End Get
        End Property
        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property
        Public ReadOnly Property Url() As String
            Get
                Return _url
            End Get
        End Property
        ''' <summary>
        ''' Owner is the request client; AreaInfoCollection.OnCollect hands this same client to
        ''' every child it creates.
        ''' </summary>
        Public ReadOnly Property Owner() As SharePointSync.SharePointRequestClient
            Get
                Return _webServiceHelper
            End Get
        End Property
        Public ReadOnly Property SiteContext() As ServerConnection
            Get
                Return _web
            End Get
        End Property
        Public ReadOnly Property SubAreas() As AreaInfoCollection
            Get
                ' The field is assigned before the request runs, so any later read returns this
                ' instance even if the request failed partway; nothing reloads it.
                If Me._subAreas Is Nothing Then
                    Me._subAreas = New AreaInfoCollection(Me)
                    ' Add the collection for the reference.
                    Me.Owner.ExecuteRequest(Pelvera.Office.SharePoint.Remoting.RequestManagement.RequestType.CollectSubArea, Me._subAreas, False)
                End If

                Return Me._subAreas
            End Get
        End Property
    End Class
End Namespace
