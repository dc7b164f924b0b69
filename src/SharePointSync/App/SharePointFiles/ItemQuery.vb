Imports Pelvera.Office.SharePoint.Remoting.RequestManagement

Namespace App.SharePointFiles

    ''' <summary>
    ''' The CAML query that reads one item of a folder by its file name.
    ''' </summary>
    Friend Module ItemQuery

        Friend Function ByLeafName(ByVal leafName As String) As CamlQuery
            Dim query As New CamlQuery()
            query.Query = "<Where><Eq><FieldRef Name=""FileLeafRef""/><Value Type=""Text"">" & Hashing.Encode(leafName) & "</Value></Eq></Where>"
            Return query
        End Function

    End Module

    Partial Public Class ListItemInfo
        Partial Friend Class ItemCollectHandler

            ''' <summary>Reads the owner's row from its list; OnCollect loads it into the owner.</summary>
            Private Sub InitializeQuery()
                p_ViewQuery = ItemQuery.ByLeafName(p_Owner.LeafName)
                p_Owner.RequestManager.ExecuteRequest(RequestType.CollectListItem, Me, False)
            End Sub

        End Class
    End Class

    Partial Public Class RemoteListItem
        Partial Friend Class ItemCollector

            ''' <summary>Reads the parent item's row from its list; OnCollect loads it into the item.</summary>
            Private Sub Collect()
                mViewQuery = ItemQuery.ByLeafName(mParentItem.Name)
                mParentItem.RequestManager.ExecuteRequest(RequestType.CollectListItem, Me, False)
            End Sub

        End Class
    End Class

End Namespace
