Imports Pelvera.Office.SharePoint.Remoting

Namespace SharePointSync

    ''' <summary>
    ''' Splits a portal URL into the server part that area URLs are relative to and the web that
    ''' holds it.
    ''' </summary>
    Friend Module AreaUrlHelper

        ''' <summary>The scheme and authority of url; area web URLs are relative to it.</summary>
        Friend Function GetWebBaseUrl(ByVal url As String, ByVal client As SharePointRequestClient) As String
            Return New Uri(url).GetLeftPart(UriPartial.Authority)
        End Function

        ''' <summary>The URL of the web that holds url, as the server reports it.</summary>
        Friend Function GetWebUrl(ByVal url As String, ByVal client As SharePointRequestClient) As String
            Dim webUrl As String = String.Empty
            Dim webId As String = String.Empty
            client.Authenticator.ResolveBaseUrl(client.SiteUrl, url, webUrl, webId)
            Return webUrl
        End Function

    End Module

    ''' <summary>
    ''' Turns the rights mask of a SharePoint 2003 server into base permissions: the rights share
    ''' their bits with the base permissions, and the full mask stands for every permission.
    ''' </summary>
    Friend Module RightsConverter

        Friend Function ToBasePermissions(ByVal rights As SPRights) As SPBasePermissions
            If rights = SPRights.FullMask Then Return SPBasePermissions.FullMask
            Return CType(CULng(CUInt(rights)), SPBasePermissions)
        End Function

    End Module

End Namespace
