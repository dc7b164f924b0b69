' Adds to ICollectTarget a parameterless prepare hook and an end hook that receives a
' ListItemCollectState.
Namespace SharePointSync
    Public Interface ICollectionLifecycle
        Inherits ICollectTarget
        Sub OnPrepareCollect()
        Sub OnEndCollect(ByVal state As Pelvera.Office.SharePoint.Remoting.RequestManagement.ListItemCollectState)
    End Interface
End Namespace
