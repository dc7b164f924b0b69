Imports System.Xml

Namespace Pelvera.Office.SharePoint.Remoting.StandardSearchManagement

    ''' <summary>
    ''' T is fixed as String, matching what Query returns, so a QueryCompleted handler reads
    ''' e.Result without a cast.
    ''' </summary>
    Public Class QueryCompletedEventArgs : Inherits ResultCompletedEventArgs(Of String)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Public Delegate Sub QueryCompletedEventHandler(ByVal sender As Object, ByVal e As QueryCompletedEventArgs)

End Namespace
