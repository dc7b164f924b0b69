Namespace Pelvera.Office.SharePoint.Remoting.RequestManagement

    ''' <summary>
    ''' The request kinds that SharePointRequestClient.ExecuteRequest hands to its collector.
    ''' </summary>
    Public Enum RequestType
        ''' <summary>
        ''' Members are numbered from 0 in declaration order, so CollectFolderContent is 0 and
        ''' Search is 16. Inserting or reordering a member renumbers every member after it, which
        ''' matters anywhere the value is stored or compared as a number.
        ''' </summary>
        CollectFolderContent
        CollectListItem
        CollectFileVersions
        Collect2010FileVersions
        CollectAttachments
        CollectSubArea
        CollectWebs
        CollectLists
        CollectViews
        CollectListFields
        CollectSiteColumns
        CollectGroupUsers
        CollectPrincipals
        CollectRoles
        CollectSearchProperties
        CollectSearchScopes
        Search
    End Enum

    Public Enum RemoteObjectStatus
        ''' <summary>
        ''' NotVerified is 0, so it is the value that a field of this type holds until something
        ''' assigns it.
        ''' </summary>
        NotVerified
        Verified
        ''' <summary>
        ''' Error is a reserved word, so the declaration needs brackets; qualified uses such as
        ''' RemoteObjectStatus.Error need none.
        ''' </summary>
        [Error]
    End Enum

    Public Enum RemoteObjectType
        ''' <summary>
        ''' Unknown is 0, so it is the value of any unassigned field of this type.
        ''' </summary>
        Unknown
        Web
        List
        Folder
        File
        ListItem
    End Enum

    Public Enum RemoteObjectCopyType
        Equivalent
        DataLossSafe
    End Enum

    ''' <summary>HttpRpc goes through RemoteApiClient's RPC calls, HttpWeb through a plain GET.</summary>
    Public Enum ApplicationProtocolLayerType
        HttpRpc
        HttpWeb
    End Enum

    ''' <summary>The values are the check-in type codes of Lists.CheckInFile.</summary>
    Public Enum CheckInType
        ''' <summary>
        ''' The numbers are set explicitly, so reordering the members does not change the code that
        ''' an Integer cast produces.
        ''' </summary>
        MinorCheckin = 0
        MajorCheckin = 1
        OverwriteCheckin = 2
    End Enum

    Public Enum UserNameQueryType
        DisplayName
        LoginName
    End Enum

    Public Enum ListItemCollectState
        EndByComplete
        EndByCancel
        EndByError
        EndBySuspend
    End Enum

    Public Enum SearchType
        ''' <summary>
        ''' Any is the only member and equals 0, so an unassigned value of this type is also Any.
        ''' </summary>
        Any
    End Enum

    Public Enum MemberSearchType
        Any
    End Enum

End Namespace
