Imports System.Threading
Imports Pelvera.Office.SharePoint.Remoting.RequestManagement
Imports SharePointSync
Imports Xunit

''' <summary>
''' Joins of the library that need no server.
''' </summary>
Public Class JoinTests

    ''' <summary>
    ''' A search whose service cannot be reached ends instead of waiting forever: the search job
    ''' reads the client it was given.
    ''' </summary>
    <Fact>
    Public Sub SearchEndsWhenTheServiceFails()
        ' A closed port on this machine: the query fails at once.
        Dim client As New SharePointRequestClient("http://127.0.0.1:9", Nothing)
        Dim sink As New ServiceJobTests.SiteSearch("http://127.0.0.1:9", "report")
        Dim search As New Thread(Sub() client.ExecuteRequest(RequestType.Search, sink, False))
        search.IsBackground = True
        search.Start()
        Assert.True(search.Join(TimeSpan.FromSeconds(60)), "the search did not end")
        Assert.Empty(sink.Results)
    End Sub

End Class
