' Defines plain integer and 64-bit enums for list and site settings, rights masks, template and
' base type codes, and product versions. The permission enums are bit masks in which members other
' than the empty and full masks are single powers of two, so values are combined with Or and
' tested with And. SPBasePermissions and SitePermissions use the same bit positions as
' SPBasePermissionsComplete, which names each of the 64 bits, so casting between them does not
' move bits.
Namespace Pelvera.Office.SharePoint.Remoting

    Public Enum DraftVisibilityType
        Reader = 0
        Author = 1
        Approver = 2
    End Enum

    Public Enum FillInFieldAppendType
        DoNotAddNewValues = 0
        AlwaysAddNewValues = 1
        UseSharePointDefault = 2
    End Enum

    ''' <summary>
    ''' Integer mask whose members use the same bit values as the low members of SPBasePermissions;
    ''' no member holds 1024, and ManageLists is 2048.
    ''' </summary>
    Public Enum ListPermissions
        EmptyMask = 0
        ViewListItems = 1
        AddListItems = 2
        EditListItems = 4
        DeleteListItems = 8
        ApproveItems = 16
        OpenItems = 32
        ViewVersions = 64
        DeleteVersions = 128
        CancelCheckOut = 256
        ManagePersonalViews = 512
        ManageLists = 2048
        ViewFormPages = 4096
    End Enum

    ''' <summary>
    ''' Declared As ULong because members such as UseClientIntegration, at bit 36, do not fit in
    ''' Integer.
    ''' </summary>
    Public Enum SPBasePermissions As ULong

        EmptyMask = &H0UL

        ViewListItems = &H1UL

        AddListItems = &H2UL

        EditListItems = &H4UL

        DeleteListItems = &H8UL

        ApproveItems = &H10UL

        OpenItems = &H20UL

        ViewVersions = &H40UL

        DeleteVersions = &H80UL

        CancelCheckOut = &H100UL

        ManagePersonalViews = &H200UL

        ManageLists = &H800UL

        ViewFormPages = &H1000UL

        open = &H10000UL

        ViewPages = &H20000UL

        AddAndCustomizePages = &H40000UL

        ApplyThemeAndBorder = &H80000UL

        ApplyStyleSheets = &H100000UL

        ViewUsageData = &H200000UL

        CreateSSCSite = &H400000UL

        ManageSubWebs = &H800000UL

        CreateGroups = &H1000000UL

        ManagePermissions = &H2000000UL

        BrowseDirectories = &H4000000UL

        BrowseUserInfo = &H8000000UL

        AddDelPrivateWebParts = &H10000000UL

        UpdatePersonalWebParts = &H20000000UL

        ManageWeb = &H40000000UL

        UseClientIntegration = &H1000000000UL

        UseRemoteAPIs = &H2000000000UL

        ManageAlerts = &H4000000000UL

        CreateAlerts = &H8000000000UL

        EditMyUserInfo = &H10000000000UL

        EnumeratePermissions = &H4000000000000000UL

        ''' <summary>
        ''' FullMask sets bits 0 to 62 and leaves bit 63 clear, so FullMask And ManageWeb equals
        ''' ManageWeb, and every named right tests as present.
        ''' </summary>
        FullMask = &H7FFFFFFFFFFFFFFFUL
    End Enum

    ''' <summary>
    ''' Uses the same bit positions as SPBasePermissions and adds Hidden members for the positions
    ''' that enum leaves unnamed.
    ''' </summary>
    Public Enum SPBasePermissionsComplete As ULong
        EmptyMask = 0UL
        ViewListItems = 1UL
        AddListItems = 2UL
        EditListItems = 4UL
        DeleteListItems = 8UL
        ApproveItems = 16UL
        OpenItems = 32UL
        ViewVersions = 64UL
        DeleteVersions = 128UL
        CancelCheckOut = 256UL
        ManagePersonalViews = 512UL
        HiddenManageLists = 1024UL
        ManageLists = 2048UL
        ViewFormPages = 4096UL
        HiddenOpen1 = 8192UL
        HiddenOpen2 = 16384UL
        HiddenOpen3 = 32768UL
        Open = 65536UL
        ViewPages = 131072UL
        AddAndCustomizePages = 262144UL
        ApplyThemeAndBorder = 524288UL
        ApplyStyleSheets = 1048576UL
        ViewUsageData = 2097152UL
        CreateSSCSite = 4194304UL
        ManageSubWebs = 8388608UL
        CreateGroups = 16777216UL
        ManagePermissions = 33554432UL
        BrowseDirectories = 67108864UL
        BrowseUserInfo = 134217728UL
        AddDelPrivateWebParts = 268435456UL
        UpdatePersonalWebParts = 536870912UL
        ManageWeb = 1073741824UL
        HiddenUseClientIntegration1 = 2147483648UL
        HiddenUseClientIntegration2 = 4294967296UL
        HiddenUseClientIntegration3 = 8589934592UL
        HiddenUseClientIntegration4 = 17179869184UL
        HiddenUseClientIntegration5 = 34359738368UL
        UseClientIntegration = 68719476736UL
        UseRemoteAPIs = 137438953472UL
        ManageAlerts = 274877906944UL
        CreateAlerts = 549755813888UL
        EditMyUserInfo = 1099511627776UL
        HiddenEnumeratePermission1 = 2199023255552UL
        HiddenEnumeratePermission2 = 4398046511104UL
        HiddenEnumeratePermission3 = 8796093022208UL
        HiddenEnumeratePermission4 = 17592186044416UL
        HiddenEnumeratePermission5 = 35184372088832UL
        HiddenEnumeratePermission6 = 70368744177664UL
        HiddenEnumeratePermission7 = 140737488355328UL
        HiddenEnumeratePermission8 = 281474976710656UL
        HiddenEnumeratePermission9 = 562949953421312UL
        HiddenEnumeratePermission10 = 1125899906842624UL
        HiddenEnumeratePermission11 = 2251799813685248UL
        HiddenEnumeratePermission12 = 4503599627370496UL
        HiddenEnumeratePermission13 = 9007199254740992UL
        HiddenEnumeratePermission14 = 18014398509481984UL
        HiddenEnumeratePermission15 = 36028797018963968UL
        HiddenEnumeratePermission16 = 72057594037927936UL
        HiddenEnumeratePermission17 = 144115188075855872UL
        HiddenEnumeratePermission18 = 288230376151711744UL
        HiddenEnumeratePermission19 = 576460752303423488UL
        HiddenEnumeratePermission20 = 1152921504606846976UL
        HiddenEnumeratePermission21 = 2305843009213693952UL
        EnumeratePermissions = 4611686018427387904UL
        FullMask = 9223372036854775807UL
        ''' <summary>
        ''' FullMaskComplete is bit 63 alone, not all bits; FullMask Or FullMaskComplete gives the
        ''' all-ones value 18446744073709551615.
        ''' </summary>
        FullMaskComplete = 9223372036854775808UL
    End Enum

    ''' <summary>
    ''' Base list kinds, with -1 for an unspecified value and 2 held by a member named Unused.
    ''' </summary>
    Public Enum SPBaseType
        UnspecifiedBaseType = -1
        GenericList = 0
        DocumentLibrary = 1
        Unused = 2
        DiscussionBoard = 3
        Survey = 4
        Issue = 5
    End Enum

    ''' <summary>
    ''' Members carry fixed codes that are not in sequence; a member added after XMLForm without an
    ''' explicit value would get 116, the same value as MasterPagesGallery.
    ''' </summary>
    Public Enum SPListTemplateType
        Announcements = 104
        AdministratorTasks = 1200
        BlogPosts = 301
        BlogComments = 302
        BlogCategories = 303
        Contacts = 105
        CustomGrid = 120
        CustomWorkflow = 118
        DataSources = 110
        DiscussionBoard = 108
        DocumentLibrary = 101
        Events = 106
        GenericList = 100
        InvalidType = -1
        IssueTracking = 1100
        Links = 103
        ListTemplateCatalog = 114
        MasterPagesGallery = 116
        MeetingSeries = 200
        MeetingAgenda = 201
        MeetingAttendees = 202
        MeetingDecisions = 204
        MeetingObjectives = 207
        MeetingTextBox = 210
        MeetingThingsToBring = 211
        MeetingWorkspacePages = 212
        NoCodeWorkflows = 117
        PictureLibrary = 109
        ProjectTasks = 150
        Survey = 102
        Tasks = 107
        UserInformation = 112
        WebPartCatalog = 113
        WebTemplateCatalog = 111
        WorkflowHistory = 140
        XMLForm = 115
    End Enum

    ''' <summary>
    ''' 32-bit rights mask in which FullMask is -1, with every bit set in two's complement, so
    ''' FullMask And any member equals that member.
    ''' </summary>
    Public Enum SPRights
        FullMask = -1
        EmptyMask = 0
        ViewListItems = 1
        AddListItems = 2
        EditListItems = 4
        DeleteListItems = 8
        CancelCheckOut = 256
        ManagePersonalViews = 512
        ManageListPermissions = 1024
        ManageLists = 2048
        OpenWeb = 65536
        ViewPages = 131072
        AddAndCustomizePages = 262144
        ApplyThemeAndBorder = 524288
        ApplyStyleSheets = 1048576
        ViewUsageData = 2097152
        CreateSSCSite = 4194304
        ManageSubWebs = 8388608
        CreatePersonalGroups = 16777216
        ManageRoles = 33554432
        BrowseDirectories = 67108864
        BrowseUserInfo = 134217728
        AddDelPrivateWebParts = 268435456
        UpdatePersonalWebParts = 536870912
        ManageWeb = 1073741824
    End Enum

    Public Enum SPRoleType
        None = 0
        Guest = 1
        Reader = 2
        Contributor = 3
        WebDesigner = 4
        Administrator = 5
    End Enum

    Public Enum SPSiteType
        PortalSite = 0
        Area = 1
        Site = 2
    End Enum

    ''' <summary>
    ''' The numbers here do not line up with SPVersionType: 2 means SharePoint2010 here but
    ''' WSS_Version_3 there, so converting between the two by cast gives a different member.
    ''' </summary>
    Public Enum SPVersionFamily
        SharePoint2003 = 0
        SharePoint2007 = 1
        SharePoint2010 = 2
    End Enum

    Public Enum SPVersionType
        WSS_Version_2 = 0
        SPS_2003 = 1
        WSS_Version_3 = 2
        MOSS_2007 = 3
        SFS_Version_4 = 4
        SPS_2010 = 5
    End Enum

    ''' <summary>
    ''' Default is bracketed because it is a Visual Basic keyword; code refers to it as
    ''' SPViewScope.Default.
    ''' </summary>
    Public Enum SPViewScope
        [Default] = 0
        FilesOnly = 1
        Recursive = 2
        RecursiveAll = 3
    End Enum

    ''' <summary>
    ''' Holds the site-level bits of SPBasePermissions with identical values, such as ManageWeb at
    ''' 1073741824 in both, so a mask made only of these bits casts between the two without change.
    ''' </summary>
    Public Enum SitePermissions As ULong
        open = 65536UL
        ViewPages = 131072UL
        AddAndCustomizePages = 262144UL
        ApplyThemeAndBorder = 524288UL
        ApplyStyleSheets = 1048576UL
        ViewUsageData = 2097152UL
        CreateSSCSite = 4194304UL
        ManageSubWebs = 8388608UL
        CreateGroups = 16777216UL
        ManagePermissions = 33554432UL
        BrowseDirectories = 67108864UL
        BrowseUserInfo = 134217728UL
        AddDelPrivateWebParts = 268435456UL
        UpdatePersonalWebParts = 536870912UL
        ManageWeb = 1073741824UL
        UseClientIntegration = 68719476736UL
        UseRemoteAPIs = 137438953472UL
        ManageAlerts = 274877906944UL
        EditMyUserInfo = 1099511627776UL
        EnumeratePermissions = 4611686018427387904UL
        FullMask = 9223372036854775807UL
    End Enum

    Public Enum UserGroupType
        User = 0
        DomainGroup = 1
        SharePointGroup = 2
    End Enum
End Namespace
