Namespace Tasks
    ''' <summary>The dialog's hidden strings (tooltip lines and level descriptions), each its own name.</summary>
    Partial Class TaskTypeDialog
        ''' <summary>
        ''' Private Const strings that every partial file of TaskTypeDialog can read; as constants,
        ''' their values are fixed into each use at compile time. The tooltip tokens for sites,
        ''' folders and lists come first, then the bulk-launcher tokens.
        ''' </summary>
        Private Const _TOKEN_ToolTip_Site7 As String = "_TOKEN_ToolTip_Site7"
        Private Const _TOKEN_ToolTip_Site3 As String = "_TOKEN_ToolTip_Site3"
        Private Const _TOKEN_ToolTip_Site4 As String = "_TOKEN_ToolTip_Site4"
        Private Const _TOKEN_ToolTip_Site5 As String = "_TOKEN_ToolTip_Site5"
        Private Const _TOKEN_SiteDoc2 As String = "_TOKEN_SiteDoc2"
        Private Const _TOKEN_SubSite35 As String = "_TOKEN_SubSite35"
        Private Const _TOKEN_ToolTip_Folder1 As String = "_TOKEN_ToolTip_Folder1"
        Private Const _TOKEN_ToolTip_Folder4 As String = "_TOKEN_ToolTip_Folder4"
        Private Const _TOKEN_ToolTip_List1 As String = "_TOKEN_ToolTip_List1"
        Private Const _TOKEN_ToolTip_List2 As String = "_TOKEN_ToolTip_List2"
        ''' <summary>
        ''' The four bulk-launcher tokens follow the same pattern as the tooltip tokens above, so a
        ''' renamed constant needs its string value renamed with it to keep the match.
        ''' </summary>
        Private Const _TOKEN_BulkLauncher_SiteCollBulk As String = "_TOKEN_BulkLauncher_SiteCollBulk"
        Private Const _TOKEN_BulkLauncher_SiteBulk As String = "_TOKEN_BulkLauncher_SiteBulk"
        Private Const _TOKEN_BulkLauncher_ListBulk As String = "_TOKEN_BulkLauncher_ListBulk"
        Private Const _TOKEN_BulkLauncher_FolderBulk As String = "_TOKEN_BulkLauncher_FolderBulk"
    End Class
End Namespace
