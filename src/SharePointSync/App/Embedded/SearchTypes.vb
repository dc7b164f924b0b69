Imports System.Security
Imports System.Text
Imports System.Xml

Namespace Search

    ''' <summary>
    ''' A site whose search service is looked up.
    ''' </summary>
    Public Class SiteSearchTarget
        Private ReadOnly _url As String

        Public Sub New(ByVal url As String)
            _url = url
        End Sub

        Public ReadOnly Property Url() As String
            Get
                Return _url
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The outcome of a search service check, made for the request client that ran it.
    ''' </summary>
    Public Class SearchServiceResult
        Inherits SharePointSync.SearchServiceInfo

        Public Sub New(ByVal client As SharePointSync.SharePointRequestClient, ByVal url As String, ByVal serviceType As Pelvera.Office.SharePoint.Remoting.Search.SearchServiceType, ByVal isOnline As Boolean, ByVal message As String)
            MyBase.New(url, serviceType, isOnline, message)
        End Sub
    End Class

    ''' <summary>One managed search property: name, type, description and two flags.</summary>
    Public Class SearchMetadataRow
        Inherits SharePointSync.ResultBase
        Public ReadOnly Name As String
        Public ReadOnly Type As String
        Public ReadOnly Description As String
        Public ReadOnly FullTextQueriable As Boolean
        Public ReadOnly Retrievable As Boolean

        Public Sub New(ByVal name As String, ByVal type As String, ByVal description As String, ByVal fullTextQueriable As Boolean, ByVal retrievable As Boolean)
            MyBase.New(0)
            Me.Name = name
            Me.Type = type
            Me.Description = description
            Me.FullTextQueriable = fullTextQueriable
            Me.Retrievable = retrievable
        End Sub
    End Class

    ''' <summary>One search scope: name and description.</summary>
    Public Class SearchScopeRow
        Inherits SharePointSync.ResultBase
        Public ReadOnly Name As String
        Public ReadOnly Description As String

        Public Sub New(ByVal name As String, ByVal description As String)
            MyBase.New(0)
            Me.Name = name
            Me.Description = description
        End Sub
    End Class

    ''' <summary>
    ''' One search hit. The two search services fill the five values in their own order (see
    ''' FlushQueue.ProcessResultXml and ProcessResponse).
    ''' </summary>
    Public Class SearchResult
        Inherits SharePointSync.ResultBase
        Public ReadOnly Value1 As String
        Public ReadOnly Value2 As String
        Public ReadOnly Date1 As Date
        Public ReadOnly Date2 As Date
        Public ReadOnly Value3 As String
        Public RelativeFilePath As String = String.Empty
        Public RowLoc As Long
        Public ResultCount As Long

        Public Sub New(ByVal value1 As String, ByVal value2 As String, ByVal date1 As Date, ByVal date2 As Date, ByVal value3 As String)
            MyBase.New(0)
            Me.Value1 = value1
            Me.Value2 = value2
            Me.Date1 = date1
            Me.Date2 = date2
            Me.Value3 = value3
        End Sub
    End Class

End Namespace

''' <summary>
''' A keyword search and the window of rows it asks for. BuildSearchQuery writes MainQuery, the
''' query packet the search services take; the services write back the row counts and a status.
''' </summary>
Public Class QueryExpression
    Public ReadOnly QueryText As String
    Public CountStart As Long = 1
    Public EndCount As Long = 100
    ''' <summary>
    ''' The query options, each sent in the packet element of its name. KeywordQuery marks QueryText
    ''' as keywords (type STRING); else it is the condition of a full-text SQL query (type MSSQLFT).
    ''' SiteScope keeps the search to that site and its subsites; empty searches all content.
    ''' ResultSource, the result type picked, goes in the Query's domain.
    ''' </summary>
    Public KeywordQuery As Boolean = True
    Public ResultSource As Integer = 0
    Public SiteScope As String = String.Empty
    Public ImplicitAndBehavior As Boolean = True
    Public EnableStemming As Boolean = False
    Public TrimDuplicates As Boolean = True
    Public IncludeRelevantResults As Boolean = True
    Public IncludeHighConfidenceResults As Boolean = True
    Public IncludeSpecialTermResults As Boolean = True
    Public ContentClassSearch As String = String.Empty
    Public MainQuery As String = String.Empty
    Public Resultrow As String = String.Empty
    Public TotalRowCount As String = String.Empty
    Public Status As String = String.Empty

    Public Sub New(ByVal queryText As String)
        Me.QueryText = queryText
    End Sub

    Public Sub BuildSearchQuery()
        Dim text As String = QueryText
        If Not String.IsNullOrEmpty(ContentClassSearch) Then text = text & " " & ContentClassSearch
        If KeywordQuery Then
            If SiteScope <> "" Then text = text & " site:""" & SiteScope & """"
        Else
            text = "SELECT Path, FileExtension, ListItemId, Created, Write FROM SCOPE() WHERE " & If(SiteScope = "", text, "(" & text & ") AND ""SITE""='" & SiteScope.Replace("'", "''") & "'")
        End If
        Dim packet As New StringBuilder()
        packet.Append("<QueryPacket xmlns=""urn:Microsoft.Search.Query""><Query domain=""").Append(ResultSource).Append("""><Context>")
        packet.Append("<QueryText language=""en-US"" type=""").Append(If(KeywordQuery, "STRING", "MSSQLFT")).Append(""">").Append(SecurityElement.Escape(text)).Append("</QueryText></Context>")
        packet.Append("<Range><StartAt>").Append(CountStart).Append("</StartAt><Count>").Append(EndCount).Append("</Count></Range>")
        packet.AppendFormat("<EnableStemming>{0}</EnableStemming><TrimDuplicates>{1}</TrimDuplicates><ImplicitAndBehavior>{2}</ImplicitAndBehavior>", XmlConvert.ToString(EnableStemming), XmlConvert.ToString(TrimDuplicates), XmlConvert.ToString(ImplicitAndBehavior))
        packet.AppendFormat("<IncludeRelevantResults>{0}</IncludeRelevantResults><IncludeHighConfidenceResults>{1}</IncludeHighConfidenceResults><IncludeSpecialTermResults>{2}</IncludeSpecialTermResults>", XmlConvert.ToString(IncludeRelevantResults), XmlConvert.ToString(IncludeHighConfidenceResults), XmlConvert.ToString(IncludeSpecialTermResults))
        packet.Append("</Query></QueryPacket>")
        MainQuery = packet.ToString()
    End Sub
End Class
