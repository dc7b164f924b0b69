Imports System.Net
Imports Pelvera.Office.Application.WindowsManagement

Namespace Support

    ''' <summary>
    ''' Turns the key of a stored credential into the credentials of a run.
    ''' </summary>
    Public NotInheritable Class CredentialFactory

        ''' <summary>
        ''' The credential stored under the key, with a "DOMAIN\user" name split into domain and
        ''' user; Nothing (logged) when the store holds no such key.
        ''' </summary>
        Public Shared Function FromKey(ByVal key As String) As ICredentials
            Dim stored As NetworkCredential = StoredCredential.Load(key)
            If stored Is Nothing Then
                If Logging.LoggerFactory.Current() IsNot Nothing Then
                    Logging.LoggerFactory.Current().WriteToLog("CredentialFactory", "FromKey", key)
                End If
                Return Nothing
            End If
            Dim userName As String = Nothing
            Dim domain As String = Nothing
            If AppSettings.TrySplitUserName(stored.UserName, userName, domain) Then
                Return New NetworkCredential(userName, stored.Password, domain)
            End If
            Return stored
        End Function

    End Class

End Namespace
