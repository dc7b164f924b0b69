Imports System.Globalization
Imports System.Xml
Imports SharePointSync

Namespace App.SharePointFiles

    ''' <summary>
    ''' One list or library of a web, read from its Lists.GetList element: its id, kind, language,
    ''' root folder and fields, and the options used when values are imported into it.
    ''' </summary>
    Public Class ListContext
        Implements IRemoteItem

#Region " Fields "
        Private ReadOnly _element As XmlElement
        Private ReadOnly _connection As ServerConnection
        Private ReadOnly _fields As New FieldDefinitionCollection()
        Private ReadOnly _timeVerified As DateTime = DateTime.Now
        Private _rootFolder As RemoteItem
#End Region

        ''' <summary>The list described by listElement, in the web connection.</summary>
        Public Sub New(ByVal listElement As XmlElement, ByVal connection As ServerConnection)
            _element = listElement
            _connection = connection
            For Each field As XmlElement In listElement.GetElementsByTagName("Field")
                _fields.Add(New FieldDefinition(Me, field, Nothing))
            Next
        End Sub

#Region " Properties "
        Public ReadOnly Property Connection() As ServerConnection
            Get
                Return _connection
            End Get
        End Property

        Public ReadOnly Property RequestManager() As SharePointRequestClient Implements IRemoteItem.RequestManager
            Get
                Return _connection.RequestManager
            End Get
        End Property

        Public ReadOnly Property TimeVerified() As DateTime Implements IRemoteItem.TimeVerified
            Get
                Return _timeVerified
            End Get
        End Property

        Public ReadOnly Property ListGuid() As Guid
            Get
                Return New Guid(_element.GetAttribute("ID"))
            End Get
        End Property

        Public ReadOnly Property Title() As String
            Get
                Return _element.GetAttribute("Title")
            End Get
        End Property

        ''' <summary>The server-relative URL of the list's web; item paths below it are web-relative.</summary>
        Public ReadOnly Property ServerRelativeUrl() As String
            Get
                Return New Uri(_connection.WebUrl).AbsolutePath.TrimEnd("/"c)
            End Get
        End Property

        ''' <summary>1 for a document library.</summary>
        Public ReadOnly Property BaseType() As Integer
            Get
                Return ReadInteger("BaseType")
            End Get
        End Property

        ''' <summary>The list template number.</summary>
        Public ReadOnly Property ServerTemplate() As Integer
            Get
                Return ReadInteger("ServerTemplate")
            End Get
        End Property

        Public ReadOnly Property ListVersion() As String
            Get
                Return _element.GetAttribute("Version")
            End Get
        End Property

        Public ReadOnly Property SupportsAttachments() As Boolean
            Get
                Return String.Equals(_element.GetAttribute("EnableAttachments"), "True", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        ''' <summary>The language of the list's regional settings (the web's when the list names none).</summary>
        Public ReadOnly Property LanguageId() As Integer
            Get
                Dim language As XmlNodeList = _element.GetElementsByTagName("Language")
                If language.Count > 0 Then Return Integer.Parse(language(0).InnerText, CultureInfo.InvariantCulture)
                Return CultureInfo.InvariantCulture.LCID
            End Get
        End Property

        ''' <summary>The list's time zone bias in minutes, 0 when the list names none.</summary>
        Public ReadOnly Property TimeZoneBias() As Integer
            Get
                Dim bias As XmlNodeList = _element.GetElementsByTagName("Bias")
                If bias.Count > 0 Then Return Integer.Parse(bias(0).InnerText, CultureInfo.InvariantCulture)
                Return 0
            End Get
        End Property

        Public ReadOnly Property RootFolder() As RemoteItem
            Get
                If _rootFolder Is Nothing Then _rootFolder = New RemoteItem(_element.GetAttribute("RootFolder"), Nothing, Me)
                Return _rootFolder
            End Get
        End Property

        Public ReadOnly Property Fields() As FieldDefinitionCollection
            Get
                Return _fields
            End Get
        End Property

        ''' <summary>The number of items in the list.</summary>
        Public ReadOnly Property ItemCount() As Integer
            Get
                Return ReadInteger("ItemCount")
            End Get
        End Property

        ''' <summary>The item count above which lookups use the local change cache.</summary>
        Public Property ListViewThreshold() As Integer = 5000

        ''' <summary>The date pattern imported values are read with; blank reads them in the current culture.</summary>
        Public Property ImportDateFormat() As String = String.Empty

        ''' <summary>True when imported dates are already universal time.</summary>
        Public Property ImportDatesAreUtc() As Boolean

        ''' <summary>True when empty imported values are accepted without a message.</summary>
        Public Property AcceptEmptyValues() As Boolean

        ''' <summary>How imported user values are matched: by display name or by login.</summary>
        Public Property UserNameType() As Pelvera.Office.SharePoint.Remoting.RequestManagement.UserNameQueryType = Pelvera.Office.SharePoint.Remoting.RequestManagement.UserNameQueryType.LoginName
#End Region

        ''' <summary>The text of a moderation status value, from the choices of the list's moderation field.</summary>
        Public Function GetModerationStatusText(ByVal status As Integer) As String
            Dim field As FieldDefinition = _fields("_ModerationStatus")
            If field IsNot Nothing AndAlso field.Choices IsNot Nothing AndAlso status >= 0 AndAlso status < field.Choices.Count Then Return field.Choices(status)
            Return status.ToString(CultureInfo.InvariantCulture)
        End Function

        Private Function ReadInteger(ByVal attributeName As String) As Integer
            Dim value As Integer
            Integer.TryParse(_element.GetAttribute(attributeName), value)
            Return value
        End Function

    End Class

    ''' <summary>The fields of a list, in schema order, and by internal name.</summary>
    Public Class FieldDefinitionCollection
        Inherits System.Collections.ObjectModel.Collection(Of FieldDefinition)

        ''' <summary>The field with this internal name, or Nothing.</summary>
        Default Public Overloads ReadOnly Property Item(ByVal name As String) As FieldDefinition
            Get
                For Each field As FieldDefinition In Me
                    If String.Equals(field.Name, name, StringComparison.OrdinalIgnoreCase) Then Return field
                Next
                Return Nothing
            End Get
        End Property
    End Class

    ''' <summary>A folder of a list, by its URL.</summary>
    Public Class RemoteItem
        Implements IRemoteItem

        Private ReadOnly _fullPath As String
        Private ReadOnly _parent As RemoteItem
        Private ReadOnly _list As ListContext
        Private ReadOnly _timeVerified As DateTime = DateTime.Now

        Public Sub New(ByVal folderUrl As String, ByVal parent As RemoteItem, ByVal list As ListContext)
            _fullPath = folderUrl
            _parent = parent
            _list = list
        End Sub

        Public ReadOnly Property FullPath() As String
            Get
                Return _fullPath
            End Get
        End Property

        Public ReadOnly Property Parent() As RemoteItem
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property List() As ListContext
            Get
                Return _list
            End Get
        End Property

        Public ReadOnly Property RequestManager() As SharePointRequestClient Implements IRemoteItem.RequestManager
            Get
                Return _list.RequestManager
            End Get
        End Property

        Public ReadOnly Property TimeVerified() As DateTime Implements IRemoteItem.TimeVerified
            Get
                Return _timeVerified
            End Get
        End Property
    End Class

End Namespace
