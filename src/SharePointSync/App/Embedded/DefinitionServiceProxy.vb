' Calls a remote SOAP service that verifies a service header, reads and updates web and list
' definitions, creates webs, and checks or changes the role inheritance of securable objects. The
' header and payload classes declared below are mapped to and from XML by XmlSerializer. Each
' operation comes in three call styles: blocking, Begin/End, and event-based Async. Every style
' passes the same parameter array and the same operation name from StringTable to Invoke,
' BeginInvoke or InvokeAsync. Callers must set the header properties before a call, because the
' SoapHeader attributes attach them to each request. The constructor and ServiceUrl together keep
' default credentials on only while the endpoint counts as local, unless a caller chose the
' setting explicitly.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace App.Embedded
    
    ''' <summary>
    ''' Client proxy whose base class does the HTTP transport, SOAP envelope building and XML
    ''' serialization; this class adds only typed entry points, header storage and the credential
    ''' rule for local endpoints.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="SPDefinitionServiceSoap", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class SharePointDefinitionService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Backing store for SPServiceHeaderValue. Verify sends it and, because its header
        ''' direction is InOut, the response's copy of the header is written back here after the
        ''' call.
        ''' </summary>
        Private serviceHeaderField As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.SPServiceHeader
        
        ''' <summary>
        ''' Each OperationCompleted delegate is created on first use by its Async method and then
        ''' reused for later calls, so the same delegate instance is handed to InvokeAsync every
        ''' time.
        ''' </summary>
        Private VerifyOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Backing store for SPDefinitionHeaderValue, which every operation except Verify sends as
        ''' an inbound-only header; a response cannot change it.
        ''' </summary>
        Private definitionHeaderField As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.SPDefinitionHeader
        
        Private ModifyRoleInheritanceOperationCompleted As System.Threading.SendOrPostCallback
        
        Private HasUniqueAclOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CreateWebOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetWebDefinitionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UpdateWebOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UpdateListOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once credential use counts as a caller decision. While it is False, ServiceUrl may
        ''' switch default credentials off on its own when the URL moves from a local endpoint to a
        ''' non-local one.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Reads the endpoint from application settings and applies the local-endpoint credential
        ''' rule. The order matters: assigning DefaultCredentialsEnabled always sets the explicit
        ''' flag, so the flag has to be reset afterwards.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Goes through the ServiceUrl setter. At this point no local URL has been applied by
            ' this class, so the setter's switch-off branch cannot fire here.
            Me.ServiceUrl = Global.My.MySettings.Default.Pelvera_Office_SharePoint_Remoting_ROMDefinitionManagement_SPDefinitionService
            ' Example: a configured URL on port 8080 whose host matches the local host name gives
            ' True, so default credentials are turned on. The same host on port 80 gives False,
            ' and credentials are left as the base class set them.
            If (Me.IsLocalWebService(Me.ServiceUrl) = true) Then
                Me.DefaultCredentialsEnabled = true
                ' Undoes the True that DefaultCredentialsEnabled just stored, so the automatic
                ' setting stays open to change by a later ServiceUrl assignment.
                useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local endpoint the flag is set, so later URL changes never touch
                ' UseDefaultCredentials on their own.
                useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Header that Verify exchanges with the service. If it is left as Nothing, no header
        ''' element of this type is sent.
        ''' </summary>
        Public Property SPServiceHeaderValue() As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.SPServiceHeader
            Get
                Return Me.serviceHeaderField
            End Get
            Set
                Me.serviceHeaderField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Header sent with ModifyRoleInheritance, HasUniqueAcl, CreateWeb, GetWebDefinition,
        ''' UpdateWeb and UpdateList. Set it before any of those calls.
        ''' </summary>
        Public Property SPDefinitionHeaderValue() As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.SPDefinitionHeader
            Get
                Return Me.definitionHeaderField
            End Get
            Set
                Me.definitionHeaderField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Wraps the base Url so that changing endpoints can also change credential use.
        ''' </summary>
        Public Property ServiceUrl() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' The test reads the old URL before it is replaced. Example: with an old local
                ' URL, the flag False and a new remote URL, default credentials are turned off. If
                ' the caller had set DefaultCredentialsEnabled, or the new URL is also local, they
                ' stay as they are.
                If (Me.IsLocalWebService(MyBase.Url) AndAlso (useDefaultCredentialsSetExplicitly = false) AndAlso (Me.IsLocalWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                ' Stored in every case; only the credential switch depends on the test above.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Setting this marks the choice as explicit, so later ServiceUrl changes leave
        ''' UseDefaultCredentials alone. Reading it has no side effect.
        ''' </summary>
        Public Property DefaultCredentialsEnabled() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each Completed event is raised from its On...OperationCompleted handler after the
        ''' matching Async call finishes, whether it succeeded, failed or was cancelled. Handlers
        ''' should check Error and Cancelled before reading results.
        ''' </summary>
        Public Event VerifyCompleted As VerifyCompletedEventHandler
        
        Public Event ModifyRoleInheritanceCompleted As ModifyRoleInheritanceCompletedEventHandler
        
        Public Event HasUniqueAclCompleted As HasUniqueAclCompletedEventHandler
        
        Public Event CreateWebCompleted As CreateWebCompletedEventHandler
        
        Public Event GetWebDefinitionCompleted As GetWebDefinitionCompletedEventHandler
        
        Public Event UpdateWebCompleted As UpdateWebCompletedEventHandler
        
        Public Event UpdateListCompleted As UpdateListCompletedEventHandler
        
        ''' <summary>
        ''' Only this operation sends SPServiceHeaderValue, and its InOut direction means the reply
        ''' can update that property.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SPServiceHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/Verify", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Verify() As Boolean
            ' An empty array (upper bound -1) is passed because the operation takes no parameters.
            ' The wrapped response's first element holds the Boolean result.
            Dim results() As Object = Me.Invoke(StringTable.DecodedText020(), New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Starts the call without blocking. EndVerify must be called with the returned
        ''' IAsyncResult to get the result or the exception.
        ''' </summary>
        Public Function BeginVerify(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke(StringTable.DecodedText020(), New Object(-1) {}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Blocks until the call started by BeginVerify finishes and rethrows any failure from it,
        ''' such as a SOAP fault.
        ''' </summary>
        Public Function EndVerify(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Passes Nothing as userState, so this call cannot be told apart from others when
        ''' CancelOperation is used.
        ''' </summary>
        Public Overloads Sub VerifyAsync()
            Me.VerifyAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' userState identifies this call in the completion event and is the key CancelOperation
        ''' uses to cancel it.
        ''' </summary>
        Public Overloads Sub VerifyAsync(ByVal userState As Object)
            If (Me.VerifyOperationCompleted Is Nothing) Then
                Me.VerifyOperationCompleted = AddressOf Me.OnVerifyOperationCompleted
            End If
            ' InvokeAsync returns at once. When the call ends, OnVerifyOperationCompleted is
            ' posted through the synchronization context captured at this point.
            Me.InvokeAsync(StringTable.DecodedText020(), New Object(-1) {}, Me.VerifyOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Receives the base class's InvokeCompletedEventArgs as Object, casts it, and repackages
        ''' its results, error, cancel flag and userState into the typed event arguments.
        ''' </summary>
        Private Sub OnVerifyOperationCompleted(ByVal arg As Object)
            ' VerifyCompletedEvent is the delegate field that Visual Basic creates behind the
            ' event; when no handler is attached, the completion is dropped.
            If (Not (Me.VerifyCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent VerifyCompleted(Me, New VerifyCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends SPDefinitionHeaderValue one way only. The operation has no return value, so a
        ''' failure shows up only as an exception.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SPDefinitionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/ModifyRoleInheritance", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub ModifyRoleInheritance(ByVal objectUrl As String, ByVal objectType As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.SecurableObjectType, ByVal modifyType As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.RoleInheritanceModifyType)
            ' The three values are serialized in the order objectUrl, objectType, modifyType; that
            ' order must match the operation's parameter list.
            Me.Invoke(StringTable.DecodedText019(), New Object() {objectUrl, objectType, modifyType})
        End Sub
        
        ''' <summary>
        ''' Begin/End form. Call EndModifyRoleInheritance to observe failures, because no result is
        ''' returned.
        ''' </summary>
        Public Function BeginModifyRoleInheritance(ByVal objectUrl As String, ByVal objectType As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.SecurableObjectType, ByVal modifyType As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.RoleInheritanceModifyType, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke(StringTable.DecodedText019(), New Object() {objectUrl, objectType, modifyType}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Blocks until the call finishes and rethrows any failure. The result array is discarded
        ''' because the operation returns nothing.
        ''' </summary>
        Public Sub EndModifyRoleInheritance(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
        
        ''' <summary>
        ''' Fire-and-forget overload with no userState.
        ''' </summary>
        Public Overloads Sub ModifyRoleInheritanceAsync(ByVal objectUrl As String, ByVal objectType As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.SecurableObjectType, ByVal modifyType As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.RoleInheritanceModifyType)
            Me.ModifyRoleInheritanceAsync(objectUrl, objectType, modifyType, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues the call and reports its end through ModifyRoleInheritanceCompleted, creating the
        ''' completion delegate on first use.
        ''' </summary>
        Public Overloads Sub ModifyRoleInheritanceAsync(ByVal objectUrl As String, ByVal objectType As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.SecurableObjectType, ByVal modifyType As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.RoleInheritanceModifyType, ByVal userState As Object)
            If (Me.ModifyRoleInheritanceOperationCompleted Is Nothing) Then
                Me.ModifyRoleInheritanceOperationCompleted = AddressOf Me.OnModifyRoleInheritanceOperationCompleted
            End If
            Me.InvokeAsync(StringTable.DecodedText019(), New Object() {objectUrl, objectType, modifyType}, Me.ModifyRoleInheritanceOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Uses the plain AsyncCompletedEventArgs, which carries no result, because this operation
        ''' returns nothing.
        ''' </summary>
        Private Sub OnModifyRoleInheritanceOperationCompleted(ByVal arg As Object)
            If (Not (Me.ModifyRoleInheritanceCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ModifyRoleInheritanceCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Reports what kind of access control list the object at objectUrl has, as an AclType
        ''' value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SPDefinitionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/HasUniqueAcl", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HasUniqueAcl(ByVal objectUrl As String, ByVal objectType As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.SecurableObjectType) As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.AclType
            ' The result comes back as the first element and is converted to the AclType
            ' enumeration.
            Dim results() As Object = Me.Invoke(StringTable.DecodedText018(), New Object() {objectUrl, objectType})
            Return CType(results(0),Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.AclType)
        End Function
        
        ''' <summary>
        ''' Same parameters as HasUniqueAcl, plus the callback and state used by the Begin/End
        ''' pattern.
        ''' </summary>
        Public Function BeginHasUniqueAcl(ByVal objectUrl As String, ByVal objectType As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.SecurableObjectType, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke(StringTable.DecodedText018(), New Object() {objectUrl, objectType}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Converts the first element of the finished call's results to AclType. Any failure from
        ''' the call is rethrown here.
        ''' </summary>
        Public Function EndHasUniqueAcl(ByVal asyncResult As System.IAsyncResult) As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.AclType
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.AclType)
        End Function
        
        ''' <summary>
        ''' Overload that passes Nothing as userState.
        ''' </summary>
        Public Overloads Sub HasUniqueAclAsync(ByVal objectUrl As String, ByVal objectType As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.SecurableObjectType)
            Me.HasUniqueAclAsync(objectUrl, objectType, Nothing)
        End Sub
        
        ''' <summary>
        ''' The same completion delegate is reused across calls; userState is what separates
        ''' concurrent requests.
        ''' </summary>
        Public Overloads Sub HasUniqueAclAsync(ByVal objectUrl As String, ByVal objectType As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.SecurableObjectType, ByVal userState As Object)
            If (Me.HasUniqueAclOperationCompleted Is Nothing) Then
                Me.HasUniqueAclOperationCompleted = AddressOf Me.OnHasUniqueAclOperationCompleted
            End If
            Me.InvokeAsync(StringTable.DecodedText018(), New Object() {objectUrl, objectType}, Me.HasUniqueAclOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises HasUniqueAclCompleted only when handlers are attached, wrapping the raw result
        ''' array in AclTypeCompletedEventArgs.
        ''' </summary>
        Private Sub OnHasUniqueAclOperationCompleted(ByVal arg As Object)
            If (Not (Me.HasUniqueAclCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent HasUniqueAclCompleted(Me, New AclTypeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Creates a web at webUrl from webDetails and returns the service's Boolean reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SPDefinitionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/CreateWeb", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CreateWeb(ByVal webUrl As String, ByVal webDetails As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.WebDefintionDetails) As Boolean
            ' webDetails is serialized as a WebDefintionDetails element, so every value-type
            ' property is sent, including ones left at zero or False.
            Dim results() As Object = Me.Invoke(StringTable.DecodedText017(), New Object() {webUrl, webDetails})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginCreateWeb(ByVal webUrl As String, ByVal webDetails As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.WebDefintionDetails, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke(StringTable.DecodedText017(), New Object() {webUrl, webDetails}, callback, asyncState)
        End Function
        
        Public Function EndCreateWeb(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload that passes Nothing as userState.
        ''' </summary>
        Public Overloads Sub CreateWebAsync(ByVal webUrl As String, ByVal webDetails As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.WebDefintionDetails)
            Me.CreateWebAsync(webUrl, webDetails, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues CreateWeb; the outcome arrives through CreateWebCompleted.
        ''' </summary>
        Public Overloads Sub CreateWebAsync(ByVal webUrl As String, ByVal webDetails As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.WebDefintionDetails, ByVal userState As Object)
            If (Me.CreateWebOperationCompleted Is Nothing) Then
                Me.CreateWebOperationCompleted = AddressOf Me.OnCreateWebOperationCompleted
            End If
            Me.InvokeAsync(StringTable.DecodedText017(), New Object() {webUrl, webDetails}, Me.CreateWebOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises CreateWebCompleted with the raw results, error, cancel flag and userState when
        ''' handlers are attached.
        ''' </summary>
        Private Sub OnCreateWebOperationCompleted(ByVal arg As Object)
            If (Not (Me.CreateWebCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CreateWebCompleted(Me, New CreateWebCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Reads the definition of the web at webUrl back as a WebDefintionDetails instance.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SPDefinitionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/GetWebDefinition", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetWebDefinition(ByVal webUrl As String) As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.WebDefintionDetails
            ' The response's first element is the deserialized WebDefintionDetails. Fields absent
            ' from the XML keep their defaults of Nothing, zero or False.
            Dim results() As Object = Me.Invoke(StringTable.DecodedText016(), New Object() {webUrl})
            Return CType(results(0),Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.WebDefintionDetails)
        End Function
        
        Public Function BeginGetWebDefinition(ByVal webUrl As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke(StringTable.DecodedText016(), New Object() {webUrl}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Returns the definition from a finished BeginGetWebDefinition call, or rethrows its
        ''' failure.
        ''' </summary>
        Public Function EndGetWebDefinition(ByVal asyncResult As System.IAsyncResult) As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.WebDefintionDetails
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.WebDefintionDetails)
        End Function
        
        ''' <summary>
        ''' Overload that passes Nothing as userState.
        ''' </summary>
        Public Overloads Sub GetWebDefinitionAsync(ByVal webUrl As String)
            Me.GetWebDefinitionAsync(webUrl, Nothing)
        End Sub
        
        Public Overloads Sub GetWebDefinitionAsync(ByVal webUrl As String, ByVal userState As Object)
            If (Me.GetWebDefinitionOperationCompleted Is Nothing) Then
                Me.GetWebDefinitionOperationCompleted = AddressOf Me.OnGetWebDefinitionOperationCompleted
            End If
            Me.InvokeAsync(StringTable.DecodedText016(), New Object() {webUrl}, Me.GetWebDefinitionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises GetWebDefinitionCompleted using WebDetailsCompletedEventArgs, whose name does not
        ''' follow the operation's name.
        ''' </summary>
        Private Sub OnGetWebDefinitionOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetWebDefinitionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetWebDefinitionCompleted(Me, New WebDetailsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Applies webDetails to the web at webUrl. updateType is sent along with the details, and
        ''' the service replies with a Boolean.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SPDefinitionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/UpdateWeb", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateWeb(ByVal webUrl As String, ByVal webDetails As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.WebDefintionDetails, ByVal updateType As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.WebUpdateType) As Boolean
            ' The parameter order webUrl, webDetails, updateType is kept the same across all four
            ' UpdateWeb forms.
            Dim results() As Object = Me.Invoke(StringTable.DecodedText015(), New Object() {webUrl, webDetails, updateType})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginUpdateWeb(ByVal webUrl As String, ByVal webDetails As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.WebDefintionDetails, ByVal updateType As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.WebUpdateType, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke(StringTable.DecodedText015(), New Object() {webUrl, webDetails, updateType}, callback, asyncState)
        End Function
        
        Public Function EndUpdateWeb(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload that passes Nothing as userState.
        ''' </summary>
        Public Overloads Sub UpdateWebAsync(ByVal webUrl As String, ByVal webDetails As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.WebDefintionDetails, ByVal updateType As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.WebUpdateType)
            Me.UpdateWebAsync(webUrl, webDetails, updateType, Nothing)
        End Sub
        
        Public Overloads Sub UpdateWebAsync(ByVal webUrl As String, ByVal webDetails As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.WebDefintionDetails, ByVal updateType As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.WebUpdateType, ByVal userState As Object)
            If (Me.UpdateWebOperationCompleted Is Nothing) Then
                Me.UpdateWebOperationCompleted = AddressOf Me.OnUpdateWebOperationCompleted
            End If
            Me.InvokeAsync(StringTable.DecodedText015(), New Object() {webUrl, webDetails, updateType}, Me.UpdateWebOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises UpdateWebCompleted when handlers are attached; the Boolean result stays inside
        ''' the raw results array given to the event arguments.
        ''' </summary>
        Private Sub OnUpdateWebOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateWebCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UpdateWebCompleted(Me, New UpdateWebCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Applies listDetails to the list at listUrl and returns the service's Boolean reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SPDefinitionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/UpdateList", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateList(ByVal listUrl As String, ByVal listDetails As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.ListDefintionDetails) As Boolean
            ' As with CreateWeb, every value-type member of listDetails is serialized, so the
            ' service always gets explicit values.
            Dim results() As Object = Me.Invoke(StringTable.DecodedText014(), New Object() {listUrl, listDetails})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginUpdateList(ByVal listUrl As String, ByVal listDetails As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.ListDefintionDetails, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke(StringTable.DecodedText014(), New Object() {listUrl, listDetails}, callback, asyncState)
        End Function
        
        Public Function EndUpdateList(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload that passes Nothing as userState.
        ''' </summary>
        Public Overloads Sub UpdateListAsync(ByVal listUrl As String, ByVal listDetails As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.ListDefintionDetails)
            Me.UpdateListAsync(listUrl, listDetails, Nothing)
        End Sub
        
        Public Overloads Sub UpdateListAsync(ByVal listUrl As String, ByVal listDetails As Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.ListDefintionDetails, ByVal userState As Object)
            If (Me.UpdateListOperationCompleted Is Nothing) Then
                Me.UpdateListOperationCompleted = AddressOf Me.OnUpdateListOperationCompleted
            End If
            Me.InvokeAsync(StringTable.DecodedText014(), New Object() {listUrl, listDetails}, Me.UpdateListOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises UpdateListCompleted when handlers are attached.
        ''' </summary>
        Private Sub OnUpdateListOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UpdateListCompleted(Me, New UpdateListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels a pending event-based call started with this same userState. When the
        ''' cancellation takes effect, the matching Completed event reports Cancelled. Calls started
        ''' with Nothing as userState cannot be singled out.
        ''' </summary>
        Public Sub CancelOperation(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Treats an endpoint as local only when its port is 1024 or above and its host equals the
        ''' StringTable host text, compared without regard to case.
        ''' </summary>
        Private Function IsLocalWebService(ByVal url As String) As Boolean
            ' Nothing or empty counts as not local, which keeps construction of the Uri below from
            ' failing on those inputs.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed URL makes this constructor throw UriFormatException, which
            ' reaches whichever caller set ServiceUrl.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Both conditions must hold. Example: the matching host on port 8080 gives True, the
            ' matching host on port 443 gives False, and any other host gives False on any port.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, StringTable.DecodedText001(), System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace

Namespace Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement
    
    ''' <summary>
    ''' SOAP header that Verify exchanges in both directions. Being a SoapHeader subclass, it is
    ''' written as its own element in the envelope's Header section.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", IsNullable:=false)>  _
    Public Class SPServiceHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' Plain string members are written as child elements when set; members left as Nothing are
        ''' omitted from the XML.
        ''' </summary>
        Private serviceTicketField As String
        
        Private serviceParityField As String
        
        Private serviceVersionField As String
        
        Private serviceDisplayNameField As String
        
        ''' <summary>
        ''' Holds attributes on the header element that match none of the declared members, so they
        ''' survive deserialization.
        ''' </summary>
        Private anyAttrField() As System.Xml.XmlAttribute
        
        Public Property ServiceTicket() As String
            Get
                Return Me.serviceTicketField
            End Get
            Set
                Me.serviceTicketField = value
            End Set
        End Property
        
        Public Property ServiceParity() As String
            Get
                Return Me.serviceParityField
            End Get
            Set
                Me.serviceParityField = value
            End Set
        End Property
        
        Public Property ServiceVersion() As String
            Get
                Return Me.serviceVersionField
            End Get
            Set
                Me.serviceVersionField = value
            End Set
        End Property
        
        Public Property ServiceDisplayName() As String
            Get
                Return Me.serviceDisplayNameField
            End Get
            Set
                Me.serviceDisplayNameField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlAnyAttribute collects every attribute that no other member claims; on output they are
        ''' written back onto the element.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
        Public Property AnyAttr() As System.Xml.XmlAttribute()
            Get
                Return Me.anyAttrField
            End Get
            Set
                Me.anyAttrField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' List settings sent by UpdateList. Its Boolean and Integer members are always serialized, so
    ''' leaving one unset sends False or 0 rather than leaving the server value unchanged.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class ListDefintionDetails
        
        ''' <summary>
        ''' The Boolean fields default to False, and that value is sent whenever the caller does not
        ''' assign one.
        ''' </summary>
        Private onQuickLaunchField As Boolean
        
        Private allowContentTypesField As Boolean
        
        ''' <summary>
        ''' The Integer fields default to 0. This class applies no range check, so any Integer
        ''' reaches the service as given.
        ''' </summary>
        Private draftVersionVisibiltyField As Integer
        
        Private majorVersionLimitField As Integer
        
        Private majorWithMinorVersionsLimitField As Integer
        
        Public Property OnQuickLaunch() As Boolean
            Get
                Return Me.onQuickLaunchField
            End Get
            Set
                Me.onQuickLaunchField = value
            End Set
        End Property
        
        Public Property AllowContentTypes() As Boolean
            Get
                Return Me.allowContentTypesField
            End Get
            Set
                Me.allowContentTypesField = value
            End Set
        End Property
        
        Public Property DraftVersionVisibilty() As Integer
            Get
                Return Me.draftVersionVisibiltyField
            End Get
            Set
                Me.draftVersionVisibiltyField = value
            End Set
        End Property
        
        Public Property MajorVersionLimit() As Integer
            Get
                Return Me.majorVersionLimitField
            End Get
            Set
                Me.majorVersionLimitField = value
            End Set
        End Property
        
        Public Property MajorWithMinorVersionsLimit() As Integer
            Get
                Return Me.majorWithMinorVersionsLimitField
            End Get
            Set
                Me.majorWithMinorVersionsLimitField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Web settings used by CreateWeb, UpdateWeb and GetWebDefinition. The strings are omitted when
    ''' Nothing, while every numeric and Boolean member is always serialized.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class WebDefintionDetails
        
        ''' <summary>
        ''' Title, Description and Template are the only members that can be left out of the
        ''' request, by leaving them as Nothing.
        ''' </summary>
        Private titleField As String
        
        Private descriptionField As String
        
        ''' <summary>
        ''' The unsigned fields (LocaleID, Language, SortOrder) cannot hold negative values, so zero
        ''' is the smallest value that can be sent.
        ''' </summary>
        Private localeIDField As UInteger
        
        Private templateField As String
        
        Private useUniquePermissionsField As Boolean
        
        Private convertIfAlreadyExistsField As Boolean
        
        Private languageField As UInteger
        
        Private sortOrderField As UInteger
        
        ''' <summary>
        ''' UShort limits TimeZone to 0 through 65535.
        ''' </summary>
        Private timeZoneField As UShort
        
        ''' <summary>
        ''' CalendarType is a signed Short, unlike the unsigned numeric fields around it, so
        ''' negative values are possible.
        ''' </summary>
        Private calendarTypeField As Short
        
        Private timeFormatField As Boolean
        
        Public Property Title() As String
            Get
                Return Me.titleField
            End Get
            Set
                Me.titleField = value
            End Set
        End Property
        
        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property
        
        Public Property LocaleID() As UInteger
            Get
                Return Me.localeIDField
            End Get
            Set
                Me.localeIDField = value
            End Set
        End Property
        
        Public Property Template() As String
            Get
                Return Me.templateField
            End Get
            Set
                Me.templateField = value
            End Set
        End Property
        
        Public Property UseUniquePermissions() As Boolean
            Get
                Return Me.useUniquePermissionsField
            End Get
            Set
                Me.useUniquePermissionsField = value
            End Set
        End Property
        
        Public Property ConvertIfAlreadyExists() As Boolean
            Get
                Return Me.convertIfAlreadyExistsField
            End Get
            Set
                Me.convertIfAlreadyExistsField = value
            End Set
        End Property
        
        Public Property Language() As UInteger
            Get
                Return Me.languageField
            End Get
            Set
                Me.languageField = value
            End Set
        End Property
        
        Public Property SortOrder() As UInteger
            Get
                Return Me.sortOrderField
            End Get
            Set
                Me.sortOrderField = value
            End Set
        End Property
        
        Public Property TimeZone() As UShort
            Get
                Return Me.timeZoneField
            End Get
            Set
                Me.timeZoneField = value
            End Set
        End Property
        
        Public Property CalendarType() As Short
            Get
                Return Me.calendarTypeField
            End Get
            Set
                Me.calendarTypeField = value
            End Set
        End Property
        
        Public Property TimeFormat() As Boolean
            Get
                Return Me.timeFormatField
            End Get
            Set
                Me.timeFormatField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One-way header sent with every operation except Verify. Like SPServiceHeader, it derives
    ''' from SoapHeader and its element cannot be written as nil.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", IsNullable:=false)>  _
    Public Class SPDefinitionHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' The three string members appear in the header only when set to a value other than
        ''' Nothing.
        ''' </summary>
        Private serviceTicketField As String
        
        Private requestTokenField As String
        
        Private requestParityField As String
        
        Private anyAttrField() As System.Xml.XmlAttribute
        
        Public Property ServiceTicket() As String
            Get
                Return Me.serviceTicketField
            End Get
            Set
                Me.serviceTicketField = value
            End Set
        End Property
        
        Public Property RequestToken() As String
            Get
                Return Me.requestTokenField
            End Get
            Set
                Me.requestTokenField = value
            End Set
        End Property
        
        Public Property RequestParity() As String
            Get
                Return Me.requestParityField
            End Get
            Set
                Me.requestParityField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Keeps any undeclared attributes found on this header element when a message is read.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
        Public Property AnyAttr() As System.Xml.XmlAttribute()
            Get
                Return Me.anyAttrField
            End Get
            Set
                Me.anyAttrField = value
            End Set
        End Property
    End Class
    
End Namespace
