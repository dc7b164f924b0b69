Imports System.Xml

Namespace Pelvera.Office.SharePoint.Remoting.EnterpriseSearchManagement

    ''' <summary>
    ''' It has a String-typed result. The constructor passes results, error, cancelled flag and user
    ''' state straight to the base.
    ''' </summary>
    Public Class GetPortalSearchInfoCompletedEventArgs : Inherits ResultCompletedEventArgs(Of String)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is closed over Data.DataSet, the type QueryService.GetSearchMetadata returns.
    ''' </summary>
    Public Class GetSearchMetadataCompletedEventArgs : Inherits ResultCompletedEventArgs(Of Data.DataSet)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' QueryService.OnQueryCompleted builds this from the InvokeCompletedEventArgs of a call. For a
    ''' call started by QueryAsync its UserState is Nothing, because QueryAsync passes no state.
    ''' </summary>
    Public Class QueryCompletedEventArgs : Inherits ResultCompletedEventArgs(Of String)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is DataSet-typed like GetSearchMetadataCompletedEventArgs and uses the same forwarding
    ''' constructor.
    ''' </summary>
    Public Class QueryExCompletedEventArgs : Inherits ResultCompletedEventArgs(Of Data.DataSet)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It has a String-typed result, forwarded unchanged together with the error and the cancel
    ''' flag.
    ''' </summary>
    Public Class RegistrationCompletedEventArgs : Inherits ResultCompletedEventArgs(Of String)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is String-typed, matching what QueryService.Status returns.
    ''' </summary>
    Public Class StatusCompletedEventArgs : Inherits ResultCompletedEventArgs(Of String)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

End Namespace
