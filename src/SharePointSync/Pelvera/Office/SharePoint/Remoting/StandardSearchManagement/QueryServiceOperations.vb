Imports System.Web.Services.Description
Imports System.Web.Services.Protocols
Imports System.Xml
Imports System.Xml.Serialization

Namespace Pelvera.Office.SharePoint.Remoting.StandardSearchManagement

    Partial Public Class QueryService

        ''' <summary>
        ''' This namespace has no trailing separator, so the SOAPAction is the namespace and the
        ''' operation name run together as urn:Microsoft.SearchQuery.
        ''' </summary>
        Private Const ServiceNamespace As String = "urn:Microsoft.Search"

        <SoapDocumentMethod(ServiceNamespace & "Query", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function Query(ByVal queryXml As String) As String
            Return CType(Me.Invoke("Query", New Object() {queryXml})(0), String)
        End Function

        Public Event QueryCompleted As QueryCompletedEventHandler

        Public Sub QueryAsync(ByVal queryXml As String)
            ' No user state is passed, so every completion arrives with UserState Nothing.
            ' Overlapping queries cannot be told apart by that state.
            Me.InvokeAsync("Query", New Object() {queryXml}, AddressOf Me.OnQueryCompleted, Nothing)
        End Sub

        Private Sub OnQueryCompleted(ByVal arg As Object)
            Dim e As InvokeCompletedEventArgs = CType(arg, InvokeCompletedEventArgs)
            ' Results is handed on unread. QueryCompletedEventArgs looks at its first item only
            ' when Result is asked for, after checking Error and Cancelled.
            Dim results() As Object = e.Results
            RaiseEvent QueryCompleted(Me, New QueryCompletedEventArgs(results, e.Error, e.Cancelled, e.UserState))
        End Sub

        ''' <summary>
        ''' Forwards to the base method so it is reachable on this type. QueryAsync starts calls
        ''' with a state of Nothing.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub

    End Class

End Namespace
