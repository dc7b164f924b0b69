Imports System.Web.Services.Description
Imports System.Web.Services.Protocols
Imports System.Xml
Imports System.Xml.Serialization

Namespace Pelvera.Office.SharePoint.Remoting.ListManagement

    Partial Public Class Lists

        ''' <summary>
        ''' The SOAP action prefix and the request and response namespace of every operation below,
        ''' so changing it changes every message this class sends.
        ''' </summary>
        Private Const ServiceNamespace As String = "http://schemas.microsoft.com/sharepoint/soap/"

        ''' <summary>
        ''' The SOAP action is this namespace plus the operation name. Wrapped literal style makes
        ''' each parameter name an element name in the request, so renaming a parameter changes the
        ''' message.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "GetList", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetList(ByVal listName As String) As XmlNode
            ' Invoke finds the operation by this name string. Index 0 of the results holds the
            ' single return value, and it goes through ResultContent.Of before it reaches the
            ' caller.
            Return ResultContent.Of(Me.Invoke("GetList", New Object() {listName})(0))
        End Function

        <SoapDocumentMethod(ServiceNamespace & "GetListCollection", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetListCollection() As XmlNode
            ' The operation takes no parameters, so an empty argument array is sent.
            Return ResultContent.Of(Me.Invoke("GetListCollection", New Object() {})(0))
        End Function

        <SoapDocumentMethod(ServiceNamespace & "GetListItems", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetListItems(ByVal listName As String, ByVal viewName As String, ByVal query As XmlNode, ByVal viewFields As XmlNode, ByVal rowLimit As String, ByVal queryOptions As XmlNode, ByVal webID As String) As XmlNode
            ' All seven arguments must stay in signature order. The XmlNode arguments are
            ' serialized as given, and rowLimit travels as a string, not a number.
            Return ResultContent.Of(Me.Invoke("GetListItems", New Object() {listName, viewName, query, viewFields, rowLimit, queryOptions, webID})(0))
        End Function

        ''' <summary>
        ''' Raised only by OnGetListItemsCompleted, and so only for calls started with
        ''' GetListItemsAsync.
        ''' </summary>
        Public Event GetListItemsCompleted As GetListItemsCompletedEventHandler

        Public Sub GetListItemsAsync(ByVal listName As String, ByVal viewName As String, ByVal query As XmlNode, ByVal viewFields As XmlNode, ByVal rowLimit As String, ByVal queryOptions As XmlNode, ByVal webID As String)
            ' A new completion delegate is made on each call. userState is always Nothing, so the
            ' event's UserState is Nothing and concurrent calls cannot be told apart by it.
            Me.InvokeAsync("GetListItems", New Object() {listName, viewName, query, viewFields, rowLimit, queryOptions, webID}, AddressOf Me.OnGetListItemsCompleted, Nothing)
        End Sub

        Private Sub OnGetListItemsCompleted(ByVal arg As Object)
            Dim e As InvokeCompletedEventArgs = CType(arg, InvokeCompletedEventArgs)
            ' On success the raw result is replaced by a one-element array holding
            ' ResultContent.Of of results(0), which matches what GetListItems returns. On error or
            ' cancellation the raw Results pass through unchanged and ResultContent.Of is not
            ' called.
            Dim results() As Object = If(e.Error Is Nothing AndAlso Not e.Cancelled, New Object() {ResultContent.Of(e.Results(0))}, e.Results)
            ' Raised for failed and cancelled calls too, with Error and Cancelled carried through.
            ' With no handler attached, RaiseEvent does nothing.
            RaiseEvent GetListItemsCompleted(Me, New GetListItemsCompletedEventArgs(results, e.Error, e.Cancelled, e.UserState))
        End Sub

        ''' <summary>
        ''' Forwards to the base class. It can only match the Nothing userState that
        ''' GetListItemsAsync passes.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub

        <SoapDocumentMethod(ServiceNamespace & "UpdateList", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function UpdateList(ByVal listName As String, ByVal listProperties As XmlNode, ByVal newFields As XmlNode, ByVal updateFields As XmlNode, ByVal deleteFields As XmlNode, ByVal listVersion As String) As XmlNode
            ' Six arguments in signature order. listVersion is a string, and the XmlNode field
            ' sets are sent as given.
            Return ResultContent.Of(Me.Invoke("UpdateList", New Object() {listName, listProperties, newFields, updateFields, deleteFields, listVersion})(0))
        End Function

        <SoapDocumentMethod(ServiceNamespace & "UpdateListItems", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function UpdateListItems(ByVal listName As String, ByVal updates As XmlNode) As XmlNode
            ' The updates node is sent unchanged. Any problem with its content surfaces only from
            ' the server's reply.
            Return ResultContent.Of(Me.Invoke("UpdateListItems", New Object() {listName, updates})(0))
        End Function

        <SoapDocumentMethod(ServiceNamespace & "GetListContentTypes", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetListContentTypes(ByVal listName As String, ByVal contentTypeId As String) As XmlNode
            ' Both arguments are strings, and the reply goes through ResultContent.Of like the
            ' other XmlNode operations.
            Return ResultContent.Of(Me.Invoke("GetListContentTypes", New Object() {listName, contentTypeId})(0))
        End Function

        <SoapDocumentMethod(ServiceNamespace & "GetListContentType", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetListContentType(ByVal listName As String, ByVal contentTypeId As String) As XmlNode
            ' Same argument shape as GetListContentTypes but a different operation name, so the
            ' two name strings must not be swapped.
            Return ResultContent.Of(Me.Invoke("GetListContentType", New Object() {listName, contentTypeId})(0))
        End Function

        <SoapDocumentMethod(ServiceNamespace & "CreateContentType", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function CreateContentType(ByVal listName As String, ByVal displayName As String, ByVal parentType As String, ByVal fields As XmlNode, ByVal contentTypeProperties As XmlNode, ByVal addToView As String) As String
            ' Cast straight to String with no ResultContent.Of step. If the reply has no value,
            ' CType yields Nothing.
            Return CType(Me.Invoke("CreateContentType", New Object() {listName, displayName, parentType, fields, contentTypeProperties, addToView})(0), String)
        End Function

        ''' <summary>
        ''' The parameter keeps its capital C because wrapped style sends that name as the element
        ''' name.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "CheckInFile", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function CheckInFile(ByVal pageUrl As String, ByVal comment As String, ByVal CheckinType As String) As Boolean
            ' Cast straight to Boolean. A Nothing result becomes False, so a missing value cannot
            ' be told apart from a False reply.
            Return CType(Me.Invoke("CheckInFile", New Object() {pageUrl, comment, CheckinType})(0), Boolean)
        End Function

        <SoapDocumentMethod(ServiceNamespace & "AddList", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function AddList(ByVal listName As String, ByVal description As String, ByVal templateID As Integer) As XmlNode
            ' templateID is boxed as an Integer and serialized as a number.
            Return ResultContent.Of(Me.Invoke("AddList", New Object() {listName, description, templateID})(0))
        End Function

        <SoapDocumentMethod(ServiceNamespace & "GetAttachmentCollection", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetAttachmentCollection(ByVal listName As String, ByVal listItemID As String) As XmlNode
            ' listItemID is a string even though it names an item, so no numeric conversion
            ' happens here.
            Return ResultContent.Of(Me.Invoke("GetAttachmentCollection", New Object() {listName, listItemID})(0))
        End Function

        <SoapDocumentMethod(ServiceNamespace & "DeleteAttachment", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Sub DeleteAttachment(ByVal listName As String, ByVal listItemID As String, ByVal url As String)
            ' The reply is discarded, but a server fault still throws out of Invoke.
            Me.Invoke("DeleteAttachment", New Object() {listName, listItemID, url})
        End Sub

        <SoapDocumentMethod(ServiceNamespace & "GetVersionCollection", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetVersionCollection(ByVal strlistID As String, ByVal strlistItemID As String, ByVal strFieldName As String) As XmlNode
            ' The str-prefixed parameter names are sent as element names exactly as written.
            Return ResultContent.Of(Me.Invoke("GetVersionCollection", New Object() {strlistID, strlistItemID, strFieldName})(0))
        End Function

    End Class

End Namespace
