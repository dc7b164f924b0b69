Imports System.Net
Imports Pelvera.Office.SharePoint.Remoting.RequestManagement
Imports SharePointSync

''' <summary>
''' The site a search runs against: its URL and credentials. GetSearchSchema reads the site's
''' search metadata through the SharePoint library each time it is called.
''' </summary>
Public Class SearchContext

    Private ReadOnly _client As SharePointRequestClient

    Public Sub New(ByVal siteUrl As String, ByVal credentials As ICredentials)
        _client = New SharePointRequestClient(siteUrl, credentials)
    End Sub

    ''' <summary>The library's client of the site, which also runs the search.</summary>
    Public ReadOnly Property Client As SharePointRequestClient
        Get
            Return _client
        End Get
    End Property

    ''' <summary>
    ''' The managed properties and scopes of the site. A metadata call that fails is logged by the
    ''' library and leaves its part of the schema empty.
    ''' </summary>
    Public Function GetSearchSchema() As SearchSchema
        Dim schema As New SearchSchema()
        _client.ExecuteRequest(RequestType.CollectSearchProperties, New MetadataRequest(_client.SiteUrl, schema), False)
        _client.ExecuteRequest(RequestType.CollectSearchScopes, New ScopeRequest(_client.SiteUrl, schema), False)
        Return schema
    End Function

End Class
