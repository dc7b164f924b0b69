' Describes, as XmlSerializer classes, the XML exchanged with the SharePoint lists web service:
' result batches of new, updated and deleted fields with list properties, and batches of field
' create or update requests. Public fields hold the data, and the XmlAttribute or XmlElement mark
' on each one decides whether it is written as an attribute or as a child element. Each method
' class pairs an ID attribute with one field, so a batch is a list of these pairs under a wrapper
' element.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml
Imports System.Xml.Serialization


Namespace Pelvera.Office.SharePoint.Remoting.Schema

    ''' <summary>
    ''' Has the same three attributes as FieldResultSchema. Any of them left as Nothing is not
    ''' written.
    ''' </summary>
    Public Class FieldSchema
        <XmlAttribute()> Public ID As String
        <XmlAttribute()> Public Name As String
        <XmlAttribute()> Public [Type] As String
    End Class

    Public Class FieldMethodSchema
        <XmlAttribute()> Public ID As String
        <XmlElement()> Public ErrorCode As String
        <XmlElement()> Public Field As FieldSchema

        ''' <summary>
        ''' XmlSerializer needs a public parameterless constructor to create instances when reading.
        ''' The Friend overload below serves code in the same assembly.
        ''' </summary>
        Public Sub New()
        End Sub

        Friend Sub New(ByVal methodId As String, ByVal fieldValue As FieldSchema)
            Me.ID = methodId
            Me.Field = fieldValue
        End Sub
    End Class

    Public Class FieldResultSchema
        <XmlAttribute()> Public ID As String
        <XmlAttribute()> Public Name As String
        <XmlAttribute()> Public [Type] As String
    End Class

    Public Class FieldResultMethodSchema
        <XmlAttribute()> Public ID As String
        <XmlElement()> Public ErrorCode As String
        <XmlElement()> Public Field As FieldResultSchema

        Public Sub New()
        End Sub

        Friend Sub New(ByVal methodId As String, ByVal fieldValue As FieldResultSchema)
            Me.ID = methodId
            Me.Field = fieldValue
        End Sub
    End Class


    ''' <summary>
    ''' The three lists are written as the NewFields, UpdateFields and DeleteFields wrappers, each
    ''' holding Method entries. One entry class serves all three operations.
    ''' </summary>
    <Serializable(), _
    XmlType("Results")> _
    Public Class ListResultSchema
        ''' <summary>
        ''' The list starts empty, not Nothing, so Add works at once. With no entries, an empty
        ''' NewFields wrapper is written instead of nothing.
        ''' </summary>
        <XmlArray("NewFields"), _
        XmlArrayItem("Method")> _
        Public NewMethods As New List(Of FieldResultMethodSchema)

        <XmlArray("UpdateFields"), _
        XmlArrayItem("Method")> _
        Public UpdateMethods As New List(Of FieldResultMethodSchema)

        <XmlArray("DeleteFields"), _
        XmlArrayItem("Method")> _
        Public DeleteMethods As New List(Of FieldResultMethodSchema)

        <XmlElement("ListProperties")> _
        Public ListProperties As New ListPropertiesSchema
    End Class

    ''' <summary>
    ''' Contains the more information of the list creation
    ''' </summary>
    <Serializable(), _
    XmlType("ResultDescriptor", Namespace:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class ListResultMethodDescriptor
        <XmlElement("Results")> _
        Public Results As New ListResultSchema
    End Class

    ''' <summary>
    ''' Every flag and limit is a String, so values pass through as the service wrote them, with no
    ''' Boolean or number parsing.
    ''' </summary>
    Public Class ListPropertiesSchema
        <XmlAttribute()> Public EnableAttachments As String
        <XmlAttribute()> Public EnableModeration As String
        <XmlAttribute()> Public EnableVersioning As String
        <XmlAttribute()> Public EnableMinorVersion As String
        <XmlAttribute()> Public RequireCheckout As String
        <XmlAttribute()> Public MajorVersionLimit As String
        <XmlAttribute()> Public MajorWithMinorVersionsLimit As String
        <XmlAttribute()> Public Hidden As String
        <XmlAttribute()> Public AllowMultiResponses As String
        <XmlAttribute()> Public MultipleDataList As String
        <XmlAttribute()> Public EnableAssignedToEmail As String
        <XmlAttribute()> Public EmailInsertsFolder As String
        <XmlAttribute()> Public EmailAlias As String
        <XmlAttribute()> Public SendToLocation As String
        <XmlAttribute()> Public ID As String
        <XmlAttribute()> Public BaseType As String
        <XmlAttribute()> Public Version As String
        <XmlAttribute()> Public ServerTemplate As String
    End Class


    Public Class FieldCreateSchema
        <XmlAttribute()> Public [Type] As String
        <XmlAttribute()> Public Group As String
        <XmlAttribute()> Public DisplayName As String
        ''' <summary>
        ''' Unlike the String fields, this Boolean is always written as true or false, because an
        ''' unset value type cannot be told apart from False.
        ''' </summary>
        <XmlAttribute()> Public FromBaseType As Boolean
        <XmlAttribute()> Public Description As String

        Public Sub New()
        End Sub

        Friend Sub New(ByVal fieldType As String, ByVal fieldGroup As String, ByVal fieldDisplayName As String, ByVal isFromBaseType As Boolean, ByVal fieldDescription As String)
            Me.Type = fieldType
            Me.Group = fieldGroup
            Me.DisplayName = fieldDisplayName
            Me.FromBaseType = isFromBaseType
            Me.Description = fieldDescription
        End Sub
    End Class

    Public Class FieldCreateMethodSchema
        <XmlAttribute()> Public ID As String
        <XmlElement()> Public Field As FieldCreateSchema

        Public Sub New()
        End Sub

        Friend Sub New(ByVal methodId As String, ByVal fieldValue As FieldCreateSchema)
            Me.ID = methodId
            Me.Field = fieldValue
        End Sub
    End Class

    ''' <summary>
    ''' The create attributes are inherited, so an update field also carries Type, Group,
    ''' DisplayName, FromBaseType and Description.
    ''' </summary>
    Public Class FieldUpdateSchema
        Inherits FieldCreateSchema

        ''' <summary>
        ''' ID, Name and DefaultValue are child elements here, but the same names are attributes in
        ''' FieldSchema.
        ''' </summary>
        <XmlElement()> Public ID As String
        <XmlElement()> Public Name As String
        <XmlElement()> Public DefaultValue As String
        ''' <summary>
        ''' These value-type defaults are written on every update even when never set, for example
        ''' Required true and MaxLength 255.
        ''' </summary>
        <XmlAttribute()> Public Required As Boolean = True
        <XmlAttribute()> Public [Sealed] As Boolean = False
        <XmlAttribute()> Public MaxLength As Integer = 255
        <XmlAttribute()> Public Min As Integer = 0
        <XmlAttribute()> Public Max As Integer = 0
        <XmlAttribute()> Public NumLines As Integer = 0
        ''' <summary>
        ''' Written as a Choices element with one Choice child per string. The list starts empty.
        ''' </summary>
        <XmlArray("Choices"), XmlArrayItem("Choice")> Public Choices As New List(Of String)
    End Class

    Public Class FieldUpdateMethodSchema
        <XmlAttribute()> Public ID As String
        <XmlElement()> Public Field As FieldUpdateSchema

        Public Sub New()
        End Sub

        Friend Sub New(ByVal methodId As String, ByVal fieldValue As FieldUpdateSchema)
            Me.ID = methodId
            Me.Field = fieldValue
        End Sub
    End Class

    <Serializable()> _
    Public Class FieldUpdateMethodDescriptor
        ''' <summary>
        ''' Each update method is written as a Method element inside a Fields wrapper.
        ''' </summary>
        <XmlArray("Fields"), XmlArrayItem("Method")> Public Methods As New List(Of FieldUpdateMethodSchema)
    End Class

End Namespace
