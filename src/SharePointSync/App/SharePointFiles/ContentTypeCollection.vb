' Holds content type records for either one list or a site's root web, fills them from the
' SharePoint list or web management services, compares two collections by name and turns a set of
' records into creation command text. The constructor used sets a mode flag that Load, SourceList
' and BuildUpdateCommands all branch on: a ListContext gives list mode, a ServerConnection gives
' root-web mode. Load fills InnerList, and the name and Id lookups scan it linearly. FindMissing
' uses the name indexer of the destination collection, and BuildUpdateCommands sends each record
' through the connection's RequestCollector. Errors are logged and swallowed, so callers see
' Nothing, empty text or partly filled results rather than exceptions.
Imports System.Text
Imports System.Threading
Imports App.Embedded
Imports Pelvera.Office.SharePoint.Remoting

Namespace App.SharePointFiles

    ''' <summary>
    ''' Built on CollectionBase, so InnerList is untyped; the indexers and loops cast every entry to
    ''' ContentTypeInfo, which holds because entries are added only by AddItem and the two loaders.
    ''' </summary>
    Public NotInheritable Class ContentTypeCollection
        Inherits CollectionBase

        ''' <summary>
        ''' Captured once from the connection's WebUrl at construction and never refreshed.
        ''' </summary>
        Private m_strSiteUrl As String

        ''' <summary>
        ''' Stays Nothing in root-web mode; list loading and list-level command building dereference
        ''' it.
        ''' </summary>
        Private m_objList As ListContext

        Private m_objSite As ServerConnection


        ''' <summary>
        ''' Selects which loader Load runs and whether commands target the web or the list.
        ''' </summary>
        Private m_blnIsRootWeb As Boolean = False

        ''' <summary>
        ''' Constructor, initializes the list object
        ''' </summary>
        ''' <param name="objList">The list object</param>
        Public Sub New(ByVal objList As ListContext)
            Me.m_objList = objList
            ' In list mode the connection is taken from the list, so Context and SiteUrl follow
            ' the list's connection.
            Me.m_objSite = objList.Connection
            Me.m_strSiteUrl = objList.Connection.WebUrl
            Me.m_blnIsRootWeb = False
        End Sub


        Public Sub New(ByVal objSite As ServerConnection)
            Me.m_objSite = objSite
            Me.m_strSiteUrl = objSite.WebUrl
            Me.m_objList = Nothing
            ' Root-web mode. m_objList stays Nothing, so nothing that needs a list may run.
            Me.m_blnIsRootWeb = True

        End Sub


        ''' <summary>
        ''' Returns the list the collection belongs to
        ''' </summary>
        Public ReadOnly Property SourceList() As ListContext
            Get
                ' In root-web mode this throws instead of returning Nothing, so callers learn
                ' early that no list is attached.
                If Not m_blnIsRootWeb Then
                    Return m_objList
                End If
                Throw New AreaException(StringTable.DecodeText24934x246())
            End Get
        End Property

        ''' <summary>
        ''' Returns the server connection
        ''' </summary>
        Public ReadOnly Property Context() As ServerConnection
            Get
                Return m_objSite
            End Get
        End Property

        Public ReadOnly Property SiteUrl() As String
            Get
                Return m_strSiteUrl
            End Get
        End Property
        ''' <summary>
        ''' Provides access to the ContentType collection based on Index
        ''' </summary>
        Default Public ReadOnly Property ContentType(ByVal intIndex As Integer) As ContentTypeInfo
            Get
                ' An out-of-range index throws from the inner list; unlike the name lookup,
                ' nothing here catches it.
                Return CType(InnerList(intIndex), ContentTypeInfo)
            End Get
        End Property

        Default Public ReadOnly Property ContentType(ByVal contentTypeName As String) As ContentTypeInfo
            Get
                ' Only the argument is trimmed and the comparison ignores case, so " Document "
                ' matches a stored "document"; with duplicate names the first entry wins. A
                ' Nothing argument throws in Trim, which is logged, and the lookup returns
                ' Nothing.
                Try
                    For Each objContentType As ContentTypeInfo In InnerList
                        If String.Equals(objContentType.Name, contentTypeName.Trim(), StringComparison.InvariantCultureIgnoreCase) Then
                            Return objContentType
                        End If
                    Next
                Catch ex As Exception
                    ' Logs the requested name with the error text; the Return below then gives
                    ' Nothing, the same result as no match.
                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText19372x46(), StringTable.DecodeText612x8(), _
                        New Object() {contentTypeName, ex.Message})
                End Try
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Provides access to the ContentType collection based on Id
        ''' </summary>
        Public Function FindById(ByVal sId As String) As ContentTypeInfo
            ' Same scan as the name indexer but on Id: argument trimmed, case ignored, first match
            ' returned, Nothing on no match or error.
            Try
                For Each objContentType As ContentTypeInfo In InnerList
                    If String.Equals(objContentType.Id, sId.Trim(), StringComparison.InvariantCultureIgnoreCase) Then
                        Return objContentType
                    End If
                Next
            Catch ex As Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText19372x46(), StringTable.DecodeText17866x36(), _
                        New Object() {sId, ex.Message})

            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the source entries whose trimmed name has no case-insensitive match in the
        ''' destination; for example, source {A, B} against destination {a} gives [B]. An error on
        ''' one entry logs and skips only that entry, and an outer error returns whatever was
        ''' collected so far.
        ''' </summary>
        Public Shared Function FindMissing(ByVal sourceCtncollection As ContentTypeCollection, ByVal destinationCtnCollection As ContentTypeCollection) As List(Of ContentTypeInfo)
            Dim resultCollection As List(Of ContentTypeInfo) = Nothing
            Try
                resultCollection = New List(Of ContentTypeInfo)()
                For Each thisContentTypeOfSource As ContentTypeInfo In sourceCtncollection
                    Dim thisContentTypeOfDestination As ContentTypeInfo = Nothing
                    Try
                        ' The destination indexer swallows its own errors and returns Nothing, so
                        ' a lookup that fails there is counted as missing. A source entry with a
                        ' Nothing name throws here instead and is left out.
                        thisContentTypeOfDestination = destinationCtnCollection(thisContentTypeOfSource.Name.Trim())
                        If thisContentTypeOfDestination Is Nothing Then
                            resultCollection.Add(thisContentTypeOfSource)
                        End If

                    Catch ex As Exception
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText19372x46(), StringTable.DecodeText16684x52(), _
                           New Object() {StringTable.DecodeTextItemLabel(), ex.Message})
                    End Try
                Next
            Catch ex As Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText19372x46(), StringTable.DecodeText16684x52(), ex.Message)

            End Try
            Return resultCollection
        End Function

        ''' <summary>
        ''' Assembly-only entry point for adding records; it does no duplicate or Nothing check.
        ''' </summary>
        Friend Sub AddItem(ByVal objContentType As ContentTypeInfo)
            InnerList.Add(objContentType)
        End Sub

        ''' <summary>
        ''' For each record builds a descriptor of its link fields, description and group, then asks
        ''' the RequestCollector for creation text and joins the non-empty results line by line. A
        ''' Nothing input gives an empty string.
        ''' </summary>
        Public Function BuildUpdateCommands(ByVal objContentTypeCollection As List(Of ContentTypeInfo)) As String
            Dim objContentTypeDescriptor As Schema.ContentTypeMethodDescriptor = Nothing
            Dim strResult As New StringBuilder

            If objContentTypeCollection Is Nothing Then
                Return strResult.ToString()
            End If
            Dim blnResult As Boolean = True
            Try
                For Each objContentType As ContentTypeInfo In objContentTypeCollection
                    ' Reset per content type, so every descriptor numbers its link-field methods
                    ' from "1"; fields X, Y, Z become methods "1", "2", "3".
                    Dim intFieldStartIndex As Integer = 1
                    Try
                        ' Reset for each record so a failure on one record does not block command
                        ' output for later ones.
                        blnResult = True
                        objContentTypeDescriptor = New Schema.ContentTypeMethodDescriptor()
                        For Each strFieldName As String In objContentType.LinkFieldNames
                            Dim objLinkFieldSchema As New Schema.ContentTypeLinkFieldSchema(strFieldName)
                            Dim objContentTypeAddLinkFieldSchema As New Schema.ContentTypeMethodSchema(CStr(intFieldStartIndex), objLinkFieldSchema)
                            objContentTypeDescriptor.Methods.Add(objContentTypeAddLinkFieldSchema)
                            intFieldStartIndex = intFieldStartIndex + 1
                        Next
                        objContentTypeDescriptor.ContentTypes.Description = objContentType.Description
                        objContentTypeDescriptor.ContentTypes.Group = objContentType.Group
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText19372x46(), StringTable.DecodeTextGroupMessage(), objContentType.Group)

                    Catch ex As Exception
                        blnResult = False
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText19372x46(), StringTable.DecodeTextGroupMessage(), ex.Message)
                    Finally
                        ' The Finally runs even after a failure, and this flag keeps a half-built
                        ' descriptor from being turned into a command.
                        If blnResult Then
                            Dim strCreateContentTypeCaml As String = String.Empty
                            ' Root-web mode creates a web content type; list mode needs the list's
                            ' ListGuid, which is only set by the list constructor.
                            If (m_blnIsRootWeb) Then
                                strCreateContentTypeCaml = Me.Context.RequestManager.RequestCollector.CreateWebContentType(Me.Context.WebUrl, objContentType.Name, objContentTypeDescriptor)

                            Else
                                strCreateContentTypeCaml = Me.Context.RequestManager.RequestCollector.CreateListContentType(Me.Context.WebUrl, m_objList.ListGuid.ToString(), objContentType.Name, True, objContentTypeDescriptor)
                            End If

                            ' Empty results are dropped so the joined output has no blank lines.
                            If Not String.IsNullOrEmpty(strCreateContentTypeCaml) Then
                                strResult.AppendLine(strCreateContentTypeCaml)
                            End If
                        End If
                    End Try
                Next
            Catch ex As Exception
                blnResult = False
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText19372x46(), StringTable.DecodeTextGroupMessage(), ex.Message)
            End Try

            Return strResult.ToString()
        End Function

        ''' <summary>
        ''' Populates the ContentType collection object model
        ''' </summary>
        Public Sub Load()
            ' Load never clears InnerList, so a second call appends the same content types again.
            If m_blnIsRootWeb Then
                LoadRootWebContentTypes()
            Else
                LoadListContentTypes()
            End If
        End Sub
        ''' <summary>
        ''' Populates the ContentType collection object model
        ''' </summary>
        Private Sub LoadListContentTypes()
            Dim objContentTypeFromListServices As Xml.XmlElement
            Dim objLists As ListManagement.Lists = Nothing
            Try
                ' List content types are only read when the version family is at or above the 2010
                ' family; otherwise the collection stays empty.
                If Me.Context.VersionInfo.VersionFamily >= SPVersionFamily.SharePoint2010 Then
                    objLists = New ListManagement.Lists()
                    ' URL, credentials and forms cookie must all be set on the proxy before the
                    ' first request below.
                    objLists.Url = SharePointSync.SharePointRequestClient.BuildManagementUrl(Me.Context.WebUrl, SharePointSync.SharePointRequestClient.ManagementType.List)
                    objLists.Credentials = Me.Context.RequestManager.Credentials
                    Me.Context.RequestManager.ApplyFormsCookie(objLists)
                    ' This call returns a summary of the list's content types; the full definition
                    ' of each is fetched by name inside the loop.
                    objContentTypeFromListServices = objLists.GetListContentTypes(Me.m_objList.ListGuid.ToString(), StringTable.DecodeText15106x6())
                    Dim iRetrySendingRequest As Integer = 0
                    For Each objContentTypeElem As Xml.XmlElement In objContentTypeFromListServices
                        ' These attribute reads sit outside the inner Try, so an element missing
                        ' either attribute ends loading through the outer handler and keeps the
                        ' entries already added.
                        Dim contentTypeId As String = objContentTypeElem.Attributes.ItemOf(StringTable.DecodeTextIdAttribute()).Value
                        Dim strContentTypeName As String = objContentTypeElem.Attributes.ItemOf(StringTable.DecodeTextNameAttribute()).Value
                        Try
                            Dim objContentType As Xml.XmlElement = objLists.GetListContentType(Me.m_objList.ListGuid.ToString(), strContentTypeName)
                            MyBase.InnerList.Add(New ContentTypeInfo(contentTypeId, strContentTypeName, objContentType))
                        Catch ex As Exception
                            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText19372x46(), StringTable.DecodeText14966x58(), ex.Message)
                            ' After a failed fetch the entry is skipped and the loop waits ten
                            ' seconds before moving on; the counter caps the pauses at four
                            ' failures, after which later failures continue at once.
                            If (iRetrySendingRequest <= 3) Then
                                Thread.Sleep(10000)
                                iRetrySendingRequest = iRetrySendingRequest + 1
                            End If
                        End Try
                    Next
                End If
            Catch ex As Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText19372x46(), StringTable.DecodeText14966x38(), ex.Message)
                ' An outer failure also pauses ten seconds before the method returns.
                Thread.Sleep(10000)
            Finally
                ' Runs on every path, so the service proxy is disposed whether loading succeeded
                ' or failed.
                If Not objLists Is Nothing Then
                    objLists.Dispose()
                    objLists = Nothing
                End If
            End Try
        End Sub
        Private Sub LoadRootWebContentTypes()
            Dim objContentTypeCollectionFromWebService As Xml.XmlElement
            Dim objWebService As WebManagement.Webs = Nothing
            Try
                ' Root-web content types are only read for the 2007 version family; any other
                ' family leaves the collection empty.
                If Me.m_blnIsRootWeb And Me.Context.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2007 Then
                    objWebService = New WebManagement.Webs()
                    objWebService.Url = SharePointSync.SharePointRequestClient.BuildManagementUrl(Me.Context.WebUrl, SharePointSync.SharePointRequestClient.ManagementType.Web)
                    objWebService.Credentials = Me.Context.RequestManager.Credentials
                    Me.Context.RequestManager.ApplyFormsCookie(objWebService)
                    objContentTypeCollectionFromWebService = objWebService.GetContentTypes()
                    For Each objContentTypeItemElem As Xml.XmlElement In objContentTypeCollectionFromWebService
                        Dim strContentTypeId As String = objContentTypeItemElem.Attributes.ItemOf(StringTable.DecodeTextIdAttribute()).Value
                        Dim strContentTypeName As String = objContentTypeItemElem.Attributes.ItemOf(StringTable.DecodeTextNameAttribute()).Value
                        Try
                            ' Same summary-then-detail pattern as list loading, but a failed fetch
                            ' is logged and skipped with no pause.
                            Dim objContentTypeElem As Xml.XmlElement = objWebService.GetContentType(strContentTypeName)
                            MyBase.InnerList.Add(New ContentTypeInfo(strContentTypeId, strContentTypeName, objContentTypeElem))
                        Catch ex As Exception
                            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeTextRootLogSource(), StringTable.DecodeText13632x56(), ex.Message)
                        End Try
                    Next

                End If
            Catch ex As Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeTextRootLogSource(), StringTable.DecodeText12310x36(), ex.Message)
            Finally
                ' Disposes the web service proxy on every path, as the list loader does.
                If Not objWebService Is Nothing Then
                    objWebService.Dispose()
                    objWebService = Nothing
                End If
            End Try
        End Sub

    End Class
End Namespace
