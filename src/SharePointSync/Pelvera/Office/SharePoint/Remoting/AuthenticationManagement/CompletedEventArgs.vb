Imports System.Xml

Namespace Pelvera.Office.SharePoint.Remoting.AuthenticationManagement

    ''' <summary>
    ''' It has an Object-typed result, so a handler casts the login outcome itself. The constructor
    ''' forwards its four values unchanged.
    ''' </summary>
    Public Class LoginCompletedEventArgs : Inherits ResultCompletedEventArgs(Of Object)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Its result type is AuthenticationMode. The values reach the base in the order the Friend
    ''' constructor received them.
    ''' </summary>
    Public Class ModeCompletedEventArgs : Inherits ResultCompletedEventArgs(Of AuthenticationMode)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

End Namespace
