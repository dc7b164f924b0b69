' Describes one column of a remote list, built from a definition XML element, and turns incoming
' text into the form written for that column. It checks values against choices, resolves lookup
' and user values, and reports most problems as returned message text. BuildFieldValue is the
' central path: it picks a branch by Type, calls FindChoice, ResolveLookupValue or
' ResolveGroupValue as needed, then applies FallbackValue and formats targetvalue. Lookups are
' answered either from a local XML cache kept by the nested ChangeCollector or from the list web
' service through ListManagement.Lists. IsAccessAllowed and IsRightsAllowed decide once per
' instance whether a cache is used, and SetChangeCollector, SetSecondaryCollector and
' ReleaseCollectors create and drop the collectors in that order.
Imports System.Xml
Imports System.Collections.Specialized
Imports Pelvera.Office.SharePoint.Remoting
Imports Pelvera.Office.SharePoint.Remoting.RequestManagement
Imports Pelvera.Office.SharePoint.Remoting.Schema
Imports SharePointSync
Imports App.Embedded

Namespace App.SharePointFiles
Partial Public Class FieldDefinition
    Implements ICloneable, IRemoteItem, ICopyable(Of FieldDefinition, FieldCreateSchema, FieldCreateSchema)

#Region " Variable "
    ''' <summary>
    ''' Cache for IsAccessAllowed. Once m_AccessChecked is True the property returns m_AccessAllowed
    ''' without any new server call, so a change to the lookup list after the first read is not seen
    ''' by this instance.
    ''' </summary>
    Private m_AccessChecked As Boolean = False
    Private m_AccessAllowed As Boolean = False
    ''' <summary>
    ''' Cache for IsRightsAllowed, kept the same way as the access pair above; both start False and
    ''' are set together on every path through that property.
    ''' </summary>
    Private m_RightsChecked As Boolean = False
    Private m_RightsAllowed As Boolean = False
    ''' <summary>
    ''' Backs both Title and DisplayName; the messages and log lines built in this class quote it
    ''' through either property.
    ''' </summary>
    Private m_Title As String
    Private m_Name As String
    Private m_Type As String
    Private m_StaticName As String
    Private m_Description As String
    Private m_Group As String
    Private m_SchemaTitle As String
    ''' <summary>
    ''' Starts as Guid.Empty and is put back to it by ResetFields; ChangeCollector uses it as the
    ''' second folder level of its cache path.
    ''' </summary>
    Private m_ListGuid As Guid = System.Guid.Empty
    Private m_Sortable As Boolean
    Private m_EnforceUnique As Boolean
    Private m_FromBaseType As Boolean
    Private m_Filterable As Boolean
    Private m_IsWriteOnly As Boolean
    Private m_Required As Boolean
    Private m_ReadOnly As Boolean
    Private m_Indexed As Boolean
    Private m_ShowInDisplayForm As Boolean
    Private m_AllowFillIn As Boolean
    Private m_IsHidden As Boolean
    Private m_AllowsDeletion As Boolean
    Private m_AllowsDuplicates As Boolean
    Private m_DefaultValue As String = String.Empty
    Private m_ValidationFormula As String = String.Empty
    Private m_FillInChoice As Boolean
    ''' <summary>
    ''' Starts as Nothing. FindChoice enumerates it for any non-blank value, so the choice branches
    ''' of BuildFieldValue need it assigned before they receive a non-blank value.
    ''' </summary>
    Private m_Choices As StringCollection = Nothing
    Private m_ListId As String = String.Empty
    Private m_ShowField As String = String.Empty
    ''' <summary>
    ''' Set by the first evaluation of IsAccessAllowed whenever the lookup list holds a column named
    ''' ShowField, even when access ends up not allowed; SetChangeCollector hands it to the
    ''' ChangeCollector it builds.
    ''' </summary>
    Private m_LookupField As FieldDefinition = Nothing
    ''' <summary>
    ''' BuildFieldValue puts this in place of any value that is empty or Nothing after its type
    ''' branch has run.
    ''' </summary>
    Private m_FallbackValue As String = String.Empty
    ''' <summary>
    ''' Kept exactly as passed and exposed through DefinitionXml; both constructors also hand the
    ''' same element to ReadDefinition.
    ''' </summary>
    Private m_DefinitionXml As XmlElement = Nothing
    Private m_OverrideXml As XmlElement = Nothing
    ''' <summary>
    ''' Set by both constructors, from the argument or from the list's Connection; the query methods
    ''' read its VersionInfo to refuse a SharePoint2003 connection.
    ''' </summary>
    Private m_Context As ServerConnection = Nothing
    Private m_List As ListContext = Nothing
    Private m_CreateSchemaXml As String = String.Empty
    Private m_UpdateSchemaXml As String = String.Empty
    Private m_LookupList As String = String.Empty
    Private m_RelationshipDeleteBehavior As String = String.Empty
    ''' <summary>
    ''' Created on the first call of ParseMappings or ParseEncodedMappings and added to on later
    ''' calls, so pairs from several calls accumulate and a key seen twice makes Dictionary.Add
    ''' throw.
    ''' </summary>
    Private m_Mappings As Dictionary(Of String, String) = Nothing
    Private m_SourceFormat As String = String.Empty
    Private m_FormatPattern As String = String.Empty
    Private m_OutputFormat As String = String.Empty
    Private m_RawValue As String = String.Empty
    Private m_HasChoices As Boolean = False
    ''' <summary>
    ''' Holds the same object as m_List when built from a list; the site constructor leaves both
    ''' Nothing. IsAccessAllowed, IsRightsAllowed and ChangeCollector.Initialize read the parent,
    ''' while the query and resolve methods read List.
    ''' </summary>
    Private m_ParentList As ListContext = Nothing
    ''' <summary>
    ''' Collector over the lookup column's list, built by SetChangeCollector; ResolveLookupValue and
    ''' GetFieldValueOrError read from it only while IsAccessAllowed is True and its index file
    ''' exists.
    ''' </summary>
    Private m_ChangeFolder As String = String.Empty
    Private m_ChangeCollector As ChangeCollector
    ''' <summary>
    ''' Collector over this column's own list, built by SetSecondaryCollector and read by
    ''' QueryListItems only while IsRightsAllowed is True and its index file exists.
    ''' </summary>
    Private m_SecondaryFolder As String = String.Empty
    Private m_SecondaryCollector As ChangeCollector
#End Region

#Region " Constructor "

    ''' <summary>
    ''' Built from a site context alone. m_List and m_ParentList stay Nothing, so members that use
    ''' List, ParentList or RequestManager need the list constructor. ResetFields runs first, so
    ''' ReadDefinition starts from empty strings and False flags.
    ''' </summary>
    Friend Sub New(ByVal siteContext As ServerConnection, ByVal definition As XmlElement)
        Me.ResetFields()
        Me.m_Context = siteContext
        Me.m_DefinitionXml = definition
        Me.m_OverrideXml = Nothing
        Me.ReadDefinition(definition)
    End Sub

    ''' <summary>
    ''' list must not be Nothing: its Connection is read right after ResetFields, so a Nothing list
    ''' throws NullReferenceException out of the constructor. m_List and m_ParentList hold the same
    ''' object, and ReadDefinition runs after every field has been stored.
    ''' </summary>
    Friend Sub New(ByVal list As ListContext, ByVal definition As XmlElement, ByVal overrideDefinition As XmlElement)
        Me.ResetFields()
        Me.m_List = list
        Me.m_ParentList = list
        Me.m_Context = Me.m_List.Connection
        Me.m_DefinitionXml = definition
        Me.m_OverrideXml = overrideDefinition
        Me.ReadDefinition(definition)
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Delegates to m_List, so on an instance built from a site context alone this throws
    ''' NullReferenceException; ReleaseCollectors reaches the request collector through it.
    ''' </summary>
    Public ReadOnly Property RequestManager() As SharePointRequestClient Implements IRemoteItem.RequestManager
        Get
            Return Me.m_List.RequestManager
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            Return m_Title
        End Get
    End Property

    ''' <summary>
    ''' Returns the same m_Title as Title; the error texts of BuildFieldValue and the query methods
    ''' name the column through this property.
    ''' </summary>
    Public ReadOnly Property DisplayName() As String
        Get
            Return m_Title
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return m_Description
        End Get
    End Property

    Public ReadOnly Property Group() As String
        Get
            Return m_Group
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    Public ReadOnly Property StaticName() As String
        Get
            Return m_StaticName
        End Get
    End Property

    Public ReadOnly Property IsWriteOnly() As Boolean
        Get
            Return m_IsWriteOnly
        End Get
    End Property

    Public ReadOnly Property AllowsDeletion() As Boolean
        Get
            Return m_AllowsDeletion
        End Get
    End Property

    Public ReadOnly Property AllowsDuplicates() As Boolean
        Get
            Return m_AllowsDuplicates
        End Get
    End Property

    Public ReadOnly Property DefaultValue() As String
        Get
            Return m_DefaultValue
        End Get
    End Property

    Public ReadOnly Property ValidationFormula() As String
        Get
            Return m_ValidationFormula
        End Get
    End Property

    Public ReadOnly Property Required() As Boolean
        Get
            Return m_Required
        End Get
    End Property

    Public ReadOnly Property [ReadOnly]() As Boolean
        Get
            Return m_ReadOnly
        End Get
    End Property

    Public ReadOnly Property IsHidden() As Boolean
        Get
            Return m_IsHidden
        End Get
    End Property

    Public ReadOnly Property Indexed() As Boolean
        Get
            Return m_Indexed
        End Get
    End Property

    Public ReadOnly Property ShowInDisplayForm() As Boolean
        Get
            Return m_ShowInDisplayForm
        End Get
    End Property

    Public ReadOnly Property EnforceUnique() As Boolean
        Get
            Return m_EnforceUnique
        End Get
    End Property

    Public ReadOnly Property Sortable() As Boolean
        Get
            Return m_Sortable
        End Get
    End Property

    Public ReadOnly Property Filterable() As Boolean
        Get
            Return m_Filterable
        End Get
    End Property

    Public ReadOnly Property FromBaseType() As Boolean
        Get
            Return m_FromBaseType
        End Get
    End Property

    Public ReadOnly Property [Type]() As String
        Get
            Return m_Type
        End Get
    End Property

    Public ReadOnly Property ListGuid() As Guid
        Get
            Return m_ListGuid
        End Get
    End Property

    Public ReadOnly Property SchemaTitle() As String
        Get
            Return m_SchemaTitle
        End Get
    End Property

    ''' <summary>
    ''' False when either IsWriteOnly or FromBaseType is set. For example, a column with
    ''' FromBaseType True and IsWriteOnly False is still not creatable.
    ''' </summary>
    Public ReadOnly Property IsCreatable() As Boolean
        Get
            If (Me.IsWriteOnly OrElse Me.FromBaseType) Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Exposes the same collection FindChoice searches; it is Nothing until m_Choices is assigned,
    ''' and GetUpdateSchema reads it from the source column.
    ''' </summary>
    Public ReadOnly Property Choices() As StringCollection
        Get
            Return m_Choices
        End Get
    End Property

    Public ReadOnly Property AllowFillIn() As Boolean
        Get
            Return m_AllowFillIn
        End Get
    End Property

    Public ReadOnly Property HasChoices() As Boolean
        Get
            Return m_HasChoices
        End Get
    End Property

    Public ReadOnly Property FallbackValue() As String
        Get
            Return m_FallbackValue
        End Get
    End Property

    ''' <summary>
    ''' Held as text. Code that needs a Guid converts it, and a malformed value makes both
    ''' IsAccessAllowed and HasValidListId answer False instead of throwing.
    ''' </summary>
    Public ReadOnly Property ListId() As String
        Get
            Return m_ListId
        End Get
    End Property

    ''' <summary>
    ''' The Guid constructor is the test: it throws for an empty ListId or any text not in a Guid
    ''' format, and the catch turns that into False. ResolveIdLookup uses it as its entry check.
    ''' </summary>
    Private ReadOnly Property HasValidListId() As Boolean
        Get
            Dim bvalid As Boolean = True

            Try
                Dim listidvalue As New Guid(Me.m_ListId)

            Catch ex As Exception
                bvalid = False
            End Try

            Return bvalid
        End Get
    End Property

    ''' <summary>
    ''' Names the column on the list given by ListId whose value a lookup matches; IsAccessAllowed,
    ''' ResolveLookupValue, ResolveIdLookup and CheckListItemAccess each need it non-empty.
    ''' </summary>
    Public ReadOnly Property ShowField() As String
        Get
            Return m_ShowField
        End Get
    End Property

    ''' <summary>
    ''' Nothing on an instance built from a site context. The date, lookup and user branches of
    ''' BuildFieldValue and every query and resolve method read settings or the connection from it.
    ''' </summary>
    Public ReadOnly Property List() As ListContext
        Get
            Return m_List
        End Get
    End Property

    Public ReadOnly Property Context() As ServerConnection
        Get
            Return m_Context
        End Get
    End Property

    Public ReadOnly Property DefinitionXml() As XmlElement
        Get
            Return m_DefinitionXml
        End Get
    End Property

    Public ReadOnly Property OverrideXml() As XmlElement
        Get
            Return m_OverrideXml
        End Get
    End Property

    Public ReadOnly Property CreateSchemaXml() As String
        Get
            Return m_CreateSchemaXml
        End Get
    End Property

    Public ReadOnly Property UpdateSchemaXml() As String
        Get
            Return m_UpdateSchemaXml
        End Get
    End Property

    Public ReadOnly Property LookupList() As String
        Get
            Return m_LookupList
        End Get
    End Property

    ''' <summary>
    ''' True only when Type differs from DecodedText414 and LookupList is non-empty. Both operands
    ''' are evaluated because And does not short-circuit, which here only costs the second test.
    ''' </summary>
    Public ReadOnly Property HasLookupList() As Boolean
        Get
            Return Not (Me.Type = StringTable.DecodedText414()) And Not (String.IsNullOrEmpty(Me.m_LookupList))
        End Get
    End Property

    Public ReadOnly Property RelationshipDeleteBehavior() As String
        Get
            Return m_RelationshipDeleteBehavior
        End Get
    End Property

    Public ReadOnly Property ParentList() As ListContext
        Get
            Return m_ParentList
        End Get
    End Property

    Public ReadOnly Property Mappings() As Dictionary(Of String, String)
        Get
            Return m_Mappings
        End Get
    End Property

    ''' <summary>
    ''' The only writable property. BuildFieldValue checks it before AllowFillIn, and either one
    ''' lets an unmatched choice pass through as typed instead of being rejected with a message.
    ''' </summary>
    Public Property FillInChoice() As Boolean
        Get
            Return m_FillInChoice
        End Get
        Set(ByVal Value As Boolean)
            m_FillInChoice = Value
        End Set
    End Property

    Public ReadOnly Property OutputFormat() As String
        Get
            Return m_OutputFormat
        End Get
    End Property

    Public ReadOnly Property SourceFormat() As String
        Get
            Return m_SourceFormat
        End Get
    End Property

    Public ReadOnly Property FormatPattern() As String
        Get
            Return m_FormatPattern
        End Get
    End Property

    Public ReadOnly Property RawValue() As String
        Get
            Return m_RawValue
        End Get
    End Property

    ''' <summary>
    ''' Computed once and then returned from the cached flags; every path, including exceptions,
    ''' marks it checked. It can only be True for a DecodedText345 or DecodedText346 column on a
    ''' SharePoint2010 parent. ListId and ShowField must be set, the lookup list must be in the
    ''' registry, and its ShowField column must exist and not be hidden. ItemCount must also be greater than
    ''' ListViewThreshold on that list; only then is CheckListItemAccess called.
    ''' </summary>
    Public ReadOnly Property IsAccessAllowed() As Boolean
        Get

            ' After the first evaluation every read returns here, so this property runs the
            ' CheckListItemAccess probe at most once per instance.
            If (Me.m_AccessChecked) Then
                Return Me.m_AccessAllowed
            End If

            Try
                ' Other version families and a Nothing parent fall to the final Else and are
                ' cached as not allowed without touching the lookup list.
                If (Not (Me.m_ParentList Is Nothing) AndAlso _
                        Me.m_ParentList.Connection.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2010) Then

                    ' Or evaluates both Type comparisons; any other Type is denied at once, before
                    ' the registry or the lookup list is read.
                    If (Me.Type = StringTable.DecodedText345() Or _
                        Me.Type = StringTable.DecodedText346()) Then

                        If (Not (String.IsNullOrEmpty(Me.ListId)) AndAlso Not (String.IsNullOrEmpty(Me.ShowField))) Then

                            ' The registry is indexed by Guid, and new Guid(ListId) throws for a
                            ' malformed ListId, which the outer catch records as not allowed.
                            Dim registry As ListRegistry = Me.m_ParentList.Connection.Lists
                            Dim lookuplistid As New Guid(Me.ListId)
                            Dim lookuplist As ListContext = registry(lookuplistid)

                            If (lookuplist IsNot Nothing) Then

                                ' Count and threshold come from the lookup list, not from this
                                ' column's own list; IsRightsAllowed reads the same two values
                                ' from the parent list instead.
                                Dim lookupcount As Integer = lookuplist.ItemCount
                                Dim lookupthreshold As Integer = lookuplist.ListViewThreshold
                                ' Fields is indexed by ShowField; a Nothing result means the
                                ' lookup list has no such column and leads to the logged
                                ' not-allowed branch below.
                                Dim lookupfield As FieldDefinition = lookuplist.Fields(Me.ShowField)

                                If (lookupfield IsNot Nothing) Then

                                    Dim lookuphidden As Boolean = lookupfield.IsHidden
                                    Dim display As String = lookupfield.Title
                                    Me.m_LookupField = lookupfield

                                    ' The comparison is strictly greater: a lookup list with
                                    ' ItemCount 5000 and ListViewThreshold 5000 is not allowed,
                                    ' while 5001 items with the same threshold reach the probe.
                                    If (lookuphidden = False AndAlso lookupcount > lookupthreshold) Then

                                        Me.m_AccessChecked = True
                                        Me.m_AccessAllowed = Me.CheckListItemAccess()

                                        ' The log line carries the outcome together with every
                                        ' input of the decision: title, ListId, ShowField, the
                                        ' lookup column's title, its hidden flag, the count and
                                        ' the threshold.
                                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText10298x46(), Me.m_AccessAllowed, Me.Title, Me.ListId, Me.ShowField, display, lookuphidden, lookupcount, lookupthreshold)

                                    Else
                                        Me.m_AccessChecked = True
                                        Me.m_AccessAllowed = False

                                    End If

                                Else
                                    Me.m_AccessChecked = True
                                    Me.m_AccessAllowed = False

                                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText10298x46(), StringTable.DecodeText9316x40(), StringTable.DecodeText47650x78(), Me.ListId, Me.ShowField)

                                End If

                            Else
                                'the lookup list is not available
                                Me.m_AccessChecked = True
                                Me.m_AccessAllowed = False
                            End If
                        Else
                            'lookup information not available
                            Me.m_AccessChecked = True
                            Me.m_AccessAllowed = False
                        End If
                    Else
                        'not a lookup field
                        Me.m_AccessChecked = True
                        Me.m_AccessAllowed = False
                    End If
                Else
                    Me.m_AccessChecked = True
                    Me.m_AccessAllowed = False

                End If
            Catch ex As Exception

                ' Any exception on the way, such as a malformed Guid or a failing ItemCount read,
                ' is logged and cached as not allowed, so the checks themselves raise nothing to
                ' the caller.
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText10298x46(), ex.Message)
                Me.m_AccessChecked = True
                Me.m_AccessAllowed = False
            End Try

            Return Me.m_AccessAllowed

        End Get
    End Property

    ''' <summary>
    ''' Cached like IsAccessAllowed. It needs a ParentList, because a Nothing parent ends in the
    ''' catch as not allowed. It also needs a column that is not hidden and ItemCount greater than ListViewThreshold
    ''' on the parent list; only then is CheckFolderAccess called.
    ''' </summary>
    Public ReadOnly Property IsRightsAllowed() As Boolean
        Get

            ' Cached after the first read exactly as in IsAccessAllowed, so CheckFolderAccess runs
            ' at most once per instance through this property.
            If (Me.m_RightsChecked) Then
                Return Me.m_RightsAllowed
            End If

            Try

                ' There is no version or Type test here, unlike IsAccessAllowed: any visible
                ' column of a parent list above its threshold reaches CheckFolderAccess.
                Dim itemcount As Integer = Me.m_ParentList.ItemCount
                Dim threshold As Integer = Me.m_ParentList.ListViewThreshold

                ' Example: ItemCount 20000 with threshold 5000 and a visible column sends the
                ' probe; a hidden column, or ItemCount 5000 with the same threshold, gives False
                ' without any request.
                If (Me.IsHidden = False AndAlso itemcount > threshold) Then

                    Me.m_RightsChecked = True
                    Me.m_RightsAllowed = Me.CheckFolderAccess()

                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText26286x52(), _
                       Me.m_RightsAllowed, Me.Title, Me.IsHidden, itemcount, threshold)

                Else
                    Me.m_RightsChecked = True
                    Me.m_RightsAllowed = False
                End If

            Catch ex As Exception

                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText26286x52(), ex.Message)
                Me.m_RightsChecked = True
                Me.m_RightsAllowed = False

            End Try

            Return Me.m_RightsAllowed
        End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Uses only Type, Group, DisplayName, FromBaseType and Description; Name, choices and flags
    ''' such as Required are not part of the create schema.
    ''' </summary>
    Public Function GetCreateSchema() As FieldCreateSchema Implements ICopyable(Of FieldDefinition, FieldCreateSchema, FieldCreateSchema).GetCreateSchema
        Return New FieldCreateSchema(Me.Type, Me.Group, Me.DisplayName, Me.FromBaseType, Me.Description)
    End Function

    ''' <summary>
    ''' Name always comes from source. Equivalent also copies DisplayName, Description, Group, Type,
    ''' FromBaseType and the choices of source; DataLossSafe discards that schema and rebuilds it as
    ''' an Equivalent copy; any other copy type returns a schema holding only Name.
    ''' </summary>
    Public Function GetUpdateSchema(ByVal source As FieldDefinition, ByVal copy As RemoteObjectCopyType) As FieldCreateSchema Implements ICopyable(Of FieldDefinition, FieldCreateSchema, FieldCreateSchema).GetUpdateSchema

        Dim schema As New FieldUpdateSchema()
        schema.Name = source.Name

        If (copy = RemoteObjectCopyType.Equivalent) Then
            schema.DisplayName = source.DisplayName
            schema.Description = source.Description
            schema.Group = source.Group
            schema.Type = source.Type
            schema.FromBaseType = source.FromBaseType
            ' source.Choices must not be Nothing here: Cast is called on it directly, so a source
            ' whose choices were never assigned makes this method throw.
            schema.Choices.AddRange(source.Choices.Cast(Of String)())
        ElseIf (copy = RemoteObjectCopyType.DataLossSafe) Then
            ' The recursive call passes Me as source, so the name and every copied value then come
            ' from this instance, not from the source argument.
            schema = GetUpdateSchema(Me, RemoteObjectCopyType.Equivalent)
        End If
        Return schema

    End Function

    ''' <summary>
    ''' Converts one incoming text value for this column and returns the problem text, empty when
    ''' there is none. outval receives the value to report back and is often empty when nothing
    ''' changed. targetvalue receives the value formatted by DecodeText46178x20 from a one-letter
    ''' type marker, an R or W marker and the final value. The Select on Type picks the marker and
    ''' the conversion; afterwards an empty or Nothing value is replaced by FallbackValue. Several
    ''' branches call string methods on value before any test, so a Nothing value can throw to the
    ''' caller.
    ''' </summary>
    Public Function BuildFieldValue(ByVal value As String, ByRef outval As String, ByRef targetvalue As String) As String

        Dim fieldname As String = Me.Name

        Dim message As String = String.Empty
        Dim originalvalue As String = value

        ' Both ByRef outputs are cleared first, so a caller never sees values from an earlier
        ' call, even after the early return in the DecodedText345 branch.
        outval = String.Empty
        targetvalue = String.Empty

        If (String.Compare(StringTable.О(), fieldname, True, Globalization.CultureInfo.InvariantCulture) = 0) Then
            fieldname = StringTable.DecodedText342()
        ElseIf (String.Compare(StringTable.ί(), fieldname, True, Globalization.CultureInfo.InvariantCulture) = 0) Then
            fieldname = StringTable.DecodeText40860x30()
        ElseIf (String.Compare(StringTable.DecodeText7528x30(), fieldname, True, Globalization.CultureInfo.InvariantCulture) = 0) Then
            fieldname = StringTable.DecodeText39454x22()
        End If

        fieldname = KeyHasher.HashKey(fieldname)

        ' markertype is R for a write-only column and W otherwise; it becomes the second argument
        ' of the targetvalue format at the end.
        Dim markertype As Char = IIf(Me.IsWriteOnly, "R"c, "W"c)
        Dim markerval As Char

        Select Case Me.Type

            ' Input is lower-cased and trimmed before matching, so any of the first three texts in
            ' any case becomes DecodedText421 and any of the second three becomes DecodeText740x2.
            ' Text matching neither keeps its original, untrimmed form in value and leaves outval
            ' empty.
            Case StringTable.DecodeText7920x14()
                markerval = "B"c
                Dim inputvalue As String = value.ToLower().Trim()

                Select Case inputvalue

                    Case StringTable.DecodeText25358x6(), StringTable.DecodedText421(), StringTable.DecodeText22308x8()

                        value = StringTable.DecodedText421()
                        outval = value

                    Case StringTable.DecodeText3312x4(), StringTable.DecodeText740x2(), StringTable.DecodeText5412x10()

                        value = StringTable.DecodeText740x2()
                        outval = value

                End Select

            ' Double.TryParse and ToString both use the current culture, so the text is normalised
            ' rather than copied: on an en-US machine 12.50 becomes 12.5 and 1,000 becomes 1000.
            ' Unparsable text is replaced by the same DecodeText740x2 the boolean branch uses,
            ' outval stays empty and a message is set.
            Case StringTable.DecodeText4822x14()

                markerval = "I"c
                Dim ivalue As Double
                If (Double.TryParse(value, ivalue)) Then
                    value = ivalue.ToString()
                    outval = value
                Else
                    value = StringTable.DecodeText740x2()
                    outval = ""

                    message = StringTable.DecodeText54x2() & Me.DisplayName & StringTable.DecodeText4336x36()

                End If

            ' Only the marker and outval are set here; value passes through unchanged into
            ' targetvalue.
            Case StringTable.DecodeText3422x26()
                markerval = "D"c
                outval = value

            ' Three Type values share this branch and the T marker; after the Select,
            ' DecodedText344 alone switches back to the S marker when the value fell back to
            ' FallbackValue.
            Case StringTable.DecodedText344(), StringTable.DecodeText2584x72(), StringTable.DecodeText1144x68()

                markerval = "T"c
                If Not (String.IsNullOrEmpty(value)) Then

                    ' List must be set, since the format and the later List flags are read from
                    ' it; on a site-only instance this line throws NullReferenceException, outside
                    ' the inner Try.
                    Dim formatstring As String = Me.List.ImportDateFormat

                    ' With a blank List.ImportDateFormat the text is parsed in the current culture. Otherwise
                    ' it must match that pattern exactly under the invariant culture. Trim on a
                    ' Nothing pattern throws inside this Try and ends in the catch with an empty
                    ' value.
                    Try
                        Dim dateval As DateTime

                        'try to parse the string to date
                        If formatstring.Trim() = "" Then
                            dateval = DateTime.Parse(value)
                        Else
                            dateval = DateTime.ParseExact(value, formatstring.Trim(), System.Globalization.CultureInfo.InvariantCulture)
                        End If

                        ' When List.ImportDatesAreUtc is False the parsed time is treated as local and shifted
                        ' to UTC. A Kind of Unspecified counts as local, so 10:00 read on a UTC+2
                        ' machine is stored as 08:00.
                        If (Not (Me.List.ImportDatesAreUtc)) Then
                            dateval = dateval.ToUniversalTime()
                        End If

                        ' List.BaseType = DocumentLibrary uses SharePointRequestClient.FormatDateValue. Every other
                        ' value formats with DecodeText10x2 and appends DecodeText6948x2. The same
                        ' BaseType test picks File over ListItem in the query methods.
                        If (Me.List.BaseType = SPBaseType.DocumentLibrary) Then
                            value = SharePointRequestClient.FormatDateValue(dateval)
                        Else
                            value = dateval.ToString(StringTable.DecodeText10x2()) & StringTable.DecodeText6948x2()
                        End If

                    Catch ex As Exception

                        ' On a parse failure the value is cleared, so the fallback value applies
                        ' after the Select. The message carries the exception text and the value
                        ' passed through Hashing.Encode.
                        message = String.Concat(StringTable.DecodeText54x2(), Me.DisplayName, StringTable.DecodeText49360x36(), ex.Message, StringTable.DecodeText14x2(), Hashing.Encode(value))

                        value = String.Empty

                    End Try

                Else

                    'nulls the value (no error)
                    value = String.Empty

                    ' Only while List.AcceptEmptyValues is True does an empty date raise no message; with
                    ' List.AcceptEmptyValues False it is reported.
                    If Not (Me.List.AcceptEmptyValues) Then
                        message = String.Concat(StringTable.DecodeText54x2(), Me.DisplayName, StringTable.DecodeText48724x62())
                    End If
                End If

                ' outval always mirrors the final value in this branch, including the empty value
                ' left by a parse failure or an empty input.
                outval = value

            Case StringTable.DecodeText26002x12()

                markerval = "S"c

                ' For a single choice, a value wrapped in StringTable.Й() at both ends is decoded
                ' by KeyHasher.SplitValues and must hold exactly one entry. A DecodedText341 anywhere
                ' after the first character counts as several values. Both cases leave value empty
                ' and set a message.
                If Not (String.IsNullOrEmpty(value)) Then

                    Dim choicevalue As String = value
                    ' value is cleared before parsing, so every path that does not assign it
                    ' again, such as a wrapped value that splits into two entries, ends empty and
                    ' later takes FallbackValue.
                    value = String.Empty

                    Try

                        'check for encoded multichoice
                        If (choicevalue.StartsWith(StringTable.Й()) And choicevalue.EndsWith(StringTable.Й())) Then

                            Dim fieldarray() As String = KeyHasher.SplitValues(choicevalue)

                            If (Not (fieldarray Is Nothing) And fieldarray.Length > 0) Then

                                If (fieldarray.Length = 1) Then
                                    value = fieldarray(0).Trim()
                                Else
                                    message = StringTable.DecodeText46860x148() & Me.m_Title & StringTable.DecodeText13528x4()
                                End If

                            End If

                        ElseIf (choicevalue.IndexOf(StringTable.DecodedText341()) > 0) Then
                            message = StringTable.DecodeText43512x128() & Me.m_Title & StringTable.DecodeText13528x4()
                        Else
                            value = choicevalue.Trim()
                        End If

                    Catch ex As Exception
                        ' On an exception the raw text, wrapper included, is restored and goes on
                        ' to the choice match below, where it can still pass as fill-in text.
                        value = choicevalue
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText40318x32(), StringTable.DecodeText39700x42(), ex.Message)

                    End Try

                    If (value.Trim() <> String.Empty) Then

                        Dim outchoice As String = String.Empty

                        'check whether the value contains the separator
                        If (value.IndexOf(StringTable.Й(), StringComparison.InvariantCultureIgnoreCase) >= 0) Then
                            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText40318x32(), StringTable.DecodeText28280x284(), Me.DisplayName, value)
                        End If

                        ' FindChoice compares trimmed entries case-insensitively under the
                        ' invariant culture and returns the stored spelling: with choices Red and
                        ' Blue, the input ' red ' is stored and reported as Red.
                        If (Me.FindChoice(Me.m_Choices, value, outchoice)) Then

                            outval = outchoice
                            value = outchoice

                        ElseIf (Me.m_FillInChoice) Then
                            outval = value
                        ElseIf (Me.m_AllowFillIn) Then
                            outval = value
                        Else

                            ' Rejected only when neither FillInChoice nor AllowFillIn is set; the
                            ' message names the value and the column title, and the cleared value
                            ' then takes FallbackValue after the Select.
                            message = String.Concat(StringTable.DecodeText33118x10(), value, StringTable.DecodeText32512x92(), Me.m_Title, StringTable.DecodeText19172x148())

                            value = ""

                        End If

                    End If

                End If

            Case StringTable.DecodeText27884x22()

                markerval = "S"c
                Dim matchedchoice As String = String.Empty
                Dim rejectedchoices As String = String.Empty

                If (Not (value Is Nothing) And Not (value = String.Empty)) Then

                    'get each choice as an collection object
                    Dim choicearr() As String = Nothing

                    ' Unwrapped input is split on the literal ';' character here, unlike the
                    ' lookup and user branches, which split on DecodedText341 and drop empty
                    ' entries.
                    If (value.StartsWith(StringTable.Й()) And value.EndsWith(StringTable.Й())) Then
                        choicearr = KeyHasher.SplitValues(value)
                    Else
                        choicearr = value.Split(";"c)
                    End If

                    ' value is rebuilt from scratch, so parts that are rejected simply drop out of
                    ' the stored result instead of clearing it.
                    value = ""

                    If (choicearr IsNot Nothing) Then

                        ' Each part is matched on its own. Parts that are neither matched nor
                        ' fill-in are gathered in rejectedchoices for one message. The rest
                        ' are appended, each followed by StringTable.Й(). FindChoice accepts an
                        ' empty part, so the empty part from a doubled ';' adds a separator with
                        ' no text.
                        For Each singlechoice As String In choicearr

                            'check whether the value contains the separator
                            If (singlechoice.IndexOf(StringTable.Й(), StringComparison.InvariantCultureIgnoreCase) >= 0) Then
                                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText40318x32(), StringTable.DecodeText26964x296(), Me.DisplayName, singlechoice)
                            End If

                            If (Me.FindChoice(Me.m_Choices, singlechoice, matchedchoice)) Then

                                value = value & matchedchoice.Trim() & StringTable.Й()

                            ElseIf (Me.m_FillInChoice) Then

                                value = value & singlechoice.Trim() & StringTable.Й()

                            ElseIf (Me.m_AllowFillIn) Then

                                value = value & singlechoice.Trim() & StringTable.Й()

                            ElseIf (Not (String.IsNullOrEmpty(singlechoice))) Then

                                rejectedchoices = rejectedchoices & singlechoice & StringTable.DecodeText21258x6()

                            End If

                        Next

                    End If

                    ' All rejected parts go into one message, each followed by DecodeText21258x6;
                    ' the accepted parts are still stored alongside the message.
                    If Not (String.IsNullOrEmpty(rejectedchoices)) Then
                        message = StringTable.DecodeText20986x130() & Me.m_Title & StringTable.DecodeText17566x156() & rejectedchoices
                    End If

                    ' Example: with choices Red and Blue, the input red;Green;blue and no fill-in
                    ' gives Red, StringTable.Й(), Blue, StringTable.Й() before this step;
                    ' StringTable.Й() is then added at the front, and Green is named in the
                    ' message.
                    If (Not (value Is Nothing) And Not (value = String.Empty)) Then

                        If Not (value.StartsWith(StringTable.Й())) Then
                            value = String.Concat(StringTable.Й(), value)
                        End If

                        If Not (value.EndsWith(StringTable.Й())) Then
                            value = value & StringTable.Й()
                        End If

                    End If

                    ' outval is set even when value is unchanged, unlike the lookup and user
                    ' branches, which set it only when the result differs from the original text.
                    outval = value

                End If

            Case StringTable.DecodedText345()

                markerval = "I"c
                ' When DisplayName equals DecodeText14280x8, ignoring case, the method returns at
                ' once: outval and targetvalue stay empty and FallbackValue is not applied.
                If (String.Compare(StringTable.DecodeText14280x8(), Me.DisplayName, True) = 0) Then
                    Return String.Empty
                End If

                ' TrimEnd needs a non-Nothing value; a Nothing value throws here, outside the Try,
                ' and leaves the method.
                If (Not (String.IsNullOrEmpty(value.TrimEnd()))) Then

                    Dim lookupval As String = value
                    Dim lookupparts() As String = Nothing

                    Try

                        If (lookupval.StartsWith(StringTable.Й()) AndAlso lookupval.EndsWith(StringTable.Й())) Then
                            lookupparts = KeyHasher.SplitValues(lookupval)
                        ElseIf (value.IndexOf(StringTable.DecodedText341()) > 0) Then
                            ' Splitting happens only when DecodedText341 appears after the first
                            ' character; a leading one keeps the whole text as a single part.
                            lookupparts = value.Split(New String() {StringTable.DecodedText341()}, StringSplitOptions.RemoveEmptyEntries)
                        Else
                            lookupparts = New String() {lookupval}
                        End If

                        If Not (lookupparts Is Nothing) AndAlso lookupparts.Length > 0 Then

                            ' Only the first part is resolved; extra parts only add a message, so
                            ' of two parts the second is ignored.
                            value = lookupparts(0)
                            If (lookupparts.Length > 1) Then
                                message = StringTable.DecodeText54x2() & Me.DisplayName & StringTable.DecodeText878x154()
                            End If

                        End If

                    Catch ex As Exception

                        ' outval is cleared, but value keeps whatever it held when the exception
                        ' hit and still goes on to resolution below.
                        outval = String.Empty
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText40318x32(), StringTable.DecodedText345(), Me.DisplayName, value, ex.Message)
                    End Try
                End If

                If Not (String.IsNullOrEmpty(value.TrimEnd())) Then

                    ' resolvedvalue starts as the StringTable.Ш() sentinel, and ResolveLookupValue
                    ' replaces it only when it finds the item.
                    Dim resolvedvalue As String = StringTable.Ш()

                    message += Me.ResolveLookupValue(value.TrimEnd(), resolvedvalue)

                    ' Success is decided by the sentinel, not by the returned message. On the
                    ' cached path ResolveLookupValue returns no message and still leaves
                    ' StringTable.Ш() when the key is not found.
                    If (resolvedvalue <> StringTable.Ш()) Then

                        value = resolvedvalue

                    Else

                        If ((message <> String.Empty) AndAlso (Not (message.EndsWith(StringTable.DecodedText407())))) Then
                            message = message & StringTable.DecodedText407()
                        End If

                        ' Unresolved: the column name and the encoded value are appended, with
                        ' DecodedText407 kept as the terminator between messages, and value keeps
                        ' the unresolved text, which then goes into targetvalue.
                        message = String.Concat(message, StringTable.DecodeText54x2(), Me.DisplayName, StringTable.DecodeText10822x48(), Hashing.Encode(value), StringTable.DecodedText407())

                    End If

                    ' outval is set only when resolution changed the text; an input that is
                    ' already equal to the found id leaves outval empty, although targetvalue
                    ' still carries it.
                    If (originalvalue <> value) Then
                        outval = value
                    End If

                ElseIf (Not Me.List.AcceptEmptyValues) Then

                    ' An empty lookup value is reported only when List.AcceptEmptyValues is False.
                    message = String.Concat(message, StringTable.DecodeText54x2(), Me.DisplayName, StringTable.DecodeText10822x48(), Hashing.Encode(value), StringTable.DecodedText407())

                End If

            Case StringTable.DecodedText346()

                markerval = "S"c
                Dim multivaluedoutvalue As String = String.Empty
                Dim multilookup_vals() As String = Nothing

                ' Parts come from KeyHasher.SplitValues when the value is wrapped in StringTable.Й(),
                ' and otherwise from splitting on DecodedText341 with empty entries removed.
                ' Whitespace-only parts survive the split and take the List.AcceptEmptyValues branch.
                If (value.StartsWith(StringTable.Й()) AndAlso value.EndsWith(StringTable.Й())) Then

                    multilookup_vals = KeyHasher.SplitValues(value)

                Else

                    multilookup_vals = value.Split(New String() {StringTable.DecodedText341()}, _
                                                   StringSplitOptions.RemoveEmptyEntries)

                End If

                If Not (multilookup_vals Is Nothing) Then

                    For Each singlelookup As String In multilookup_vals

                        ' Each part starts at the sentinel, so one part's result cannot leak into
                        ' the next part's test.
                        Dim resolvedid As String = StringTable.Ш()

                        If (singlelookup.TrimEnd() <> String.Empty) Then

                            message += Me.ResolveLookupValue(singlelookup.TrimEnd(), resolvedid)

                            If ((message <> String.Empty) AndAlso (Not (message.EndsWith(StringTable.DecodedText407())))) Then
                                message = message & StringTable.DecodedText407()
                            End If

                            If (resolvedid <> StringTable.Ш()) Then
                                ' Each resolved id is wrapped on both sides, so ids a and b give
                                ' StringTable.Й(), a, StringTable.Й(), StringTable.Й(), b,
                                ' StringTable.Й(): two separators between entries rather than the
                                ' one used by the multi-choice branch.
                                multivaluedoutvalue = String.Concat(multivaluedoutvalue, StringTable.Й(), resolvedid, StringTable.Й())
                            Else
                                ' An unresolved part is dropped from the stored value and named in
                                ' the message through its encoded text.
                                message = String.Concat(message, StringTable.DecodeText9858x40(), Hashing.Encode(singlelookup), StringTable.DecodedText407())
                            End If

                        ElseIf Not (Me.List.AcceptEmptyValues) Then

                            message = String.Concat(message, StringTable.DecodeText9858x40(), Hashing.Encode(singlelookup), StringTable.DecodedText407())

                        End If

                    Next

                End If

                If Not (String.IsNullOrEmpty(message)) Then
                    ' The column name header is added once, in front of all collected part
                    ' messages, rather than once per part.
                    message = String.Concat(StringTable.DecodeText54x2(), Me.DisplayName, StringTable.DecodeText878x8(), message)
                End If

                ' value is replaced by the rebuilt ids even when none resolved, so an input whose
                ' parts all fail ends empty and takes FallbackValue.
                value = multivaluedoutvalue
                If (originalvalue <> value) Then
                    outval = value
                End If

            Case StringTable.Ц()

                markerval = "I"c
                If Not (String.IsNullOrEmpty(value.Trim())) Then

                    Dim fieldvalue As String = value
                    Dim userparts() As String = Nothing

                    Try

                        If (fieldvalue.StartsWith(StringTable.Й()) AndAlso fieldvalue.EndsWith(StringTable.Й())) Then
                            userparts = KeyHasher.SplitValues(fieldvalue)
                        ElseIf (value.IndexOf(StringTable.DecodedText341()) > 0) Then
                            userparts = value.Split(New String() {StringTable.DecodedText341()}, StringSplitOptions.RemoveEmptyEntries)
                        Else
                            ' A single unwrapped value is trimmed on both ends here, unlike the
                            ' lookup branch, which only trims the end.
                            userparts = New String() {fieldvalue.Trim()}
                        End If

                        If (userparts IsNot Nothing AndAlso userparts.Length > 0) Then

                            value = userparts(0).Trim()
                            If (userparts.Length > 1) Then
                                message = StringTable.DecodeText54x2() & Me.DisplayName & StringTable.DecodeText8728x150()
                            End If

                        End If

                    Catch ex As Exception
                        outval = String.Empty
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText40318x32(), StringTable.Ц(), Me.DisplayName, value, ex.Message)

                    End Try

                End If

                If Not (String.IsNullOrEmpty(value.Trim())) Then

                    Dim resolvedvalue As String = StringTable.Ш()

                    ' ResolveGroupValue returns its own not-found message; this branch only adds a
                    ' terminator, and on failure value keeps the typed text for targetvalue.
                    message += Me.ResolveGroupValue(value.Trim(), resolvedvalue)

                    If (resolvedvalue <> StringTable.Ш()) Then

                        value = resolvedvalue

                    ElseIf ((message <> String.Empty) AndAlso (Not (message.EndsWith(StringTable.DecodedText407())))) Then

                        message = message & StringTable.DecodedText407()

                    End If

                ElseIf Not (Me.List.AcceptEmptyValues) Then

                    ' With List.AcceptEmptyValues False an empty user value replaces the message
                    ' built so far rather than appending to it.
                    message = String.Concat(StringTable.DecodeText54x2(), Me.DisplayName, StringTable.DecodeText23764x62(), Hashing.Encode(value), StringTable.DecodedText407())

                End If

                If (originalvalue <> value) Then
                    outval = value
                End If

            Case StringTable.DecodedText347()

                markerval = "S"c
                Dim multiuseroutvalue As String = String.Empty
                Dim multiuser_vals() As String = Nothing

                If (value.StartsWith(StringTable.Й()) AndAlso value.EndsWith(StringTable.Й())) Then

                    multiuser_vals = KeyHasher.SplitValues(value)

                Else

                    multiuser_vals = value.Split(New String() {StringTable.DecodedText341()}, _
                                                 StringSplitOptions.RemoveEmptyEntries)

                End If

                If Not (multiuser_vals Is Nothing) Then

                    For Each singleuser As String In multiuser_vals

                        Dim resolvedid As String = StringTable.Ш()

                        If (singleuser.Trim() <> String.Empty) Then

                            message += Me.ResolveGroupValue(singleuser.Trim(), resolvedid)

                            If ((message <> String.Empty) AndAlso (Not (message.EndsWith(StringTable.DecodedText407())))) Then
                                message = message & StringTable.DecodedText407()
                            End If

                            ' Unresolved users are left out of the stored value silently here; the
                            ' message ResolveGroupValue returned already names them.
                            If (resolvedid <> StringTable.Ш()) Then
                                multiuseroutvalue = String.Concat(multiuseroutvalue, StringTable.Й(), resolvedid, StringTable.Й())
                            End If

                        ElseIf Not (Me.List.AcceptEmptyValues) Then

                            ' Blank entries that survive the split are reported only when
                            ' List.AcceptEmptyValues is False, each through its encoded text.
                            message = String.Concat(message, StringTable.DecodeText3368x54(), Hashing.Encode(singleuser), StringTable.DecodedText407())

                        End If

                    Next

                End If

                If Not (String.IsNullOrEmpty(message)) Then
                    message = String.Concat(StringTable.DecodeText54x2(), Me.DisplayName, StringTable.DecodeText878x8(), message)
                End If

                value = multiuseroutvalue
                If (originalvalue <> value) Then
                    outval = value
                End If

            Case StringTable.DecodedText405()

                markerval = "S"c
                ' Every DecodedText408 is replaced by DecodedText407; the same DecodedText405 Type
                ' value marks the entries GetFormatAttribute accepts.
                value = value.Replace(StringTable.DecodedText408(), StringTable.DecodedText407())
                outval = value

            Case StringTable.DecodeText1622x8()
                markerval = "S"c
                ' FormatCalculatedValue returns Object, and an empty input comes back as Nothing;
                ' outval is then cleared after the Select and FallbackValue takes its place.
                value = FormatCalculatedValue(value)
                outval = value

            Case StringTable.DecodeText1554x10()
                markerval = "S"c
                ' FormatComputedValue returns an empty string for an empty input, so the fallback
                ' applies in the same way.
                value = FormatComputedValue(value)
                outval = value

            Case StringTable.DecodeText1032x6()
                markerval = "S"c
                ' Accepted only when the text starts with DecodeText5142x14 or DecodeText30488x16,
                ' ignoring case. Other text is cleared with the DecodeText1032x78 message and a
                ' blank input is cleared silently; both cleared cases then take FallbackValue.
                If (String.IsNullOrEmpty(value.Trim())) Then
                    outval = String.Empty
                    value = String.Empty
                    message = ""
                ElseIf (value.StartsWith(StringTable.DecodeText5142x14(), StringComparison.InvariantCultureIgnoreCase) Or _
                        value.StartsWith(StringTable.DecodeText30488x16(), StringComparison.InvariantCultureIgnoreCase)) Then
                    outval = value
                Else
                    outval = String.Empty
                    value = String.Empty
                    message = StringTable.DecodeText1032x78()
                End If

            Case StringTable.DecodeText3702x8()
                markerval = "S"c
                outval = value
                ' Longer text is cut to its first 255 characters: a 300-character value stores
                ' characters 0 to 254, and outval reports the cut text.
                If (value.Length > 255) Then
                    Try
                        outval = value.Substring(0, 255)
                        value = outval
                    Catch ex As Exception
                        outval = value
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText40318x32(), StringTable.DecodeText3702x8(), StringTable.DecodeText49300x60(), ex.Message)
                    End Try
                End If

            Case StringTable.DecodeText15856x34()
                markerval = "S"c
                ' Text is cut before the last DecodeText15174x2; text without it passes unchanged.
                ' Only the last occurrence counts, so with two occurrences the first one stays in
                ' the result.
                If (value.Contains(StringTable.DecodeText15174x2())) Then
                    value = value.Substring(0, value.LastIndexOf(StringTable.DecodeText15174x2()))
                End If
                outval = value

            Case StringTable.DecodeText47070x44()
                markerval = "S"c
                Dim mulvalue As String = String.Empty
                Dim multichoicevals() As String = Nothing
                ' Empty parts are removed by the split, and parts that are only whitespace are
                ' skipped by the test below.
                multichoicevals = value.Split(New String() {StringTable.DecodedText341()}, StringSplitOptions.RemoveEmptyEntries)
                If Not (multichoicevals Is Nothing) Then
                    For Each sing As String In multichoicevals
                        If Not (String.IsNullOrEmpty(sing.Trim())) Then
                            If sing.Contains(StringTable.DecodeText15174x2()) Then
                                sing = sing.Substring(0, sing.LastIndexOf(StringTable.DecodeText15174x2()))
                            End If
                            ' Each part is put in front of the parts seen so far, so the output
                            ' order is reversed: parts P1 then P2 give P2, DecodedText341, P1,
                            ' DecodedText341 before trimming.
                            mulvalue = String.Concat(sing, StringTable.DecodedText341(), mulvalue)
                        End If
                    Next

                End If
                ' TrimEnd removes trailing ';' characters only; it does not strip DecodedText341
                ' as such.
                value = mulvalue.TrimEnd(New Char() {";"c})
                If (originalvalue <> value) Then
                    outval = value
                End If

            Case Else
                ' Any other Type passes through unchanged with the S marker, and outval mirrors
                ' it.
                markerval = "S"c
                outval = value
        End Select

        If (outval Is Nothing) Then
            outval = String.Empty
        End If

        ' Applies to every branch that left value empty, including rejected choices, lookup and
        ' user inputs whose parts all failed, and failed date parses. For DecodedText344 the
        ' marker changes to S, so such a date is written with the string marker and the fallback
        ' text.
        If (value Is Nothing OrElse value = String.Empty) Then
            value = Me.FallbackValue
            If (Me.Type = StringTable.DecodedText344()) Then
                markerval = "S"c
            End If
        End If

        If Not (value Is Nothing) Then
            ' Format arguments are markerval, markertype and value, in that order; targetvalue
            ' stays empty only if value is still Nothing after the fallback.
            targetvalue = String.Format(StringTable.DecodeText46178x20(), markerval, markertype, value)
        End If

        Return message
    End Function

    ''' <summary>
    ''' Wraps the trimmed value, passed through Hashing.Encode, between DecodeText45340x18 and
    ''' StringTable.ο(). A value already starting with DecodeText45340x10, ignoring case, is
    ''' returned trimmed, so it is not wrapped twice. Empty or Nothing input returns an empty
    ''' string, and an exception is logged and returns the trimmed text.
    ''' </summary>
    Private Function FormatComputedValue(ByVal value As String) As Object

        Dim markedvalue As String = String.Empty

        If Not (String.IsNullOrEmpty(value)) Then

            markedvalue = value.Trim()

            Try
                'check for marking value
                If (Not (markedvalue.StartsWith(StringTable.DecodeText45340x10(), StringComparison.InvariantCultureIgnoreCase))) Then

                    markedvalue = String.Concat(StringTable.DecodeText45340x18(), _
                                                  Hashing.Encode(value.Trim()), _
                                                  StringTable.ο())

                End If

            Catch ex As Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText44692x40(), value, ex.Message)
            End Try

        End If

        Return markedvalue
    End Function

    ''' <summary>
    ''' Builds DecodeText43786x16, the encoded trimmed value, DecodeText714x2, a last segment and
    ''' DecodeText43920x8. A value already starting with DecodeText43786x6 and ending with
    ''' DecodeText43920x8 is returned trimmed. An exception is logged and returns the trimmed input.
    ''' Empty or Nothing input reaches no Return and yields Nothing.
    ''' </summary>
    Private Function FormatCalculatedValue(ByVal value As String) As Object

        Dim markedvalue As String = String.Empty

        If Not (String.IsNullOrEmpty(value)) Then

            markedvalue = value.Trim()

            Try

                'check whether the value is already marked
                If Not (markedvalue.StartsWith(StringTable.DecodeText43786x6(), StringComparison.InvariantCultureIgnoreCase) And _
                    markedvalue.EndsWith(StringTable.DecodeText43920x8(), StringComparison.InvariantCultureIgnoreCase)) Then

                    Dim lastpart As String = value.Trim()

                    ' The last segment is the text after the final StringTable.ν(). A value X,
                    ' StringTable.ν(), Y gives Y, while a value ending in StringTable.ν() or
                    ' lacking it keeps the whole trimmed text.
                    If (Not lastpart.EndsWith(StringTable.ν()) And lastpart.LastIndexOf(StringTable.ν()) > -1) Then

                        lastpart = lastpart.Substring(lastpart.LastIndexOf(StringTable.ν()) + 1)

                    End If

                    markedvalue = String.Concat(StringTable.DecodeText43786x16(), Hashing.Encode(value.Trim()), _
                                                  StringTable.DecodeText714x2(), lastpart, StringTable.DecodeText43920x8())

                End If

            Catch ex As Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText43070x38(), value, ex.Message)
            End Try

            Return markedvalue

        End If

    End Function

    ''' <summary>
    ''' Returns True with the stored, trimmed spelling in retvalue when an entry matches value after
    ''' trimming, ignoring case under the invariant culture. A blank value counts as found and comes
    ''' back empty, which lets blank parts of a multi-choice input through. With no match it returns
    ''' False and retvalue holds the trimmed input. listcollection must not be Nothing for a
    ''' non-blank value, as its enumerator is taken without a test.
    ''' </summary>
    Private Function FindChoice(ByVal listcollection As StringCollection, ByVal value As String, ByRef retvalue As String) As Boolean
        Dim outvalue As Boolean = False

        value = value.Trim()
        retvalue = value

        If (String.IsNullOrEmpty(value)) Then
            retvalue = value
            outvalue = True
        Else

            Dim sing As String
            Dim collenumrator As StringEnumerator = listcollection.GetEnumerator()

            While (collenumrator.MoveNext())

                sing = collenumrator.Current

                If (String.Compare(sing.Trim(), value, True, Globalization.CultureInfo.InvariantCulture) = 0) Then
                    'value is found on the list
                    retvalue = sing.Trim()
                    outvalue = True
                    ' The first match wins, so entries differing only in case or surrounding
                    ' spaces all map to the earliest one.
                    Exit While
                End If
            End While
        End If
        Return outvalue

    End Function

    ''' <summary>
    ''' Returns the trimmed text after the first occurrence of DecodedText378, skipping one
    ''' character from its start; a value that lacks it or ends with it is returned trimmed in full.
    ''' With two occurrences the result still holds the second, so only the part before the first is
    ''' dropped. defaultval must not be Nothing.
    ''' </summary>
    Public Shared Function StripToLastSegment(ByVal defaultval As String) As String

        defaultval = defaultval.Trim()

        If (defaultval.Contains(StringTable.DecodedText378()) AndAlso Not (defaultval.EndsWith(StringTable.DecodedText378()))) Then
            Return defaultval.Substring(defaultval.IndexOf(StringTable.DecodedText378()) + 1)
        End If

        Return defaultval
    End Function

    ''' <summary>
    ''' For the Type values DecodeText26002x12, DecodeText27884x22, DecodedText345 and
    ''' DecodedText346, text not already wrapped in StringTable.Й() but holding DecodedText341
    ''' anywhere, even at the first position, is wrapped with StringTable.Й() in front and
    ''' DecodeText42410x6 behind. Everything else comes back unchanged. A Nothing value of those
    ''' types throws inside the Try and is returned as Nothing after logging.
    ''' </summary>
    Public Function NormalizeLookupValue(ByVal value As String) As String

        Dim markvalue As String = value

        Try

            Select Case Me.Type
                Case StringTable.DecodeText26002x12(), StringTable.DecodeText27884x22(), StringTable.DecodedText345(), StringTable.DecodedText346()

                    If (value.StartsWith(StringTable.Й()) AndAlso value.EndsWith(StringTable.Й())) Then
                        markvalue = value
                    ElseIf (value.IndexOf(StringTable.DecodedText341()) >= 0) Then
                        markvalue = String.Concat(StringTable.Й(), value, StringTable.DecodeText42410x6())
                    Else
                        markvalue = value
                    End If

                Case Else

                    markvalue = value

            End Select

        Catch ex As Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText41668x22(), ex.Message)
        End Try

        Return markvalue
    End Function

    ''' <summary>
    ''' IsAccessAllowed must be evaluated before the m_LookupField test, because its first
    ''' evaluation is what assigns m_LookupField. cachefolder becomes the cache root folder of the
    ''' collector.
    ''' </summary>
    Public Sub SetChangeCollector(ByVal cachefolder As String)
        Try
            If (Me.IsAccessAllowed AndAlso Not (Me.m_LookupField Is Nothing)) Then
                Me.m_ChangeFolder = cachefolder
                ' A second call replaces m_ChangeCollector without closing the old collector's
                ' writers or releasing its tracking entry.
                Me.m_ChangeCollector = New ChangeCollector(Me.m_LookupField, cachefolder)
            End If

        Catch ex As Exception
            ' Failures, including any that escape the collector's constructor, are only logged,
            ' and m_ChangeCollector keeps its earlier value.
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText10064x36(), ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' The collector caches this column's own list, and cachefolder is its cache root folder.
    ''' Without IsRightsAllowed the collector stays Nothing, and QueryListItems uses the web
    ''' service.
    ''' </summary>
    Public Sub SetSecondaryCollector(ByVal cachefolder As String)
        Try
            If (Me.IsRightsAllowed) Then

                Me.m_SecondaryFolder = cachefolder
                ' The collector gets this column itself, so its cache sits under the parent list's
                ' Guid and this column's ListGuid.
                Me.m_SecondaryCollector = New ChangeCollector(Me, cachefolder)

            Else
                'could not accept the field for lookup
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText40434x42(), StringTable.DecodeText39524x176())

            End If

        Catch ex As Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText40434x42(), ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Each collector is first unregistered through ReleaseEntry with its CollectionId, then its writers
    ''' are closed and the reference dropped. Afterwards ResolveLookupValue and QueryListItems go to
    ''' the web service, and GetFieldValueOrError reports an error. The cache files stay on disk.
    ''' </summary>
    Public Function ReleaseCollectors() As Object
        ' clear any lookup/filter queries in the field

        Try
            If Not (Me.m_ChangeCollector Is Nothing) Then
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText35588x40(), StringTable.DecodeText2926x74())

                ' ReleaseEntry gets the id from BeginTracking; a collector that never matched its
                ' filter still holds Guid.Empty here.
                Me.RequestManager.RequestCollector.ReleaseEntry(Me.m_ChangeCollector.CollectionId)

                Me.m_ChangeCollector.CloseWriters()
                Me.m_ChangeCollector = Nothing

            End If

            If Not (Me.m_SecondaryCollector Is Nothing) Then
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText35588x40(), StringTable.DecodeText1268x80())

                ' The secondary collector is released the same way; an exception in the first
                ' block skips this one, since both share one Try.
                Me.RequestManager.RequestCollector.ReleaseEntry(Me.m_SecondaryCollector.CollectionId)

                Me.m_SecondaryCollector.CloseWriters()
                Me.m_SecondaryCollector = Nothing

            End If

        Catch ex As Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText35588x40(), ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Leaves m_Choices, m_Mappings, the XML elements, the context, the collectors and the access
    ''' caches as they are; both constructors call it before assigning anything else.
    ''' </summary>
    Private Sub ResetFields()
        Me.m_StaticName = String.Empty
        Me.m_Description = String.Empty
        Me.m_Name = String.Empty
        Me.m_Title = String.Empty
        Me.m_Type = String.Empty
        Me.m_SchemaTitle = String.Empty
        Me.m_FallbackValue = String.Empty
        Me.m_ListId = String.Empty
        Me.m_ShowField = String.Empty
        Me.m_DefaultValue = String.Empty
        Me.m_ValidationFormula = String.Empty
        Me.m_ListGuid = System.Guid.Empty
        Me.m_Sortable = False
        Me.m_Filterable = False
        Me.m_FromBaseType = False
        Me.m_EnforceUnique = False
        Me.m_IsWriteOnly = False
        Me.m_AllowsDeletion = False
        Me.m_AllowsDuplicates = False
        Me.m_Required = False
        Me.m_ReadOnly = False
        Me.m_IsHidden = False
        Me.m_Indexed = False
        Me.m_ShowInDisplayForm = False
        Me.m_AllowFillIn = False
        Me.m_FillInChoice = False
    End Sub

    ''' <summary>
    ''' Splits keycol and valuecol on ':' with empty entries removed and pairs them by position;
    ''' pairs are added only when both lists are non-empty and equally long. Example: a:b:c with
    ''' 1:2:3 adds a to 1, b to 2 and c to 3, while a::b with 1:2:3 gives two keys against three
    ''' values and adds nothing. A key already present makes Add throw; the catch logs it and keeps
    ''' the pairs added before.
    ''' </summary>
    Private Sub ParseMappings(ByVal keycol As String, ByVal valuecol As String)
        Dim keycol_vals() As String = Nothing
        Dim valuecol_vals() As String = Nothing

        Try

            If (Not (String.IsNullOrEmpty(keycol))) Then
                keycol_vals = keycol.Split(New Char() {":"c}, StringSplitOptions.RemoveEmptyEntries)
            End If

            If Not (String.IsNullOrEmpty(valuecol)) Then
                valuecol_vals = valuecol.Split(New Char() {":"c}, StringSplitOptions.RemoveEmptyEntries)
            End If

            ' The dictionary is created even when no pair is added, so Mappings is never Nothing
            ' after either parse method has run.
            If (Me.m_Mappings Is Nothing) Then
                Me.m_Mappings = New Dictionary(Of String, String)
            End If

            If Not (keycol_vals Is Nothing) And Not (valuecol_vals Is Nothing) Then

                If ((keycol_vals.Length > 0) And (keycol_vals.Length = valuecol_vals.Length) And (keycol_vals.Length > 0)) Then

                    For c As Integer = 0 To keycol_vals.Length - 1
                        Me.m_Mappings.Add(keycol_vals(c), valuecol_vals(c))
                    Next

                End If

            End If

        Catch ex As Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText11396x42(), ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' URL-decodes the text and reads a length-prefixed list: the text one position after the start
    ''' of the last DecodeText14x2 is an integer headerlength, the first headerlength minus one
    ''' characters hold space-separated part lengths, and the body runs from position headerlength
    ''' to the marker. Each length counts one trailing character that is dropped. Example: header 4
    ''' 3, one spare character, body abc?de?, marker at position 11 and 4 at position 12 give body
    ''' length 7 and parts abc and de. Errors are logged and the parts read so far returned.
    ''' </summary>
    Private Function SplitEncodedValues(ByVal query As String) As String()
        Dim result As New List(Of String)
        Dim decoded As String
        Dim encodedtag As String
        Dim totallength As Integer
        Dim partlength As Integer
        Dim bodylength As Integer
        Dim lengths() As String
        Dim headerlength As Integer
        Dim offset As Integer
        Dim header As String
        Dim body As String
        Dim markerindex As Integer
        Dim index As Integer

        Try

            encodedtag = query.Trim()
            decoded = System.Web.HttpUtility.UrlDecode(encodedtag)

            markerindex = 0
            totallength = 0
            headerlength = 0

            ' Without the marker markerindex stays 0, so the whole decoded text must parse as the
            ' integer and bodylength stays 0.
            If (decoded.Contains(StringTable.DecodeText14x2())) Then
                markerindex = decoded.LastIndexOf(StringTable.DecodeText14x2()) + 1
            End If

            totallength = decoded.Length

            If (totallength >= markerindex) Then
                'just after the marker
                headerlength = Integer.Parse(decoded.Substring(markerindex).Trim())
            End If

            header = String.Empty
            If (headerlength >= 1) Then
                header = decoded.Substring(0, headerlength - 1).Trim()
            End If

            lengths = header.Split(" "c)

            bodylength = 0
            If (markerindex >= 1) AndAlso (markerindex - 1 >= headerlength) Then
                bodylength = markerindex - 1 - headerlength
            End If

            body = decoded.Substring(headerlength, bodylength).Trim()

            offset = 0
            partlength = 0

            For index = 0 To lengths.Length - 1

                If Not (String.IsNullOrEmpty(lengths(index))) Then

                    partlength = Integer.Parse(lengths(index))

                    If (partlength >= 1) Then
                        ' Insert at index assumes every earlier entry added one part. An empty
                        ' entry from a doubled space, or a length below 1, adds nothing, so a
                        ' later Insert lands past the end, throws and ends the loop with the parts
                        ' read so far.
                        result.Insert(index, body.Substring(offset, partlength - 1).Trim())
                    End If

                    offset = offset + partlength

                End If

            Next

        Catch ex As Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText10536x58(), ex.Message)

        End Try

        Return result.ToArray()

    End Function

    ''' <summary>
    ''' Same pairing rules as ParseMappings, but both lists come from SplitEncodedValues and each
    ''' key is URL-encoded before it is stored, so Mappings must be searched with the URL-encoded
    ''' form of a key.
    ''' </summary>
    Private Sub ParseEncodedMappings(ByVal keycol As String, ByVal valuecol As String)

        Dim keycol_vals() As String = Nothing
        Dim valuecol_vals() As String = Nothing
        Dim index As Integer
        Dim encodedkey As String

        Try

            If (Not (String.IsNullOrEmpty(keycol))) Then
                keycol_vals = Me.SplitEncodedValues(keycol)
            End If

            If Not (String.IsNullOrEmpty(valuecol)) Then
                valuecol_vals = Me.SplitEncodedValues(valuecol)
            End If

            If (Me.m_Mappings Is Nothing) Then
                Me.m_Mappings = New Dictionary(Of String, String)
            End If

            If Not (keycol_vals Is Nothing) And Not (valuecol_vals Is Nothing) Then

                If ((keycol_vals.Length > 0) And (keycol_vals.Length = valuecol_vals.Length) And (keycol_vals.Length > 0)) Then

                    For index = 0 To keycol_vals.Length - 1

                        If Not (keycol_vals(index) Is Nothing) AndAlso _
                            Not (valuecol_vals(index) Is Nothing) Then

                            encodedkey = System.Web.HttpUtility.UrlEncode(keycol_vals(index).ToString())
                            Me.m_Mappings.Add(encodedkey, valuecol_vals(index))

                        End If

                    Next

                End If

            End If

        Catch ex As Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText11396x42(), ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Scans the children of the first DecodeText4136x12 element and returns the ά attribute of the
    ''' first child whose Ϊ attribute is DecodedText405 and whose Ϋ attribute equals mark; empty
    ''' when none matches. There is no Try: a schema without that element, a child that is not an
    ''' element, or a child lacking Ϊ or Ϋ makes it throw to the caller.
    ''' </summary>
    Private Function GetFormatAttribute(ByVal mark As String, ByVal fieldschema As XmlElement) As String
        Dim attrvalue As String = String.Empty

        For Each fele As XmlElement In fieldschema.GetElementsByTagName(StringTable.DecodeText4136x12())(0)

            Dim marktypevalue As String = fele.Attributes(StringTable.Ϊ()).Value
            Dim field_mark_id As String = fele.Attributes(StringTable.Ϋ()).Value

            If (marktypevalue = StringTable.DecodedText405() AndAlso field_mark_id = mark) Then
                'attribute found
                attrvalue = fele.Attributes(StringTable.ά()).Value
                Exit For
            End If
        Next

        Return attrvalue

    End Function

    ''' <summary>
    ''' Returns an empty string, not Nothing, when the attribute is absent, and the attribute's text
    ''' otherwise, which may itself be empty.
    ''' </summary>
    Private Function GetAttributeValue(ByVal attribute As String, ByVal fieldschema As XmlElement) As String

        Dim attrvalue As String = String.Empty

        If fieldschema.HasAttribute(attribute) Then

            attrvalue = fieldschema.Attributes(attribute).Value

        End If

        Return attrvalue

    End Function

    ''' <summary>
    ''' Boolean.TryParse accepts True or False in any case with surrounding spaces; anything else,
    ''' such as 1 or yes, and a missing attribute all give False.
    ''' </summary>
    Private Function GetBooleanAttribute(ByVal attribute As String, ByVal fieldschema As XmlElement) As Boolean
        Dim attrvalue As Boolean
        attrvalue = False

        Try

            If fieldschema.HasAttribute(attribute) Then
                Dim attrValueString As String

                attrValueString = fieldschema.Attributes(attribute).Value

                If Not (Boolean.TryParse(attrValueString, attrvalue)) Then
                    attrvalue = False
                End If

            End If

        Catch ex As Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText9136x52(), attribute, ex.Message)
        End Try
        Return attrvalue
    End Function

    ''' <summary>
    ''' Looks up uniquekey in the lookup cache and returns the found text through value; the return
    ''' is an error text only when the cache cannot be used. value starts as StringTable.Ш() and
    ''' stays so on a miss, with no message. On a first miss the collector is asked to collect for
    ''' that key; if it is then marked complete, value becomes CachedUrl, the Path recorded at the
    ''' first match, otherwise the cache is read again.
    ''' </summary>
    Public Function GetFieldValueOrError(ByVal uniquekey As String, ByRef value As String) As String
        'this method will not throw exception - callers care

        Dim message As String = String.Empty

        value = StringTable.Ш()

        If (Me.IsAccessAllowed AndAlso Not Me.m_ChangeCollector Is Nothing AndAlso Me.m_ChangeCollector.HasCacheFile) Then

            value = Me.m_ChangeCollector.ReadCachedTitle(uniquekey)

            If value = StringTable.Ш() Then

                'the field may not have been set up; explicitly start collecting for the key
                Me.m_ChangeCollector.StartCollection(uniquekey)

                If Me.m_ChangeCollector.IsCollectionComplete Then
                    value = Me.m_ChangeCollector.CachedUrl
                Else
                    value = Me.m_ChangeCollector.ReadCachedTitle(uniquekey)
                End If

            End If

        Else
            ' The message quotes the column name and uniquekey; value is left as the sentinel, so
            ' a caller can tell this case apart only through the returned text.
            message = String.Concat(StringTable.DecodeText7558x60(), Me.DisplayName, StringTable.DecodeText6644x6(), uniquekey, StringTable.DecodeText6348x66())

        End If

        Return message

    End Function

    ''' <summary>
    ''' Finds the lookup item whose ShowField column equals value and returns its DecodedText402
    ''' attribute through lookupid; that stays StringTable.Ш() when nothing is found. The
    ''' return is the error text: empty on success, and also empty on a plain cache miss. Paths are
    ''' tried in order: an empty ListId or ShowField is an error, a ready cache comes next, and only
    ''' then the list web service.
    ''' </summary>
    Friend Function ResolveLookupValue(ByVal value As String, ByRef lookupid As String) As String

        'this method will not throw exception - callers care

        Dim errortext As String = String.Empty
        Dim encodedvalue As String = String.Empty
        Dim lists As ListManagement.Lists = Nothing

        Dim xmldoc As XmlDocument = Nothing
        Dim resultxmldoc As XmlDocument = Nothing
        Dim querynode As XmlNode = Nothing
        Dim fieldsnode As XmlNode = Nothing
        Dim optionsnode As XmlNode = Nothing
        Dim resultnode As XmlNode = Nothing

        lookupid = StringTable.Ш()

        Try

            If (String.IsNullOrEmpty(Me.ListId) OrElse String.IsNullOrEmpty(Me.ShowField)) Then
                ' With no ListId or ShowField no lookup is possible; the sentinel is kept and only the
                ' message is returned.
                errortext = String.Concat(StringTable.DecodeText7558x60(), Me.DisplayName, StringTable.DecodeText6644x6(), value, StringTable.DecodeText6348x66())

            ElseIf (Me.IsAccessAllowed AndAlso Not Me.m_ChangeCollector Is Nothing AndAlso Me.m_ChangeCollector.HasCacheFile) Then

                'the lookup items are cached; find the corresponding key
                lookupid = Me.m_ChangeCollector.ReadCachedTitle(value)

                ' Unlike GetFieldValueOrError, a miss here is followed only by a second cache read
                ' after collecting, never by CachedUrl.
                If (lookupid = StringTable.Ш()) Then
                    Me.m_ChangeCollector.StartCollection(value)
                    lookupid = Me.m_ChangeCollector.ReadCachedTitle(value)
                End If

            Else

                xmldoc = New XmlDocument()
                resultxmldoc = New XmlDocument()
                ' HTML-encoding lets characters such as < and & sit inside the query's InnerXml
                ' without breaking the fragment.
                encodedvalue = System.Web.HttpUtility.HtmlEncode(value)

                querynode = xmldoc.CreateElement(StringTable.ΐ())
                ' ShowField fills the same slot of the query that CheckFolderAccess fills with Name.
                querynode.InnerXml = String.Concat(StringTable.DecodeText11798x54(), Me.ShowField, _
                                                StringTable.DecodeText3668x46(), _
                                                encodedvalue, _
                                                StringTable.σ())

                fieldsnode = xmldoc.CreateElement(StringTable.ў())
                ' The fixed view fields and options are the same ones CheckListItemAccess sends,
                ' so both requests differ only in the compared value.
                fieldsnode.InnerXml = StringTable.DecodeText1510x44()

                optionsnode = xmldoc.CreateElement(StringTable.DecodeText682x24())
                optionsnode.InnerXml = StringTable.DecodeText16934x190()

                lists = New ListManagement.Lists()
                ' The service address is the site's WebUrl plus DecodeText12008x40, and
                ' credentials and the forms cookie come from the connection's request manager;
                ' every web service call in this class repeats this setup.
                lists.Url = String.Concat(Me.List.Connection.WebUrl, StringTable.DecodeText12008x40())
                lists.Credentials = Me.List.Connection.RequestManager.Credentials

                Me.List.Connection.RequestManager.ApplyFormsCookie(lists)

                ' Arguments follow GetListItems of the list web service: list name, view name,
                ' query, view fields, row limit, query options and web id. The list here is
                ' ListId, the lookup list, not this column's own list.
                resultnode = lists.GetListItems(Me.ListId, _
                                                Nothing, _
                                                querynode, _
                                                fieldsnode, _
                                                StringTable.DecodedText421(), _
                                                optionsnode, _
                                                Nothing)

                ' The response node is prefixed with DecodeText9760x78 before loading, and the
                ' rows are the children of its DecodeText35630x14 element; every query method
                ' reads the response this way.
                resultxmldoc.LoadXml(StringTable.DecodeText9760x78() & resultnode.OuterXml)

                Dim datanode As XmlElement = resultxmldoc.DocumentElement(StringTable.DecodeText35630x14())
                For Each sitem As XmlElement In datanode.ChildNodes

                    ' Only the first row is read. With no rows lookupid keeps the sentinel and
                    ' errortext stays empty, which is the silent miss BuildFieldValue detects
                    ' through the sentinel.
                    lookupid = sitem.Attributes(StringTable.DecodedText402()).Value
                    Exit For

                Next

            End If

        Catch ex2 As Web.Services.Protocols.SoapException

            'check for error messages
            errortext = String.Concat(ex2.Detail.InnerText, StringTable.DecodeText52x4(), Me.DisplayName, StringTable.DecodeText6644x6(), value, StringTable.DecodeText878x4())

            ' A SOAP fault's detail text leads the message, followed by the column name and the
            ' value; lookupid keeps the sentinel in both catches.
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText46092x38(), errortext)

        Catch ex As Exception
            errortext = String.Concat(ex.Message, StringTable.DecodeText52x4(), Me.DisplayName, StringTable.DecodeText6644x6(), value, StringTable.DecodeText878x4())
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText46092x38(), errortext)

        Finally

            ' lists is disposed on every path through Finally; the XML locals are only cleared.
            If (lists IsNot Nothing) Then
                lists.Dispose()
                lists = Nothing
            End If

            xmldoc = Nothing
            resultxmldoc = Nothing
            fieldsnode = Nothing
            optionsnode = Nothing
            querynode = Nothing
            resultnode = Nothing

        End Try

        Return errortext
    End Function

    ''' <summary>
    ''' Looks up items of this column's own list whose Name column matches value and returns them as
    ''' ResultItems; outstr receives the error text, empty on success. With IsRightsAllowed and a
    ''' cache file, the secondary collector answers with exactly one item, which may be empty on a
    ''' miss. Otherwise the list web service is queried and every returned row becomes an item. A
    ''' SharePoint2003 connection or a Nothing List gives an empty list and a message.
    ''' </summary>
    Friend Function QueryListItems(ByVal value As String, ByVal fileextension As String, ByRef outstr As String) As List(Of ResultItem)

        Dim encodedvalue As String = String.Empty
        Dim resultitem As ResultItem = New ResultItem()
        Dim results As New List(Of ResultItem)
        Dim objtype As String
        Dim lists As ListManagement.Lists = Nothing

        Dim querynode As XmlNode = Nothing
        Dim optionsnode As XmlNode = Nothing
        Dim fileref As String
        Dim xmldoc As XmlDocument = Nothing
        Dim resultxmldoc As XmlDocument = Nothing
        Dim resultnode As XmlNode = Nothing
        Dim fieldsnode As XmlNode = Nothing

        Try

            outstr = String.Empty
            fileref = String.Empty
            objtype = String.Empty

            If Not (Me.List Is Nothing) Then

                ' The AreaException thrown here is caught by the general catch below, which turns
                ' it into outstr, so nothing leaves the method.
                If (Me.Context.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2003) Then
                    Throw New AreaException(StringTable.DecodeText44844x152())
                End If

                If (Me.IsRightsAllowed AndAlso Not (Me.m_SecondaryCollector Is Nothing) AndAlso Me.m_SecondaryCollector.HasCacheFile) Then

                    'use the cached items of the field
                    resultitem = Me.m_SecondaryCollector.ReadCachedResult(value)

                    Dim cachemiss As Boolean = False

                    Try
                        ' In Visual Basic a Nothing Name compares equal to String.Empty, so the
                        ' default ResultItem from a failed cache read also counts as a miss.
                        cachemiss = (resultitem.Name = String.Empty)
                    Catch ex As Exception
                        cachemiss = True
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText41338x50(), StringTable.DecodeText23826x30(), ex.Message)
                    End Try

                    Try
                        If (cachemiss) Then

                            'the field may not have been set up; explicitly start collecting for the key
                            Me.m_SecondaryCollector.StartCollection(value)
                            resultitem = Me.m_SecondaryCollector.ReadCachedResult(value)
                            ' The item read after collecting is added even when it is still empty,
                            ' so callers need to test its Name.
                            results.Add(resultitem)

                        Else

                            results.Add(resultitem)

                        End If
                    Catch ex As Exception
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText41338x50(), ex.Message)

                    End Try

                Else

                    xmldoc = New XmlDocument()
                    resultxmldoc = New XmlDocument()

                    Dim caml_operator As String = StringTable.DecodeText2412x4()

                    ' A value wrapped in DecodeText10508x2 on both sides picks DecodeText30980x16,
                    ' a trailing one picks DecodeText6576x20, and any other value
                    ' DecodeText2412x4; every DecodeText10508x2 is then removed before the value
                    ' is encoded.
                    If (value.StartsWith(StringTable.DecodeText10508x2()) And value.EndsWith(StringTable.DecodeText10508x2())) Then
                        caml_operator = StringTable.DecodeText30980x16()
                    ElseIf (value.EndsWith(StringTable.DecodeText10508x2())) Then
                        caml_operator = StringTable.DecodeText6576x20()
                    Else
                        caml_operator = StringTable.DecodeText2412x4()
                    End If

                    value = value.Replace(StringTable.DecodeText10508x2(), "")
                    encodedvalue = System.Web.HttpUtility.HtmlEncode(value)

                    querynode = xmldoc.CreateElement(StringTable.ΐ())
                    ' caml_operator appears twice, opening and closing the comparison element,
                    ' around this column's Name and the encoded value.
                    querynode.InnerXml = String.Concat(StringTable.DecodeText11798x16(), caml_operator, StringTable.DecodeText11818x34(), Me.Name, _
                                                    StringTable.DecodeText3668x46(), encodedvalue, _
                                                    StringTable.DecodeText2392x20(), caml_operator, _
                                                    StringTable.DecodeText2416x18())

                    fieldsnode = xmldoc.CreateElement(StringTable.ў())
                    fieldsnode.InnerXml = StringTable.DecodeText36936x210()
                    optionsnode = xmldoc.CreateElement(StringTable.DecodeText682x24())

                    ' A non-empty fileextension is placed in the options between
                    ' DecodeText32682x206 and DecodeText6686x18; otherwise the fixed
                    ' DecodeText16934x190 options are used.
                    If (String.IsNullOrEmpty(fileextension)) Then
                        optionsnode.InnerXml = StringTable.DecodeText16934x190()
                    Else
                        optionsnode.InnerXml = String.Concat(StringTable.DecodeText32682x206(), fileextension, StringTable.DecodeText6686x18())
                    End If

                    lists = New ListManagement.Lists()
                    lists.Url = String.Concat(Me.List.Connection.WebUrl, StringTable.DecodeText12008x40())
                    lists.Credentials = Me.List.Connection.RequestManager.Credentials

                    Me.List.Connection.RequestManager.ApplyFormsCookie(lists)
                    ' This list's own Guid is queried, with DecodeText29036x6 as the row limit
                    ' rather than the DecodedText421 used by the single-item query methods.
                    resultnode = lists.GetListItems(Me.List.ListGuid.ToString(), _
                                                    Nothing, _
                                                    querynode, _
                                                    fieldsnode, _
                                                    StringTable.DecodeText29036x6(), _
                                                    optionsnode, _
                                                    Nothing)

                    resultxmldoc.LoadXml(StringTable.DecodeText9760x78() & resultnode.OuterXml)

                    Dim datanode As XmlElement = resultxmldoc.DocumentElement(StringTable.DecodeText35630x14())
                    For Each sitem As XmlElement In datanode.ChildNodes

                        Try

                            If (sitem.HasAttribute(StringTable.DecodedText393())) Then

                                ' fileref keeps the text after the first DecodedText334, prefixed
                                ' with StringTable.ν(). It is declared outside the loop, so a row
                                ' without DecodedText393 reuses the previous row's reference.
                                fileref = sitem.Attributes(StringTable.DecodedText393()).Value

                                fileref = String.Concat(StringTable.ν(), _
                                fileref.Substring(fileref.IndexOf(StringTable.DecodedText334()) + 1))

                            End If

                            ' The object type is the ό attribute when present, StringTable.ώ()
                            ' when only ύ is present, and StringTable.Ё() otherwise. A type ending
                            ' in StringTable.Ђ() is a folder; otherwise List.BaseType = DocumentLibrary means a file
                            ' and any other value a list item.
                            If (sitem.HasAttribute(StringTable.ό())) Then

                                objtype = sitem.Attributes(StringTable.ό()).Value

                            ElseIf (sitem.HasAttribute(StringTable.ύ())) Then

                                objtype = StringTable.ώ()

                            Else

                                objtype = StringTable.Ё()

                            End If

                            ' A new ResultItem is made per row, unlike the single-item query
                            ' methods, which fill one item and stop after the first row.
                            resultitem = New ResultItem()
                            resultitem.Name = fileref

                            'decide whether the item is a folder, a file or a list item
                            If (objtype.EndsWith(StringTable.Ђ())) Then
                                resultitem.ObjectType = RemoteObjectType.Folder

                            ElseIf (Me.List.BaseType = SPBaseType.DocumentLibrary) Then
                                resultitem.ObjectType = RemoteObjectType.File

                            Else
                                resultitem.ObjectType = RemoteObjectType.ListItem

                            End If

                            results.Add(resultitem)

                        Catch ex As Exception
                            ' A failing row overwrites outstr with its exception text and the loop
                            ' goes on, so outstr holds the last row error while the rows that
                            ' succeeded stay in the list.
                            outstr = ex.Message

                        End Try

                    Next

                End If

            Else

                outstr = String.Concat(StringTable.DecodeText28564x172(), Me.DisplayName, StringTable.DecodeText6644x6(), value, StringTable.DecodeText878x4())

            End If

        Catch ex2 As Web.Services.Protocols.SoapException

            'check for error messages
            outstr = String.Concat(ex2.Detail.InnerText, StringTable.DecodeText52x4(), Me.DisplayName, StringTable.DecodeText6644x6(), value, StringTable.DecodeText878x4())

            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText24778x56(), outstr)

        Catch ex As Exception
            outstr = String.Concat(ex.Message, StringTable.DecodeText52x4(), Me.DisplayName, StringTable.DecodeText6644x6(), value, StringTable.DecodeText878x4())
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText24778x56(), outstr)

        Finally

            If (lists IsNot Nothing) Then
                lists.Dispose()
                lists = Nothing
            End If

            xmldoc = Nothing
            resultxmldoc = Nothing
            fieldsnode = Nothing
            optionsnode = Nothing
            querynode = Nothing
            resultnode = Nothing

        End Try

        Return results

    End Function

    ''' <summary>
    ''' Sends the same query shape as ResolveLookupValue's web path, but against this column's own
    ''' list and its Name column, and returns only the first row as one ResultItem. scope adds
    ''' DecodeText17046x78 for RecursiveAll, DecodeText30796x72 for Recursive and DecodeText18534x72
    ''' for FilesOnly; any other scope adds nothing. With no rows, or on any error, the default
    ''' ResultItem with Name Nothing is returned and outstr explains errors.
    ''' </summary>
    Friend Function QueryListItemByScope(ByVal value As String, ByVal fileextension As String, ByVal scope As SPViewScope, ByRef outstr As String) As ResultItem

        Dim encodedvalue As String = String.Empty
        Dim resultitem As ResultItem = New ResultItem()
        Dim objtype As String
        Dim lists As ListManagement.Lists = Nothing

        Dim querynode As XmlNode = Nothing
        Dim optionsnode As XmlNode = Nothing
        Dim fileref As String
        Dim xmldoc As XmlDocument = Nothing
        Dim resultxmldoc As XmlDocument = Nothing
        Dim resultnode As XmlNode = Nothing
        Dim fieldsnode As XmlNode = Nothing

        Try

            outstr = String.Empty
            fileref = String.Empty
            objtype = String.Empty

            If Not (Me.List Is Nothing) Then

                If (Me.Context.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2003) Then
                    Throw New AreaException(StringTable.DecodeText44844x152())
                End If

                xmldoc = New XmlDocument()
                resultxmldoc = New XmlDocument()

                encodedvalue = System.Web.HttpUtility.HtmlEncode(value)

                querynode = xmldoc.CreateElement(StringTable.ΐ())
                querynode.InnerXml = String.Concat(StringTable.DecodeText11798x54(), _
                                                   Me.Name, _
                                                   StringTable.DecodeText3668x46(), _
                                                   encodedvalue, _
                                                   StringTable.σ())

                fieldsnode = xmldoc.CreateElement(StringTable.ў())
                fieldsnode.InnerXml = StringTable.DecodeText36936x210()

                optionsnode = xmldoc.CreateElement(StringTable.DecodeText682x24())

                Dim queryoptions As New Text.StringBuilder()

                If String.IsNullOrEmpty(fileextension) Then
                    ' The base options differ from QueryListItems: DecodeText16934x112 without an
                    ' extension and DecodeText37846x128 with one, and the scope option is appended
                    ' after them.
                    queryoptions.Append(StringTable.DecodeText16934x112())
                Else
                    queryoptions.Append(StringTable.DecodeText37846x128() & fileextension & StringTable.DecodeText6686x18())
                End If

                If (scope = SPViewScope.RecursiveAll) Then
                    queryoptions.Append(StringTable.DecodeText17046x78())
                ElseIf (scope = SPViewScope.Recursive) Then
                    queryoptions.Append(StringTable.DecodeText30796x72())
                ElseIf (scope = SPViewScope.FilesOnly) Then
                    queryoptions.Append(StringTable.DecodeText18534x72())
                End If

                optionsnode.InnerXml = queryoptions.ToString()

                lists = New ListManagement.Lists()
                lists.Url = String.Concat(Me.List.Connection.WebUrl, StringTable.DecodeText12008x40())
                lists.Credentials = Me.List.Connection.RequestManager.Credentials

                Me.List.Connection.RequestManager.ApplyFormsCookie(lists)

                resultnode = lists.GetListItems(Me.List.ListGuid.ToString(), _
                                                Nothing, _
                                                querynode, _
                                                fieldsnode, _
                                                StringTable.DecodedText421(), _
                                                optionsnode, _
                                                Nothing)

                resultxmldoc.LoadXml(StringTable.DecodeText9760x78() & resultnode.OuterXml)

                Dim datanode As XmlElement = resultxmldoc.DocumentElement(StringTable.DecodeText35630x14())

                For Each sitem As XmlElement In datanode.ChildNodes

                    Try

                        If (sitem.HasAttribute(StringTable.DecodedText393())) Then
                            fileref = sitem.Attributes(StringTable.DecodedText393()).Value
                            fileref = String.Concat(StringTable.ν(), fileref.Substring(fileref.IndexOf(StringTable.DecodedText334()) + 1))
                        End If

                        If (sitem.HasAttribute(StringTable.ό())) Then
                            objtype = sitem.Attributes(StringTable.ό()).Value
                        ElseIf (sitem.HasAttribute(StringTable.ύ())) Then
                            objtype = StringTable.ώ()
                        Else
                            objtype = StringTable.Ё()
                        End If

                        ' One resultitem is filled for the first row and every branch leaves the
                        ' loop, so later rows are never read.
                        resultitem.Name = fileref

                        'decide whether the item is a folder, a file or a list item
                        If (objtype.EndsWith(StringTable.Ђ())) Then
                            resultitem.ObjectType = RemoteObjectType.Folder
                            Exit For
                        ElseIf (Me.List.BaseType = SPBaseType.DocumentLibrary) Then
                            resultitem.ObjectType = RemoteObjectType.File
                            Exit For
                        Else
                            resultitem.ObjectType = RemoteObjectType.ListItem
                            Exit For
                        End If

                    Catch ex As Exception
                        ' A row that throws ends the loop with its exception text in outstr, and
                        ' the item keeps whatever was assigned before the failure.
                        outstr = ex.Message
                        Exit For
                    End Try

                Next

            Else
                outstr = String.Concat(StringTable.DecodeText28564x172(), Me.DisplayName, StringTable.DecodeText6644x6(), value, StringTable.DecodeText878x4())
            End If

        Catch ex2 As Web.Services.Protocols.SoapException

            'check for error messages
            outstr = String.Concat(ex2.Detail.InnerText, StringTable.DecodeText52x4(), Me.DisplayName, StringTable.DecodeText6644x6(), value, StringTable.DecodeText878x4())
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText24778x56(), outstr)

        Catch ex As Exception
            outstr = String.Concat(ex.Message, StringTable.DecodeText52x4(), Me.DisplayName, StringTable.DecodeText6644x6(), value, StringTable.DecodeText878x4())
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText24778x56(), outstr)

        Finally

            If (lists IsNot Nothing) Then
                lists.Dispose()
                lists = Nothing
            End If

            xmldoc = Nothing
            resultxmldoc = Nothing
            fieldsnode = Nothing
            optionsnode = Nothing
            querynode = Nothing
            resultnode = Nothing

        End Try

        Return resultitem

    End Function

    ''' <summary>
    ''' Runs query.Query verbatim as the query InnerXml, so it must be a well-formed XML
    ''' fragment. An invalid one throws on assignment and ends in the general catch with a message.
    ''' Options and result handling match QueryListItemByScope, but messages quote the query instead
    ''' of the display name.
    ''' </summary>
    Friend Function QueryListItemsByView(ByVal query As CamlQuery, ByVal fileextension As String, ByVal scope As SPViewScope, ByRef message As String) As ResultItem

        Dim resultitem As ResultItem = New ResultItem()
        Dim objtype As String
        Dim lists As ListManagement.Lists = Nothing

        Dim querynode As XmlNode = Nothing
        Dim optionsnode As XmlNode = Nothing
        Dim fileref As String
        Dim xmldoc As XmlDocument = Nothing
        Dim resultxmldoc As XmlDocument = Nothing
        Dim resultnode As XmlNode = Nothing
        Dim fieldsnode As XmlNode = Nothing

        Try

            message = String.Empty
            fileref = String.Empty
            objtype = String.Empty

            If Not (Me.List Is Nothing) Then

                If (Me.Context.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2003) Then
                    Throw New AreaException(StringTable.DecodeText44844x152())
                End If

                xmldoc = New XmlDocument()
                resultxmldoc = New XmlDocument()

                querynode = xmldoc.CreateElement(StringTable.ΐ())
                querynode.InnerXml = query.Query

                fieldsnode = xmldoc.CreateElement(StringTable.ў())
                fieldsnode.InnerXml = StringTable.DecodeText36936x210()
                optionsnode = xmldoc.CreateElement(StringTable.DecodeText682x24())

                Dim queryoptions As New Text.StringBuilder()

                If String.IsNullOrEmpty(fileextension) Then
                    queryoptions.Append(StringTable.DecodeText16934x112())
                Else
                    queryoptions.Append(StringTable.DecodeText37846x128() & fileextension & StringTable.DecodeText6686x18())
                End If

                If (scope = SPViewScope.RecursiveAll) Then
                    queryoptions.Append(StringTable.DecodeText17046x78())
                ElseIf (scope = SPViewScope.Recursive) Then
                    queryoptions.Append(StringTable.DecodeText30796x72())
                ElseIf (scope = SPViewScope.FilesOnly) Then
                    queryoptions.Append(StringTable.DecodeText18534x72())
                End If

                optionsnode.InnerXml = queryoptions.ToString()

                lists = New ListManagement.Lists()
                lists.Url = String.Concat(Me.List.Connection.WebUrl, StringTable.DecodeText12008x40())
                lists.Credentials = Me.List.Connection.RequestManager.Credentials

                Me.List.Connection.RequestManager.ApplyFormsCookie(lists)
                resultnode = lists.GetListItems(Me.List.ListGuid.ToString(), _
                                                Nothing, _
                                                querynode, _
                                                fieldsnode, _
                                                StringTable.DecodedText421(), _
                                                optionsnode, _
                                                Nothing)

                resultxmldoc.LoadXml(StringTable.DecodeText9760x78() & resultnode.OuterXml)

                Dim datanode As XmlElement = resultxmldoc.DocumentElement(StringTable.DecodeText35630x14())

                For Each sitem As XmlElement In datanode.ChildNodes

                    Try

                        If (sitem.HasAttribute(StringTable.DecodedText393())) Then
                            fileref = sitem.Attributes(StringTable.DecodedText393()).Value
                            fileref = String.Concat(StringTable.ν(), fileref.Substring(fileref.IndexOf(StringTable.DecodedText334()) + 1))
                        End If

                        If (sitem.HasAttribute(StringTable.ό())) Then
                            objtype = sitem.Attributes(StringTable.ό()).Value
                        ElseIf (sitem.HasAttribute(StringTable.ύ())) Then
                            objtype = StringTable.ώ()
                        Else
                            objtype = StringTable.Ё()
                        End If

                        resultitem.Name = fileref

                        'decide whether the item is a folder, a file or a list item
                        If (objtype.EndsWith(StringTable.Ђ())) Then

                            resultitem.ObjectType = RemoteObjectType.Folder
                            Exit For

                        ElseIf (Me.List.BaseType = SPBaseType.DocumentLibrary) Then

                            resultitem.ObjectType = RemoteObjectType.File
                            Exit For

                        Else

                            resultitem.ObjectType = RemoteObjectType.ListItem
                            Exit For

                        End If

                    Catch ex As Exception
                        message = ex.Message
                        Exit For
                    End Try

                Next

            Else
                ' With no List the message quotes the query text itself, ended by StringTable.Е(),
                ' since there is no value to name.
                message = String.Concat(StringTable.DecodeText28564x172(), query.Query, StringTable.Е())
            End If

        Catch ex2 As Web.Services.Protocols.SoapException
            'check for error messages
            message = String.Concat(ex2.Detail.InnerText, StringTable.DecodeText52x4(), query.Query, StringTable.Е())
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText16378x44(), message)

        Catch ex As Exception
            message = String.Concat(ex.Message, StringTable.DecodeText52x4(), query.Query, StringTable.Е())
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText16378x44(), message)

        Finally
            If (lists IsNot Nothing) Then
                lists.Dispose()
                lists = Nothing
            End If

            xmldoc = Nothing
            resultxmldoc = Nothing
            fieldsnode = Nothing
            optionsnode = Nothing
            querynode = Nothing
            resultnode = Nothing
        End Try

        Return resultitem

    End Function

    ''' <summary>
    ''' Same steps as QueryListItemsByView, with value itself used verbatim as the query InnerXml
    ''' instead of a CamlQuery's Query; a malformed fragment throws on that assignment and ends in
    ''' the general catch with value quoted in message.
    ''' </summary>
    Friend Function QueryListItemsByCaml(ByVal value As String, ByVal fileextension As String, ByVal scope As SPViewScope, ByRef message As String) As ResultItem

        Dim resultitem As ResultItem = New ResultItem()
        Dim objtype As String
        Dim lists As ListManagement.Lists = Nothing

        Dim querynode As XmlNode = Nothing
        Dim optionsnode As XmlNode = Nothing
        Dim fileref As String
        Dim xmldoc As XmlDocument = Nothing
        Dim resultxmldoc As XmlDocument = Nothing
        Dim resultnode As XmlNode = Nothing
        Dim fieldsnode As XmlNode = Nothing

        Try

            message = String.Empty
            fileref = String.Empty
            objtype = String.Empty

            If Not (Me.List Is Nothing) Then

                If (Me.Context.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2003) Then
                    Throw New AreaException(StringTable.DecodeText44844x152())
                End If

                xmldoc = New XmlDocument()
                resultxmldoc = New XmlDocument()

                querynode = xmldoc.CreateElement(StringTable.ΐ())
                querynode.InnerXml = value

                fieldsnode = xmldoc.CreateElement(StringTable.ў())
                fieldsnode.InnerXml = StringTable.DecodeText36936x210()
                optionsnode = xmldoc.CreateElement(StringTable.DecodeText682x24())

                Dim queryoptions As New Text.StringBuilder()
                If String.IsNullOrEmpty(fileextension) Then
                    queryoptions.Append(StringTable.DecodeText16934x112())
                Else
                    queryoptions.Append(StringTable.DecodeText37846x128() & fileextension & StringTable.DecodeText6686x18())
                End If

                If (scope = SPViewScope.RecursiveAll) Then
                    queryoptions.Append(StringTable.DecodeText17046x78())
                ElseIf (scope = SPViewScope.Recursive) Then
                    queryoptions.Append(StringTable.DecodeText30796x72())
                ElseIf (scope = SPViewScope.FilesOnly) Then
                    queryoptions.Append(StringTable.DecodeText18534x72())
                End If

                optionsnode.InnerXml = queryoptions.ToString()

                lists = New ListManagement.Lists()
                lists.Url = String.Concat(Me.List.Connection.WebUrl, StringTable.DecodeText12008x40())
                lists.Credentials = Me.List.Connection.RequestManager.Credentials

                Me.List.Connection.RequestManager.ApplyFormsCookie(lists)

                resultnode = lists.GetListItems(Me.List.ListGuid.ToString(), _
                                                Nothing, _
                                                querynode, _
                                                fieldsnode, _
                                                StringTable.DecodedText421(), _
                                                optionsnode, _
                                                Nothing)

                resultxmldoc.LoadXml(StringTable.DecodeText9760x78() & resultnode.OuterXml)

                Dim datanode As XmlElement = resultxmldoc.DocumentElement(StringTable.DecodeText35630x14())

                For Each sitem As XmlElement In datanode.ChildNodes

                    Try

                        If (sitem.HasAttribute(StringTable.DecodedText393())) Then
                            fileref = sitem.Attributes(StringTable.DecodedText393()).Value
                            fileref = String.Concat(StringTable.ν(), fileref.Substring(fileref.IndexOf(StringTable.DecodedText334()) + 1))
                        End If

                        If (sitem.HasAttribute(StringTable.ό())) Then
                            objtype = sitem.Attributes(StringTable.ό()).Value
                        ElseIf (sitem.HasAttribute(StringTable.ύ())) Then
                            objtype = StringTable.ώ()
                        Else
                            objtype = StringTable.Ё()
                        End If

                        ' Only the first row is used, and later rows are never read, as in
                        ' QueryListItemByScope.
                        resultitem.Name = fileref

                        'decide whether the item is a folder, a file or a list item
                        If (objtype.EndsWith(StringTable.Ђ())) Then
                            resultitem.ObjectType = RemoteObjectType.Folder
                            Exit For
                        ElseIf (Me.List.BaseType = SPBaseType.DocumentLibrary) Then
                            resultitem.ObjectType = RemoteObjectType.File
                            Exit For
                        Else
                            resultitem.ObjectType = RemoteObjectType.ListItem
                            Exit For
                        End If

                    Catch ex As Exception
                        message = ex.Message
                        Exit For
                    End Try
                Next

            Else
                message = String.Concat(StringTable.DecodeText28564x172(), value, StringTable.Е())
            End If

        Catch ex2 As Web.Services.Protocols.SoapException
            'check for error messages
            message = String.Concat(ex2.Detail.InnerText, StringTable.DecodeText52x4(), value, StringTable.Е())
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText16378x44(), message)

        Catch ex As Exception
            message = String.Concat(ex.Message, StringTable.DecodeText52x4(), value, StringTable.Е())
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText16378x44(), message)

        Finally

            If (lists IsNot Nothing) Then
                lists.Dispose()
                lists = Nothing
            End If

            xmldoc = Nothing
            resultxmldoc = Nothing
            fieldsnode = Nothing
            optionsnode = Nothing
            querynode = Nothing
            resultnode = Nothing

        End Try

        Return resultitem
    End Function

    ''' <summary>
    ''' Resolves value through List.Connection.ResolveUserId with List.UserNameType. StringTable.Ш() means not found.
    ''' StringTable.к() gets its own message and is turned into the sentinel, so callers treat both
    ''' as unresolved. The return is the message, which is empty on success.
    ''' </summary>
    Friend Function ResolveGroupValue(ByVal value As String, ByRef resolvedvalue As String) As String

        Dim messageout As String = String.Empty

        resolvedvalue = StringTable.Ш()

        Try

            'check for site users
            resolvedvalue = Me.List.Connection.ResolveUserId(value, Me.List.UserNameType)

            If (resolvedvalue = StringTable.Ш()) Then

                messageout = String.Concat(StringTable.DecodeText54x2(), Me.DisplayName, StringTable.DecodeText23764x62(), Hashing.Encode(value))

            ElseIf (resolvedvalue = StringTable.к()) Then

                resolvedvalue = StringTable.Ш()
                messageout = String.Concat(StringTable.DecodeText54x2(), Me.DisplayName, StringTable.DecodeText15432x64(), Hashing.Encode(value))

            End If

        Catch ex2 As Web.Services.Protocols.SoapException

            'check for error messages
            messageout = String.Concat(StringTable.DecodeText54x2(), Me.DisplayName, StringTable.DecodeText878x8(), ex2.Detail.InnerText, StringTable.DecodeText14x2(), Hashing.Encode(value))
            ' A SOAP fault reports its detail text; any other exception reuses the not-found
            ' wording of a miss. resolvedvalue stays the sentinel in both catches.
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText14358x34(), messageout)

        Catch ex As Exception
            messageout = String.Concat(StringTable.DecodeText54x2(), Me.DisplayName, StringTable.DecodeText23764x62(), Hashing.Encode(value))
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText14358x34(), StringTable.DecodeText13688x22(), messageout, ex.Message)

        End Try

        Return messageout
    End Function

    ''' <summary>
    ''' Does nothing unless ListId parses as a Guid; otherwise the message and resolvedvalue are both
    ''' returned empty. An integer value is sent to the lookup list. resolvedvalue then gets the attribute
    ''' named DecodedText403 followed by ShowField from the first returned row, or stays empty when that
    ''' row lacks it. Any other text goes through ResolveLookupValue: resolvedvalue keeps the input when
    ''' that returns no message and is cleared when it does.
    ''' </summary>
    Friend Function ResolveIdLookup(ByVal value As String, ByRef resolvedvalue As String) As String

        Dim showfieldname As String
        Dim message As String
        Dim encodedvalue As String
        Dim lists As ListManagement.Lists = Nothing

        message = String.Empty
        encodedvalue = String.Empty
        showfieldname = String.Empty
        resolvedvalue = String.Empty

        If (Me.HasValidListId) Then

            Dim querynode As XmlNode = Nothing
            Dim optionsnode As XmlNode = Nothing
            Dim xmldoccaml As XmlDocument = Nothing
            Dim xmldocresult As XmlDocument = Nothing
            Dim resultnode As XmlNode = Nothing
            Dim fieldsnode As XmlNode = Nothing

            'assume a number in the single line
            Dim exid As Integer = -1

            Try

                ' Integer.TryParse accepts surrounding spaces and a sign, but the query is built
                ' from the original text, so the value is sent as typed.
                If (Integer.TryParse(value, exid)) Then

                    ' HasValidListId has already ensured ListId is set, so here only an empty
                    ' ShowField leads to this message.
                    If (String.IsNullOrEmpty(Me.ListId) OrElse String.IsNullOrEmpty(Me.ShowField)) Then
                        message = String.Concat(StringTable.DecodeText13166x66(), Me.DisplayName, StringTable.DecodeText6644x6(), value, StringTable.DecodeText6348x66())
                    Else

                        xmldoccaml = New XmlDocument()
                        xmldocresult = New XmlDocument()
                        encodedvalue = System.Web.HttpUtility.HtmlEncode(value)

                        showfieldname = Me.ShowField
                        querynode = xmldoccaml.CreateElement(StringTable.ΐ())
                        ' This query template takes only the value, with no column name, unlike
                        ' the ShowField query ResolveLookupValue sends.
                        querynode.InnerXml = String.Concat(StringTable.DecodeText11798x104(), encodedvalue, StringTable.σ())

                        fieldsnode = xmldoccaml.CreateElement(StringTable.ў())
                        ' View fields name ShowField, and the row attribute read below is
                        ' DecodedText403 followed by that same name.
                        fieldsnode.InnerXml = String.Concat(StringTable.DecodeText9672x32(), showfieldname, StringTable.DecodeText3668x8())

                        optionsnode = xmldoccaml.CreateElement(StringTable.DecodeText682x24())
                        optionsnode.InnerXml = StringTable.DecodeText16934x190()

                        lists = New ListManagement.Lists()
                        lists.Url = String.Concat(Me.List.Connection.WebUrl, StringTable.DecodeText12008x40())
                        lists.Credentials = Me.List.Connection.RequestManager.Credentials

                        Me.List.Connection.RequestManager.ApplyFormsCookie(lists)
                        resultnode = lists.GetListItems(Me.ListId, Nothing, _
                                          querynode, fieldsnode, _
                                            StringTable.DecodedText421(), optionsnode, Nothing)

                        xmldocresult.LoadXml(StringTable.DecodeText9760x78() & resultnode.OuterXml)

                        Dim datanode As XmlElement = xmldocresult.DocumentElement(StringTable.DecodeText35630x14())

                        Dim rowattribute As String = String.Concat(StringTable.DecodedText403(), showfieldname)

                        For Each sitem As XmlElement In datanode.ChildNodes

                            ' The first row alone decides: if it lacks the attribute the loop ends
                            ' and resolvedvalue stays empty, with no message.
                            If Not (sitem.HasAttribute(rowattribute)) Then
                                Exit For
                            End If

                            resolvedvalue = sitem.Attributes(rowattribute).Value
                            Exit For

                        Next

                    End If

                Else

                    resolvedvalue = value
                    'if the value cannot be resolved, it reports an error
                    If Not (String.IsNullOrEmpty(Me.ResolveLookupValue(resolvedvalue, value))) Then
                        resolvedvalue = String.Empty
                    End If

                End If

            Catch soapex As Web.Services.Protocols.SoapException
                'check for error messages
                message = String.Concat(soapex.Detail.InnerText, StringTable.DecodeText52x4(), Me.DisplayName, StringTable.DecodeText6644x6(), value, StringTable.DecodeText878x4())
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText8484x38(), message, value, Me.ListId)

            Catch ex As Exception

                message = String.Concat(ex.Message, StringTable.DecodeText52x4(), Me.DisplayName, StringTable.DecodeText6644x6(), value, StringTable.DecodeText878x4())
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText8484x38(), message)
            Finally

                If (lists IsNot Nothing) Then
                    lists.Dispose()
                    lists = Nothing
                End If

                xmldoccaml = Nothing
                xmldocresult = Nothing
                fieldsnode = Nothing
                optionsnode = Nothing
                querynode = Nothing
                resultnode = Nothing

            End Try

        End If

        Return message

    End Function

    ''' <summary>
    ''' Probes the lookup list by querying its ShowField column against DecodedText421. The result is
    ''' True only when the call fails with a SOAP fault whose last detail element has the text
    ''' DecodeText5876x20. A successful query, any other fault, or an empty ListId or ShowField all give
    ''' False.
    ''' </summary>
    Friend Function CheckListItemAccess() As Boolean

        Dim faultmatched As Boolean = False

        Dim filtervalue As String
        Dim errortext As String
        Dim encodedvalue As String
        Dim lastid As String

        Dim lists As ListManagement.Lists = Nothing
        Dim querynode As XmlNode = Nothing
        Dim optionsnode As XmlNode = Nothing
        Dim xmldoccaml As XmlDocument = Nothing
        Dim xmldocresult As XmlDocument = Nothing
        Dim resultnode As XmlNode = Nothing
        Dim fieldsnode As XmlNode = Nothing

        errortext = String.Empty
        encodedvalue = String.Empty

        filtervalue = StringTable.DecodedText421()
        lastid = StringTable.Ш()

        Try

            If (String.IsNullOrEmpty(Me.ListId) OrElse String.IsNullOrEmpty(Me.ShowField)) Then
                faultmatched = False
            Else

                xmldoccaml = New XmlDocument()
                xmldocresult = New XmlDocument()
                ' The probe filters ShowField by DecodedText421, with DecodedText421 also as the
                ' row limit; any rows it returns are read but do not change the result.
                encodedvalue = System.Web.HttpUtility.HtmlEncode(filtervalue)

                querynode = xmldoccaml.CreateElement(StringTable.ΐ())
                querynode.InnerXml = String.Concat(StringTable.DecodeText11798x54(), Me.ShowField, _
                                                   StringTable.DecodeText3668x46(), encodedvalue, _
                                                   StringTable.σ())

                fieldsnode = xmldoccaml.CreateElement(StringTable.ў())
                fieldsnode.InnerXml = StringTable.DecodeText1510x44()

                optionsnode = xmldoccaml.CreateElement(StringTable.DecodeText682x24())
                optionsnode.InnerXml = StringTable.DecodeText16934x190()

                lists = New ListManagement.Lists()
                lists.Url = String.Concat(Me.List.Connection.WebUrl, StringTable.DecodeText12008x40())
                lists.Credentials = Me.List.Connection.RequestManager.Credentials

                Me.List.Connection.RequestManager.ApplyFormsCookie(lists)
                resultnode = lists.GetListItems(Me.ListId, Nothing, _
                                  querynode, fieldsnode, _
                                    StringTable.DecodedText421(), optionsnode, Nothing)

                xmldocresult.LoadXml(StringTable.DecodeText9760x78() & resultnode.OuterXml)
                Dim datanode As XmlElement = xmldocresult.DocumentElement(StringTable.DecodeText35630x14())

                For Each sitem As XmlElement In datanode.ChildNodes
                    lastid = sitem.Attributes(StringTable.DecodedText402()).Value
                    Exit For
                Next

            End If

        Catch soapex As Web.Services.Protocols.SoapException
            'check for error messages
            errortext = String.Concat(soapex.Detail.InnerText, StringTable.DecodeText52x4(), Me.DisplayName, StringTable.DecodeText6644x6(), filtervalue, StringTable.DecodeText878x4())
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText7332x78(), errortext)

            Dim lastdetail As XmlElement = soapex.Detail.LastChild

            If Not (lastdetail Is Nothing) Then

                Select Case lastdetail.InnerText

                    Case StringTable.DecodeText5876x20()
                        faultmatched = True

                End Select

            End If

        Catch ex As Exception
            ' Non-SOAP failures, such as a Nothing List on this instance, give False after
            ' logging.
            faultmatched = False

            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText7332x78(), ex.Message)
        Finally

            If (lists IsNot Nothing) Then
                lists.Dispose()
                lists = Nothing
            End If

            xmldoccaml = Nothing
            xmldocresult = Nothing
            fieldsnode = Nothing
            optionsnode = Nothing
            querynode = Nothing
            resultnode = Nothing

        End Try

        Return faultmatched

    End Function

    ''' <summary>
    ''' Same probe as CheckListItemAccess, run against this column's own list and its Name column;
    ''' True only for the DecodeText5876x20 SOAP fault. List must be set; otherwise the
    ''' NullReferenceException is caught and False is returned.
    ''' </summary>
    Friend Function CheckFolderAccess() As Boolean

        Dim faultmatched As Boolean = False

        Dim filtervalue As String
        Dim errortext As String
        Dim encodedvalue As String
        Dim lastid As String

        Dim lists As ListManagement.Lists = Nothing
        Dim querynode As XmlNode = Nothing
        Dim optionsnode As XmlNode = Nothing
        Dim xmldoccaml As XmlDocument = Nothing
        Dim xmldocresult As XmlDocument = Nothing
        Dim resultnode As XmlNode = Nothing
        Dim fieldsnode As XmlNode = Nothing

        errortext = String.Empty
        encodedvalue = String.Empty

        filtervalue = StringTable.DecodedText421()
        lastid = StringTable.Ш()

        Try

            xmldoccaml = New XmlDocument()
            xmldocresult = New XmlDocument()
            encodedvalue = System.Web.HttpUtility.HtmlEncode(filtervalue)

            querynode = xmldoccaml.CreateElement(StringTable.ΐ())
            ' There is no guard for empty values here, unlike CheckListItemAccess: the query is
            ' sent with this column's Name even when that is empty.
            querynode.InnerXml = String.Concat(StringTable.DecodeText11798x54(), Me.Name, _
                                               StringTable.DecodeText3668x46(), encodedvalue, _
                                               StringTable.σ())

            fieldsnode = xmldoccaml.CreateElement(StringTable.ў())
            fieldsnode.InnerXml = StringTable.DecodeText1510x44()

            optionsnode = xmldoccaml.CreateElement(StringTable.DecodeText682x24())
            optionsnode.InnerXml = StringTable.DecodeText16934x190()

            lists = New ListManagement.Lists()
            lists.Url = String.Concat(Me.List.Connection.WebUrl, StringTable.DecodeText12008x40())
            lists.Credentials = Me.List.Connection.RequestManager.Credentials

            Me.List.Connection.RequestManager.ApplyFormsCookie(lists)
            resultnode = lists.GetListItems(Me.List.ListGuid.ToString(), Nothing, _
                              querynode, fieldsnode, _
                                StringTable.DecodedText421(), optionsnode, Nothing)

            xmldocresult.LoadXml(StringTable.DecodeText9760x78() & resultnode.OuterXml)
            Dim datanode As XmlElement = xmldocresult.DocumentElement(StringTable.DecodeText35630x14())

            For Each sitem As XmlElement In datanode.ChildNodes
                lastid = sitem.Attributes(StringTable.DecodedText402()).Value
                Exit For
            Next

        Catch soapex As Web.Services.Protocols.SoapException
            'check for error messages
            errortext = String.Concat(soapex.Detail.InnerText, StringTable.DecodeText52x4(), Me.DisplayName, StringTable.DecodeText6644x6(), filtervalue, StringTable.DecodeText878x4())
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText5422x84(), errortext)

            Dim lastdetail As XmlElement = soapex.Detail.LastChild

            If Not (lastdetail Is Nothing) Then

                Select Case lastdetail.InnerText

                    Case StringTable.DecodeText5876x20()
                        faultmatched = True

                End Select

            End If

        Catch ex As Exception
            faultmatched = False
            LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText10698x14(), StringTable.DecodeText5422x84(), ex.Message)

        Finally

            If (lists IsNot Nothing) Then
                lists.Dispose()
                lists = Nothing
            End If

            xmldoccaml = Nothing
            xmldocresult = Nothing
            fieldsnode = Nothing
            optionsnode = Nothing
            querynode = Nothing
            resultnode = Nothing

        End Try

        Return faultmatched

    End Function

#End Region

#Region " Copy of Object "

    ''' <summary>
    ''' Returns a new FieldDefinition constructed from this instance.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return New FieldDefinition(Me)
    End Function

    ''' <summary>
    ''' Keeps a file cache of a list's items for one field: an index document whose DOCTYPE points
    ''' at a DTD, a DTD declaring the item elements and one external entity per item file, and item
    ''' files of bare DecodeText612x8 elements written by CollectObserver. Reading the index with
    ''' DTD processing pulls every item file in through those entities, so ReadCachedTitle and
    ''' ReadCachedResult search all files with one XPath query. StartCollection sets the filter key,
    ''' runs the collection and closes the writers so the files are complete before they are read.
    ''' </summary>
    Public Class ChangeCollector

#Region " Private Variables "
        Private m_Field As FieldDefinition
        Private m_List As ListContext
        Private m_RequestClient As SharePointRequestClient

        Private m_RootFolder As String
        Private m_CacheFolder As String

        ''' <summary>
        ''' The index writer is open only inside WriteIndexDocument; references for later files are
        ''' added by reloading the index in AppendEntityReference.
        ''' </summary>
        Private m_IndexStream As IO.StreamWriter
        Private m_IndexWriter As XmlTextWriter

        ''' <summary>
        ''' Open in append mode while items are written, reopened after each CloseWriters and
        ''' replaced when a file fills up.
        ''' </summary>
        Private m_ItemStream As IO.StreamWriter
        Private m_ItemWriter As XmlTextWriter

        Private m_DtdWriter As IO.StreamWriter

        Private m_DtdPath As String
        Private m_IndexPath As String
        Private m_ItemPath As String

        ''' <summary>
        ''' m_FileNumber names the current item file and its entity. m_ItemCount counts calls for
        ''' that file starting at 1, so it is one past the number handled.
        ''' </summary>
        Private m_FileNumber As Integer
        Private m_ItemCount As Integer

        Private m_FieldName As String

        ''' <summary>
        ''' m_FilterValue is the key StartCollection looks for; m_FoundUrl receives the Path of the
        ''' first item whose field value matches it.
        ''' </summary>
        Private m_FilterValue As String
        Private m_FoundUrl As String
        Private m_Query As CamlQuery

        ''' <summary>
        ''' Starts True. OnEndCollect sets it False for any end state other than EndBySuspend, and a
        ''' filter match in OnCollect sets it True again.
        ''' </summary>
        Private m_Complete As Boolean = True
        ''' <summary>
        ''' Guid.Empty until BeginTracking returns an id at a filter match; EnsureCollector passes
        ''' it to EndTracking and ReleaseCollectors to ReleaseEntry.
        ''' </summary>
        Private m_CollectionId As Guid = System.Guid.Empty

        ''' <summary>
        ''' Created on the first EnsureCollector call and kept, so only that first call starts a
        ''' collection request.
        ''' </summary>
        Private m_Observer As CollectObserver

#End Region

#Region " Constructor "

        ''' <summary>
        ''' rootfolder is the folder the cache folders are made under.
        ''' </summary>
        Friend Sub New(ByVal field As FieldDefinition, ByVal rootfolder As String)
            Me.m_Field = field
            Me.m_RootFolder = rootfolder

            Me.Initialize()

        End Sub

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Files are set up only for a SharePoint2010 list; for other versions m_CacheFolder stays
        ''' Nothing and no request query exists. The field must have a ParentList, because its
        ''' request client is read before the version check. The query is built only for a visible
        ''' column with ItemCount greater than ListViewThreshold.
        ''' </summary>
        Private Sub Initialize()
            Me.m_List = Me.m_Field.ParentList
            Me.m_RequestClient = Me.m_List.RequestManager
            Me.m_FileNumber = 1
            Me.m_ItemCount = 1

            If (Not (Me.m_List Is Nothing) AndAlso Me.m_List.Connection.VersionInfo.VersionFamily = SPVersionFamily.SharePoint2010) Then

                Try

                    Dim itemcount As Integer = Me.m_List.ItemCount
                    Dim threshold As Integer = Me.m_List.ListViewThreshold

                    Dim hidden As Boolean = Me.m_Field.IsHidden

                    Me.m_FieldName = Me.m_Field.Name

                    If (hidden = False AndAlso itemcount > threshold) Then

                        ' m_Query stays Nothing when the column is hidden or the list is within
                        ' its threshold, and CollectObserver then hands that Nothing on as
                        ' ViewQuery.
                        Me.m_Query = New CamlQuery()
                        ' ViewFields names only this field, its name passed through
                        ' Hashing.Encode, and content type ids are requested along with the items.
                        Me.m_Query.ViewFields = String.Concat(StringTable.DecodeText3522x72(), Hashing.Encode(Me.m_FieldName), StringTable.ο())
                        Me.m_Query.Query = StringTable.DecodeText1730x150()
                        Me.m_Query.IncludeContentTypeID = True

                    Else
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText48500x36(), StringTable.DecodeText7674x20(), StringTable.DecodeText27352x94())

                    End If

                Catch ex As Exception
                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText48500x36(), StringTable.DecodeText7674x20(), ex.Message)
                End Try

                Dim listfolder As String = String.Empty
                Dim fieldfolder As String = String.Empty

                Try

                    listfolder = Me.m_List.ListGuid.ToString()
                    fieldfolder = Me.m_Field.ListGuid.ToString()

                    'set folders
                    Me.m_CacheFolder = Me.m_RootFolder

                    ' The cache path is the root folder, then the parent list's Guid, then the
                    ' field's ListGuid, so two collectors for the same list and field share one
                    ' folder and its files.
                    Me.m_CacheFolder = IO.Path.Combine(Me.m_CacheFolder, listfolder)
                    Me.m_CacheFolder = IO.Path.Combine(Me.m_CacheFolder, fieldfolder)

                    If Not (IO.Directory.Exists(Me.m_CacheFolder)) Then
                        IO.Directory.CreateDirectory(Me.m_CacheFolder)
                    End If

                    ' Order matters: SetFilePaths fixes the three paths, OpenItemWriter creates
                    ' item file 1, WriteDtdFile declares its entity by file name, and
                    ' WriteIndexDocument writes the DOCTYPE pointing at the DTD and the first
                    ' entity reference.
                    Me.SetFilePaths()
                    Me.OpenItemWriter()

                    Me.WriteDtdFile()

                    Me.WriteIndexDocument()

                Catch ex As Exception
                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText48500x36(), StringTable.DecodeText44760x32(), ex.Message)

                Finally
                    ' Logged in Finally, so the folder is reported even after a failure, and
                    ' reported as Nothing when the Guid reads failed before it was set.
                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText48500x36(), StringTable.DecodeText44760x32(), StringTable.DecodeText44184x34(), Me.m_CacheFolder, Me.m_Field.Title)
                End Try

            End If

        End Sub

        ''' <summary>
        ''' Resets both counters and points m_ItemPath at item file 1 as named by the
        ''' DecodeText42508x32 format; m_CacheFolder must already be set.
        ''' </summary>
        Private Sub SetFilePaths()

            Try
                Me.m_FileNumber = 1
                Me.m_ItemCount = 1

                Me.m_IndexPath = IO.Path.Combine(Me.m_CacheFolder, StringTable.DecodeText37430x26())

                Me.m_DtdPath = IO.Path.Combine(Me.m_CacheFolder, StringTable.DecodeText42960x26())

                Me.m_ItemPath = IO.Path.Combine(Me.m_CacheFolder, String.Format(StringTable.DecodeText42508x32(), Me.m_FileNumber))

            Catch ex As Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText48500x36(), StringTable.DecodeText35480x34(), ex.Message)

            End Try

        End Sub

        ''' <summary>
        ''' Overwrites the index with one root element, DecodeText26726x42, holding a single entity
        ''' reference for the current file number, so a fresh index refers only to that item file.
        ''' The writer is closed and dropped before returning.
        ''' </summary>
        Private Sub WriteIndexDocument()
            Try
                'open file stream
                Me.m_IndexStream = New IO.StreamWriter(Me.m_IndexPath, False, System.Text.Encoding.UTF8)
                Me.m_IndexWriter = New XmlTextWriter(Me.m_IndexStream)
                Me.m_IndexWriter.Formatting = System.Xml.Formatting.Indented

                Me.m_IndexWriter.WriteStartDocument()
                ' The DOCTYPE uses the DTD's absolute path as its system id, so the index resolves
                ' its DTD the same way whatever the working folder is.
                Me.m_IndexWriter.WriteDocType(StringTable.DecodeText26726x42(), Nothing, New IO.FileInfo(Me.m_DtdPath).FullName, Nothing)
                Me.m_IndexWriter.WriteStartElement(StringTable.DecodeText26726x42())
                ' The entity name is DecodeText34216x12 followed by the number, that prefix plus 1
                ' for the first file.
                Me.m_IndexWriter.WriteEntityRef(StringTable.DecodeText34216x12() & Me.m_FileNumber)
                Me.m_IndexWriter.WriteEndElement()
                Me.m_IndexWriter.WriteEndDocument()

                Me.m_IndexWriter.Flush()
                Me.m_IndexWriter.Close()

                Me.m_IndexWriter = Nothing
            Catch ex As Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText48500x36(), StringTable.DecodeText38846x32(), StringTable.DecodeText38430x74(), ex.Message)

            End Try
        End Sub

        Private Sub WriteDtdFile()

            Dim elementlist As New System.Text.StringBuilder(StringTable.DecodeText36782x32())
            Dim elementnames As New List(Of String)

            Try

                ' The four names match the children OnCollect writes under each item, in the same
                ' order: Description, Path, IsSystem and the field value.
                elementnames.Add(StringTable.DecodeText1032x6())
                elementnames.Add(StringTable.Ϋ())
                elementnames.Add(StringTable.DecodeText36014x16())
                elementnames.Add(StringTable.DecodeText2396x10())

                Me.m_DtdWriter = New IO.StreamWriter(Me.m_DtdPath, False, System.Text.Encoding.UTF8)

                If (Not (Me.m_DtdWriter Is Nothing)) Then

                    Me.m_DtdWriter.WriteLine(StringTable.DecodeText35682x82())

                    Me.m_DtdWriter.WriteLine(BuildElementList(elementlist, elementnames))
                    ' ForEach calls WriteElementDeclaration, which writes through m_DtdWriter, so
                    ' this must run while that writer is still open.
                    elementnames.ForEach(AddressOf WriteElementDeclaration)

                    ' The entity's system literal is only the item file's name; being relative, it
                    ' is resolved against the DTD's own folder, where the item files live.
                    Me.m_DtdWriter.WriteLine(String.Concat(StringTable.DecodeText34198x30(), CStr(Me.m_FileNumber), StringTable.DecodeText33840x16(), Hashing.QuoteSystemLiteral(New IO.FileInfo(Me.m_ItemPath).Name), StringTable.DecodeText714x2()))
                    Me.m_DtdWriter.Flush()
                    Me.m_DtdWriter.Close()

                    Me.m_DtdWriter = Nothing
                End If

            Catch ex As Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText48500x36(), StringTable.DecodeText33386x26(), ex.Message)

            End Try

        End Sub

        ''' <summary>
        ''' Opens the current item file in append mode, so reopening after CloseWriters continues
        ''' the same file. No document start is written: the file holds bare item elements, which
        ''' become content of the index root through the entity reference. A failure is logged and
        ''' leaves the previous writer reference in place.
        ''' </summary>
        Private Sub OpenItemWriter()

            Try

                Me.m_ItemStream = New IO.StreamWriter(Me.m_ItemPath, True, System.Text.Encoding.UTF8)
                Me.m_ItemWriter = New XmlTextWriter(Me.m_ItemStream)

                Me.m_ItemWriter.Formatting = System.Xml.Formatting.Indented
                Me.m_ItemWriter.Flush()

            Catch ex As Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText48500x36(), StringTable.DecodeText32604x38(), ex.Message)

            End Try
        End Sub

        ''' <summary>
        ''' Appends an entity declaration for the current m_FileNumber to the DTD, in the form
        ''' WriteDtdFile uses, then adds the matching reference to the index. Example: when file 1
        ''' fills, file 2 gets its declaration and reference here, so readers then see both files.
        ''' </summary>
        Private Sub AppendEntityDeclaration()

            Try

                Me.m_DtdWriter = New IO.StreamWriter(Me.m_DtdPath, True, System.Text.Encoding.UTF8)

                If (Not (Me.m_DtdWriter Is Nothing)) Then

                    ' OnCollect has already moved m_ItemPath to the new file, so the declaration
                    ' names the new file, not the one just closed.
                    Me.m_DtdWriter.WriteLine(String.Concat(StringTable.DecodeText34198x30(), CStr(Me.m_FileNumber), StringTable.DecodeText33840x16(), Hashing.QuoteSystemLiteral(New IO.FileInfo(Me.m_ItemPath).Name), StringTable.DecodeText714x2()))
                    Me.m_DtdWriter.Flush()
                    Me.m_DtdWriter.Close()

                    Me.m_DtdWriter = Nothing

                    Me.AppendEntityReference()
                End If
            Catch ex As Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText48500x36(), StringTable.DecodeText31788x38(), ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Reloads the index, appends an entity reference for the current file number inside the
        ''' root element, and saves it back; a missing index is left alone without a message.
        ''' </summary>
        Private Sub AppendEntityReference()

            Try

                Dim indexdoc As New XmlDocument()

                If (IO.File.Exists(Me.m_IndexPath)) Then

                    indexdoc.Load(Me.m_IndexPath)
                    Dim navigator As System.Xml.XPath.XPathNavigator = indexdoc.CreateNavigator()

                    ' From the document node the first child in the XPath view is the root
                    ' element, so the new reference is appended after the existing ones.
                    navigator.MoveToFirstChild()

                    Using childwriter As XmlWriter = navigator.AppendChild()

                        childwriter.WriteEntityRef(StringTable.DecodeText34216x12() & Me.m_FileNumber)

                    End Using

                    indexdoc.Save(Me.m_IndexPath)

                End If

            Catch ex As Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText48500x36(), StringTable.DecodeText30940x40(), ex.Message)

            End Try
        End Sub

        ''' <summary>
        ''' Appends the names to builder with DecodedText258 between them and DecodeText27754x4
        ''' after the last, and returns the same builder. For example, a, b and c give a,
        ''' DecodedText258, b, DecodedText258, c, DecodeText27754x4.
        ''' </summary>
        Private Function BuildElementList(ByVal builder As System.Text.StringBuilder, ByVal names As List(Of String)) As System.Text.StringBuilder

            Try
                For iterate As Integer = 0 To names.Count - 1
                    If iterate <> names.Count - 1 Then
                        builder.Append(String.Concat(names(iterate), StringTable.DecodedText258()))
                    Else
                        builder.Append(String.Concat(names(iterate), StringTable.DecodeText27754x4()))
                    End If
                Next

            Catch ex As Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText43692x26(), StringTable.DecodeText29238x44(), ex.Message)
            End Try

            Return builder

        End Function

        ''' <summary>
        ''' Writes one declaration line for the name, wrapped by DecodeText28216x20 and
        ''' DecodeText27736x22; nothing is written while the DTD writer is closed.
        ''' </summary>
        Private Sub WriteElementDeclaration(ByVal val As String)

            If Not (Me.m_DtdWriter Is Nothing) Then
                Me.m_DtdWriter.WriteLine(StringTable.DecodeText28216x20() & val & StringTable.DecodeText27736x22())
            End If

        End Sub

        ''' <summary>
        ''' First call: creates the observer for relativeurl and runs a CollectFolderContent request
        ''' through the request client with False as its third argument. Later calls start no
        ''' request: when the collection is marked complete, the item writer is reopened and
        ''' tracking for m_CollectionId ends; otherwise the state is only logged. relativeurl
        ''' matters only on the first call.
        ''' </summary>
        Private Sub EnsureCollector(ByVal relativeurl As String)

            Try

                If (Me.m_Observer Is Nothing) Then
                    Me.m_Observer = New CollectObserver(Me, relativeurl)

                    Me.m_RequestClient.ExecuteRequest(RequestType.CollectFolderContent, Me.m_Observer, False)

                Else

                    If (Me.m_Complete) Then

                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText48500x36(), StringTable.DecodeText22958x26(), StringTable.DecodeText24696x28())

                        Me.OpenItemWriter()
                        ' EndTracking receives the id BeginTracking returned at the filter match,
                        ' or Guid.Empty when no match happened.
                        Me.m_RequestClient.EndTracking(Me.m_CollectionId)

                    Else
                        LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText48500x36(), StringTable.DecodeText22958x26(), StringTable.DecodeText23856x30())

                    End If

                End If

            Catch ex As Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText48500x36(), StringTable.DecodeText22958x28(), ex.Message)

            End Try

        End Sub

#End Region

#Region " Friend Methods "

        ''' <summary>
        ''' Closes the item, index and DTD writers when open and drops them; XmlTextWriter.Close
        ''' also closes the stream under it. A second call finds each writer Nothing and does
        ''' nothing.
        ''' </summary>
        Friend Sub CloseWriters()

            Try
                If (Not (Me.m_ItemWriter Is Nothing)) Then
                    Me.m_ItemWriter.Flush()
                    Me.m_ItemWriter.Close()
                    Me.m_ItemWriter = Nothing
                End If

                If (Not (Me.m_IndexWriter Is Nothing)) Then
                    Me.m_IndexWriter.Flush()
                    Me.m_IndexWriter.Close()
                    Me.m_IndexWriter = Nothing
                End If

                If (Not (Me.m_DtdWriter Is Nothing)) Then
                    Me.m_DtdWriter.Flush()
                    Me.m_DtdWriter.Close()
                    Me.m_DtdWriter = Nothing
                End If
            Catch ex As Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText48500x36(), StringTable.DecodeText30378x28(), ex.Message)

            End Try

        End Sub

        ''' <summary>
        ''' Sets the item count and file number back to 1 without touching m_ItemPath or the files
        ''' on disk.
        ''' </summary>
        Friend Sub ResetCounters()
            Me.m_ItemCount = 1
            Me.m_FileNumber = 1
        End Sub

        ''' <summary>
        ''' Loads the whole index with DTD processing and an XmlUrlResolver, so the DTD and every
        ''' item-file entity are read, then runs the XPath made from DecodeText26724x70, the encoded
        ''' value and StringTable.Е(). The first match's Ϋ child is returned, which OnCollect fills
        ''' from the item's Path. A missing index, a parse or validation error, or no match gives
        ''' StringTable.Ш().
        ''' </summary>
        Friend Function ReadCachedTitle(ByVal value As String) As String

            Dim xpath As String = String.Empty
            Dim foundvalue As String = StringTable.Ш()

            Dim xmlreadersettings As New System.Xml.XmlReaderSettings()
            ' With DTDs prohibited the DOCTYPE would make the load fail, so ProhibitDtd must stay
            ' False for the entity references to be expanded.
            xmlreadersettings.ProhibitDtd = False
            xmlreadersettings.ValidationType = System.Xml.ValidationType.DTD
            xmlreadersettings.XmlResolver = New System.Xml.XmlUrlResolver()
            Dim cachefile As String = String.Empty

            Dim reader As System.Xml.XmlReader
            Dim cachedoc As System.Xml.XPath.XPathDocument
            Dim evaluateExpression As System.Xml.XPath.XPathExpression
            Dim nodeIterator As System.Xml.XPath.XPathNodeIterator
            Dim navigator As System.Xml.XPath.XPathNavigator

            Try

                cachefile = IO.Path.Combine(Me.m_CacheFolder, StringTable.DecodeText37430x26())

                xpath = String.Concat(StringTable.DecodeText26724x70(), Hashing.Encode(value), StringTable.Е())

                Try

                    ' FileMode.Open throws when the index is missing, which the inner catch turns
                    ' into the sentinel.
                    Using fileStream As New IO.FileStream(cachefile, IO.FileMode.Open)

                        reader = System.Xml.XmlReader.Create(fileStream, xmlreadersettings)

                        If (reader.EOF = False) Then

                            cachedoc = New System.Xml.XPath.XPathDocument(reader)

                            navigator = cachedoc.CreateNavigator()
                            evaluateExpression = navigator.Compile(xpath)
                            nodeIterator = navigator.Select(evaluateExpression)

                            If nodeIterator.MoveNext() Then

                                ' A match without a Ϋ child throws on Value and ends in the inner
                                ' catch with the sentinel.
                                Dim attrNavigator As System.Xml.XPath.XPathNavigator = nodeIterator.Current.SelectSingleNode(StringTable.Ϋ())
                                foundvalue = attrNavigator.Value
                            End If

                        End If

                    End Using

                Catch ex As Exception

                    foundvalue = StringTable.Ш()
                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText48500x36(), StringTable.DecodeText46092x38(), cachefile, value, ex.Message)

                End Try

            Catch ex As Exception

                foundvalue = StringTable.Ш()
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText48500x36(), StringTable.DecodeText46092x38(), ex.Message)

            End Try

            Return foundvalue

        End Function

        ''' <summary>
        ''' Same lookup as ReadCachedTitle, but it builds a ResultItem. The name comes from the
        ''' DecodeText1032x6 child, filled from Description, and the type from the
        ''' DecodeText36014x16 child, filled from IsSystem. True means a folder; otherwise
        ''' m_List.BaseType = DocumentLibrary means a file and any other value a list item. A miss or an error returns
        ''' the default ResultItem with Name Nothing.
        ''' </summary>
        Friend Function ReadCachedResult(ByVal value As String) As ResultItem

            Dim resultitem As ResultItem = New ResultItem()

            Dim xpath As String = String.Empty

            Dim xmlreadersettings As New System.Xml.XmlReaderSettings()
            xmlreadersettings.ProhibitDtd = False
            xmlreadersettings.ValidationType = System.Xml.ValidationType.DTD
            xmlreadersettings.XmlResolver = New System.Xml.XmlUrlResolver()
            Dim cachefile As String = String.Empty

            Dim reader As System.Xml.XmlReader
            Dim cachedoc As System.Xml.XPath.XPathDocument
            Dim evaluateExpression As System.Xml.XPath.XPathExpression
            Dim nodeIterator As System.Xml.XPath.XPathNodeIterator
            Dim navigator As System.Xml.XPath.XPathNavigator

            Try

                cachefile = IO.Path.Combine(Me.m_CacheFolder, StringTable.DecodeText37430x26())

                xpath = String.Concat(StringTable.DecodeText26724x70(), Hashing.Encode(value), StringTable.Е())

                Try

                    Using fileStream As New IO.FileStream(cachefile, IO.FileMode.Open)

                        reader = System.Xml.XmlReader.Create(fileStream, xmlreadersettings)

                        If (reader.EOF = False) Then

                            cachedoc = New System.Xml.XPath.XPathDocument(reader)

                            navigator = cachedoc.CreateNavigator()
                            evaluateExpression = navigator.Compile(xpath)
                            nodeIterator = navigator.Select(evaluateExpression)

                            If nodeIterator.MoveNext() Then

                                ' Both children are required: a match lacking either makes the
                                ' Value read throw, and the inner catch then returns the default
                                ' item.
                                Dim fieldValNavigator As System.Xml.XPath.XPathNavigator = nodeIterator.Current.SelectSingleNode(StringTable.DecodeText1032x6())

                                Dim attrNavigator As System.Xml.XPath.XPathNavigator = nodeIterator.Current.SelectSingleNode(StringTable.DecodeText36014x16())

                                ' ValueAsBoolean reads the text OnCollect wrote with WriteValue on
                                ' a Boolean, which is true or false.
                                If (attrNavigator.ValueAsBoolean) Then
                                    resultitem = New ResultItem(fieldValNavigator.Value, RemoteObjectType.Folder)
                                ElseIf (Me.m_List.BaseType = SPBaseType.DocumentLibrary) Then
                                    resultitem = New ResultItem(fieldValNavigator.Value, RemoteObjectType.File)
                                Else
                                    resultitem = New ResultItem(fieldValNavigator.Value, RemoteObjectType.ListItem)
                                End If

                            End If

                        End If

                    End Using

                Catch ex As Exception

                    resultitem = New ResultItem()

                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText48500x36(), StringTable.DecodeText24778x56(), cachefile, value, ex.Message)

                End Try

            Catch ex As Exception

                resultitem = New ResultItem()

                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText48500x36(), StringTable.DecodeText24778x56(), ex.Message)

            End Try

            Return resultitem

        End Function

#End Region

#Region " Friend Properties "

        ''' <summary>
        ''' Only the index file's existence is tested; it exists as soon as Initialize succeeds,
        ''' even before any item has been collected.
        ''' </summary>
        Friend ReadOnly Property HasCacheFile() As Boolean
            Get
                'whether the cache can be used
                Return System.IO.File.Exists(System.IO.Path.Combine(Me.m_CacheFolder, StringTable.DecodeText37430x26()))
            End Get
        End Property

        ''' <summary>
        ''' Path of the first item whose field value matched the filter; Nothing until a match
        ''' happens.
        ''' </summary>
        Friend ReadOnly Property CachedUrl() As String
            Get
                Return Me.m_FoundUrl
            End Get
        End Property

        Friend ReadOnly Property CollectionId() As Guid
            Get
                Return Me.m_CollectionId
            End Get
        End Property

        Friend ReadOnly Property IsCollectionComplete() As Boolean
            Get
                Return Me.m_Complete
            End Get
        End Property

#End Region

#Region " Friend Methods "

        Friend Sub RequestCollection()

            Try
                ' The folder to collect comes from m_List.RootFolder.FullPath.
                Me.EnsureCollector(Me.m_List.RootFolder.FullPath)

            Catch ex As Exception

                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText48500x36(), StringTable.DecodeText22534x24(), ex.Message)

            End Try

        End Sub

        ''' <summary>
        ''' Sets the filter, runs RequestCollection, then closes every writer so the item files are
        ''' complete on disk before the next cache read. When the collection is not marked complete,
        ''' the counters go back to 1.
        ''' </summary>
        Friend Sub StartCollection(ByVal filterkeyvalue As String)

            Me.m_FilterValue = filterkeyvalue

            Me.RequestCollection()
            Me.CloseWriters()

            If Not (Me.m_Complete) Then
                Me.ResetCounters()
            End If

        End Sub

        Friend Sub ResetCollection()

            'remove the cache files, then collect the items again

            Try

                If (IO.Directory.Exists(Me.m_CacheFolder)) Then
                    IO.Directory.Delete(Me.m_CacheFolder, True)
                End If

                If Not (IO.Directory.Exists(Me.m_CacheFolder)) Then
                    IO.Directory.CreateDirectory(Me.m_CacheFolder)
                End If

                ' Only the folder is recreated; the index and DTD are written by Initialize, not
                ' here, and m_ItemPath still names the last item file.
                Me.RequestCollection()

            Catch ex As Exception
                LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText48500x36(), StringTable.DecodeText22534x46(), ex.Message)
            End Try

        End Sub

#End Region

#Region " Private Class "

        ''' <summary>
        ''' Callback object for the request client: it carries the folder, view query, list Guid and
        ''' web URL of the request and writes each collected item into its collector's current item
        ''' file.
        ''' </summary>
        Friend Class CollectObserver
            Implements ICollectionLifecycle

            Private m_Collector As ChangeCollector
            Private m_RelativeUrl As String
            Private m_Query As CamlQuery
            Private m_ListGuid As System.Guid
            Private m_Url As String

            Friend Sub New(ByVal collector As ChangeCollector, ByVal folderurl As String)

                Me.m_Collector = collector
                Me.m_RelativeUrl = folderurl

                ' Captured at construction; assigning new values to the collector's fields
                ' afterwards does not change what this observer reports.
                Me.m_Query = Me.m_Collector.m_Query
                Me.m_ListGuid = Me.m_Collector.m_List.ListGuid

                Me.m_Url = Me.m_Collector.m_List.Connection.WebUrl

            End Sub

            ''' <summary>
            ''' For each collected result: reads this field's value from the first row of
            ''' FieldTable, rolls over to a new item file once the current one has had 50000 calls,
            ''' writes one item element with four children, and records the first item whose field
            ''' value matches the filter key. result must be a SchemaInfo; CType throws otherwise,
            ''' outside any Try.
            ''' </summary>
            Public Sub OnCollect(ByVal result As ResultBase) Implements ICollectionLifecycle.OnCollect

                Dim folderresult As SchemaInfo = CType(result, SchemaInfo)

                Dim fieldvalue As String = String.Empty
                Dim itemStarted As Boolean = False

                Try
                    ' CStr fails on a DBNull or a missing column; the catch logs it and nothing is
                    ' written for this item, but the count in Finally still advances.
                    fieldvalue = CStr(folderresult.FieldTable.Rows(0)(Me.m_Collector.m_Field.Name))

                    ' Worked count: m_ItemCount starts at 1 and grows by one per call, so calls 1
                    ' to 50000 go to file 1; the 50001st call sees 50001, switches to file 2 and
                    ' resets the count to 1 before writing.
                    If (Me.m_Collector.m_ItemCount > 50000) Then
                        'close the current file and continue in a new cache file

                        Me.m_Collector.CloseWriters()

                        Me.m_Collector.m_ItemCount = 1

                        Me.m_Collector.m_FileNumber = (Me.m_Collector.m_FileNumber + 1)

                        Me.m_Collector.m_ItemPath = IO.Path.Combine(Me.m_Collector.m_CacheFolder, String.Format(StringTable.DecodeText42508x32(), Me.m_Collector.m_FileNumber))

                        ' Opening and closing the new file creates it on disk before its entity is
                        ' declared, so a reader resolving the new entity finds an existing, empty
                        ' file.
                        Me.m_Collector.OpenItemWriter()
                        Me.m_Collector.CloseWriters()

                        Me.m_Collector.AppendEntityDeclaration()

                        Me.m_Collector.OpenItemWriter()

                    ElseIf (Me.m_Collector.m_ItemWriter Is Nothing) Then
                        ' Reopens the writer after StartCollection or a rollover left it closed
                        ' between requests.
                        Me.m_Collector.OpenItemWriter()
                    End If

                    ' The children follow the element order declared in the DTD by WriteDtdFile.
                    Me.m_Collector.m_ItemWriter.WriteStartElement(StringTable.DecodeText612x8())
                    itemStarted = True

                    Me.m_Collector.m_ItemWriter.WriteStartElement(StringTable.DecodeText1032x6())
                    Me.m_Collector.m_ItemWriter.WriteValue(folderresult.Description)
                    Me.m_Collector.m_ItemWriter.WriteEndElement()

                    Me.m_Collector.m_ItemWriter.WriteStartElement(StringTable.Ϋ())
                    Me.m_Collector.m_ItemWriter.WriteValue(folderresult.Path)
                    Me.m_Collector.m_ItemWriter.WriteEndElement()

                    Me.m_Collector.m_ItemWriter.WriteStartElement(StringTable.DecodeText36014x16())
                    Me.m_Collector.m_ItemWriter.WriteValue(folderresult.IsSystem)
                    Me.m_Collector.m_ItemWriter.WriteEndElement()

                    Me.m_Collector.m_ItemWriter.WriteStartElement(StringTable.DecodeText2396x10())
                    Me.m_Collector.m_ItemWriter.WriteValue(fieldvalue)
                    Me.m_Collector.m_ItemWriter.WriteEndElement()

                Catch ex As Exception

                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText21440x28(), StringTable.DecodedText372(), ex.Message)

                Finally

                    ' Only the item element this call started is ended. A writer whose write failed
                    ' is in its error state and takes nothing more.
                    If itemStarted AndAlso Me.m_Collector.m_ItemWriter.WriteState <> WriteState.Error Then
                        Me.m_Collector.m_ItemWriter.WriteEndElement()
                        Me.m_Collector.m_ItemWriter.Flush()
                    End If

                    ' Counted in Finally, so failed calls also use up a slot in the current file.
                    Me.m_Collector.m_ItemCount = Me.m_Collector.m_ItemCount + 1

                End Try

                Try

                    ' This is checked only while the request client is not tracking, so only the
                    ' first match is recorded. BeginTracking returns the id that is later passed
                    ' to EndTracking and ReleaseEntry.
                    If (Not (Me.m_Collector.m_RequestClient.IsTracking) AndAlso _
                        String.Compare(fieldvalue, Me.m_Collector.m_FilterValue, True, Globalization.CultureInfo.InvariantCulture) = 0) Then
                        'value is found for this list item

                        Me.m_Collector.m_FoundUrl = folderresult.Path
                        Me.m_Collector.m_Complete = True
                        Me.m_Collector.m_CollectionId = Me.m_Collector.m_RequestClient.BeginTracking(RequestType.CollectFolderContent)
                    End If

                Catch ex As Exception
                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText21440x28(), StringTable.DecodedText372(), StringTable.DecodeText20514x26(), ex.Message)
                End Try

            End Sub

            ''' <summary>
            ''' Any end other than EndBySuspend marks the collection incomplete, which makes
            ''' StartCollection reset the counters and GetFieldValueOrError read the cache again
            ''' instead of using CachedUrl.
            ''' </summary>
            Public Sub OnEndCollect(ByVal state As ListItemCollectState) Implements ICollectionLifecycle.OnEndCollect
                If (state <> ListItemCollectState.EndBySuspend) Then
                    Me.m_Collector.m_Complete = False
                End If

            End Sub

            Public ReadOnly Property CollectFolderOnly() As Boolean Implements ICollectionLifecycle.CollectFolderOnly
                Get
                    Return False
                End Get
            End Property

            Public Sub OnPrepareCollect() Implements ICollectionLifecycle.OnPrepareCollect

            End Sub

            Public ReadOnly Property RelativeUrl() As String Implements ICollectionLifecycle.RelativeUrl
                Get
                    Return Me.m_RelativeUrl
                End Get
            End Property

            Public ReadOnly Property ViewGuid() As System.Guid Implements ICollectionLifecycle.ViewGuid
                Get
                    Return System.Guid.Empty
                End Get
            End Property

            Public ReadOnly Property ViewQuery() As CamlQuery Implements ICollectionLifecycle.ViewQuery
                Get
                    Return Me.m_Query
                End Get
            End Property

            Public ReadOnly Property ListGuid() As System.Guid Implements ICollectionLifecycle.ListGuid
                Get
                    Return Me.m_ListGuid
                End Get
            End Property

            Public ReadOnly Property Url() As String Implements ICollectionLifecycle.Url
                Get
                    Return Me.m_Url
                End Get
            End Property

        End Class

#End Region

    End Class

    ''' <summary>
    ''' Pair returned by the query and cache-read methods. As a structure its default value has Name
    ''' Nothing and ObjectType at the enum's zero value, which callers receive on misses and errors.
    ''' </summary>
    Friend Structure ResultItem
        Public Name As String
        Public ObjectType As RemoteObjectType

        Friend Sub New(ByVal itemName As String, ByVal itemType As RemoteObjectType)
            Me.Name = itemName
            Me.ObjectType = itemType

        End Sub

    End Structure

#End Region

End Class
End Namespace
