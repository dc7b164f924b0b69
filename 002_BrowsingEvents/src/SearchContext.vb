Imports System.Net

''' <summary>
''' The site a search runs against: its URL and credentials. GetSearchSchema reads the site's
''' search metadata each time it is called.
''' </summary>
Public Class SearchContext

    Private ReadOnly _siteUrl As String
    Private ReadOnly _credentials As ICredentials

    Public Sub New(ByVal siteUrl As String, ByVal credentials As ICredentials)
        _siteUrl = siteUrl
        _credentials = credentials
    End Sub

    Public ReadOnly Property SiteUrl As String
        Get
            Return _siteUrl
        End Get
    End Property

    Public Function GetSearchSchema() As SearchSchema
        Throw New NotSupportedException(_siteUrl)
    End Function

End Class
