Imports System.Xml.Serialization

Namespace Pelvera.Office.SharePoint.Remoting.Schema

#Region " Users and roles (UserGroup service) "

    ''' <summary>A role definition: name, description and permission mask.</summary>
    Public Class XRoleDef
        Public Name As String
        Public Description As String
        Public BasePermissions As SPBasePermissions
    End Class

    ''' <summary>A SharePoint group to create and its owner.</summary>
    Public Class XGroupAdd
        Public Name As String
        Public OwnerId As Integer
        Public OwnerIsUser As Boolean
        Public DefaultUserLoginName As String
        Public Description As String
    End Class

    ''' <summary>The users to add to a group or role, written as a Users element.</summary>
    <XmlRoot("Users")> _
    Public Class AddUserDescriptor
        <XmlElement("User")> Public Users As New List(Of UserSchema)
    End Class

    Public Class UserSchema
        <XmlAttribute()> Public LoginName As String
        <XmlAttribute()> Public Email As String
        <XmlAttribute()> Public Name As String
        <XmlAttribute()> Public Notes As String
    End Class

#End Region

#Region " Fields and lists (Lists and Webs services) "

    ''' <summary>New fields of a list or web, written as a Fields element with one Method per field.</summary>
    <Serializable()> _
    Public Class MethodDescriptor
        <XmlArray("Fields"), XmlArrayItem("Method")> Public Methods As New List(Of FieldCreateMethodSchema)
    End Class

    ''' <summary>The list properties to change, written as a List element.</summary>
    <Serializable()> _
    Public Class ListUpdateDescriptor
        <XmlElement("List")> Public Properties As New ListPropertiesSchema
    End Class

#End Region

#Region " List item batches (Lists.UpdateListItems) "

    Public Class XFieldListItem
        <XmlAttribute()> Public Name As String
        <XmlText()> Public Value As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String, ByVal value As Object)
            Me.Name = name
            Me.Value = Convert.ToString(value)
        End Sub
    End Class

    Public Class XMethodListItem
        <XmlAttribute()> Public ID As String
        <XmlAttribute()> Public Cmd As String
        <XmlElement("Field")> Public Field As New List(Of XFieldListItem)
    End Class

    ''' <summary>One method of a batch, written as a Batch element.</summary>
    <XmlRoot("Batch")> _
    Public Class XBatchListItem
        <XmlAttribute()> Public ListVersion As String
        <XmlAttribute()> Public RootFolder As String
        <XmlElement("Method")> Public Property Method() As XMethodListItem
    End Class

    ''' <summary>Several methods in one batch.</summary>
    <XmlRoot("Batch")> _
    Public Class XBatchListItemEx
        <XmlAttribute()> Public ListVersion As String
        <XmlAttribute()> Public RootFolder As String
        <XmlElement("Method")> Public Method As New List(Of XMethodListItem)
    End Class

#End Region

#Region " Content types "

    Public Class ContentTypeLinkFieldSchema
        <XmlAttribute()> Public Name As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal fieldName As String)
            Me.Name = fieldName
        End Sub
    End Class

    Public Class ContentTypeMethodSchema
        <XmlAttribute()> Public ID As String
        <XmlElement("FieldRef")> Public Field As ContentTypeLinkFieldSchema

        Public Sub New()
        End Sub

        Public Sub New(ByVal id As String, ByVal link As ContentTypeLinkFieldSchema)
            Me.ID = id
            Me.Field = link
        End Sub
    End Class

    Public Class ContentTypeDefaults
        <XmlAttribute()> Public Description As String
        <XmlAttribute()> Public Group As String
    End Class

    ''' <summary>A content type to create: its linked fields (Fields) and its properties (Defaults).</summary>
    <Serializable()> _
    Public Class ContentTypeMethodDescriptor
        <XmlArray("Fields"), XmlArrayItem("Method")> Public Methods As New List(Of ContentTypeMethodSchema)
        <XmlElement("Defaults")> Public ContentTypes As New ContentTypeDefaults
    End Class

#End Region

#Region " Views "

    Public Class ViewLinkFieldSchema
        <XmlAttribute()> Public Name As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal fieldName As String)
            Me.Name = fieldName
        End Sub
    End Class

    Public Class ViewRowLimitSchema
        <XmlAttribute()> Public Paged As Boolean
        <XmlText()> Public Value As Integer = 100
    End Class

    ''' <summary>A view to create or change: its fields, row limit, type, default flag and query.</summary>
    <XmlRoot("View")> _
    Public Class ViewDescriptor
        <XmlArray("ViewFields"), XmlArrayItem("FieldRef")> Public ViewFields As New List(Of ViewLinkFieldSchema)
        <XmlElement("RowLimit")> Public RowLimit As New ViewRowLimitSchema
        <XmlAttribute()> Public Type As String
        <XmlAttribute()> Public MakeViewDefault As Boolean
        <XmlIgnore()> Public Query As String

        ''' <summary>The query as the Query element it is sent in (its CAML as inner XML, not as text).</summary>
        <XmlAnyElement("Query")> _
        Public Property QueryElement() As Xml.XmlElement
            Get
                If String.IsNullOrEmpty(Query) Then Return Nothing
                Dim element As Xml.XmlElement = New Xml.XmlDocument().CreateElement("Query")
                element.InnerXml = Query
                Return element
            End Get
            Set(ByVal value As Xml.XmlElement)
                Query = If(value Is Nothing, Nothing, value.InnerXml)
            End Set
        End Property
    End Class

#End Region

End Namespace
