' Represents one SharePoint list item, file or folder for the sync layer. It keeps the item's XML
' row and turns each list field into two values: a display value keyed by field name, and a
' verified value keyed by the hashed field name. It also sends moves, renames, checkouts and field
' updates through the connection's request manager. Data comes in through LoadFromXml, which is
' called by the XML constructor, by the nested ItemCollector during collection, and after a
' successful UpdateFields. FieldValues and InternalValues load lazily, so the first read starts
' collection or a server fetch. ResetStatus (which TryMoveTo also calls) and CheckOut put the
' status back to NotVerified, so the next InternalValues read fetches again.
Imports System.Xml
Imports System.Globalization
Imports System.Web
Imports App.Embedded
Imports Pelvera.Office.SharePoint.Remoting
Imports Pelvera.Office.SharePoint.Remoting.RequestManagement
Imports Pelvera.Office.SharePoint.Remoting.Schema

Namespace App.SharePointFiles

  Partial Public Class RemoteListItem
    Implements SharePointSync.IStatusResettable, SharePointSync.IRemoteItem, IDisposable


    ''' <summary>
    ''' Supplies the connection, field definitions, base type and language for every other member.
    ''' Most properties and LoadFromXml dereference it, so it must be set before any of them run.
    ''' </summary>
    Private mParentLibrary As ListContext
    ''' <summary>
    ''' Built lazily by Parent when empty. TryMoveTo clears it so that it is rebuilt from the new
    ''' URL.
    ''' </summary>
    Private mParentFolder As RemoteItem
    Private mFilesInFolder As ItemCache = Nothing
    ''' <summary>
    ''' Display values keyed by field name. LoadFromXml first adds an entry (Nothing) for every
    ''' field definition and then overwrites it, so a field missing from the XML still has a key
    ''' holding an empty string.
    ''' </summary>
    Private mAttributes As Hashtable = Nothing
    ''' <summary>
    ''' Values keyed by Hashing.KeyHasher.HashKey of the field name, plus a few fixed table keys.
    ''' The table is filled by GetRecordTable in VerifyOnServer and then overwritten per field in
    ''' LoadFromXml.
    ''' </summary>
    Private mVerifiedData As Hashtable = Nothing
    ''' <summary>
    ''' Field writes waiting to be sent, keyed by field name. UpdateFields, BuildUpdateBatch and
    ''' BuildNewBatch turn each key into one XFieldListItem.
    ''' </summary>
    Friend _parameters As Specialized.NameValueCollection
    Private mAttachmentInfo As AttachmentCollector = Nothing

    ''' <summary>
    ''' The XmlNode containing the information about list item / file / folder
    ''' </summary>
    Private mData As XmlElement

    ''' <summary>
    ''' DateTime.MinValue means "not read yet". Created and Modified parse only while the value
    ''' still equals it.
    ''' </summary>
    Private mTimeCreated As DateTime = DateTime.MinValue
    Private mTimeLastModified As DateTime = DateTime.MinValue
    Private mUrl As String = String.Empty
    Private mName As String = String.Empty
    Private mDisplayName As String = String.Empty
    Private mEffectivePermMask As String = String.Empty
    Private mVersion As String = String.Empty
    Private mCreatedBy As String = String.Empty
    Private mLastModifiedBy As String = String.Empty
    ''' <summary>
    ''' Unlike the String.Empty sentinels above, these three use Nothing for "not read yet". An
    ''' exception stores an empty string, which stops further reads.
    ''' </summary>
    Private mFileRef As String = Nothing
    Private mFileDirRef As String = Nothing
    Private mEncodedAbsUrl As String = Nothing
    ''' <summary>
    ''' Set by FieldValues after StartCollecting runs, and cleared only by ResetStatus. The flag is
    ''' set even when collection logged an error, so there is no retry until a reset.
    ''' </summary>
    Private mFieldsCollected As Boolean = False

    ''' <summary>
    ''' Integer of this listitem. Initially, set to 0.
    ''' </summary>
    Private mId As Integer = 0

    ''' <summary>
    ''' NotVerified makes InternalValues replace mVerifiedData and call VerifyOnServer. Verified and
    ''' Error both keep the current table until ResetStatus or CheckOut.
    ''' </summary>
    Private mStatus As RemoteObjectStatus = RemoteObjectStatus.NotVerified
    Private mFieldsAreVerified As Boolean = False
    Private mIsDisposed As Boolean = False

#Region "Constructor"
    ''' <summary>
    ''' Builds an item from a known name and URL. mId is passed to ResolveItemId together with the
    ''' URL and stays 0 unless that call assigns it. No XML is loaded here, so mData stays empty
    ''' until a collection runs LoadFromXml.
    ''' </summary>
    Public Sub New(ByVal itemName As String, ByVal itemUrl As String, ByVal pFolder As RemoteItem, ByVal pLibrary As ListContext)
      Me.mName = itemName
      Me.mUrl = itemUrl
      Me.mParentFolder = pFolder
      Me.mParentLibrary = pLibrary
      ' Initializes the NameValueCollection
      Me._parameters = New Specialized.NameValueCollection
      Me.mParentLibrary.Connection.ResolveItemId(Me.mUrl, Me.mId)
    End Sub

    ''' <summary>
    ''' Builds an item from an XML row. The parent library is assigned before LoadFromXml because
    ''' LoadFromXml reads Connection, ListContext.Fields and InternalValues. ClearNames runs first
    ''' so that name and URL are empty when the row lacks those attributes.
    ''' </summary>
    Friend Sub New(ByVal element As XmlElement, ByVal folder As RemoteItem, ByVal library As ListContext)

      Me.ClearNames()
      Me.mParentFolder = folder
      Me.mParentLibrary = library

      ' Initializes the NameValueCollection
      Me._parameters = New Specialized.NameValueCollection

      Me.LoadFromXml(element)
    End Sub
#End Region

    Public ReadOnly Property Connection() As ServerConnection
      Get
        Return Me.mParentLibrary.Connection
      End Get
    End Property

    Public ReadOnly Property RequestManager() As SharePointSync.SharePointRequestClient Implements SharePointSync.IRemoteItem.RequestManager
      Get
        Return Connection.RequestManager
      End Get
    End Property

    ''' <summary>
    ''' The library that instantiate this ListItem
    ''' </summary>
    Public ReadOnly Property ListContext() As ListContext
      Get
        Return Me.mParentLibrary
      End Get
    End Property

    ''' <summary>
    ''' EntityName / Name of this item. This is the property mentioned by SharePoint admin to identify a ListItem / Document, FileMedia
    ''' </summary>
    Public ReadOnly Property Name() As String
      Get
        Return Me.mName
      End Get
    End Property

    ''' <summary>
    ''' The containing folder for this List Item
    ''' </summary>
    Public ReadOnly Property Parent() As RemoteItem
      Get
        ' The parent folder is built on demand from the URL's parent path, with no parent of its
        ' own, and is cached for later calls.
        If (Me.mParentFolder Is Nothing) Then
          Dim folderUrl As String = SharePointSync.SharePointRequestClient.GetParentUrl(Me.mUrl)
          Me.mParentFolder = New RemoteItem(folderUrl, Nothing, Me.ListContext)
        End If
        Return Me.mParentFolder
      End Get
    End Property

    ''' <summary>
    ''' Display Name in SharePoint
    ''' </summary>
    Public ReadOnly Property DisplayName() As String
      Get
        ' In document libraries the file name is shown. Other lists use the display name read by
        ' LoadFromXml.
        If Me.ListContext.BaseType = SPBaseType.DocumentLibrary Then
          Return Me.mName
        End If
        Return Me.mDisplayName
      End Get
    End Property

    ''' <summary>
    ''' Url of this item
    ''' </summary>
    Public ReadOnly Property RelativePath() As String
      Get
        Return Me.mUrl
      End Get
    End Property

    ''' <summary>
    ''' Actual URL of this item
    ''' </summary>
    Public ReadOnly Property FullUrl() As String
      Get
        ' When WebUrl ends with the list's server-relative URL, that tail is cut at its last
        ' occurrence before mUrl is appended, so the path is not doubled. For example, WebUrl R +
        ' "/sites/a/Docs", list URL "/sites/a/Docs" and mUrl "/sites/a/Docs/x.txt" give R +
        ' "/sites/a/Docs/x.txt". Otherwise mUrl is appended to WebUrl as it is.
        Dim webUrl, listUrl As String
        webUrl = Me.Connection.WebUrl
        listUrl = Me.ListContext.ServerRelativeUrl
        If webUrl.EndsWith(listUrl, True, CultureInfo.InvariantCulture) Then
          Return webUrl.Remove(webUrl.LastIndexOf(listUrl, StringComparison.InvariantCultureIgnoreCase)) + Me.mUrl
        End If
        Return webUrl + Me.mUrl
      End Get
    End Property

    ''' <summary>
    ''' ItemAttributes taken directly from WebService.
    ''' </summary>
    Public ReadOnly Property InternalValues() As Hashtable
      Get
        ' A new table is created and filled from the server whenever the status is NotVerified.
        ' After VerifyOnServer the status is Verified or Error, so later reads return the same
        ' table without another request.
        If (Me.mVerifiedData Is Nothing) Or (mStatus = RemoteObjectStatus.NotVerified) Then
          Me.mVerifiedData = New Hashtable
          Me.VerifyOnServer()
        End If

        Return Me.mVerifiedData
      End Get
    End Property

    ''' <summary>
    ''' Property Attribute. Viewable from sharePoint.Library.ListItems
    ''' </summary>
    Public ReadOnly Property FieldValues() As Hashtable
      Get
        ' The first read runs a full collection, which reloads the item through LoadFromXml and
        ' rebuilds mAttributes. If no collection has filled mAttributes, the result can be
        ' Nothing.
        If Not Me.mFieldsCollected Then
          Me.StartCollecting()
          Me.mFieldsCollected = True
        End If

        Return Me.mAttributes
      End Get
    End Property

    ''' <summary>
    ''' Return the attachments of this listItem.
    ''' </summary>
    Public ReadOnly Property Attachments() As AttachmentCollector
      Get
        ' The collector is created once, and only when the library supports attachments; otherwise
        ' Nothing is returned. It is stored before the request runs, so a request that throws is
        ' logged and the partly filled collector is still returned. RefreshListId clears it so the
        ' next read fetches again.
        Try
          If (Me.mAttachmentInfo Is Nothing) AndAlso Me.mParentLibrary.SupportsAttachments Then
            Me.mAttachmentInfo = New AttachmentCollector(Me)
            Me.RequestManager.ExecuteRequest(RequestType.CollectAttachments, Me.mAttachmentInfo, False)
          End If
        Catch ex As Exception
          LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodeText3596x22(), ex.Message)
        End Try

        Return Me.mAttachmentInfo
      End Get
    End Property

    ''' <summary>
    ''' Access Attribute from the wrapper
    ''' </summary>
    ''' <param name="fieldName">The unmapped column name</param>
    Default Public ReadOnly Property FieldValue(ByVal fieldName As String) As Object
      Get
        ' IIf evaluates its condition, so reading FieldValues here triggers collection when it has
        ' not run yet. An unknown field name returns Nothing from the Hashtable.
        If Me.mAttributes Is Nothing Then
          Me.mAttributes = New Hashtable
          IIf(Me.FieldValues Is Nothing, True, False)
        End If
        Return Me.mAttributes(fieldName)
      End Get
    End Property

    ''' <summary>
    '''  Properties expose from List Service Data Object
    ''' </summary>
    Public ReadOnly Property ItemCache As ItemCache

    ''' <summary>
    ''' Define if this is a ListItem, FileMedia or a folder / Specialize from our interface
    ''' </summary>
    Public ReadOnly Property ObjectType() As RemoteObjectType
      Get
        Dim strReturn As String = String.Empty
        Dim eltType As RemoteObjectType = RemoteObjectType.Unknown

        ' Order of checks: an explicit object-type attribute wins, then a folder attribute, then
        ' the item text, which SharePoint 2003 replaces with the folder text. Any text ending in
        ' the folder suffix is a Folder; everything else is a File in document libraries and a
        ' ListItem elsewhere.
        If (Me.mData.HasAttribute(StringTable.ObjectTypeAttribute())) Then
          strReturn = Me.mData.Attributes(StringTable.ObjectTypeAttribute()).Value
        ElseIf (Me.mData.HasAttribute(StringTable.FolderAttribute())) Then
          strReturn = StringTable.FolderTypeText()
        Else
          strReturn = StringTable.ItemTypeText()
          If Connection.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2003 Then
            strReturn = StringTable.FolderTypeText()
          End If
        End If

        If strReturn.EndsWith(StringTable.FolderTypeSuffix()) Then
          eltType = RemoteObjectType.Folder
        Else
          ' BaseType DocumentLibrary is treated as a file library here and in DisplayName.
          If ListContext.BaseType = SPBaseType.DocumentLibrary Then
            eltType = RemoteObjectType.File
          Else
            eltType = RemoteObjectType.ListItem
          End If
        End If

        Return eltType

      End Get
    End Property

    ''' <summary>
    ''' Used to Identify the id of each listitem
    ''' </summary>
    Public ReadOnly Property ListId() As Integer
      Get
        Return Me.mId
      End Get
    End Property


#Region "Property to access Attribute Directly"
    ''' <summary>
    ''' Time when this listItem is created. 
    ''' </summary>
    Public ReadOnly Property Created() As DateTime
      Get
        ' SharePoint 2003 rows are parsed with the invariant culture as UTC. Other versions use a
        ' different field, parsed with the list's LanguageId culture. A failed TryParse leaves
        ' MinValue, so the next call tries again. An exception stores the current UTC time, which
        ' stops retries.
        If DateTime.Compare(Me.mTimeCreated, DateTime.MinValue) = 0 Then
          Dim attrib As Hashtable = Nothing
          Try
            attrib = Me.FieldValues

            If (Not attrib Is Nothing) Then

              If Connection.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2003 AndAlso attrib.ContainsKey(StringTable.DecodeText10662x36()) Then
                DateTime.TryParse(CStr(attrib(StringTable.DecodeText10662x36())), CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal, Me.mTimeCreated)
              ElseIf attrib.ContainsKey(StringTable.DecodeText9568x14()) Then
                ' Convert timeCreated with the culture of the list
                Dim ci As New CultureInfo(ListContext.LanguageId, False)
                DateTime.TryParse(CStr(attrib(StringTable.DecodeText9568x14())), ci, System.Globalization.DateTimeStyles.None, Me.mTimeCreated)
              End If

            End If

          Catch ex As Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodeText9560x22(), ex.Message)
            mTimeCreated = DateTime.UtcNow
          Finally
            attrib = Nothing
          End Try

        End If

        Return Me.mTimeCreated
      End Get
    End Property

    ''' <summary>
    ''' Time when this item is last modified
    ''' </summary>
    Public ReadOnly Property Modified() As DateTime
      Get

        ' Works the same way as Created, on the last-modified fields: parse on 2003 is
        ' invariant-culture UTC, otherwise it uses the list culture. MinValue means retry, and
        ' UtcNow is stored after an exception.
        If DateTime.Compare(Me.mTimeLastModified, DateTime.MinValue) = 0 Then
          Dim attrib As Hashtable = Nothing
          Try
            attrib = Me.FieldValues

            If (Not attrib Is Nothing) Then

              If Connection.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2003 AndAlso attrib.ContainsKey(StringTable.DecodedText413()) Then
                DateTime.TryParse(CStr(attrib(StringTable.DecodedText413())), CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal, Me.mTimeLastModified)
              ElseIf attrib.ContainsKey(StringTable.DecodedText338()) Then
                Dim ci As New CultureInfo(ListContext.LanguageId, False)
                DateTime.TryParse(CStr(attrib(StringTable.DecodedText338())), ci, DateTimeStyles.None, Me.mTimeLastModified)
              End If

            End If

          Catch ex As Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodeText7726x24(), ex.Message)
            mTimeLastModified = DateTime.UtcNow
          Finally
            attrib = Nothing
          End Try
        End If

        Return Me.mTimeLastModified
      End Get
    End Property

    ''' <summary>
    ''' Person who created this item
    ''' </summary>
    Public ReadOnly Property Author() As String
      Get
        ' An empty string means "not read yet", so an empty or failed result is read again on the
        ' next call. Values that already contain StringTable.DecodedText378() are kept; others are
        ' resolved through ResolveUserName as a display name.
        If Me.mCreatedBy = String.Empty Then
          Dim attrib As Hashtable = Nothing

          Try
            attrib = Me.FieldValues
            If (Not attrib Is Nothing) AndAlso attrib.ContainsKey(StringTable.DecodedText411()) Then

              Me.mCreatedBy = attrib(StringTable.DecodedText411()).ToString()
              If Not Me.mCreatedBy.Contains(StringTable.DecodedText378()) Then
                Me.mCreatedBy = Me.Connection.ResolveUserName(Me.mCreatedBy, UserNameQueryType.DisplayName)
              End If
            End If

          Catch ex As Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodedText411(), ex.Message)
            Me.mCreatedBy = ""
          Finally
            attrib = Nothing
          End Try

        End If

        Return Me.mCreatedBy
      End Get

    End Property

    ''' <summary>
    ''' Person who made the last modification to this item
    ''' </summary>
    Public ReadOnly Property Editor() As String
      Get
        ' Follows the same caching and name-resolution rules as Author, applied to the editor
        ' field.
        If Me.mLastModifiedBy = String.Empty Then
          Dim attrib As Hashtable = Nothing

          Try
            attrib = Me.FieldValues
            If (Not attrib Is Nothing) AndAlso attrib.ContainsKey(StringTable.DecodedText386()) Then

              Me.mLastModifiedBy = attrib(StringTable.DecodedText386()).ToString()

              If Not Me.mLastModifiedBy.Contains(StringTable.DecodedText378()) Then
                Me.mLastModifiedBy = Me.Connection.ResolveUserName(Me.mLastModifiedBy, UserNameQueryType.DisplayName)
              End If

            End If

          Catch ex As Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodeText21320x20(), ex.Message)
            Me.mLastModifiedBy = ""
          Finally
            attrib = Nothing
          End Try

        End If

        Return Me.mLastModifiedBy
      End Get
    End Property

    Public ReadOnly Property Label() As String
      Get
        ' Reads the field behind mFileRef from FieldValues. If the key is missing, the value stays
        ' Nothing and the next call reads again.
        If Me.mFileRef Is Nothing Then
          Dim attrib As Hashtable = Nothing

          Try
            attrib = Me.FieldValues
            If (Not attrib Is Nothing) AndAlso attrib.ContainsKey(StringTable.DecodedText383()) Then
              Me.mFileRef = attrib(StringTable.DecodedText383()).ToString()
            End If
          Catch ex As Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodedText384(), ex.Message)
            Me.mFileRef = ""
          Finally
            attrib = Nothing
          End Try

        End If

        Return Me.mFileRef
      End Get
    End Property

    Public ReadOnly Property Tag() As String
      Get
        ' Reads the FileDirRefField entry on first use. The Nothing-versus-empty rules are the
        ' same as for Label.
        If Me.mFileDirRef Is Nothing Then
          Dim attrib As Hashtable = Nothing

          Try
            attrib = Me.FieldValues
            If (Not attrib Is Nothing) AndAlso attrib.ContainsKey(StringTable.FileDirRefField()) Then
              Me.mFileDirRef = attrib(StringTable.FileDirRefField()).ToString()
            End If
          Catch ex As Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodedText382(), ex.Message)
            Me.mFileDirRef = ""
          Finally
            attrib = Nothing
          End Try

        End If

        Return Me.mFileDirRef
      End Get
    End Property

    ''' <summary>
    ''' IUrl path to retrieve this document from SharePoint.
    ''' </summary>
    Public ReadOnly Property Summary() As String
      Get
        ' Reads the encoded absolute URL field on first use. A missing key keeps Nothing so that
        ' the read is repeated, while an exception stores an empty string.
        If Me.mEncodedAbsUrl Is Nothing Then
          Dim attrib As Hashtable = Nothing

          Try
            attrib = Me.FieldValues
            If (Not attrib Is Nothing) AndAlso attrib.ContainsKey(StringTable.DecodedText381()) Then
              Me.mEncodedAbsUrl = attrib(StringTable.DecodedText381()).ToString()
            End If
          Catch ex As Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodedText382(), ex.Message)
            Me.mEncodedAbsUrl = ""
          Finally
            attrib = Nothing
          End Try
        End If

        Return Me.mEncodedAbsUrl
      End Get
    End Property

#End Region

    ''' <summary>
    ''' Verify whether the fields of this item are verified.
    ''' </summary>
    Public ReadOnly Property IsVerified() As Boolean
      Get
        ' Each read calls VerifyStatus, which can trigger a server fetch through InternalValues or
        ' FieldValues.
        VerifyStatus()
        Return Me.mFieldsAreVerified
      End Get
    End Property

    Public ReadOnly Property Version() As Version
      Get
        ' VerifyStatus may refresh mVersion from the verified data first. One table token is then
        ' removed before parsing.
        VerifyStatus()
        Return VersionParser.Parse(Me.mVersion.Replace(StringTable.DecodeText674x2(), ""))
      End Get
    End Property

    Public Function MoveTo(ByVal destinationUrl As String) As Boolean
      ' Both the current and the target path are made relative to the list before they are posted
      ' against the web URL.
      Return Me.Connection.RequestManager.Authenticator.PostEncodedForm(Me.Connection.WebUrl, Me.ToListRelative(RelativePath), Me.ToListRelative(destinationUrl))
    End Function

    ''' <summary>
    ''' This function switch between two file without altering the properties
    ''' </summary>
    Public Function Rename(ByVal newName As String) As Boolean
      ' Keeps everything up to and including the last separator and swaps the final segment. For
      ' example, a path P + separator + "old.txt" becomes P + separator + newName. A trailing "/"
      ' is trimmed first so that a folder's own name is the segment replaced.
      Dim trimmedUrl As String = Me.RelativePath.TrimEnd("/"c)
      Dim requestItemName As String = trimmedUrl.Substring(0, trimmedUrl.LastIndexOf(StringTable.PathSeparator()) + 1) + newName
      Return Me.MoveTo(requestItemName)
    End Function

    ''' <summary>
    ''' Change the checked out status of this item
    ''' </summary>
    Public Function CheckOut() As Boolean

      ' After a successful call the status is reset, so the next IsVerified or InternalValues read
      ' fetches the changed item state from the server.
      If Me.Connection.RequestManager.Authenticator.CheckOut(Me.Connection.WebUrl, Me.ToListRelative(RelativePath)) Then
        ' CheckoutOut Or CheckIn succeed 
        Me.mStatus = RemoteObjectStatus.NotVerified
        Me.mFieldsAreVerified = False
        Return True
      End If
      Return False
    End Function

    Public Function SetParameter(ByVal key As String, ByVal value As String) As String
      If Me._parameters Is Nothing Then
        Me._parameters = New Specialized.NameValueCollection
      End If
      ' Set replaces any existing value for the key, so each field holds one pending value.
      Me._parameters.Set(key, value)
    End Function

    Public Function RemoveParameter(ByVal key As String)
      If Not (Me._parameters Is Nothing) Then
        Me._parameters.Remove(key)
      End If
    End Function

    Public ReadOnly Property HasParameters() As Object
      Get
        ' True only when the collection exists and has at least one key.
        Return (Not (Me._parameters Is Nothing) AndAlso Me._parameters.Keys.Count > 0)

      End Get
    End Property

    ''' <summary>
    ''' Given the xmlElement, construct a new set of attribute to changeItemProperty on the wire
    ''' </summary>
    Public Function UpdateFields() As Boolean

      ' Sends the pending parameters as one list batch and reloads the item from the server's
      ' reply on success. An item that is not verified is sent as a new item, with the ID field
      ' set to the new-command text. The method returns True or throws AreaException, because
      ' every path that sets returnValue to False reaches the throw at the end.
      Dim xmlUpdateItem As XMethodListItem = New XMethodListItem
      Dim returnValue As Boolean
      Dim returnXmlElement As XmlElement
      Dim errorText As String = String.Empty

      returnValue = True

      Try

        If (Not Me._parameters Is Nothing) Then

          ' The ID field is always added first, so Field.Count is one before any parameter is
          ' added.
          xmlUpdateItem.ID = StringTable.DecodedText421()

          ' create the unique method identifier
          If Me.IsVerified Then
            xmlUpdateItem.Cmd = StringTable.UpdateCommand()
            ' Verified items send their current ID so the server updates that row.
            xmlUpdateItem.Field.Add(New XFieldListItem(StringTable.IdField(), Me.FieldValues(StringTable.IdField())))
          Else
            xmlUpdateItem.Cmd = StringTable.DecodedText422()
            xmlUpdateItem.Field.Add(New XFieldListItem(StringTable.IdField(), StringTable.DecodedText422()))
          End If

          Dim key As String

          ' A parameter that fails to become a field is logged and skipped, and the rest are still
          ' sent.
          For Each key In Me._parameters.Keys
            Try
              xmlUpdateItem.Field.Add(New XFieldListItem(key, Me._parameters(key)))
            Catch ex As Exception
              LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodedText423(), StringTable.DecodeText39502x22(), key, ex.Message)
            End Try
          Next key

        End If

      Catch ex As Exception
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodedText423(), ex.Message)
      End Try

      ' Get the response xml
      ' #Skip this part if there is no Write back fields. 
      If (xmlUpdateItem.Field.Count > 1) Then

        Try
          ' This response XmlElement is the ListData from the Web Service
          returnXmlElement = Me.RequestManager.RequestCollector.ExecuteListBatch(Me.Connection.WebUrl, Me.Parent.FullPath, ListContext.ListGuid.ToString, ListContext.ListVersion, xmlUpdateItem)
          ' If nothing is returned in the response xml,do not process correctly
          If (Not returnXmlElement Is Nothing) Then
            Dim mNode As XmlElement = Nothing
            Dim firstChild As XmlElement = Nothing
            Dim secondChild As XmlElement = Nothing
            Dim lastChild As XmlElement = Nothing

            Dim errId As String
            Dim resource As String

            Try

              ' Get the mNode refer error checking. If it is different from null, continue
              mNode = CType(returnXmlElement.FirstChild, XmlElement)

              If (Not mNode Is Nothing) Then

                ' Get the first and the last child
                firstChild = CType(mNode.FirstChild, XmlElement)
                lastChild = CType(mNode.LastChild, XmlElement)

                ' When either child is missing, returnValue stays True and nothing is reloaded.
                If (firstChild Is Nothing) OrElse (lastChild Is Nothing) Then
                  ' Able to retrieve the mNode / objects but there is not enough data
                Else
                  ' On the success code, the last child holds the updated row. LoadFromXml
                  ' rebuilds names, id and field values from it.
                  If firstChild.InnerText = StringTable.DecodeText38756x20() Then
                    ' Success update a listitem
                    Me.LoadFromXml(lastChild)
                  Else

                    ' failure in updating a listitem for some reason

                    returnValue = False

                    ' The error is reported only when there are exactly two children, an error id
                    ' followed by a resource text. The AreaException thrown here is caught by the
                    ' handler below, which keeps its message as errorText, and the final throw
                    ' raises a new AreaException with that text.
                    secondChild = CType(firstChild.NextSibling(), XmlElement)
                    If Not (secondChild Is Nothing) AndAlso (secondChild Is lastChild) Then

                      errId = firstChild.InnerText()
                      resource = secondChild.InnerText()

                      LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodedText423(), StringTable.DecodeText38354x76(), firstChild.OuterXml)
                      LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodedText423(), StringTable.DecodeText38354x76(), secondChild.OuterXml)
                      Throw New AreaException(String.Format(StringTable.DecodeText36672x18(), resource, errId))

                    End If
                  End If
                End If

              Else
                returnValue = False
                ' error in retrieving prefix:mNode
                errorText = StringTable.DecodeText36188x96()
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodedText423(), StringTable.DecodeText38354x76(), returnXmlElement.OuterXml)
              End If

            Catch ex As Exception
              returnValue = False
              errorText = ex.Message
              LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodedText423(), StringTable.DecodeText44494x32(), returnXmlElement.OuterXml, ex.Message)
            End Try
          End If

        Catch areaEx As AreaException
          ' An AreaException from the outer block is passed through unchanged. Other exceptions
          ' from the batch request become a failed result.
          Throw
        Catch ex As Exception
          returnValue = False
          errorText = StringTable.DecodeText43846x74()
          LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodedText423(), StringTable.DecodeText44494x32(), ex.Message)
        End Try

      Else
        returnValue = True
        errorText = StringTable.DecodeText32122x186()
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodedText423(), StringTable.DecodeText44494x32(), errorText)
      End If

      If Not returnValue Then
        Throw New AreaException(errorText)
      End If

      Return returnValue

    End Function

    ''' <summary>
    ''' Given the xmlelement, construct the BatchXml
    ''' </summary>
    Public Function BuildUpdateBatch(ByVal batchMethod As String) As XmlElement
      Dim batchXml As XBatchListItem = Nothing
      Dim updateItemMethod As XMethodListItem
      Dim returnXml As XmlElement

      updateItemMethod = New XMethodListItem
      returnXml = Nothing

      Try

        ' Returns Nothing unless the item is verified and has a parameter collection. And
        ' evaluates both sides, so IsVerified, and with it VerifyStatus, always runs. Unlike
        ' UpdateFields, no ID field is added; the method carries only the parameter fields.
        If (Me.IsVerified And Not (Me._parameters Is Nothing)) Then
          updateItemMethod.ID = StringTable.DecodedText421()
          updateItemMethod.Cmd = StringTable.UpdateCommand()

          Dim key As String
          For Each key In Me._parameters.Keys
            Try
              updateItemMethod.Field.Add(New XFieldListItem(key, Me._parameters(key)))
            Catch ex As Exception
              LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodedText423(), StringTable.DecodeText39502x22(), key, ex.Message)
            End Try
          Next key

          batchXml = New XBatchListItem()
          batchXml.ListVersion = ListContext.ListVersion
          batchXml.Method() = updateItemMethod
          ' The batch is serialized under the caller's batchMethod name. A serialization failure
          ' is logged and Nothing is returned.
          returnXml = SerializationHelpers.XmlConverter(Of XBatchListItem).ToXmlElement(batchXml, batchMethod)

        End If

      Catch ex As Exception
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodedText423(), ex.Message)
      End Try

      Return returnXml

    End Function

    Public Function BuildNewBatch(ByVal batchMethod As String) As XmlElement
      Dim batchXml As XBatchListItem = Nothing
      Dim updateItemMethod As XMethodListItem
      Dim returnXml As XmlElement

      ' Always builds a new-item batch, even with no parameters, in which case it holds only the
      ' ID field set to the new-command text.
      updateItemMethod = New XMethodListItem
      returnXml = Nothing

      Try
        updateItemMethod.ID = StringTable.DecodedText421()
        updateItemMethod.Cmd = StringTable.DecodedText422()
        updateItemMethod.Field.Add(New XFieldListItem(StringTable.IdField(), StringTable.DecodedText422()))

        If Not (Me._parameters Is Nothing) Then
          Dim key As String
          For Each key In Me._parameters.Keys
            Try
              updateItemMethod.Field.Add(New XFieldListItem(key, Me._parameters(key)))
            Catch ex As Exception
              LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodedText423(), StringTable.DecodeText39502x22(), key, ex.Message)
            End Try
          Next key
        End If

        batchXml = New XBatchListItem()
        batchXml.ListVersion = ListContext.ListVersion
        batchXml.Method() = updateItemMethod
        returnXml = SerializationHelpers.XmlConverter(Of XBatchListItem).ToXmlElement(batchXml, batchMethod)

      Catch ex As Exception
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodeText29006x30(), ex.Message)
      End Try

      Return returnXml
    End Function

    ''' <summary>
    ''' Verify all attributes data that came from sharePoint (If they are not verified yet)
    ''' </summary>
    Friend Sub VerifyOnServer()
      Try
        ' The timestamp records when this attempt started, even if it fails. TimeVerified reports
        ' it only while the status is not NotVerified.
        mTimeVerified = DateTime.Now

        Dim strUrl As String = Me.ToListRelative(RelativePath)

        ' Collect Verified Data
        If (Me.Connection.RequestManager.Authenticator.GetRecordTable(Me.Connection.WebUrl, strUrl, mVerifiedData)) Then
          Me.mStatus = RemoteObjectStatus.Verified
        Else
          Me.mStatus = RemoteObjectStatus.Error
        End If

      Catch ex As Exception
        Me.mStatus = RemoteObjectStatus.Error
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodedText420(), ex.Message)
      End Try
    End Sub

    ''' <summary>
    ''' Collects the property fields of this item
    ''' </summary>
    Friend Sub StartCollecting()

      ' The ItemCollector constructor calls Collect, so creating the object performs the
      ' collection. Its results come back through OnCollect into LoadFromXml, and the reference is
      ' not kept.
      Dim collectFieldsState As RemoteListItem.ItemCollector

      Try

        collectFieldsState = New RemoteListItem.ItemCollector(Me)

      Catch ex As Exception
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodedText389(), ex.Message)
      Finally
        collectFieldsState = Nothing
      End Try

    End Sub

    Friend Shared Function GetKindName(ByVal status As Integer) As String
      ' Maps 0 to 4 onto table texts. Any other value becomes its decimal string, for example 7
      ' gives "7".
      Select Case status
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
          Return CStr(status)
      End Select
    End Function

    Private Sub ClearNames()
      Me.mName = String.Empty
      Me.mUrl = String.Empty

    End Sub

    ''' <summary>
    ''' Rebuilds the item from one XML row: URL, name, display name, permission mask, version and id
    ''' come first, then a display value and a verified value for every field definition. The exact
    ''' attribute names come from StringTable, and the first matching attribute in each group wins.
    ''' </summary>
    Friend Sub LoadFromXml(ByVal element As XmlElement)
      Me.mData = element

      ' Retrieve Item Related information
      If element.HasAttribute(StringTable.DecodedText393()) Then
        Me.mUrl = element.Attributes(StringTable.DecodedText393()).Value
        ' Keeps the text after the first "#" and prefixes the separator, so "abc#Docs/x" becomes
        ' separator + "Docs/x". Without "#", IndexOf gives -1 and the whole value is kept.
        Me.mUrl = StringTable.PathSeparator() + Me.mUrl.Substring(Me.mUrl.IndexOf("#"c) + 1)

      ElseIf element.HasAttribute(StringTable.DecodedText394()) Then
        mUrl = element.Attributes(StringTable.DecodedText394()).Value

      End If

      If element.HasAttribute(StringTable.DecodedText395()) Then
        Me.mName = element.Attributes(StringTable.DecodedText395()).Value
        ' Uses the same "#" rule as the URL, but without adding a separator.
        Me.mName = Me.mName.Substring(Me.mName.IndexOf("#"c) + 1)

      ElseIf element.HasAttribute(StringTable.DecodedText396()) Then
        Me.mName = element.Attributes(StringTable.DecodedText396()).Value

      ElseIf element.HasAttribute(StringTable.DecodedText397()) Then
        Me.mName = element.Attributes(StringTable.DecodedText397()).Value

      End If

      If element.HasAttribute(StringTable.DecodedText398()) Then
        Me.mDisplayName = element.Attributes(StringTable.DecodedText398()).Value
      ElseIf element.HasAttribute(StringTable.DecodedText394()) Then
        Me.mDisplayName = element.Attributes(StringTable.DecodedText394()).Value
      ElseIf element.HasAttribute(StringTable.DecodedText399()) Then
        Me.mDisplayName = element.Attributes(StringTable.DecodedText399()).Value
      End If

      If element.HasAttribute(StringTable.DecodedText400()) Then
        Me.mEffectivePermMask = element.Attributes(StringTable.DecodedText400()).Value
        ' Keeps the text from one character past the start of the table delimiter. If the
        ' delimiter is absent, IndexOf returns -1 and the whole value is kept.
        Me.mEffectivePermMask = Me.mEffectivePermMask.Substring(Me.mEffectivePermMask.IndexOf(StringTable.DecodedText334()) + 1)
      End If

      If element.HasAttribute(StringTable.DecodedText401()) Then
        Me.mVersion = element.Attributes(StringTable.DecodedText401()).Value
      End If

      If element.HasAttribute(StringTable.DecodedText402()) Then
        ' retrieve the mId from the xml
        Me.mId = CType(element.Attributes(StringTable.DecodedText402()).Value, Integer)
      End If

      ' Retrieve and initialize the property data to a known state
      If Me.mAttributes Is Nothing Then
        Me.mAttributes = New Hashtable
      Else
        Me.mAttributes.Clear()
      End If

      ' Reading InternalValues guarantees that mVerifiedData exists, and fetches it from the
      ' server when the status is NotVerified, before the loop writes into it. Later reads in the
      ' loop return the same table because the status is no longer NotVerified.
      Call IIf(Me.InternalValues Is Nothing, True, False)

      If Connection.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2003 Then
        ' SharePoint 2003 URLs are rebuilt from the root folder path, the item id and a table
        ' suffix. This is why mId is read before this step.
        mUrl = ListContext.RootFolder.FullPath + StringTable.PathSeparator() + CStr(Me.mId) + StringTable.ItemUrlSuffix()
      End If

      For Each _mappingItem As FieldDefinition In ListContext.Fields

        Try
          ' compute property based on mapped Internal name
          Dim mappingName As String = System.Web.HttpUtility.HtmlDecode(StringTable.DecodedText403() + _mappingItem.Name)
          Dim mappingNameHash As String = Hashing.KeyHasher.HashKey(_mappingItem.Name)
          Dim rawName As String = System.Web.HttpUtility.HtmlDecode(StringTable.DecodedText403() + _mappingItem.RelationshipDeleteBehavior)

          ' Every defined field gets a key even if parsing fails later, so FieldValue lookups find
          ' an entry.
          If Not Me.mAttributes.ContainsKey(_mappingItem.Name) Then
            Me.mAttributes.Add(_mappingItem.Name, Nothing)
          End If

          If element.HasAttribute(mappingName) Then
            ' retrieve strValue of field from data element
            If mappingName = StringTable.DecodedText404() Then
              Dim strValue As String = element.Attributes(mappingName).Value

              Me.mAttributes(_mappingItem.Name) = Me.ListContext.GetModerationStatusText(CInt(strValue))
              Me.mVerifiedData(mappingNameHash) = Me.ListContext.GetModerationStatusText(CInt(strValue))
              Continue For
            ElseIf mappingName = StringTable.DecodedText401() Then
              Dim strValue As String = element.Attributes(mappingName).Value
              Me.mAttributes(_mappingItem.Name) = strValue
              Me.mVerifiedData(mappingNameHash) = strValue
              Continue For
            End If

            Dim strType As String = _mappingItem.Type

            ' compute needed field
            Dim strInternalValue As String = element.Attributes(mappingName).Value

            Select Case strType

              ' For this type the raw value is stored first. If the verified table already holds a
              ' non-empty value for the field, both listed table texts are replaced by a third,
              ' and that result overwrites both the display and the verified entry.
              Case StringTable.DecodedText405()
                Me.mAttributes(_mappingItem.Name) = strInternalValue

                If Not (Me.InternalValues Is Nothing) Then
                  Dim hashedName As String = Hashing.KeyHasher.HashKey(_mappingItem.Name)
                  If Me.InternalValues.ContainsKey(hashedName) = True Then
                    Dim tmpStr As String = CType(Me.InternalValues(hashedName), String)
                    If tmpStr Is Nothing = False AndAlso tmpStr <> String.Empty Then
                      tmpStr = tmpStr.Replace(StringTable.DecodedText406(), StringTable.DecodedText407())
                      tmpStr = tmpStr.Replace(StringTable.DecodedText408(), StringTable.DecodedText407())
                      Me.InternalValues.Item(hashedName) = tmpStr
                      mAttributes(_mappingItem.Name) = tmpStr
                    End If
                  End If
                End If

              ' Date values: text up to the lookup delimiter is dropped, the rest is parsed as a
              ' timestamp and formatted with the list's culture. On SharePoint 2007 the
              ' last-modified field is also copied to a fixed key.
              Case StringTable.DecodedText344()
                ' Trim the unwanted date time from column
                strInternalValue = RemoteListItem.GetSuffix(strInternalValue)
                Dim dateValue As DateTime = SharePointSync.RemoteApiClient.ParseTimestamp(strInternalValue)
                Dim cInfo As CultureInfo = New CultureInfo(Me.ListContext.LanguageId, False)

                Me.mAttributes(_mappingItem.Name) = dateValue.ToString(cInfo.DateTimeFormat)

                If (Not Me.InternalValues Is Nothing) Then
                  Me.InternalValues.Item(Hashing.KeyHasher.HashKey(_mappingItem.Name)) = dateValue.ToString(cInfo.DateTimeFormat)

                  If Connection.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2007 And _mappingItem.Name.Equals(StringTable.DecodedText338(), StringComparison.InvariantCultureIgnoreCase) Then
                    Me.InternalValues.Item(StringTable.DecodedText356()) = dateValue.ToString(cInfo.DateTimeFormat)
                  End If

                End If

              ' Both types store the value with its leading token removed, in both tables.
              Case StringTable.DecodedText409(), StringTable.DecodedText410()

                Me.mAttributes(_mappingItem.Name) = ListItemInfo.RemoveLeadingToken(strInternalValue)
                Me.mVerifiedData(mappingNameHash) = ListItemInfo.RemoveLeadingToken(strInternalValue)

              ' Text up to the delimiter is always dropped. Only when the field's SchemaTitle is
              ' the date type is the remainder reparsed and stored as a culture-formatted date.
              Case StringTable.DecodedText343()

                ' Strip the time component if present!
                strInternalValue = RemoteListItem.GetSuffix(strInternalValue)

                ' Apply Date and Time format
                Me.mAttributes(_mappingItem.Name) = strInternalValue
                If _mappingItem.SchemaTitle = StringTable.DecodedText344() Then
                  Dim dateValue As DateTime = SharePointSync.RemoteApiClient.ParseTimestamp(strInternalValue)
                  Dim cInfo As CultureInfo = New CultureInfo(Me.ListContext.LanguageId, False)

                  Me.mAttributes(_mappingItem.Name) = dateValue.ToString(cInfo.DateTimeFormat)
                  If Not Me.InternalValues Is Nothing Then
                    Me.InternalValues(Hashing.KeyHasher.HashKey(_mappingItem.Name)) = dateValue.ToString(cInfo.DateTimeFormat)
                  End If

                End If

              ' User values are resolved through ResolveUserName below. On SharePoint 2007 the
              ' editor and author fields are also mirrored to fixed keys in the verified table.
              Case StringTable.UserFieldType()
                strInternalValue = Me.ResolveUserName(strInternalValue)
                Me.mAttributes(_mappingItem.Name) = strInternalValue

                If Not Me.InternalValues Is Nothing Then

                  Me.InternalValues(Hashing.KeyHasher.HashKey(_mappingItem.Name)) = strInternalValue

                  If Connection.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2007 And _mappingItem.Name.Equals(StringTable.DecodedText386(), StringComparison.InvariantCultureIgnoreCase) Then
                    Me.InternalValues(StringTable.DecodedText385()) = strInternalValue
                  End If

                  If Connection.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2007 And _mappingItem.Name.Equals(StringTable.DecodedText411(), StringComparison.InvariantCultureIgnoreCase) Then
                    Me.InternalValues(StringTable.DecodedText412()) = strInternalValue
                  End If

                End If

              ' Every numeric part is replaced by a resolved user name, and parts that are not
              ' numeric are dropped; see ConvertNumericToNames.
              Case StringTable.DecodedText347()
                strInternalValue = Me.ConvertNumericToNames(strInternalValue)
                Me.mAttributes(_mappingItem.Name) = strInternalValue
                If Not Me.InternalValues Is Nothing Then
                  Me.InternalValues(Hashing.KeyHasher.HashKey(_mappingItem.Name)) = strInternalValue
                End If

              ' Lookup values are normalized. On SharePoint 2003 one field is also mirrored to the
              ' same fixed key that the 2007 date branch uses.
              Case StringTable.DecodedText345()
                strInternalValue = ListItemInfo.NormalizeLookup(strInternalValue)

                Me.mAttributes(_mappingItem.Name) = strInternalValue

                If Not Me.InternalValues Is Nothing Then
                  Me.InternalValues(Hashing.KeyHasher.HashKey(_mappingItem.Name)) = strInternalValue

                  If Connection.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2003 And _mappingItem.Name.Equals(StringTable.DecodedText413(), StringComparison.InvariantCultureIgnoreCase) Then
                    Me.InternalValues(StringTable.DecodedText356()) = strInternalValue
                  End If
                End If

              Case StringTable.DecodedText346()
                strInternalValue = ListItemInfo.NormalizeChoices(strInternalValue)
                Me.mAttributes(_mappingItem.Name) = strInternalValue
                If Not Me.InternalValues Is Nothing Then
                  Me.InternalValues(Hashing.KeyHasher.HashKey(_mappingItem.Name)) = strInternalValue
                End If

              ' The display value stays raw. The verified value is read from a second attribute
              ' named after RelationshipDeleteBehavior and stored under that name's hash, and only
              ' when that attribute exists.
              Case StringTable.DecodedText414()
                Me.mAttributes(_mappingItem.Name) = strInternalValue
                If element.HasAttribute(rawName) Then
                  strInternalValue = element.Attributes(rawName).Value
                  Me.mVerifiedData(Hashing.KeyHasher.HashKey(_mappingItem.RelationshipDeleteBehavior)) = strInternalValue
                End If
              ' Other types are stored raw in both tables. The title field is also copied to a
              ' fixed key through InternalValues.
              Case Else

                Me.mAttributes(_mappingItem.Name) = strInternalValue
                Me.mVerifiedData(mappingNameHash) = strInternalValue

                If _mappingItem.Name.Equals(StringTable.TitleField(), StringComparison.InvariantCultureIgnoreCase) Then
                  Me.InternalValues(StringTable.DecodedText342()) = strInternalValue
                End If

            End Select

          Else
            'Empty String
            Me.mAttributes(_mappingItem.Name) = String.Empty
            Me.mVerifiedData(mappingNameHash) = String.Empty
          End If

        Catch ex As Exception
          ' A failure on one field is logged under its name, and the loop moves on to the next
          ' field.
          LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.FieldLoadContext(), _mappingItem.Name, ex.Message)
        End Try

      Next _mappingItem

    End Sub

    Public Shared Function GetSuffix(ByVal strOriginal As String) As String
      ' Returns the text starting two characters past the first delimiter position. With no
      ' delimiter the input is returned unchanged.
      If strOriginal.IndexOf(StringTable.LookupDelimiter()) >= 0 Then
        strOriginal = strOriginal.Substring(strOriginal.IndexOf(StringTable.LookupDelimiter()) + 2)
      End If
      Return strOriginal
    End Function

    Public Shared Function GetPrefix(ByVal strOriginal As String) As String
      ' Returns the text before the first delimiter, or the whole input if no delimiter is
      ' present.
      If strOriginal.IndexOf(StringTable.LookupDelimiter()) >= 0 Then
        strOriginal = strOriginal.Substring(0, strOriginal.IndexOf(StringTable.LookupDelimiter()))
      End If
      Return strOriginal

    End Function

    Public Shared Function RemoveNumericParts(ByVal strInternalValue As String) As String

      Dim strOriginalValue As String = strInternalValue

      Dim mappedValue As Integer
      Dim originalValue As String
      Dim stringToParse(), strItem As String

      ' Splits on the delimiter, dropping empty pieces, and keeps only pieces that do not parse as
      ' integers, each followed by a table separator. For example, pieces "12", "Ann", "7", "Bob"
      ' give "Ann" + s + "Bob" + s. Empty input returns an empty string.
      stringToParse = strOriginalValue.Split(New String() {StringTable.LookupDelimiter()}, StringSplitOptions.RemoveEmptyEntries)
      originalValue = String.Empty

      For Each strItem In stringToParse
        If Integer.TryParse(strItem, mappedValue) = False Then
          originalValue += strItem + StringTable.DecodedText341()
        End If
      Next strItem

      Return originalValue

    End Function

    Public Function ResolveUserName(ByVal strOriginalValue As String) As String
      ' Separate logon name and display name in lookup field
      Dim _toLookup As String = String.Empty
      Dim _individual As String = String.Empty

      ' With no delimiter the prefix and suffix are both the whole value, so the whole value is
      ' sent to ResolveUserName.
      _toLookup = RemoteListItem.GetPrefix(strOriginalValue)
      _individual = RemoteListItem.GetSuffix(strOriginalValue)

      ' The prefix is looked up as a user key, and the suffix is the fallback. A prefix that is
      ' blank or only spaces skips the lookup, and an empty or Nothing lookup result keeps the
      ' suffix.
      If Not (_toLookup.Trim = String.Empty) Then
        ' Resolve By ID
        Dim userName As String = Me.ListContext.Connection.ResolveUserName(_toLookup)
        If Not userName Is Nothing _
          AndAlso userName <> String.Empty Then
          _individual = userName
        End If
      End If

      Return _individual
    End Function

    ''' <summary>
    ''' Convert ID Numbers to friendly name.
    ''' </summary>
    Public Function ConvertNumericToNames(ByVal strOriginalValue As String) As String

      Dim iParse As Integer
      Dim _stringToParse() As String, strItem As String
      Dim userName, returnString As String

      ' This is the reverse of RemoveNumericParts. Only pieces that parse as integers are kept,
      ' each replaced by its resolved user name and a separator. Text pieces and ids that resolve
      ' to nothing are dropped, so "3", "Ann", "9", where 9 does not resolve, give name(3) + s.
      _stringToParse = strOriginalValue.Split(New String() {StringTable.LookupDelimiter()}, StringSplitOptions.RemoveEmptyEntries)
      returnString = String.Empty

      For Each strItem In _stringToParse
        ' Resolve try to parse as ID, if it is not a number that means it is a string
        If Integer.TryParse(strItem, iParse) Then
          ' is an integer
          userName = Me.ListContext.Connection.ResolveUserName(CStr(iParse))
          If Not userName Is Nothing _
            AndAlso userName <> String.Empty Then
            returnString += userName + StringTable.DecodedText341()
          End If
        End If
      Next strItem
      Return returnString
    End Function

    Public Function TryMoveTo(ByVal newFolderURL As String) As Boolean

      Dim returnValue As Boolean = True

      ' Retrieve Item Related information
      Try
        ' Only a target that starts with the separator is accepted. Anything else, including
        ' Nothing or an empty string, returns False after logging.
        If Not String.IsNullOrEmpty(newFolderURL) AndAlso newFolderURL.StartsWith(StringTable.PathSeparator()) Then

          ' New folder URL and Name
          Me.mUrl = newFolderURL
          Me.mName = newFolderURL.Substring(newFolderURL.LastIndexOf(StringTable.PathSeparator()) + 1)

          ' Cached values, verification data and the folder cache are dropped so that nothing from
          ' the old location survives.
          If Not Me.mAttributes Is Nothing Then
            Me.mAttributes.Clear()
            Me.mAttributes = Nothing
          End If

          If Not Me.mVerifiedData Is Nothing Then
            Me.mVerifiedData.Clear()
            Me.mVerifiedData = Nothing
          End If

          ' Release mFilesInFolder
          If Not Me.mFilesInFolder Is Nothing Then
            Me.mFilesInFolder.Dispose()
            Me.mFilesInFolder = Nothing
          End If

          ' The reset must come before RefreshListId. It clears mFieldsCollected and the
          ' NotVerified status, so RefreshListId's reads of FieldValues and IsVerified re-collect
          ' and re-verify against the new URL.
          Me.ResetStatus()

          Me.RefreshListId()

          ' Parent and XML are cleared after the refresh. StartCollecting then runs a collection
          ' directly, without checking mFieldsCollected, and reloads mData through LoadFromXml.
          Me.mParentFolder = Nothing
          Me.mData = Nothing

          Me.StartCollecting()

          ' Leaves the Try block so the failure logging below is skipped and returnValue stays
          ' True.
          Exit Try
        End If

        returnValue = False
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodedText391(), StringTable.DecodedText392())

      Catch ex2 As Exception
        returnValue = False
        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodedText388(), StringTable.DecodedText391(), ex2.Message)
      End Try

      Return returnValue

    End Function

#Region "COM compliance"

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      ' Managed state is released only on the first call with disposing True. The flag is set on
      ' every call, so a call with disposing False also blocks later cleanup.
      If Me.mIsDisposed = False Then

        If disposing Then
          If Not Me.mAttributes Is Nothing Then
            Me.mAttributes.Clear()
            Me.mAttributes = Nothing
          End If

          If Not Me.mVerifiedData Is Nothing Then
            Me.mVerifiedData.Clear()
            Me.mVerifiedData = Nothing
          End If

          If Not Me.mFilesInFolder Is Nothing Then
            Me.mFilesInFolder.Dispose()
            Me.mFilesInFolder = Nothing
          End If

          Me.mParentLibrary = Nothing
          Me.mParentFolder = Nothing
          Me.mData = Nothing
        End If

      End If
      Me.mIsDisposed = True
    End Sub

    ' Visual Basic .NET Code to implement deterministic destruction.
    Public Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub
#End Region


    ''' <summary>
    ''' Method is for reset status of this listitem
    ''' </summary>
    ''' <remarks>Method is used when performing:
    ''' 1. Update Wrapper (to reset the location obj) after changing location
    ''' 2. Detect Changes (to fore reget obj when needed)</remarks>
    Public Sub ResetStatus() Implements SharePointSync.IStatusResettable.ResetStatus
      ' mFieldsAreVerified is left as it is. The next VerifyStatus recomputes it from the fresh
      ' fetch triggered by the NotVerified status.
      Me.mStatus = RemoteObjectStatus.NotVerified
      Me.mFieldsCollected = False
    End Sub

    ''' <summary>
    ''' Set at construction and again by each VerifyOnServer attempt.
    ''' </summary>
    Private mTimeVerified As DateTime = DateTime.Now

    Public ReadOnly Property TimeVerified() As DateTime Implements SharePointSync.IRemoteItem.TimeVerified
      Get
        If mStatus = RemoteObjectStatus.NotVerified Then
          Return DateTime.MinValue
        End If
        Return mTimeVerified
      End Get
    End Property

    Public Sub VerifyStatus() Implements SharePointSync.IStatusResettable.VerifyStatus
      ' On SharePoint 2003 an item counts as verified once field values exist and the id is
      ' non-zero. This branch never sets the flag back to False.
      If Me.Connection.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2003 Then
        If Not Me.FieldValues Is Nothing AndAlso Me.ListId <> 0 Then
          mFieldsAreVerified = True
        End If
      ElseIf Not (Me.InternalValues Is Nothing) AndAlso mStatus <> RemoteObjectStatus.Error Then
        mFieldsAreVerified = True

        If mVerifiedData.ContainsKey(StringTable.DecodedText390()) Then
          Me.mEffectivePermMask = CType(Me.mVerifiedData(StringTable.DecodedText390()), String)
          If mVerifiedData.ContainsKey(StringTable.DecodedText359()) Then
            Me.mVersion = CType(Me.mVerifiedData(StringTable.DecodedText359()), String)
          Else
            Me.mVersion = StringTable.DefaultVersion()
          End If
        End If

      Else
        mFieldsAreVerified = False
      End If
    End Sub

    ''' <summary>
    ''' Leaves an empty collection in every case, so SetParameter and HasParameters always find one.
    ''' </summary>
    Public Sub ClearParameters()
      If Not (_parameters Is Nothing) Then
        _parameters.Clear()
      Else
        _parameters = New Specialized.NameValueCollection
      End If
    End Sub

#Region "FreshData"

    Public Sub RefreshListId()

      ' And evaluates both sides, so FieldValues and IsVerified both run, and either can contact
      ' the server. The id is then taken from the ID field of the collected values.
      If (Not Me.FieldValues Is Nothing) And Me.IsVerified Then
        Me.mId = CType(Me.FieldValues(StringTable.IdField()).ToString, Integer)
      End If
      ' Attachments depend on the item id, so the cached collector is dropped and rebuilt on the
      ' next Attachments read.
      mAttachmentInfo = Nothing
    End Sub

    Private Function ToListRelative(ByVal url As String) As String
      Dim result As String = url
      ' Removes the library's server-relative prefix, ignoring case, and then one leading
      ' separator. For example, with library "/sites/a/Docs", the path "/sites/a/Docs" + separator
      ' + "x.txt" becomes "x.txt".
      If url.StartsWith(ListContext.ServerRelativeUrl, StringComparison.InvariantCultureIgnoreCase) Then
        result = url.Substring(Me.mParentLibrary.ServerRelativeUrl.Length)
      End If
      If result.StartsWith(StringTable.PathSeparator()) Then
        result = result.Substring(1)
      End If
      Return result
    End Function
#End Region

    Partial Friend Class ItemCollector
      Implements SharePointSync.ICollectionLifecycle


      ''' <summary>
      ''' The item that receives loaded rows. Its RelativePath and ListContext describe the
      ''' collection target.
      ''' </summary>
      Private mParentItem As RemoteListItem
      Private mViewQuery As CamlQuery

      ''' <summary>
      ''' Collection starts inside the constructor, so the object is ready only after Collect
      ''' returns.
      ''' </summary>
      Friend Sub New(ByVal listItem As RemoteListItem)
        Me.mParentItem = listItem
        Me.Collect()
      End Sub

      Public Sub OnPrepareCollect() Implements SharePointSync.ICollectionLifecycle.OnPrepareCollect
      End Sub

      Public Sub OnCollect(ByVal result As SharePointSync.ResultBase) Implements SharePointSync.ICollectTarget.OnCollect
        ' The result is cast to RoleXml, so a result of any other type throws here. The element is
        ' loaded straight into the parent item.
        Dim roleResult As SharePointSync.RoleXml = CType(result, SharePointSync.RoleXml)
        Me.mParentItem.LoadFromXml(roleResult.Element)
      End Sub

      Public Sub OnEndCollect(ByVal state As ListItemCollectState) Implements SharePointSync.ICollectionLifecycle.OnEndCollect
      End Sub

      Public ReadOnly Property RelativeUrl() As String Implements SharePointSync.ICollectTarget.RelativeUrl
        Get
          ' Collection is aimed at the item's folder: the path before the last separator, made
          ' list-relative. A path with no separator gives an empty string.
          If Me.mParentItem.RelativePath.LastIndexOf(StringTable.PathSeparator()) > -1 Then
            Dim relativeFolder As String = Me.mParentItem.RelativePath.Substring(0, Me.mParentItem.RelativePath.LastIndexOf(StringTable.PathSeparator()))
            Return Me.mParentItem.ToListRelative(relativeFolder)
          End If
          Return String.Empty
        End Get
      End Property

      Public ReadOnly Property ViewGuid() As System.Guid Implements SharePointSync.ICollectTarget.ViewGuid
        Get
          ' Returns the empty Guid, because Nothing for a value type is its default.
          Return Nothing
        End Get
      End Property

      Public ReadOnly Property ViewQuery() As CamlQuery Implements SharePointSync.ICollectTarget.ViewQuery
        Get
          Return mViewQuery
        End Get
      End Property

      Public ReadOnly Property ListGuid() As System.Guid Implements SharePointSync.ICollectTarget.ListGuid
        Get
          Return Me.mParentItem.ListContext.ListGuid
        End Get
      End Property

      Public ReadOnly Property Url() As String Implements SharePointSync.ICollectTarget.Url
        Get
          Return Me.mParentItem.ListContext.Connection.WebUrl
        End Get
      End Property

      Public ReadOnly Property CollectFolderOnly() As Boolean Implements SharePointSync.ICollectTarget.CollectFolderOnly
        Get
          ' Items are collected as well as folders.
          Return False
        End Get
      End Property
    End Class
  End Class
End Namespace
