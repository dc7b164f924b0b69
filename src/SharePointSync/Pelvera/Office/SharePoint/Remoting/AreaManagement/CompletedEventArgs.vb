Imports System.Xml

Namespace Pelvera.Office.SharePoint.Remoting.AreaManagement

    ''' <summary>
    ''' The Friend constructor keeps creation inside this assembly. It hands results, error, cancel
    ''' flag and user state to the base in the order received, the same order
    ''' QueryService.OnQueryCompleted uses.
    ''' </summary>
    Public Class CreateAreaCompletedEventArgs : Inherits ResultCompletedEventArgs(Of Guid)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Like CreateAreaCompletedEventArgs, it is closed over Guid. The two classes differ only in
    ''' name.
    ''' </summary>
    Public Class CreateAreaListingCompletedEventArgs : Inherits ResultCompletedEventArgs(Of Guid)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is closed over AreaData, the type the synchronous GetAreaData returns, whose fields come
    ''' from the response elements.
    ''' </summary>
    Public Class GetAreaDataCompletedEventArgs : Inherits ResultCompletedEventArgs(Of AreaData)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is closed over Object, so a handler has to cast the result itself before using it.
    ''' </summary>
    Public Class GetAreaListingDataCompletedEventArgs : Inherits ResultCompletedEventArgs(Of Object)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is Object-typed like GetAreaListingDataCompletedEventArgs. Any cast of the listings
    ''' result is left to the handler.
    ''' </summary>
    Public Class GetAreaListingsCompletedEventArgs : Inherits ResultCompletedEventArgs(Of Object)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is Guid-typed, as is every class in this file whose name ends in AreaID.
    ''' </summary>
    Public Class GetDocumentsAreaIDCompletedEventArgs : Inherits ResultCompletedEventArgs(Of Guid)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It matches GetHomeAreaID, whose synchronous call returns the same Guid type this class is
    ''' closed over.
    ''' </summary>
    Public Class GetHomeAreaIDCompletedEventArgs : Inherits ResultCompletedEventArgs(Of Guid)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It has a Guid result. The constructor adds no checks and forwards its four values as they
    ''' come.
    ''' </summary>
    Public Class GetKeywordsAreaIDCompletedEventArgs : Inherits ResultCompletedEventArgs(Of Guid)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It has a Guid result and the same four-value constructor shape as the other area-id classes.
    ''' </summary>
    Public Class GetMySiteAreaIDCompletedEventArgs : Inherits ResultCompletedEventArgs(Of Guid)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Its type argument is Guid. The base receives the values exactly as passed.
    ''' </summary>
    Public Class GetNewsAreaIDCompletedEventArgs : Inherits ResultCompletedEventArgs(Of Guid)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is Guid-typed. Only its name distinguishes it from the other area-id classes here.
    ''' </summary>
    Public Class GetSearchAreaIDCompletedEventArgs : Inherits ResultCompletedEventArgs(Of Guid)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It has a Guid result and is forwarded unchanged with its error, cancel flag and user state.
    ''' </summary>
    Public Class GetSitesDirectoryAreaIDCompletedEventArgs : Inherits ResultCompletedEventArgs(Of Guid)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is closed over Guid(), the array type the synchronous GetSubAreas returns.
    ''' </summary>
    Public Class GetSubAreasCompletedEventArgs : Inherits ResultCompletedEventArgs(Of Guid())
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is the last Guid-typed area-id class. Its constructor also passes all four values
    ''' straight to the base.
    ''' </summary>
    Public Class GetTopicsAreaIDCompletedEventArgs : Inherits ResultCompletedEventArgs(Of Guid)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

End Namespace
