Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property EnterpriseSearchWCFModule_AuthorColumn() As String
            Get
                Return ResourceManager.GetString("EnterpriseSearchWCFModule_AuthorColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EnterpriseSearchWCFModule_CreatedDatetimeColumn() As String
            Get
                Return ResourceManager.GetString("EnterpriseSearchWCFModule_CreatedDatetimeColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EnterpriseSearchWCFModule_FaultCodeSearchFailure() As String
            Get
                Return ResourceManager.GetString("EnterpriseSearchWCFModule_FaultCodeSearchFailure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EnterpriseSearchWCFModule_LastModifiedDatetimeColumn() As String
            Get
                Return ResourceManager.GetString("EnterpriseSearchWCFModule_LastModifiedDatetimeColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EnterpriseSearchWCFModule_PathColumn() As String
            Get
                Return ResourceManager.GetString("EnterpriseSearchWCFModule_PathColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EnterpriseSearchWCFModule_RowTag() As String
            Get
                Return ResourceManager.GetString("EnterpriseSearchWCFModule_RowTag", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EnterpriseSearchWCFModule_RowsXMLTag() As String
            Get
                Return ResourceManager.GetString("EnterpriseSearchWCFModule_RowsXMLTag", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EnterpriseSearchWCFModule_TitleColumn() As String
            Get
                Return ResourceManager.GetString("EnterpriseSearchWCFModule_TitleColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SearchWCFModule_CreatedDateStringDateFailure() As String
            Get
                Return ResourceManager.GetString("SearchWCFModule_CreatedDateStringDateFailure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SearchWCFModule_CreatedDateStringFormatFailure() As String
            Get
                Return ResourceManager.GetString("SearchWCFModule_CreatedDateStringFormatFailure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SearchWCFModule_FaultCodeConnStringValidationFailure() As String
            Get
                Return ResourceManager.GetString("SearchWCFModule_FaultCodeConnStringValidationFailure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SearchWCFModule_FaultCodeCrawlIncomplete() As String
            Get
                Return ResourceManager.GetString("SearchWCFModule_FaultCodeCrawlIncomplete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SearchWCFModule_FaultCodeInvalidFAST() As String
            Get
                Return ResourceManager.GetString("SearchWCFModule_FaultCodeInvalidFAST", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SearchWCFModule_FaultCodeServerTooBusy() As String
            Get
                Return ResourceManager.GetString("SearchWCFModule_FaultCodeServerTooBusy", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SearchWCFModule_LastModifiedDateStringDateFailure() As String
            Get
                Return ResourceManager.GetString("SearchWCFModule_LastModifiedDateStringDateFailure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SearchWCFModule_LastModifiedDateStringFormatFailure() As String
            Get
                Return ResourceManager.GetString("SearchWCFModule_LastModifiedDateStringFormatFailure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SearchWCFModule_Log() As String
            Get
                Return ResourceManager.GetString("SearchWCFModule_Log", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SearchWCFModule_NumberOfResultsRetrieveFailed() As String
            Get
                Return ResourceManager.GetString("SearchWCFModule_NumberOfResultsRetrieveFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SearchWCFModule_RetrievalStopped() As String
            Get
                Return ResourceManager.GetString("SearchWCFModule_RetrievalStopped", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SearchWCFModule_SearchItemsAdditionFailure() As String
            Get
                Return ResourceManager.GetString("SearchWCFModule_SearchItemsAdditionFailure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SearchWCFModule_SearchResultsLoadFailed() As String
            Get
                Return ResourceManager.GetString("SearchWCFModule_SearchResultsLoadFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SearchWCFModule_SearchXMLTagFault() As String
            Get
                Return ResourceManager.GetString("SearchWCFModule_SearchXMLTagFault", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Title() As String
            Get
                Return ResourceManager.GetString("Title", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
