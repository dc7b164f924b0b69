Imports SharePointSync

''' <summary>Keeps every result a request hands back.</summary>
Public Class Sink
    Implements IItemCollector

    Public ReadOnly Results As New List(Of ResultBase)()

    Public Sub OnCollect(ByVal result As ResultBase) Implements IItemCollector.OnCollect
        Results.Add(result)
    End Sub

    ''' <summary>The results of one type.</summary>
    Public Function OfType(Of T As ResultBase)() As List(Of T)
        Return Results.OfType(Of T)().ToList()
    End Function

End Class
