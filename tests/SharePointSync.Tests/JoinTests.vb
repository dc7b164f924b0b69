Imports System.Threading
Imports Pelvera.Office.SharePoint.Remoting.RequestManagement
Imports SharePointSync
Imports Xunit

''' <summary>
''' Joins of the library that need no server.
''' </summary>
Public Class JoinTests

    Private Class SearchSink
        Implements Search.ISearchRequest

        Public ReadOnly Results As New List(Of ResultBase)()

        Public ReadOnly Property Url() As String Implements ICrawlSink.Url
            Get
                ' A closed port on this machine: the query fails at once.
                Return "http://127.0.0.1:9"
            End Get
        End Property

        Public ReadOnly Property SearchQuery() As QueryExpression Implements Search.ISearchRequest.SearchQuery
            Get
                Return _query
            End Get
        End Property
        Private ReadOnly _query As New QueryExpression("report")

        Public ReadOnly Property SearchServiceType() As Pelvera.Office.SharePoint.Remoting.Search.SearchServiceType Implements Search.ISearchRequest.SearchServiceType
            Get
                Return Pelvera.Office.SharePoint.Remoting.Search.SearchServiceType.EnterpriseSearch
            End Get
        End Property

        Public Sub OnCollect(ByVal result As ResultBase) Implements IItemCollector.OnCollect
            Results.Add(result)
        End Sub
    End Class

    ''' <summary>
    ''' A search whose service cannot be reached ends instead of waiting forever: the search job
    ''' reads the client it was given.
    ''' </summary>
    <Fact>
    Public Sub SearchEndsWhenTheServiceFails()
        Dim client As New SharePointRequestClient("http://127.0.0.1:9", Nothing)
        Dim sink As New SearchSink()
        Dim search As New Thread(Sub() client.ExecuteRequest(RequestType.Search, sink, False))
        search.IsBackground = True
        search.Start()
        Assert.True(search.Join(TimeSpan.FromSeconds(60)), "the search did not end")
        Assert.Empty(sink.Results)
    End Sub

End Class
