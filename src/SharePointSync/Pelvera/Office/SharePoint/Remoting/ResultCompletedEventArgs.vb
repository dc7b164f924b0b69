Namespace Pelvera.Office.SharePoint.Remoting

    ''' <summary>
    ''' The completion arguments of an asynchronous web-service call that returns a value: Result
    ''' rethrows the call's error, or throws when it was cancelled, before it reads the value.
    ''' </summary>
    Public Class ResultCompletedEventArgs(Of T)
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private ReadOnly _results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            _results = results
        End Sub

        Public ReadOnly Property Result() As T
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(_results(0), T)
            End Get
        End Property

    End Class

End Namespace
