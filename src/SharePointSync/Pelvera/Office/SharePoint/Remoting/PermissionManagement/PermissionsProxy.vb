' Acts as a SOAP client for a remote permissions directory service. Its six operations read, add,
' update or remove permissions on a named object, singly or in bulk. Each operation can be called
' three ways: as a blocking call through Invoke, as a Begin/End pair over IAsyncResult, or as an
' event-based Async call whose completion callback raises a matching Completed event. The
' constructor reads the endpoint from application settings. The shadowed Url and
' UseDefaultCredentials properties share one flag so that a loopback endpoint gets default
' credentials automatically, until the caller takes control. Only the collection read returns
' data, so it alone has a result-bearing event argument type; the delegates at the end fix every
' handler's signature.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml


Namespace Pelvera.Office.SharePoint.Remoting.PermissionManagement
    
    ''' <summary>
    ''' Serialization, HTTP transport and fault handling all come from SoapHttpClientProtocol. The
    ''' binding attribute ties this proxy to the service's SOAP binding, whose namespace every
    ''' method below repeats for its request and response wrapper elements.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="PermissionsSoap", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/directory/")>  _
    Public Class Permissions
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callbacks for the event-based calls, one per operation. Each is created on
        ''' the first Async call of its operation and then reused for every later call on the same
        ''' proxy instance.
        ''' </summary>
        Private GetPermissionCollectionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private AddPermissionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private AddPermissionCollectionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UpdatePermissionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RemovePermissionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RemovePermissionCollectionOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while default credentials were switched on automatically for a loopback
        ''' endpoint. It becomes True when the constructor sees a non-local endpoint or whenever the
        ''' caller assigns UseDefaultCredentials, and the Url setter reads it to decide whether that
        ''' automatic choice may be undone.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' This assignment runs through the shadowed Url setter below while the flag is still
            ' False. The current base URL is tested before the new value is stored, so this first
            ' assignment does not touch credentials. A malformed setting makes the Uri parse in
            ' the local check throw here.
            Me.Url = Global.My.MySettings.Default.Pelvera_Office_SharePoint_Remoting_PermissionManagement_Permissions
            ' For a localhost endpoint on a port of 1024 or above, default credentials are turned
            ' on. The property setter marks the flag True, so the next line must run after it to
            ' record the choice as automatic. Swapping the two lines would freeze the credentials
            ' on.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A non-local starting endpoint counts as an explicit choice, so later Url changes
                ' never clear credentials on their own.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' The setter clears default credentials only when three things hold: the old URL is local,
        ''' the credentials were set automatically, and the new URL is not local. Example: settings
        ''' give localhost on port 8080, so credentials are on and the flag is False; assigning a
        ''' remote host then turns them off. The base property is written directly, so the flag
        ''' stays False. Moving back to localhost later does not turn credentials on again, because
        ''' the old URL is then no longer local.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' MyBase.Url still holds the old address here because the new value is stored only
                ' afterwards. That ordering is what lets this test compare the old and new
                ' endpoints.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment, even False or the value already in place, marks the credentials as the
        ''' caller's own choice. After that the Url setter never changes them.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' These events are raised only from the OnXxxOperationCompleted callbacks and only when a
        ''' handler is attached. Only the collection read carries a typed result; the others report
        ''' just error, cancellation and user state.
        ''' </summary>
        Public Event GetPermissionCollectionCompleted As GetPermissionCollectionCompletedEventHandler
        
        Public Event AddPermissionCompleted As AddPermissionCompletedEventHandler
        
        Public Event AddPermissionCollectionCompleted As AddPermissionCollectionCompletedEventHandler
        
        Public Event UpdatePermissionCompleted As UpdatePermissionCompletedEventHandler
        
        Public Event RemovePermissionCompleted As RemovePermissionCompletedEventHandler
        
        Public Event RemovePermissionCollectionCompleted As RemovePermissionCollectionCompletedEventHandler
        
        ''' <summary>
        ''' Document/literal wrapped style puts the parameters, by name and in order, inside a
        ''' wrapper element named after the operation, so renaming a parameter changes the request
        ''' XML. The first string is the SOAPAction header sent with the request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/directory/GetPermissionCollection", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/directory/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/directory/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetPermissionCollection(ByVal objectName As String, ByVal objectType As String) As System.Xml.XmlNode
            ' Invoke finds the SOAP metadata by looking up the method name on this type, so the
            ' string must match the method that carries the attribute. The object array must
            ' follow the parameter order. A fault from the server surfaces as a SoapException
            ' thrown from here, and results(0) holds the returned XML node.
            Dim results() As Object = Me.Invoke("GetPermissionCollection", New Object() {objectName, objectType})
            Return CType(results(0),System.Xml.XmlNode)
        End Function
        
        ''' <summary>
        ''' Starts the request and returns at once; the callback, if any, runs when the response
        ''' arrives. The caller must pass the returned IAsyncResult to EndGetPermissionCollection to
        ''' get the node or to see a fault.
        ''' </summary>
        Public Function BeginGetPermissionCollection(ByVal objectName As String, ByVal objectType As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetPermissionCollection", New Object() {objectName, objectType}, callback, asyncState)
        End Function
        
        Public Function EndGetPermissionCollection(ByVal asyncResult As System.IAsyncResult) As System.Xml.XmlNode
            ' EndInvoke is where a server fault or transport error from the asynchronous request
            ' is thrown, so skipping the End call hides failures.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Xml.XmlNode)
        End Function
        
        ''' <summary>
        ''' Passing Nothing as user state means the completion event reports Nothing in UserState.
        ''' CancelAsync picks calls by user state, so a call started this way has no token of its
        ''' own to cancel with.
        ''' </summary>
        Public Overloads Sub GetPermissionCollectionAsync(ByVal objectName As String, ByVal objectType As String)
            Me.GetPermissionCollectionAsync(objectName, objectType, Nothing)
        End Sub
        
        Public Overloads Sub GetPermissionCollectionAsync(ByVal objectName As String, ByVal objectType As String, ByVal userState As Object)
            If (Me.GetPermissionCollectionOperationCompleted Is Nothing) Then
                Me.GetPermissionCollectionOperationCompleted = AddressOf Me.OnGetPermissionCollectionOperationCompleted
            End If
            ' The event-based pattern posts the callback to the synchronization context that was
            ' current when the call started. In a UI application the Completed event therefore
            ' arrives on the thread that made the call.
            Me.InvokeAsync("GetPermissionCollection", New Object() {objectName, objectType}, Me.GetPermissionCollectionOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetPermissionCollectionOperationCompleted(ByVal arg As Object)
            ' The test reads Visual Basic's implicit delegate field for the event. When no handler
            ' is attached, the response is dropped without building event arguments.
            If (Not (Me.GetPermissionCollectionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Errors are not thrown here; they travel in the Error property, and reading
                ' Result on the arguments rethrows them.
                RaiseEvent GetPermissionCollectionCompleted(Me, New GetPermissionCollectionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The operation has no return value, so the array Invoke returns is ignored.
        ''' permissionMask is sent as an integer element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/directory/AddPermission", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/directory/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/directory/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub AddPermission(ByVal objectName As String, ByVal objectType As String, ByVal permissionIdentifier As String, ByVal permissionType As String, ByVal permissionMask As Integer)
            Me.Invoke("AddPermission", New Object() {objectName, objectType, permissionIdentifier, permissionType, permissionMask})
        End Sub
        
        ''' <summary>
        ''' Same Begin/End contract as the collection read, except that EndAddPermission returns
        ''' nothing; it still has to be called to observe a fault.
        ''' </summary>
        Public Function BeginAddPermission(ByVal objectName As String, ByVal objectType As String, ByVal permissionIdentifier As String, ByVal permissionType As String, ByVal permissionMask As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("AddPermission", New Object() {objectName, objectType, permissionIdentifier, permissionType, permissionMask}, callback, asyncState)
        End Function
        
        Public Sub EndAddPermission(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
        
        Public Overloads Sub AddPermissionAsync(ByVal objectName As String, ByVal objectType As String, ByVal permissionIdentifier As String, ByVal permissionType As String, ByVal permissionMask As Integer)
            Me.AddPermissionAsync(objectName, objectType, permissionIdentifier, permissionType, permissionMask, Nothing)
        End Sub
        
        Public Overloads Sub AddPermissionAsync(ByVal objectName As String, ByVal objectType As String, ByVal permissionIdentifier As String, ByVal permissionType As String, ByVal permissionMask As Integer, ByVal userState As Object)
            If (Me.AddPermissionOperationCompleted Is Nothing) Then
                Me.AddPermissionOperationCompleted = AddressOf Me.OnAddPermissionOperationCompleted
            End If
            Me.InvokeAsync("AddPermission", New Object() {objectName, objectType, permissionIdentifier, permissionType, permissionMask}, Me.AddPermissionOperationCompleted, userState)
        End Sub
        
        Private Sub OnAddPermissionOperationCompleted(ByVal arg As Object)
            If (Not (Me.AddPermissionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Without a return value the plain AsyncCompletedEventArgs suffices. Handlers have
                ' to inspect e.Error and e.Cancelled themselves, because nothing else reports a
                ' failure.
                RaiseEvent AddPermissionCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' permissionsInfoXml is passed as an XmlNode and written as XML content inside its
        ''' parameter element, not as escaped text, so the caller builds its structure.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/directory/AddPermissionCollection", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/directory/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/directory/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub AddPermissionCollection(ByVal objectName As String, ByVal objectType As String, ByVal permissionsInfoXml As System.Xml.XmlNode)
            Me.Invoke("AddPermissionCollection", New Object() {objectName, objectType, permissionsInfoXml})
        End Sub
        
        Public Function BeginAddPermissionCollection(ByVal objectName As String, ByVal objectType As String, ByVal permissionsInfoXml As System.Xml.XmlNode, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("AddPermissionCollection", New Object() {objectName, objectType, permissionsInfoXml}, callback, asyncState)
        End Function
        
        Public Sub EndAddPermissionCollection(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
        
        Public Overloads Sub AddPermissionCollectionAsync(ByVal objectName As String, ByVal objectType As String, ByVal permissionsInfoXml As System.Xml.XmlNode)
            Me.AddPermissionCollectionAsync(objectName, objectType, permissionsInfoXml, Nothing)
        End Sub
        
        Public Overloads Sub AddPermissionCollectionAsync(ByVal objectName As String, ByVal objectType As String, ByVal permissionsInfoXml As System.Xml.XmlNode, ByVal userState As Object)
            If (Me.AddPermissionCollectionOperationCompleted Is Nothing) Then
                Me.AddPermissionCollectionOperationCompleted = AddressOf Me.OnAddPermissionCollectionOperationCompleted
            End If
            Me.InvokeAsync("AddPermissionCollection", New Object() {objectName, objectType, permissionsInfoXml}, Me.AddPermissionCollectionOperationCompleted, userState)
        End Sub
        
        Private Sub OnAddPermissionCollectionOperationCompleted(ByVal arg As Object)
            If (Not (Me.AddPermissionCollectionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AddPermissionCollectionCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same argument shape as AddPermission; the method name and SOAPAction pick the
        ''' server-side operation, so the two methods differ on the wire only in those names.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/directory/UpdatePermission", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/directory/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/directory/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub UpdatePermission(ByVal objectName As String, ByVal objectType As String, ByVal permissionIdentifier As String, ByVal permissionType As String, ByVal permissionMask As Integer)
            Me.Invoke("UpdatePermission", New Object() {objectName, objectType, permissionIdentifier, permissionType, permissionMask})
        End Sub
        
        Public Function BeginUpdatePermission(ByVal objectName As String, ByVal objectType As String, ByVal permissionIdentifier As String, ByVal permissionType As String, ByVal permissionMask As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("UpdatePermission", New Object() {objectName, objectType, permissionIdentifier, permissionType, permissionMask}, callback, asyncState)
        End Function
        
        Public Sub EndUpdatePermission(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
        
        Public Overloads Sub UpdatePermissionAsync(ByVal objectName As String, ByVal objectType As String, ByVal permissionIdentifier As String, ByVal permissionType As String, ByVal permissionMask As Integer)
            Me.UpdatePermissionAsync(objectName, objectType, permissionIdentifier, permissionType, permissionMask, Nothing)
        End Sub
        
        Public Overloads Sub UpdatePermissionAsync(ByVal objectName As String, ByVal objectType As String, ByVal permissionIdentifier As String, ByVal permissionType As String, ByVal permissionMask As Integer, ByVal userState As Object)
            If (Me.UpdatePermissionOperationCompleted Is Nothing) Then
                Me.UpdatePermissionOperationCompleted = AddressOf Me.OnUpdatePermissionOperationCompleted
            End If
            Me.InvokeAsync("UpdatePermission", New Object() {objectName, objectType, permissionIdentifier, permissionType, permissionMask}, Me.UpdatePermissionOperationCompleted, userState)
        End Sub
        
        Private Sub OnUpdatePermissionOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdatePermissionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UpdatePermissionCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Unlike add and update, removal takes no mask, so four values are sent.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/directory/RemovePermission", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/directory/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/directory/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub RemovePermission(ByVal objectName As String, ByVal objectType As String, ByVal permissionIdentifier As String, ByVal permissionType As String)
            Me.Invoke("RemovePermission", New Object() {objectName, objectType, permissionIdentifier, permissionType})
        End Sub
        
        Public Function BeginRemovePermission(ByVal objectName As String, ByVal objectType As String, ByVal permissionIdentifier As String, ByVal permissionType As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("RemovePermission", New Object() {objectName, objectType, permissionIdentifier, permissionType}, callback, asyncState)
        End Function
        
        Public Sub EndRemovePermission(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
        
        Public Overloads Sub RemovePermissionAsync(ByVal objectName As String, ByVal objectType As String, ByVal permissionIdentifier As String, ByVal permissionType As String)
            Me.RemovePermissionAsync(objectName, objectType, permissionIdentifier, permissionType, Nothing)
        End Sub
        
        Public Overloads Sub RemovePermissionAsync(ByVal objectName As String, ByVal objectType As String, ByVal permissionIdentifier As String, ByVal permissionType As String, ByVal userState As Object)
            If (Me.RemovePermissionOperationCompleted Is Nothing) Then
                Me.RemovePermissionOperationCompleted = AddressOf Me.OnRemovePermissionOperationCompleted
            End If
            Me.InvokeAsync("RemovePermission", New Object() {objectName, objectType, permissionIdentifier, permissionType}, Me.RemovePermissionOperationCompleted, userState)
        End Sub
        
        Private Sub OnRemovePermissionOperationCompleted(ByVal arg As Object)
            If (Not (Me.RemovePermissionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RemovePermissionCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' memberIdsXml is sent as XML content in the same way as the node passed to
        ''' AddPermissionCollection.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/directory/RemovePermissionCollection", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/directory/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/directory/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub RemovePermissionCollection(ByVal objectName As String, ByVal objectType As String, ByVal memberIdsXml As System.Xml.XmlNode)
            Me.Invoke("RemovePermissionCollection", New Object() {objectName, objectType, memberIdsXml})
        End Sub
        
        Public Function BeginRemovePermissionCollection(ByVal objectName As String, ByVal objectType As String, ByVal memberIdsXml As System.Xml.XmlNode, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("RemovePermissionCollection", New Object() {objectName, objectType, memberIdsXml}, callback, asyncState)
        End Function
        
        Public Sub EndRemovePermissionCollection(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
        
        Public Overloads Sub RemovePermissionCollectionAsync(ByVal objectName As String, ByVal objectType As String, ByVal memberIdsXml As System.Xml.XmlNode)
            Me.RemovePermissionCollectionAsync(objectName, objectType, memberIdsXml, Nothing)
        End Sub
        
        Public Overloads Sub RemovePermissionCollectionAsync(ByVal objectName As String, ByVal objectType As String, ByVal memberIdsXml As System.Xml.XmlNode, ByVal userState As Object)
            If (Me.RemovePermissionCollectionOperationCompleted Is Nothing) Then
                Me.RemovePermissionCollectionOperationCompleted = AddressOf Me.OnRemovePermissionCollectionOperationCompleted
            End If
            Me.InvokeAsync("RemovePermissionCollection", New Object() {objectName, objectType, memberIdsXml}, Me.RemovePermissionCollectionOperationCompleted, userState)
        End Sub
        
        Private Sub OnRemovePermissionCollectionOperationCompleted(ByVal arg As Object)
            If (Not (Me.RemovePermissionCollectionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RemovePermissionCollectionCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the base class, which cancels the pending Async call started with this same
        ''' user state. That call's Completed event then reports Cancelled as True.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Event arguments for the collection read. They keep the raw result array and expose the
    ''' returned node only after checking for an error or a cancellation.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetPermissionCollectionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The Results array from InvokeCompletedEventArgs; element 0 is the returned XML node when
        ''' the call succeeded.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly, in practice the proxy's completion callback,
        ''' creates these arguments.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As System.Xml.XmlNode
            Get
                ' If the call failed, this throws a TargetInvocationException wrapping Error; if
                ' it was cancelled, it throws an InvalidOperationException. Either way the result
                ' array is never read in those cases.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),System.Xml.XmlNode)
            End Get
        End Property
    End Class

End Namespace

Namespace Pelvera.Office.SharePoint.Remoting.PermissionManagement

    ''' <summary>
    ''' Handler signatures for the Completed events. Only the first receives a typed result; the
    ''' other five share the plain AsyncCompletedEventArgs because their operations return nothing.
    ''' </summary>
    Public Delegate Sub GetPermissionCollectionCompletedEventHandler(ByVal sender As Object, ByVal e As GetPermissionCollectionCompletedEventArgs)
    Public Delegate Sub AddPermissionCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    Public Delegate Sub AddPermissionCollectionCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    Public Delegate Sub UpdatePermissionCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    Public Delegate Sub RemovePermissionCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    Public Delegate Sub RemovePermissionCollectionCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

End Namespace
