Imports System.Xml

Namespace Pelvera.Office.SharePoint.Remoting.PeopleManagement

    ''' <summary>
    ''' Event data for ResolvePrincipals completions. The Friend constructor limits creation to this
    ''' assembly, and all values go to the ResultCompletedEventArgs(Of Object) base.
    ''' </summary>
    Public Class ResolvePrincipalsCompletedEventArgs : Inherits ResultCompletedEventArgs(Of Object)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

End Namespace
