' Models one item of a remote SharePoint list and loads its metadata lazily. An instance is built
' either from a name and path or from a row XML element; both constructors then fill
' p_RequestParams from the server through LoadRequestParams. The first read of Values creates an
' ItemCollectHandler, whose OnCollect passes a returned row to LoadFromXml. LoadFromXml fills
' p_Values for every list field and normalizes matching entries in ServerValues. VerifyStatus
' derives existence, size, lock, version and file name from ServerValues, and p_Status, which both
' loaders write, decides when ServerValues is fetched again. File operations go through
' Site.RequestManager, using ToRelativeUrl paths or FullUrl.
Imports System.Collections.Specialized
Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Xml
Imports App.Embedded
Imports SharePointSync
Imports Pelvera.Office.SharePoint.Remoting
Imports Pelvera.Office.SharePoint.Remoting.RequestManagement

Namespace App.SharePointFiles

    Partial Public Class ListItemInfo
        Implements IStatusResettable, IRemoteItem, IDisposable

#Region " Fields "

        ''' <summary>
        ''' Source of the connection, URLs, field definitions and language id for this item; Dispose
        ''' sets it to Nothing, so members that reach Site cannot run after disposal.
        ''' </summary>
        Private p_List As ListContext
        ''' <summary>
        ''' Parent folder; when not supplied, the Folder property builds it on first access from the
        ''' parent URL of p_ItemPath.
        ''' </summary>
        Private p_Folder As RemoteItem
        ''' <summary>
        ''' Built once on the first FileVersions access and kept, even when the version requests
        ''' fail partway.
        ''' </summary>
        Private p_FileVersions As FileVersionCollector = Nothing
        ''' <summary>
        ''' Display values keyed by plain field name, filled by LoadFromXml; the Item indexer and
        ''' the Created, Title and similar properties read from here.
        ''' </summary>
        Private p_Values As Hashtable = Nothing
        ''' <summary>
        ''' Server property table. Field entries are keyed by KeyHasher.HashKey(field name), and a
        ''' few fixed keys are written directly; LoadServerValues fills the table in place, so it
        ''' must exist before that call.
        ''' </summary>
        Private p_ServerValues As Hashtable = Nothing
        ''' <summary>
        ''' Property set sent with Upload and Save; LoadRequestParams fills it from the server, and
        ''' SetProperty and SetPropertyIfMissing edit it.
        ''' </summary>
        Private p_RequestParams As NameValueCollection
        ''' <summary>
        ''' Last row element passed to LoadFromXml; Attributes reuses it to build a RemoteListItem.
        ''' </summary>
        Private p_CollectNode As XmlElement
        ''' <summary>
        ''' DateTime.MinValue means not parsed yet, so Created parses again on each access until a
        ''' value sticks.
        ''' </summary>
        Private p_Created As DateTime = DateTime.MinValue
        Private p_Modified As DateTime = DateTime.MinValue
        Private p_ItemPath As String = String.Empty
        Private p_Name As String = String.Empty
        ''' <summary>
        ''' Kept as the server's text; Size parses it to a Long on demand.
        ''' </summary>
        Private p_Size As String = String.Empty
        Private p_Version As String = String.Empty
        Private p_FileName As String = String.Empty
        Private p_CreatedBy As String = String.Empty
        Private p_ModifiedBy As String = String.Empty
        ''' <summary>
        ''' For these four strings Nothing means not read yet, while an empty string records that
        ''' reading failed, which stops further attempts.
        ''' </summary>
        Private p_CheckInComment As String = Nothing
        Private p_Title As String = Nothing
        Private p_Description As String = Nothing
        Private p_ByteRange As String = Nothing
        ''' <summary>
        ''' Set after the first Values access, even when collection produced nothing, so collection
        ''' runs at most once per instance.
        ''' </summary>
        Private p_ValuesCollected As Boolean = False
        Private p_Id As Integer = 0
        ''' <summary>
        ''' Shared by LoadRequestParams and LoadServerValues. NotVerified makes ServerValues reload
        ''' on every access, and Error makes VerifyStatus leave the cached fields alone.
        ''' </summary>
        Private p_Status As RemoteObjectStatus = RemoteObjectStatus.NotVerified
        Private p_Exists As Boolean = False
        Private p_IsLocked As Boolean = False
        Private p_LockOwner As String = ""
        Private p_Attributes As RemoteListItem = Nothing
        Private p_Disposed As Boolean = False
        ''' <summary>
        ''' Stamped at the start of each server load, before the request, so a failed load also
        ''' moves it forward.
        ''' </summary>
        Private p_TimeVerified As DateTime = DateTime.Now

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Builds an item from a known name and path. The call to LoadRequestParams sends a request
        ''' during construction and sets p_Status from its outcome.
        ''' </summary>
        Public Sub New(ByVal itemName As String, ByVal path As String, ByVal parentFolder As RemoteItem, ByVal parentList As ListContext)
            p_Name = itemName
            p_ItemPath = path
            p_Folder = parentFolder
            p_List = parentList
            p_RequestParams = New NameValueCollection()
            LoadRequestParams()
        End Sub

        ''' <summary>
        ''' ClearNames runs first so the name and path stay empty when the node lacks those
        ''' attributes. LoadFromXml must run before LoadRequestParams because
        ''' ToRelativeUrl(ItemPath) needs the path read from the node, and LoadFromXml can itself
        ''' reach the server through ServerValues.
        ''' </summary>
        Friend Sub New(ByVal collectNode As XmlElement, ByVal parentFolder As RemoteItem, ByVal parentList As ListContext)
            ClearNames()
            p_Folder = parentFolder
            p_List = parentList
            p_RequestParams = New NameValueCollection()
            LoadFromXml(collectNode)
            LoadRequestParams()
        End Sub

#End Region

#Region " Properties "

        Public ReadOnly Property Site() As ServerConnection
            Get
                ' Every network member goes through this connection.
                Return p_List.Connection
            End Get
        End Property

        Public ReadOnly Property RequestManager() As SharePointRequestClient Implements IRemoteItem.RequestManager
            Get
                Return Site.RequestManager
            End Get
        End Property

        Public ReadOnly Property List() As ListContext
            Get
                Return p_List
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return p_Name
            End Get
        End Property

        Public ReadOnly Property Folder() As RemoteItem
            Get
                ' Lazy creation: the parent URL comes from the item path and the new folder gets
                ' no parent of its own.
                If p_Folder Is Nothing Then
                    Dim folderRelativeUrl As String = SharePointRequestClient.GetParentUrl(p_ItemPath)
                    p_Folder = New RemoteItem(folderRelativeUrl, Nothing, List)
                End If
                Return p_Folder
            End Get
        End Property

        Public ReadOnly Property LeafName() As String
            Get
                Return p_Name
            End Get
        End Property

        Public ReadOnly Property ItemPath() As String
            Get
                Return p_ItemPath
            End Get
        End Property

        ''' <summary>
        ''' If the web URL already ends with the list's server-relative URL (ignoring case), that
        ''' tail is cut off before the item path is appended. Example: web URL "X/Lib", list URL
        ''' "/Lib", item path "/Lib/a.txt" gives "X" &amp; "/Lib/a.txt". Otherwise the item path is
        ''' appended to the whole web URL.
        ''' </summary>
        Public ReadOnly Property FullUrl() As String
            Get
                Dim listRelativeUrl As String
                Dim webUrl As String = Site.WebUrl
                listRelativeUrl = List.ServerRelativeUrl
                If webUrl.EndsWith(listRelativeUrl, True, CultureInfo.InvariantCulture) Then
                    Return webUrl.Remove(webUrl.LastIndexOf(listRelativeUrl, StringComparison.InvariantCultureIgnoreCase)) & p_ItemPath
                End If
                Return webUrl & p_ItemPath
            End Get
        End Property

        ''' <summary>
        ''' The version family picks the request type. The 2007 family and earlier collect URL,
        ''' label and comment, and the 2007 family also collects size, modified time and check-in
        ''' type. Later families use the 2010 request. Any exception is logged with FullUrl and the
        ''' collector, possibly half filled, is still returned and cached.
        ''' </summary>
        Public ReadOnly Property FileVersions() As FileVersionCollector
            Get
                Try
                    If p_FileVersions Is Nothing Then
                        p_FileVersions = New FileVersionCollector(Me)
                        If Site.VersionInfo.VersionFamily <= SPVersionFamily.SharePoint2007 Then
                            Site.RequestManager.ExecuteRequest(RequestType.CollectFileVersions, p_FileVersions, False)
                            If p_FileVersions.Count > 0 Then
                                p_FileVersions.CollectVersionRelativeUrl()
                                p_FileVersions.CollectVersionLabel()
                                p_FileVersions.CollectVersionCheckinComment()
                                If Site.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2007 Then
                                    p_FileVersions.CollectVersionSize()
                                    p_FileVersions.CollectVersionModified()
                                    p_FileVersions.CollectCheckinType()
                                End If
                            End If
                        Else
                            Site.RequestManager.ExecuteRequest(RequestType.Collect2010FileVersions, p_FileVersions, False)
                            ' When the 2010 request reports file versions, the regular collectors
                            ' run; otherwise the flag is set and the list-item variants of the URL
                            ' and label collectors run instead.
                            If p_FileVersions.DoesItemHasVersions Then
                                If p_FileVersions.Count > 0 Then
                                    p_FileVersions.CollectVersionRelativeUrl()
                                    p_FileVersions.CollectVersionLabel()
                                    p_FileVersions.CollectVersionCheckinComment()
                                    p_FileVersions.CollectVersionSize()
                                    p_FileVersions.CollectCheckinType()
                                End If
                            Else
                                p_FileVersions.DoesItemHasVersions = True

                                If p_FileVersions.Count > 0 Then
                                    p_FileVersions.CollectVersionRelativeUrl_2010ListItem()
                                    p_FileVersions.CollectVersionSize()
                                    p_FileVersions.CollectVersionLabel_2010ListItem()
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText11518x12(), StringTable.DecodeText11176x24(), New Object() {FullUrl, ex.Message})
                End Try
                Return p_FileVersions
            End Get
        End Property

        Public ReadOnly Property ServerValues() As Hashtable
            Get
                ' Each reload replaces the table, so references taken earlier keep the old
                ' contents. Because the test uses Or, ResetStatus is enough to force a refetch
                ' even when a table exists.
                If p_ServerValues Is Nothing Or p_Status = RemoteObjectStatus.NotVerified Then
                    p_ServerValues = New Hashtable()
                    LoadServerValues()
                End If
                Return p_ServerValues
            End Get
        End Property

        Public ReadOnly Property Values() As Hashtable
            Get
                ' CollectItemValues does not return p_Values, so after it runs this can still be
                ' Nothing for an item built by name whose collection yielded no row.
                If Not p_ValuesCollected Then
                    CollectItemValues()
                    p_ValuesCollected = True
                End If
                Return p_Values
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing for a field name that is not in the table, because the Hashtable indexer
        ''' yields Nothing for missing keys.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                If p_Values Is Nothing Then
                    p_Values = New Hashtable()
                    ' Reading Values inside the IIf starts the lazy collection, which fills
                    ' p_Values through LoadFromXml; the IIf result itself is discarded.
                    IIf(Values Is Nothing, True, False)
                End If
                Return p_Values(propertyName)
            End Get
        End Property

        Public ReadOnly Property Attributes() As RemoteListItem
            Get
                ' The non-short-circuit And evaluates Values every time, so item values are
                ' collected before the node is wrapped; p_CollectNode is Nothing unless a row
                ' reached LoadFromXml.
                If p_Attributes Is Nothing And Not (Values Is Nothing) Then
                    p_Attributes = New RemoteListItem(p_CollectNode, Nothing, List)
                End If
                Return p_Attributes
            End Get
        End Property

        Public ReadOnly Property Id() As Integer
            Get
                Return p_Id
            End Get
        End Property

        Public ReadOnly Property Created() As DateTime
            Get
                ' The 2003 family reads one key as invariant UTC text, and other families read
                ' another key in the list's language culture. TryParse resets the field to
                ' MinValue on failure, so a bad value is parsed again on the next access. Only an
                ' exception caches UtcNow as a fallback.
                If DateTime.Compare(p_Created, DateTime.MinValue) = 0 Then
                    Dim listItemProperty As Hashtable = Nothing
                    Try
                        listItemProperty = Values
                        If listItemProperty IsNot Nothing Then
                            If Site.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2003 AndAlso listItemProperty.ContainsKey(StringTable.DecodeText10662x36()) Then
                                DateTime.TryParse(CStr(listItemProperty(StringTable.DecodeText10662x36())), CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal, p_Created)
                            ElseIf listItemProperty.ContainsKey(StringTable.DecodeText9568x14()) Then
                                Dim myDateTimeFormat As CultureInfo = New CultureInfo(List.LanguageId, False)
                                DateTime.TryParse(CStr(listItemProperty(StringTable.DecodeText9568x14())), myDateTimeFormat, DateTimeStyles.None, p_Created)
                            End If
                        End If
                    Catch ex As Exception
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText11518x12(), StringTable.DecodeText9560x22(), ex.Message)
                        p_Created = DateTime.UtcNow
                    Finally
                        listItemProperty = Nothing
                    End Try
                End If
                Return p_Created
            End Get
        End Property

        Public ReadOnly Property Modified() As DateTime
            Get
                ' Same scheme as Created with different keys. On the 2007 family LoadFromXml also
                ' copies the formatted modified date into ServerValues under a fixed key.
                If DateTime.Compare(p_Modified, DateTime.MinValue) = 0 Then
                    Dim listItemProperty As Hashtable = Nothing
                    Try
                        listItemProperty = Values
                        If listItemProperty IsNot Nothing Then
                            If Site.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2003 AndAlso listItemProperty.ContainsKey(StringTable.DecodedText413()) Then
                                DateTime.TryParse(CStr(listItemProperty(StringTable.DecodedText413())), CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal, p_Modified)
                            ElseIf listItemProperty.ContainsKey(StringTable.DecodedText338()) Then
                                Dim myDateTimeFormat As CultureInfo = New CultureInfo(List.LanguageId, False)
                                DateTime.TryParse(CStr(listItemProperty(StringTable.DecodedText338())), myDateTimeFormat, DateTimeStyles.None, p_Modified)
                            End If
                        End If
                    Catch ex As Exception
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText11518x12(), StringTable.DecodeText7726x24(), ex.Message)
                        p_Modified = DateTime.UtcNow
                    Finally
                        listItemProperty = Nothing
                    End Try
                End If
                Return p_Modified
            End Get
        End Property

        Public ReadOnly Property CreatedBy() As String
            Get
                ' An empty cache means unread. Values that lack the marker substring are passed to
                ' Site.ResolveUserName to get a display name, and a failure caches an empty
                ' string, so the lookup runs again on the next access.
                If p_CreatedBy = String.Empty Then
                    Dim listItemProperty As Hashtable = Nothing
                    Try
                        listItemProperty = Values
                        If listItemProperty IsNot Nothing AndAlso listItemProperty.ContainsKey(StringTable.DecodedText411()) Then
                            p_CreatedBy = listItemProperty(StringTable.DecodedText411()).ToString()
                            If Not p_CreatedBy.Contains(StringTable.DecodedText378()) Then
                                p_CreatedBy = Site.ResolveUserName(p_CreatedBy, UserNameQueryType.DisplayName)
                            End If
                        End If
                    Catch ex As Exception
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText11518x12(), StringTable.DecodedText411(), ex.Message)
                        p_CreatedBy = ""
                    Finally
                        listItemProperty = Nothing
                    End Try
                End If
                Return p_CreatedBy
            End Get
        End Property

        Public ReadOnly Property ModifiedBy() As String
            Get
                ' Mirrors CreatedBy with the modifier key; an empty result is looked up again on
                ' the next access.
                If p_ModifiedBy = String.Empty Then
                    Dim listItemProperty As Hashtable = Nothing
                    Try
                        listItemProperty = Values
                        If listItemProperty IsNot Nothing AndAlso listItemProperty.ContainsKey(StringTable.DecodedText386()) Then
                            p_ModifiedBy = listItemProperty(StringTable.DecodedText386()).ToString()
                            If Not p_ModifiedBy.Contains(StringTable.DecodedText378()) Then
                                p_ModifiedBy = Site.ResolveUserName(p_ModifiedBy, UserNameQueryType.DisplayName)
                            End If
                        End If
                    Catch ex As Exception
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText11518x12(), StringTable.DecodeText21320x20(), ex.Message)
                        p_ModifiedBy = ""
                    Finally
                        listItemProperty = Nothing
                    End Try
                End If
                Return p_ModifiedBy
            End Get
        End Property

        Public ReadOnly Property CheckInComment() As String
            Get
                ' When the key is absent the field stays Nothing, so each access reads Values
                ' again, which costs nothing more once collection has run.
                If p_CheckInComment Is Nothing Then
                    Dim listItemProperty As Hashtable = Nothing
                    Try
                        listItemProperty = Values
                        If listItemProperty IsNot Nothing AndAlso listItemProperty.ContainsKey(StringTable.DecodedText383()) Then
                            p_CheckInComment = listItemProperty(StringTable.DecodedText383()).ToString()
                        End If
                    Catch ex As Exception
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText11518x12(), StringTable.DecodedText384(), ex.Message)
                        p_CheckInComment = ""
                    Finally
                        listItemProperty = Nothing
                    End Try
                End If
                Return p_CheckInComment
            End Get
        End Property

        Public ReadOnly Property ByteRange() As String
            Get
                ' Set only by SetProperty or SetPropertyIfMissing when the byte-range key is used;
                ' Nothing until then.
                Return p_ByteRange
            End Get
        End Property

        Public ReadOnly Property Title() As String
            Get
                ' Title and Description share the pattern of CheckInComment: Nothing means unread,
                ' and an exception leaves an empty string.
                If p_Title Is Nothing Then
                    Dim listItemProperty As Hashtable = Nothing
                    Try
                        listItemProperty = Values
                        If listItemProperty IsNot Nothing AndAlso listItemProperty.ContainsKey(StringTable.DecodedTextZe()) Then
                            p_Title = listItemProperty(StringTable.DecodedTextZe()).ToString()
                        End If
                    Catch ex As Exception
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText11518x12(), StringTable.DecodedText382(), ex.Message)
                        p_Title = ""
                    Finally
                        listItemProperty = Nothing
                    End Try
                End If
                Return p_Title
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                If p_Description Is Nothing Then
                    Dim listItemProperty As Hashtable = Nothing
                    Try
                        listItemProperty = Values
                        If listItemProperty IsNot Nothing AndAlso listItemProperty.ContainsKey(StringTable.DecodedText381()) Then
                            p_Description = listItemProperty(StringTable.DecodedText381()).ToString()
                        End If
                    Catch ex As Exception
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText11518x12(), StringTable.DecodedText382(), ex.Message)
                        p_Description = ""
                    Finally
                        listItemProperty = Nothing
                    End Try
                End If
                Return p_Description
            End Get
        End Property

        Public ReadOnly Property Exists() As Boolean
            Get
                ' This and the following status properties each call VerifyStatus first, which may
                ' fetch ServerValues from the server when p_Status is NotVerified.
                VerifyStatus()
                Return p_Exists
            End Get
        End Property

        Public ReadOnly Property Version() As System.Version
            Get
                VerifyStatus()
                ' A fixed substring is removed from the version text before VersionParser parses
                ' it.
                Return VersionParser.Parse(p_Version.Replace(StringTable.DecodeText674x2(), ""))
            End Get
        End Property

        Public ReadOnly Property Size() As Long
            Get
                VerifyStatus()
                Dim byteCount As Long = 0
                ' Text that is not a number, or is empty, yields 0; for example "12345" gives
                ' 12345 and "" gives 0.
                Long.TryParse(p_Size, byteCount)
                Return byteCount
            End Get
        End Property

        Public ReadOnly Property FileName() As String
            Get
                VerifyStatus()
                Return p_FileName
            End Get
        End Property

        Public ReadOnly Property IsLocked() As Boolean
            Get
                VerifyStatus()
                Return p_IsLocked
            End Get
        End Property

        Public ReadOnly Property LockOwner() As String
            Get
                VerifyStatus()
                Return p_LockOwner
            End Get
        End Property

#End Region

#Region " Methods "

        Public Function Delete() As Boolean
            ' Like the other file operations, this passes the web URL plus the path made
            ' list-relative by ToRelativeUrl.
            Return Site.RequestManager.Authenticator.RequestAction(Site.WebUrl, ToRelativeUrl(ItemPath))
        End Function

        Public Function CheckIn(ByVal comment As String, Optional ByVal isMajor As Boolean = True) As Boolean
            ' A major check-in uses a dedicated call; a minor one goes through CheckInFile with
            ' CheckInType.MinorCheckin.
            If isMajor Then
                Return Site.RequestManager.Authenticator.SendRequestPair(Site.WebUrl, ToRelativeUrl(ItemPath), comment)
            End If
            Return Site.RequestManager.RequestCollector.CheckInFile(Site.WebUrl, ToRelativeUrl(ItemPath), comment, CheckInType.MinorCheckin)
        End Function

        ''' <summary>
        ''' Lets the caller choose any CheckInType and returns the raw result of CheckInFile.
        ''' </summary>
        Public Function CheckIn(ByVal comment As String, ByVal checkInKind As CheckInType) As Object
            Return Site.RequestManager.RequestCollector.CheckInFile(Site.WebUrl, ToRelativeUrl(ItemPath), comment, checkInKind)
        End Function

        Public Function DiscardCheckOut() As Boolean
            Return Site.RequestManager.Authenticator.SendSimpleCommand(Site.WebUrl, ToRelativeUrl(ItemPath))
        End Function

        ''' <summary>
        ''' CheckInFile with CheckInType.OverwriteCheckin.
        ''' </summary>
        Public Function CheckInOverwrite(ByVal comment As String) As Boolean
            Return Site.RequestManager.RequestCollector.CheckInFile(Site.WebUrl, ToRelativeUrl(ItemPath), comment, CheckInType.OverwriteCheckin)
        End Function

        ''' <summary>
        ''' The whole file is buffered in memory. Position is reset to 0 so the caller reads from
        ''' the start; without this the stream would sit at its end and reads would return nothing.
        ''' </summary>
        Public Function OpenStream() As Stream
            Dim strm As MemoryStream = New MemoryStream()
            Dim demanded As String
            Dim properties As NameValueCollection = New NameValueCollection()
            demanded = StringTable.DecodedTextSha()
            Site.RequestManager.Authenticator.DownloadFileToStream(Site.WebUrl, ToRelativeUrl(ItemPath), properties, strm, demanded)
            strm.Position = 0
            Return strm
        End Function

        ''' <summary>
        ''' Same as OpenStream() but the caller chooses the value passed as demanded.
        ''' </summary>
        Friend Function OpenStream(ByVal demanded As String) As Stream
            Dim strm As MemoryStream = New MemoryStream()
            Dim properties As NameValueCollection = New NameValueCollection()
            Site.RequestManager.Authenticator.DownloadFileToStream(Site.WebUrl, ToRelativeUrl(ItemPath), properties, strm, demanded)
            strm.Position = 0
            Return strm
        End Function

        ''' <summary>
        ''' HttpRpc downloads by list-relative path and HttpWeb by FullUrl; any other layer returns
        ''' an empty, rewound stream.
        ''' </summary>
        Friend Function OpenStream(ByVal demanded As String, ByVal layer As ApplicationProtocolLayerType) As Stream
            Dim strm As MemoryStream = New MemoryStream()
            Dim properties As NameValueCollection = New NameValueCollection()
            If layer = ApplicationProtocolLayerType.HttpRpc Then
                Site.RequestManager.Authenticator.DownloadFileToStream(Site.WebUrl, ToRelativeUrl(ItemPath), properties, strm, demanded)
            ElseIf layer = ApplicationProtocolLayerType.HttpWeb Then
                Site.RequestManager.Authenticator.DownloadToStream(FullUrl, strm)
            End If
            strm.Position = 0
            Return strm
        End Function

        ''' <summary>
        ''' Public layer-based variant with the default demanded value.
        ''' </summary>
        Public Function OpenStream(ByVal layer As ApplicationProtocolLayerType) As Stream
            Dim strm As MemoryStream = New MemoryStream()
            Dim demanded As String
            Dim properties As NameValueCollection = New NameValueCollection()
            demanded = StringTable.DecodedTextSha()
            If layer = ApplicationProtocolLayerType.HttpRpc Then
                Site.RequestManager.Authenticator.DownloadFileToStream(Site.WebUrl, ToRelativeUrl(ItemPath), properties, strm, demanded)
            ElseIf layer = ApplicationProtocolLayerType.HttpWeb Then
                Site.RequestManager.Authenticator.DownloadToStream(FullUrl, strm)
            End If
            strm.Position = 0
            Return strm
        End Function

        ''' <summary>
        ''' Streams straight into the writer without buffering. HttpWeb uses FullUrl, and every
        ''' other layer value takes the RPC path, unlike OpenStream, where other values download
        ''' nothing.
        ''' </summary>
        Public Function WriteTo(ByVal writer As BinaryWriter, ByVal layer As ApplicationProtocolLayerType) As Boolean
            Dim demanded As String
            Dim properties As NameValueCollection = New NameValueCollection()
            demanded = StringTable.DecodedTextSha()
            If layer = ApplicationProtocolLayerType.HttpWeb Then
                Return Site.RequestManager.Authenticator.DownloadToWriter(FullUrl, writer)
            End If
            Return Site.RequestManager.Authenticator.DownloadFileToWriter(Site.WebUrl, ToRelativeUrl(ItemPath), properties, writer, demanded)
        End Function

        ''' <summary>
        ''' RPC download into the writer with a caller-chosen demanded value.
        ''' </summary>
        Public Function WriteTo(ByVal demanded As String, ByVal writer As BinaryWriter) As Boolean
            Dim properties As NameValueCollection = New NameValueCollection()
            Return Site.RequestManager.Authenticator.DownloadFileToWriter(Site.WebUrl, ToRelativeUrl(ItemPath), properties, writer, demanded)
        End Function

        Public Function Upload(ByVal content As Stream, ByVal destinationFileName As String, ByVal overWrite As Boolean) As Boolean
            ' The file name is recorded before the request, so FileName reports it even if the
            ' upload fails, until VerifyStatus overwrites it. Both branches send p_RequestParams,
            ' so properties set earlier travel with the upload, and overWrite only picks the
            ' server call.
            p_FileName = destinationFileName
            If overWrite Then
                Return Site.RequestManager.Authenticator.UploadFileAndReadValue(Site.WebUrl, ToRelativeUrl(ItemPath), content, destinationFileName, p_RequestParams, p_Version)
            End If
            Return Site.RequestManager.Authenticator.UploadFileAndReadKey(Site.WebUrl, ToRelativeUrl(ItemPath), content, destinationFileName, p_RequestParams, p_Version)
        End Function

        Public Function MoveTo(ByVal destinationUrl As String) As Boolean
            ' Both source and destination are reduced by ToRelativeUrl, so a destination given
            ' with the list's server-relative prefix is accepted.
            Return Site.RequestManager.Authenticator.PostEncodedForm(Site.WebUrl, ToRelativeUrl(ItemPath), ToRelativeUrl(destinationUrl))
        End Function

        ''' <summary>
        ''' Keeps the path up to and including the last separator and appends newName. When the path
        ''' has no separator, LastIndexOf gives -1, the kept length is 0, and the new path is just
        ''' newName.
        ''' </summary>
        Public Function Rename(ByVal newName As String) As Boolean
            Dim currentPath As String = ItemPath
            Dim newPath As String
            Dim trimmedPath As String
            trimmedPath = currentPath.TrimEnd("/"c)
            newPath = trimmedPath.Substring(0, trimmedPath.LastIndexOf(StringTable.DecodedTextNu()) + 1) & newName
            Return MoveTo(newPath)
        End Function

        Public Function ResetItem() As Boolean
            ' On success the cached state is marked stale, so the next ServerValues or
            ' VerifyStatus access fetches again.
            If Site.RequestManager.Authenticator.ResetItem(Site.WebUrl, ToRelativeUrl(ItemPath)) Then
                p_Status = RemoteObjectStatus.NotVerified
                p_Exists = False
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' The collection is rebuilt from the server only when it is Nothing; after
        ''' ClearRequestParams it stays empty. Three keys, compared case-insensitively, are mapped
        ''' to fixed server keys, and any other key is hashed with KeyHasher.HashKey, the same
        ''' encoding used for ServerValues keys. Set replaces an earlier value under the same key.
        ''' </summary>
        Public Function SetProperty(ByVal key As String, ByVal value As String) As String
            If p_RequestParams Is Nothing Then
                p_RequestParams = New NameValueCollection()
                LoadRequestParams()
            End If
            If String.Compare(StringTable.DecodedTextO(), key, True, CultureInfo.InvariantCulture) = 0 Then
                key = StringTable.DecodedText342()
            ElseIf String.Compare(StringTable.DecodedTextIota(), key, True, CultureInfo.InvariantCulture) = 0 Then
                key = StringTable.DecodeText40860x30()
            ElseIf String.Compare(StringTable.DecodeText7528x30(), key, True, CultureInfo.InvariantCulture) = 0 Then
                key = StringTable.DecodeText39454x22()
            ElseIf String.Compare(StringTable.DecodeText1032x6(), key, True, CultureInfo.InvariantCulture) = 0 Then
                ' For the byte-range key the key itself is kept. p_ByteRange receives the value
                ' from the first occurrence of either marker onward, or an empty string when the
                ' value is empty or neither marker appears.
                If String.IsNullOrEmpty(value) Then
                    p_ByteRange = String.Empty
                ElseIf value.IndexOf(StringTable.DecodeText5142x14()) >= 0 Then
                    p_ByteRange = value.Substring(value.IndexOf(StringTable.DecodeText5142x14()))
                ElseIf value.IndexOf(StringTable.DecodeText30488x16()) >= 0 Then
                    p_ByteRange = value.Substring(value.IndexOf(StringTable.DecodeText30488x16()))
                Else
                    p_ByteRange = String.Empty
                End If
            Else
                key = KeyHasher.HashKey(key)
            End If
            p_RequestParams.Set(key, value)
        End Function

        ''' <summary>
        ''' Same key mapping as SetProperty, except that the byte-range value is stored unchanged.
        ''' </summary>
        Public Function SetPropertyIfMissing(ByVal key As String, ByVal value As String) As String
            If p_RequestParams Is Nothing Then
                p_RequestParams = New NameValueCollection()
                LoadRequestParams()
            End If
            If String.Compare(StringTable.DecodedTextO(), key, True, CultureInfo.InvariantCulture) = 0 Then
                key = StringTable.DecodedText342()
            ElseIf String.Compare(StringTable.DecodedTextIota(), key, True, CultureInfo.InvariantCulture) = 0 Then
                key = StringTable.DecodeText40860x30()
            ElseIf String.Compare(StringTable.DecodeText7528x30(), key, True, CultureInfo.InvariantCulture) = 0 Then
                key = StringTable.DecodeText39454x22()
            ElseIf String.Compare(StringTable.DecodeText1032x6(), key, True, CultureInfo.InvariantCulture) = 0 Then
                p_ByteRange = value
            Else
                key = KeyHasher.HashKey(key)
            End If
            ' Writes only when the final key is not yet among AllKeys, so a value loaded from the
            ' server or set earlier is kept.
            If Array.IndexOf(p_RequestParams.AllKeys, key) = -1 Then
                p_RequestParams.Set(key, value)
            End If
        End Function

        Public Function Save() As Boolean
            ' Sends the edited property set together with the cached version and size text.
            Return Site.RequestManager.Authenticator.LookupUserFields(Site.WebUrl, ToRelativeUrl(ItemPath), p_RequestParams, p_Version, p_Size)
        End Function

        ''' <summary>
        ''' Fills p_ServerValues in place; the ServerValues getter creates a new table just before
        ''' calling this. The 2003 family uses the plain record call, and later families use the
        ''' paged call with the list GUID and a row id taken from p_Values when present, otherwise
        ''' 0. A row id that is not numeric makes CInt throw, which is caught and sets p_Status to
        ''' Error.
        ''' </summary>
        Friend Sub LoadServerValues()
            Dim rowId As Integer = 0
            Dim relativeUrl As String
            Try
                p_TimeVerified = DateTime.Now
                relativeUrl = ToRelativeUrl(ItemPath)
                If p_Values IsNot Nothing AndAlso p_Values.Contains(StringTable.DecodedTextUpsilon()) Then
                    rowId = CInt(p_Values(StringTable.DecodedTextUpsilon()))
                End If
                If Site.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2003 Then
                    If Site.RequestManager.Authenticator.GetRecordTable(Site.WebUrl, relativeUrl, p_ServerValues) Then
                        p_Status = RemoteObjectStatus.Verified
                    Else
                        p_Status = RemoteObjectStatus.Error
                    End If
                ElseIf Site.VersionInfo.VersionFamily >= SPVersionFamily.SharePoint2003 Then
                    If Site.RequestManager.Authenticator.GetRecordTablePaged(Site.WebUrl, relativeUrl, p_ServerValues, List.ListGuid.ToString(), rowId) Then
                        p_Status = RemoteObjectStatus.Verified
                    Else
                        p_Status = RemoteObjectStatus.Error
                    End If
                End If
            Catch ex As Exception
                p_Status = RemoteObjectStatus.Error
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText11518x12(), StringTable.DecodedText420(), ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' The result sets p_Status, which ServerValues and VerifyStatus also depend on.
        ''' </summary>
        Friend Sub LoadRequestParams()
            Try
                p_TimeVerified = DateTime.Now
                Dim relativeUrl As String = ToRelativeUrl(ItemPath)
                If Site.RequestManager.Authenticator.QuerySetCollection(Site.WebUrl, relativeUrl, p_RequestParams) Then
                    p_Status = RemoteObjectStatus.Verified
                Else
                    p_Status = RemoteObjectStatus.Error
                End If
                ' Drops the entry under the key that VerifyStatus reads the version from, so
                ' Upload and Save, which send this collection, do not include it.
                p_RequestParams.Remove(StringTable.DecodedText359())
            Catch ex As Exception
                p_Status = RemoteObjectStatus.Error
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText11518x12(), StringTable.DecodeText4984x24(), ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' The handler keeps this item as owner and is the collect target whose OnCollect passes
        ''' rows to LoadFromXml. Only construction happens here, and any exception from it is logged
        ''' and swallowed, so Values can end up without data.
        ''' </summary>
        Friend Sub CollectItemValues()
            Dim handler As ItemCollectHandler
            Try
                handler = New ItemCollectHandler(Me)
            Catch ex As Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText11518x12(), StringTable.DecodedText389(), ex.Message)
            Finally
                handler = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Ids 0 to 4 map to fixed names, and any other id comes back as decimal text, for example
        ''' 7 gives "7".
        ''' </summary>
        Friend Shared Function GetTypeName(ByVal typeId As Integer) As String
            Select Case typeId
                Case 0
                    Return StringTable.DecodedText415()
                Case 1
                    Return StringTable.DecodedText416()
                Case 2
                    Return StringTable.DecodedText417()
                Case 3
                    Return StringTable.DecodedText418()
                Case 4
                    Return StringTable.DecodedText419()
                Case Else
                    Return CStr(typeId)
            End Select
        End Function

        Private Sub ClearNames()
            p_Name = String.Empty
            p_ItemPath = String.Empty
        End Sub

        ''' <summary>
        ''' The path comes from the first attribute that is present. For the first attribute, text
        ''' after the first '#' is kept and the separator is prepended: "ab#cd" becomes separator
        ''' plus "cd", and a value without '#' is kept whole because IndexOf gives -1 and the cut
        ''' starts at 0. The name is cut the same way. A non-numeric id makes CInt throw out of this
        ''' method.
        ''' </summary>
        Private Sub LoadFromXml(ByVal collectNode As XmlElement)
            p_CollectNode = collectNode
            If collectNode.HasAttribute(StringTable.DecodedText393()) Then
                p_ItemPath = collectNode.Attributes(StringTable.DecodedText393()).Value
                p_ItemPath = String.Concat(StringTable.DecodedTextNu(), p_ItemPath.Substring(p_ItemPath.IndexOf("#"c) + 1))
            ElseIf collectNode.HasAttribute(StringTable.DecodedText394()) Then
                p_ItemPath = collectNode.Attributes(StringTable.DecodedText394()).Value
            End If
            If collectNode.HasAttribute(StringTable.DecodedText395()) Then
                p_Name = collectNode.Attributes(StringTable.DecodedText395()).Value
                p_Name = p_Name.Substring(p_Name.IndexOf("#"c) + 1)
            ElseIf collectNode.HasAttribute(StringTable.DecodedText396()) Then
                p_Name = collectNode.Attributes(StringTable.DecodedText396()).Value
            ElseIf collectNode.HasAttribute(StringTable.DecodedText397()) Then
                p_Name = collectNode.Attributes(StringTable.DecodedText397()).Value
            End If
            If collectNode.HasAttribute(StringTable.DecodedText400()) Then
                p_Size = collectNode.Attributes(StringTable.DecodedText400()).Value
                ' Keeps the text after the first occurrence of a marker; without the marker the
                ' whole value is kept.
                p_Size = p_Size.Substring(p_Size.IndexOf(StringTable.DecodedText334()) + 1)
            End If
            If collectNode.HasAttribute(StringTable.DecodedText401()) Then
                p_Version = collectNode.Attributes(StringTable.DecodedText401()).Value
            End If
            If collectNode.HasAttribute(StringTable.DecodedText402()) Then
                p_Id = CInt(collectNode.Attributes(StringTable.DecodedText402()).Value)
            End If
            ' Reused and cleared rather than replaced, so references the Item indexer handed out
            ' earlier see the new row.
            If p_Values Is Nothing Then
                p_Values = New Hashtable()
            Else
                p_Values.Clear()
            End If

            Dim attributeKey As String
            Dim moderationStatus As String
            Dim fieldType As String
            Dim columnValue As String
            Dim hashedKey As String
            Dim serverValue As String
            Dim dateValue As DateTime
            Dim myDateTimeFormat As CultureInfo
            Dim schemaDateValue As DateTime
            Dim schemaDateFormat As CultureInfo

            ' Every list field gets an entry, so a field the row lacks maps to an empty string
            ' rather than being missing. The attribute name is a fixed prefix plus the field name,
            ' HTML-decoded. An exception for one field is logged and the loop goes on, leaving
            ' that field's value as far as it got.
            For Each field As FieldDefinition In List.Fields
                Try
                    attributeKey = HttpUtility.HtmlDecode(String.Concat(StringTable.DecodedText403(), field.Name))
                    If Not p_Values.ContainsKey(field.Name) Then
                        p_Values.Add(field.Name, Nothing)
                    End If
                    If collectNode.HasAttribute(attributeKey) Then
                        If attributeKey = StringTable.DecodedText404() Then
                            moderationStatus = collectNode.Attributes(attributeKey).Value
                            p_Values(field.Name) = List.GetModerationStatusText(CInt(moderationStatus))
                        Else
                            fieldType = field.Type
                            columnValue = collectNode.Attributes(attributeKey).Value
                            Select Case fieldType
                                Case StringTable.DecodedText405()
                                    p_Values(field.Name) = columnValue
                                    ' The first ServerValues access here can start
                                    ' LoadServerValues, a server round trip in the middle of the
                                    ' loop.
                                    If ServerValues IsNot Nothing Then
                                        hashedKey = KeyHasher.HashKey(field.Name)
                                        If ServerValues.ContainsKey(hashedKey) Then
                                            serverValue = CStr(ServerValues(hashedKey))
                                            If serverValue IsNot Nothing AndAlso serverValue <> String.Empty Then
                                                ' Two different substrings become the same
                                                ' replacement. The result replaces both the server
                                                ' entry and the display value, but only when the
                                                ' server text is not empty.
                                                serverValue = serverValue.Replace(StringTable.DecodedText406(), StringTable.DecodedText407())
                                                serverValue = serverValue.Replace(StringTable.DecodedText408(), StringTable.DecodedText407())
                                                ServerValues(hashedKey) = serverValue
                                                p_Values(field.Name) = serverValue
                                            End If
                                        End If
                                    End If
                                ' Date fields: the leading token is stripped, the timestamp
                                ' parsed, and the date formatted in the list's culture. The same
                                ' text replaces the server entry so both tables agree when
                                ' compared later.
                                Case StringTable.DecodedText344()
                                    columnValue = RemoveLeadingToken(columnValue)
                                    dateValue = RemoteApiClient.ParseTimestamp(columnValue)
                                    myDateTimeFormat = New CultureInfo(List.LanguageId, False)
                                    p_Values(field.Name) = dateValue.ToString(myDateTimeFormat.DateTimeFormat)
                                    If ServerValues IsNot Nothing Then
                                        ServerValues(KeyHasher.HashKey(field.Name)) = dateValue.ToString(myDateTimeFormat.DateTimeFormat)
                                        ' On the 2007 family the modified-date field is also
                                        ' written under a fixed key.
                                        If p_List.Connection.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2007 And field.Name.Equals(StringTable.DecodedText338(), StringComparison.InvariantCultureIgnoreCase) Then
                                            ServerValues(StringTable.DecodedText356()) = dateValue.ToString(myDateTimeFormat.DateTimeFormat)
                                        End If
                                    End If
                                ' These two types only lose their leading token.
                                Case StringTable.DecodedText409(), StringTable.DecodedText410()
                                    p_Values(field.Name) = RemoveLeadingToken(columnValue)
                                Case StringTable.DecodedText343()
                                    columnValue = RemoveLeadingToken(columnValue)
                                    p_Values(field.Name) = columnValue
                                    ' A field of this type whose SchemaTitle equals the date type
                                    ' name is formatted the same way as a date field.
                                    If field.SchemaTitle = StringTable.DecodedText344() Then
                                        schemaDateValue = RemoteApiClient.ParseTimestamp(columnValue)
                                        schemaDateFormat = New CultureInfo(List.LanguageId, False)
                                        p_Values(field.Name) = schemaDateValue.ToString(schemaDateFormat.DateTimeFormat)
                                        If ServerValues IsNot Nothing Then
                                            ServerValues(KeyHasher.HashKey(field.Name)) = schemaDateValue.ToString(schemaDateFormat.DateTimeFormat)
                                        End If
                                    End If
                                Case StringTable.DecodedTextTse()
                                    ' Single-user fields become a resolved display name. On the
                                    ' 2007 family the modifier and creator fields are also copied
                                    ' under fixed keys.
                                    columnValue = ResolveUserValue(columnValue)
                                    p_Values(field.Name) = columnValue
                                    If ServerValues IsNot Nothing Then
                                        ServerValues(KeyHasher.HashKey(field.Name)) = columnValue
                                        If p_List.Connection.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2007 And field.Name.Equals(StringTable.DecodedText386(), StringComparison.InvariantCultureIgnoreCase) Then
                                            ServerValues(StringTable.DecodedText385()) = columnValue
                                        End If
                                        If p_List.Connection.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2007 And field.Name.Equals(StringTable.DecodedText411(), StringComparison.InvariantCultureIgnoreCase) Then
                                            ServerValues(StringTable.DecodedText412()) = columnValue
                                        End If
                                    End If
                                Case StringTable.DecodedText347()
                                    ' Multi-user values become a list of resolved names; see
                                    ' ResolveUserIds.
                                    columnValue = ResolveUserIds(columnValue)
                                    p_Values(field.Name) = columnValue
                                    If ServerValues IsNot Nothing Then
                                        ServerValues(KeyHasher.HashKey(field.Name)) = columnValue
                                    End If
                                Case StringTable.DecodedText345()
                                    ' Lookup values are normalized. On the 2003 family the
                                    ' modified field is also copied under the same fixed key that
                                    ' the 2007 date branch uses.
                                    columnValue = NormalizeLookup(columnValue)
                                    p_Values(field.Name) = columnValue
                                    If ServerValues IsNot Nothing Then
                                        ServerValues(KeyHasher.HashKey(field.Name)) = columnValue
                                        If p_List.Connection.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2003 And field.Name.Equals(StringTable.DecodedText413(), StringComparison.InvariantCultureIgnoreCase) Then
                                            ServerValues(StringTable.DecodedText356()) = columnValue
                                        End If
                                    End If
                                Case StringTable.DecodedText346()
                                    ' Choice values lose their numeric parts; see
                                    ' NormalizeChoices.
                                    columnValue = NormalizeChoices(columnValue)
                                    p_Values(field.Name) = columnValue
                                    If ServerValues IsNot Nothing Then
                                        ServerValues(KeyHasher.HashKey(field.Name)) = columnValue
                                    End If
                                Case Else
                                    p_Values(field.Name) = columnValue
                            End Select
                        End If
                    Else
                        p_Values(field.Name) = String.Empty
                    End If
                Catch ex As Exception
                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText11518x12(), StringTable.DecodedTextEl(), New Object() {field.Name, ex.Message})
                End Try
            Next
        End Sub

        ''' <summary>
        ''' The result starts two characters after where the first marker match begins. For example,
        ''' with a 10-character value and a match at index 3, the last 5 characters (index 5 onward)
        ''' are kept. A value without the marker comes back unchanged, and a Nothing value throws.
        ''' </summary>
        Public Shared Function RemoveLeadingToken(ByVal value As String) As String
            If value.IndexOf(StringTable.DecodedTextShortI()) >= 0 Then
                value = value.Substring(value.IndexOf(StringTable.DecodedTextShortI()) + 2)
            End If
            Return value
        End Function

        ''' <summary>
        ''' Counterpart of RemoveLeadingToken: the text before the first marker, or the whole value
        ''' when there is none.
        ''' </summary>
        Public Shared Function TakeFirstToken(ByVal value As String) As String
            If value.IndexOf(StringTable.DecodedTextShortI()) >= 0 Then
                value = value.Substring(0, value.IndexOf(StringTable.DecodedTextShortI()))
            End If
            Return value
        End Function

        Public Shared Function NormalizeLookup(ByVal value As String) As String
            ' Empty or blank input gives an empty string.
            Dim trimmedValue As String = RemoveLeadingToken(value).Trim()
            If Not String.IsNullOrEmpty(trimmedValue) Then
                ' Only a value containing this marker is rewritten. One token is replaced by the
                ' marker first and the separator is then swapped for another token, so the second
                ' Replace works on the output of the first. The result is wrapped with a leading
                ' separator and a trailing token.
                If trimmedValue.IndexOf(StringTable.DecodedText341()) >= 0 Then
                    Return StringTable.DecodedTextShortI() & trimmedValue.Replace(StringTable.DecodeText47240x4(), StringTable.DecodedText341()).Replace(StringTable.DecodedTextShortI(), StringTable.DecodeText47240x6()) & StringTable.DecodeText42410x6()
                End If
                Return trimmedValue
            End If
            Return String.Empty
        End Function

        Public Shared Function NormalizeChoices(ByVal value As String) As String
            Dim number As Integer
            Dim result As String
            ' Parts that parse as Integer are dropped. The others are rewritten as in
            ' NormalizeLookup and each is followed by the trailing token. Example: parts {"3",
            ' "Red"} keep only "Red", and parts {"1", "2"} give an empty string because the result
            ' is blank.
            Dim parts As String() = KeyHasher.SplitValues(value)
            result = String.Empty
            For Each part As String In parts
                If Not Integer.TryParse(part, number) Then
                    result = String.Concat(result, part.Replace(StringTable.DecodeText47240x4(), StringTable.DecodedText341()).Replace(StringTable.DecodedTextShortI(), StringTable.DecodeText47240x6()), StringTable.DecodeText42410x6())
                End If
            Next
            If result.Trim() <> String.Empty Then
                Return String.Concat(StringTable.DecodedTextShortI(), result)
            End If
            Return String.Empty
        End Function

        Public Function ResolveUserValue(ByVal value As String) As String
            Dim userId As String = String.Empty
            Dim displayValue As String = String.Empty
            ' The text before the separator is taken as a user id and the text after it as the
            ' fallback display text. Without a separator both are the whole value, and resolution
            ' is attempted with it.
            userId = TakeFirstToken(value)
            displayValue = RemoveLeadingToken(value)
            If userId.Trim() <> String.Empty Then
                Dim userName As String = List.Connection.ResolveUserName(userId)
                ' The resolved name wins only when it is non-empty; otherwise the text after the
                ' separator is returned.
                If userName IsNot Nothing AndAlso userName <> String.Empty Then
                    displayValue = userName
                End If
            End If
            Return displayValue
        End Function

        Public Function ResolveUserIds(ByVal value As String) As String
            Dim userId As Integer
            Dim result As String
            Dim parts As String()
            Dim userName As String
            ' Empty pieces are dropped. Only numeric pieces are resolved, so display text between
            ' ids is ignored and ids that resolve to nothing are skipped. Each name is followed by
            ' the marker, which leaves one after the last name. Example: pieces "4", "Ann", "9"
            ' resolve only 4 and 9.
            parts = value.Split(New String() {StringTable.DecodedTextShortI()}, StringSplitOptions.RemoveEmptyEntries)
            result = String.Empty
            For Each part As String In parts
                If Integer.TryParse(part, userId) Then
                    userName = List.Connection.ResolveUserName(CStr(userId))
                    If userName IsNot Nothing AndAlso userName <> String.Empty Then
                        result = result & userName & StringTable.DecodedText341()
                    End If
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Cleanup runs once, when disposing is True; the flag is set on every call, so a later
        ''' Dispose(True) skips the cleanup.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not p_Disposed Then
                If disposing Then
                    If p_Values IsNot Nothing Then
                        p_Values.Clear()
                        p_Values = Nothing
                    End If
                    If p_ServerValues IsNot Nothing Then
                        p_ServerValues.Clear()
                        p_ServerValues = Nothing
                    End If
                    If p_FileVersions IsNot Nothing Then
                        p_FileVersions.Dispose()
                        p_FileVersions = Nothing
                    End If
                    p_List = Nothing
                    p_Folder = Nothing
                    p_CollectNode = Nothing
                End If
            End If
            p_Disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Public Sub ResetStatus() Implements IStatusResettable.ResetStatus
            ' Makes the next ServerValues or VerifyStatus access fetch again, and TimeVerified
            ' reports DateTime.MinValue until then.
            p_Status = RemoteObjectStatus.NotVerified
        End Sub

        Public ReadOnly Property TimeVerified() As DateTime Implements IRemoteItem.TimeVerified
            Get
                ' DateTime.MinValue marks stale data; otherwise this is the start time of the last
                ' LoadServerValues or LoadRequestParams.
                If p_Status = RemoteObjectStatus.NotVerified Then
                    Return DateTime.MinValue
                End If
                Return p_TimeVerified
            End Get
        End Property

        Public Sub VerifyStatus() Implements IStatusResettable.VerifyStatus
            ' The ServerValues read comes first so a pending reload runs and sets p_Status before
            ' the Error test. Existence rests on a single key, which also supplies the size. When
            ' the item does not exist, the cached size, version and file name keep their earlier
            ' values.
            If ServerValues IsNot Nothing AndAlso p_Status <> RemoteObjectStatus.Error Then
                If p_ServerValues.ContainsKey(StringTable.DecodedText390()) Then
                    p_Exists = True
                    p_Size = CStr(p_ServerValues(StringTable.DecodedText390()))
                    If p_ServerValues.ContainsKey(StringTable.DecodeText33206x58()) Then
                        p_IsLocked = True
                        p_LockOwner = CStr(p_ServerValues(StringTable.DecodeText33206x58()))
                    Else
                        p_IsLocked = False
                        p_LockOwner = ""
                    End If
                    If p_ServerValues.ContainsKey(StringTable.DecodedText359()) Then
                        p_Version = CStr(p_ServerValues(StringTable.DecodedText359()))
                    Else
                        ' A missing version key falls back to a fixed default string.
                        p_Version = StringTable.DecodedTextSha()
                    End If
                    If p_ServerValues.ContainsKey(StringTable.DecodeText29380x62()) Then
                        p_FileName = CStr(p_ServerValues(StringTable.DecodeText29380x62()))
                    Else
                        p_FileName = String.Empty
                    End If
                Else
                    p_Exists = False
                    p_IsLocked = False
                    p_LockOwner = ""
                End If
            End If
        End Sub

        Public Sub ClearRequestParams()
            ' Leaves an empty, non-Nothing collection, so SetProperty will not reload it from the
            ' server.
            If p_RequestParams IsNot Nothing Then
                p_RequestParams.Clear()
            Else
                p_RequestParams = New NameValueCollection()
            End If
        End Sub

        ''' <summary>
        ''' Strips the list's server-relative prefix (ignoring case), then one leading separator.
        ''' Example: a 5-character list URL at the start of a 15-character path leaves 10
        ''' characters, and 9 if the first of those is the separator. Paths outside the list only
        ''' lose the separator.
        ''' </summary>
        Private Function ToRelativeUrl(ByVal url As String) As String
            Dim relativeUrl As String = url
            If url.StartsWith(List.ServerRelativeUrl, StringComparison.InvariantCultureIgnoreCase) Then
                relativeUrl = url.Substring(p_List.ServerRelativeUrl.Length)
            End If
            If relativeUrl.StartsWith(StringTable.DecodedTextNu()) Then
                relativeUrl = relativeUrl.Substring(1)
            End If
            Return relativeUrl
        End Function

#End Region

        Partial Friend Class ItemCollectHandler
            Implements ICollectionLifecycle

            ''' <summary>
            ''' The item that receives each collected row.
            ''' </summary>
            Private p_Owner As ListItemInfo
            Private p_ViewQuery As CamlQuery

            Friend Sub New(ByVal owner As ListItemInfo)
                p_Owner = owner
                InitializeQuery()
            End Sub

            Public Sub OnPrepareCollect() Implements ICollectionLifecycle.OnPrepareCollect
            End Sub

            ''' <summary>
            ''' The result must be a RoleXml, or the cast throws. A row whose first attribute ends
            ''' with a fixed suffix is only logged. Every other row is loaded into the owner, so
            ''' when several rows arrive the last one wins.
            ''' </summary>
            Public Sub OnCollect(ByVal result As ResultBase) Implements ICollectTarget.OnCollect
                Dim skipItem As Boolean
                Dim itemNode As XmlElement
                Dim roleResult As RoleXml = CType(result, RoleXml)
                itemNode = roleResult.Element
                skipItem = False
                If itemNode.HasAttribute(StringTable.DecodedTextOmicron()) Then
                    Dim attributeValue As String = itemNode.Attributes(StringTable.DecodedTextOmicron()).Value
                    skipItem = attributeValue.EndsWith(StringTable.DecodedTextYo())
                ElseIf itemNode.HasAttribute(StringTable.DecodedTextUpsilonAcute()) Then
                    skipItem = Not itemNode.HasAttribute(StringTable.DecodedTextUpsilonAcute())
                Else
                    skipItem = False
                End If
                If skipItem Then
                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText11000x54(), StringTable.DecodedText372(), StringTable.DecodeText46006x86())
                Else
                    p_Owner.LoadFromXml(itemNode)
                End If
            End Sub

            Public Sub OnEndCollect(ByVal state As ListItemCollectState) Implements ICollectionLifecycle.OnEndCollect
            End Sub

            ''' <summary>
            ''' The owner's folder path, meaning the item path up to the last separator, made
            ''' list-relative. An item path without a separator makes Substring throw, because
            ''' LastIndexOf returns -1.
            ''' </summary>
            Public ReadOnly Property RelativeUrl() As String Implements ICollectTarget.RelativeUrl
                Get
                    Dim folderPath As String = p_Owner.ItemPath.Substring(0, p_Owner.ItemPath.LastIndexOf(StringTable.DecodedTextNu()))
                    Return p_Owner.ToRelativeUrl(folderPath)
                End Get
            End Property

            Public ReadOnly Property ViewGuid() As Guid Implements ICollectTarget.ViewGuid
                Get
                    ' Nothing for a Guid is Guid.Empty, so no view is named.
                    Return Nothing
                End Get
            End Property

            Public ReadOnly Property ViewQuery() As CamlQuery Implements ICollectTarget.ViewQuery
                Get
                    Return p_ViewQuery
                End Get
            End Property

            Public ReadOnly Property ListGuid() As Guid Implements ICollectTarget.ListGuid
                Get
                    Return p_Owner.List.ListGuid
                End Get
            End Property

            Public ReadOnly Property Url() As String Implements ICollectTarget.Url
                Get
                    ' The web URL of the owner's connection.
                    Return p_Owner.List.Connection.WebUrl
                End Get
            End Property

            Public ReadOnly Property CollectFolderOnly() As Boolean Implements ICollectTarget.CollectFolderOnly
                Get
                    ' False, so collection is not limited to folders.
                    Return False
                End Get
            End Property

        End Class

    End Class

End Namespace
