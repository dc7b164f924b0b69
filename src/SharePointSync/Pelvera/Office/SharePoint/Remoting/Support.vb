Imports App.Embedded

Namespace Pelvera.Office.SharePoint.Remoting.Search
    Public Enum SearchServiceType
        None
        EnterpriseSearch
        StandardSearch
    End Enum
End Namespace

Namespace Pelvera.Office.SharePoint.Remoting.Support
    ''' <summary>The names of the two tables of a collected item's DataSet.</summary>
    Public NotInheritable Class XmlTags
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property SchemaXmlTagName() As String
            Get
                Return StringTable.SchemaTableName()
            End Get
        End Property

        Public Shared ReadOnly Property UsersXmlTagName() As String
            Get
                Return StringTable.RecordsTableName()
            End Get
        End Property
    End Class
End Namespace

Namespace Pelvera.Office.SharePoint.Remoting
    Public NotInheritable Class Constants
        Private Sub New()
        End Sub

        ''' <summary>The XML declaration put before a reply's text before it is parsed.</summary>
        Public Shared ReadOnly Property MethodXmlDeclaration() As String
            Get
                Return StringTable.DecodeText9760x78()
            End Get
        End Property
    End Class
End Namespace
