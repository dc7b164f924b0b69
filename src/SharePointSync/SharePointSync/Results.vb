' Defines the result objects of the sync code. All of them derive from ResultBase, which holds a
' numeric kind, a flag and a version family. Each subclass wraps one kind of record: item
' references, source/target pairs, principals, webs, raw XML elements, schema metadata, scoped
' values, role assignments, text, error codes and principal info. Most constructors are Friend, so
' instances are built inside the assembly and handed to callers read-only. Every base call in this
' file passes kind 0, except ErrorResult and PrincipalResult, which pass 1, and ScopedValue, which
' lets its caller choose and defaults to 0.
Imports System.Xml
Imports Pelvera.Office.SharePoint.Remoting
Imports Pelvera.Office.SharePoint.Remoting.PeopleManagement
Imports Pelvera.Office.SharePoint.Remoting.Support

Namespace SharePointSync

    Public Class ResultBase
        ''' <summary>
        ''' The kind code is fixed at construction and never changes. It is 1 for ErrorResult and
        ''' PrincipalResult, 0 for the other classes here, and caller-chosen for ScopedValue.
        ''' </summary>
        Friend _kind As Integer = 0
        ''' <summary>
        ''' These two Friend fields have no setters in this class. They stay False and
        ''' SharePoint2003 unless code in the same assembly assigns them directly, because the
        ''' public properties only read them.
        ''' </summary>
        Friend _isFlagged As Boolean = False
        Friend _versionFamily As SPVersionFamily = SPVersionFamily.SharePoint2003

        ''' <summary>
        ''' Only subclasses and code in this assembly can call this constructor. There is no
        ''' parameterless constructor, so every subclass must chain here with a kind value.
        ''' </summary>
        Friend Sub New(ByVal resultKind As Integer)
            _kind = resultKind
        End Sub

        Public ReadOnly Property Kind() As Integer
            Get
                Return _kind
            End Get
        End Property

        Public ReadOnly Property IsFlagged() As Boolean
            Get
                Return _isFlagged
            End Get
        End Property

        Public ReadOnly Property VersionFamily() As SPVersionFamily
            Get
                Return _versionFamily
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Identifies one item by its Guid, title and URL. The values are stored exactly as passed,
    ''' with no checks, so a Nothing title or URL comes back unchanged.
    ''' </summary>
    Public Class ItemReference
        Inherits ResultBase
        Private _id As Guid
        Private _title As String
        Private _url As String

        Friend Sub New(ByVal itemId As Guid, ByVal itemTitle As String, ByVal itemUrl As String)
            MyBase.New(0)
            _id = itemId
            _title = itemTitle
            _url = itemUrl
        End Sub

        Public ReadOnly Property Id() As Guid
            Get
                Return _id
            End Get
        End Property

        Public ReadOnly Property Title() As String
            Get
                Return _title
            End Get
        End Property

        Public ReadOnly Property Url() As String
            Get
                Return _url
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Keeps a source string and a target string as given. Nothing here relates or validates the
    ''' two.
    ''' </summary>
    Public Class MovePair
        Inherits ResultBase
        Private _source As String
        Private _target As String

        Friend Sub New(ByVal sourceValue As String, ByVal targetValue As String)
            MyBase.New(0)
            _source = sourceValue
            _target = targetValue
        End Sub

        Public ReadOnly Property Source() As String
            Get
                Return _source
            End Get
        End Property

        Public ReadOnly Property Target() As String
            Get
                Return _target
            End Get
        End Property
    End Class

    Partial Public Class PrincipalEntry
        Inherits ResultBase
        ''' <summary>
        ''' The properties below only read these fields, so any assignment comes from constructors
        ''' or other members of the partial class.
        ''' </summary>
        Private _name As String
        Private _listId As Guid
        Private _owner As String
        Private _displayName As String
        Private _email As String
        Private _isActive As Boolean
        ''' <summary>
        ''' Level and Rank are plain integers that read 0 until assigned.
        ''' </summary>
        Private _level As Integer
        Private _rank As Integer

        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property ListId() As Guid
            Get
                Return _listId
            End Get
        End Property

        Public ReadOnly Property Owner() As String
            Get
                Return _owner
            End Get
        End Property

        Public ReadOnly Property DisplayName() As String
            Get
                Return _displayName
            End Get
        End Property

        Public ReadOnly Property Email() As String
            Get
                Return _email
            End Get
        End Property

        Public ReadOnly Property IsActive() As Boolean
            Get
                Return _isActive
            End Get
        End Property

        Public ReadOnly Property Level() As Integer
            Get
                Return _level
            End Get
        End Property

        Public ReadOnly Property Rank() As Integer
            Get
                Return _rank
            End Get
        End Property
    End Class

    Public Class ItemXml
        Inherits ResultBase
        ''' <summary>
        ''' Holds the XmlElement reference it was given, not a copy. Later edits to that node, made
        ''' through any reference, show through Element. ListXml and RoleXml behave the same way.
        ''' </summary>
        Private _element As XmlElement

        Friend Sub New(ByVal itemElement As XmlElement)
            MyBase.New(0)
            _element = itemElement
        End Sub

        Public ReadOnly Property Element() As XmlElement
            Get
                Return _element
            End Get
        End Property
    End Class

    Partial Public Class WebInfo
        Inherits ResultBase
        ''' <summary>
        ''' The properties below only read these fields, so their values come from the constructors
        ''' of the partial class.
        ''' </summary>
        Private _url As String
        Private _webId As Guid
        Private _isRoot As Boolean
        Private _isHidden As Boolean

        ''' <summary>
        ''' This three-argument form chains to the four-argument constructor and passes False as the
        ''' last argument, so callers do not have to supply it.
        ''' </summary>
        Friend Sub New(ByVal webUrl As String, ByVal webIdentifier As String, ByVal rootWeb As Boolean)
            Me.New(webUrl, webIdentifier, rootWeb, False)
        End Sub

        Public ReadOnly Property Url() As String
            Get
                Return _url
            End Get
        End Property

        Public ReadOnly Property WebId() As Guid
            Get
                Return _webId
            End Get
        End Property

        Public ReadOnly Property IsRoot() As Boolean
            Get
                Return _isRoot
            End Get
        End Property

        Public ReadOnly Property IsHidden() As Boolean
            Get
                Return _isHidden
            End Get
        End Property
    End Class

    Public Class ListXml
        Inherits ResultBase
        Private _element As XmlElement

        Friend Sub New(ByVal listElement As XmlElement)
            MyBase.New(0)
            _element = listElement
        End Sub

        Public ReadOnly Property Element() As XmlElement
            Get
                Return _element
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Describes one schema by name, title, description and path, plus two tables from a metadata
    ''' DataSet and three ordering values that can be changed after construction.
    ''' </summary>
    Public Class SchemaInfo
        Inherits ResultBase
        Private _isSystem As Boolean
        Private _description As String
        Private _name As String
        Private _title As String
        Private _path As String
        Private _category As String
        Private _majorVersion As Integer
        Private _order As Integer
        Private _fieldTable As DataTable
        Private _metadataSchemaTable As DataTable

        ''' <summary>
        ''' Both tables are looked up by name in metadata. DataTableCollection's string indexer
        ''' returns Nothing for a missing name, so FieldTable or MetadataSchemaTable can be Nothing.
        ''' Passing Nothing as metadata throws a NullReferenceException here.
        ''' </summary>
        Friend Sub New(ByVal schemaName As String, ByVal schemaTitle As String, ByVal schemaDescription As String, _
                       ByVal schemaPath As String, ByVal systemSchema As Boolean, ByVal metadata As DataSet)
            MyBase.New(0)
            _name = schemaName
            _title = schemaTitle
            _description = schemaDescription
            _path = schemaPath
            _isSystem = systemSchema
            _metadataSchemaTable = metadata.Tables(XmlTags.SchemaXmlTagName)
            ' FieldTable is the table named by XmlTags.UsersXmlTagName. The DataSet must therefore
            ' use that name, and the schema tag name, as its table names, or the properties return
            ' Nothing.
            _fieldTable = metadata.Tables(XmlTags.UsersXmlTagName)
        End Sub

        Public ReadOnly Property IsSystem() As Boolean
            Get
                Return _isSystem
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property Title() As String
            Get
                Return _title
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                Return _description
            End Get
        End Property

        Public ReadOnly Property Path() As String
            Get
                Return _path
            End Get
        End Property

        ''' <summary>
        ''' Returns the DataTable itself, so callers that edit its rows change the table shared with
        ''' the DataSet.
        ''' </summary>
        Public ReadOnly Property FieldTable() As DataTable
            Get
                Return _fieldTable
            End Get
        End Property

        Public ReadOnly Property MetadataSchemaTable() As DataTable
            Get
                Return _metadataSchemaTable
            End Get
        End Property

        ''' <summary>
        ''' Category, MajorVersion and Order are the only writable members of this class. They start
        ''' as Nothing, 0 and 0 until a caller sets them.
        ''' </summary>
        Public Property Category() As String
            Get
                Return _category
            End Get
            Set(ByVal Value As String)
                _category = Value
            End Set
        End Property

        Public Property MajorVersion() As Integer
            Get
                Return _majorVersion
            End Get
            Set(ByVal Value As Integer)
                _majorVersion = Value
            End Set
        End Property

        Public Property Order() As Integer
            Get
                Return _order
            End Get
            Set(ByVal Value As Integer)
                _order = Value
            End Set
        End Property
    End Class

    Public Class RoleXml
        Inherits ResultBase
        Private _element As XmlElement

        Friend Sub New(ByVal roleElement As XmlElement)
            MyBase.New(0)
            _element = roleElement
        End Sub

        Public ReadOnly Property Element() As XmlElement
            Get
                Return _element
            End Get
        End Property
    End Class

    Public Class PropertyMapXml
        Inherits ResultBase
        Private _element As XmlElement
        ''' <summary>
        ''' Properties holds the caller's Hashtable by reference. Entries added or removed through
        ''' either reference are visible through the other.
        ''' </summary>
        Private _properties As Hashtable

        Friend Sub New(ByVal sourceElement As XmlElement, ByVal propertyTable As Hashtable)
            MyBase.New(0)
            _element = sourceElement
            _properties = propertyTable
        End Sub

        Public ReadOnly Property Element() As XmlElement
            Get
                Return _element
            End Get
        End Property

        Public ReadOnly Property Properties() As Hashtable
            Get
                Return _properties
            End Get
        End Property
    End Class

    Public Class ScopedValue
        Inherits ResultBase
        Private _name As String
        Private _value As String
        Private _type As String

        ''' <summary>
        ''' This is the one constructor in the file where the caller picks Kind. Leaving resultKind
        ''' out gives 0, the same as the other value results.
        ''' </summary>
        Friend Sub New(ByVal valueName As String, ByVal valueText As String, ByVal valueType As String, Optional ByVal resultKind As Integer = 0)
            MyBase.New(resultKind)
            _name = valueName
            _value = valueText
            _type = valueType
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property Value() As String
            Get
                Return _value
            End Get
        End Property

        Public ReadOnly Property Type() As String
            Get
                Return _type
            End Get
        End Property
    End Class

    Public Class ElementPair
        Inherits ResultBase
        ''' <summary>
        ''' Both elements default to Nothing. The single-element constructor leaves Second unset.
        ''' </summary>
        Private _first As XmlElement = Nothing
        Private _second As XmlElement = Nothing

        ''' <summary>
        ''' With this overload, Second stays Nothing, so code reading Second must handle Nothing.
        ''' </summary>
        Friend Sub New(ByVal firstElement As XmlElement)
            MyBase.New(0)
            _first = firstElement
        End Sub

        Friend Sub New(ByVal firstElement As XmlElement, ByVal secondElement As XmlElement)
            MyBase.New(0)
            _first = firstElement
            _second = secondElement
        End Sub

        Public ReadOnly Property First() As XmlElement
            Get
                Return _first
            End Get
        End Property

        Public ReadOnly Property Second() As XmlElement
            Get
                Return _second
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Wraps a single string result, stored as given.
    ''' </summary>
    Public Class TextResult
        Inherits ResultBase
        Private _text As String

        Friend Sub New(ByVal resultText As String)
            MyBase.New(0)
            _text = resultText
        End Sub

        Public ReadOnly Property Text() As String
            Get
                Return _text
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Describes one role: id, name, description, role type, base permission mask and rights.
    ''' </summary>
    Public Class RoleAssignment
        Inherits ResultBase
        Private _id As Long = 0L
        ''' <summary>
        ''' The permission mask is stored as a raw ULong. The constructor and the setter convert
        ''' with CULng, and the getter casts back to SPBasePermissions, so the same bits round-trip.
        ''' For example, a mask whose values sum to 9 is stored as 9 and read back as those same
        ''' flags.
        ''' </summary>
        Private _basePermissions As ULong = 0UL
        ''' <summary>
        ''' Until the constructor assigns them, the rights field is EmptyMask and the role type is
        ''' None.
        ''' </summary>
        Private _rights As SPRights = SPRights.EmptyMask
        Private _name As String = Nothing
        Private _description As String = Nothing
        Private _roleType As SPRoleType = SPRoleType.None

        ''' <summary>
        ''' Unlike most constructors in this file, this one is Public, so code outside the assembly
        ''' can create role assignments. After construction, only assembly code can change
        ''' BasePermissions and Rights, through the Friend setters.
        ''' </summary>
        Public Sub New(ByVal roleId As Long, ByVal roleName As String, ByVal roleDescription As String, _
                       ByVal roleKind As SPRoleType, ByVal permissions As SPBasePermissions, ByVal roleRights As SPRights)
            MyBase.New(0)
            _id = roleId
            _name = roleName
            _description = roleDescription
            _roleType = roleKind
            _basePermissions = CULng(permissions)
            _rights = roleRights
        End Sub

        Public ReadOnly Property RoleType() As SPRoleType
            Get
                Return _roleType
            End Get
        End Property

        Public ReadOnly Property Id() As Long
            Get
                Return _id
            End Get
        End Property

        Public Property BasePermissions() As SPBasePermissions
            Get
                ' CType reinterprets the stored ULong as the enum. Bits that match no named member
                ' are kept rather than rejected.
                Return CType(_basePermissions, SPBasePermissions)
            End Get
            Friend Set(ByVal Value As SPBasePermissions)
                _basePermissions = CULng(Value)
            End Set
        End Property

        Public Property Rights() As SPRights
            Get
                Return _rights
            End Get
            Friend Set(ByVal Value As SPRights)
                _rights = Value
            End Set
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                Return _description
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Carries only an integer error code. It uses kind 1, which sets it apart from the kind 0
    ''' value results.
    ''' </summary>
    Public Class ErrorResult
        Inherits ResultBase
        Private _errorCode As Integer = 0

        ''' <summary>
        ''' The code is stored as given. No range is enforced, so 0 and negative values are
        ''' accepted.
        ''' </summary>
        Public Sub New(ByVal code As Integer)
            MyBase.New(1)
            _errorCode = code
        End Sub

        Public ReadOnly Property ErrorCode() As Integer
            Get
                Return _errorCode
            End Get
        End Property
    End Class

    Public Class PrincipalResult
        Inherits ResultBase
        Private _principal As PrincipalInfo = Nothing

        ''' <summary>
        ''' PrincipalResult also uses kind 1, the same as ErrorResult. Kind alone therefore cannot
        ''' tell the two apart, and a type check is needed to pick the right one.
        ''' </summary>
        Public Sub New(ByVal info As PrincipalInfo)
            MyBase.New(1)
            _principal = info
        End Sub

        ''' <summary>
        ''' Returns the PrincipalInfo passed to the constructor, which may be Nothing, since the
        ''' constructor does not check it.
        ''' </summary>
        Public ReadOnly Property Principal() As PrincipalInfo
            Get
                Return _principal
            End Get
        End Property
    End Class

End Namespace
