Imports System.Web.Services.Description
Imports System.Web.Services.Protocols
Imports System.Xml
Imports System.Xml.Serialization

Namespace Pelvera.Office.SharePoint.Remoting.UserGroupManagement

    Partial Public Class UserGroup

        ''' <summary>
        ''' Each SOAPAction below is this directory namespace followed directly by the operation
        ''' name, so the namespace must keep its trailing separator.
        ''' </summary>
        Private Const ServiceNamespace As String = "http://schemas.microsoft.com/sharepoint/soap/directory/"

        <SoapDocumentMethod(ServiceNamespace & "AddRoleDef", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Sub AddRoleDef(ByVal roleName As String, ByVal description As String, ByVal permissionMask As ULong)
            ' The permission mask is sent as an unsigned 64-bit number. The operation returns
            ' nothing, so Invoke's result is ignored. A SOAP fault from the service surfaces here
            ' as an exception.
            Me.Invoke("AddRoleDef", New Object() {roleName, description, permissionMask})
        End Sub

        <SoapDocumentMethod(ServiceNamespace & "RemoveRole", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Sub RemoveRole(ByVal roleName As String)
            ' No value comes back, so success is known only from the absence of an exception.
            Me.Invoke("RemoveRole", New Object() {roleName})
        End Sub

        <SoapDocumentMethod(ServiceNamespace & "UpdateRoleDefInfo", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Sub UpdateRoleDefInfo(ByVal oldRoleName As String, ByVal roleName As String, ByVal description As String, ByVal permissionMask As ULong)
            ' oldRoleName selects the role and roleName is the name it ends up with, so an
            ' unchanged name is passed twice. The array must list the values in the same order as
            ' the method's parameters, because Invoke pairs them by position.
            Me.Invoke("UpdateRoleDefInfo", New Object() {oldRoleName, roleName, description, permissionMask})
        End Sub

        <SoapDocumentMethod(ServiceNamespace & "AddUserCollectionToGroup", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Sub AddUserCollectionToGroup(ByVal groupName As String, ByVal usersInfoXml As XmlNode)
            ' usersInfoXml is embedded as XML in the request rather than sent as escaped text. It
            ' can therefore be a Users element, such as one produced by serializing
            ' AddUserDescriptor.
            Me.Invoke("AddUserCollectionToGroup", New Object() {groupName, usersInfoXml})
        End Sub

        <SoapDocumentMethod(ServiceNamespace & "AddUserCollectionToRole", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Sub AddUserCollectionToRole(ByVal roleName As String, ByVal usersInfoXml As XmlNode)
            ' The request has the same shape as AddUserCollectionToGroup, but the users go into
            ' the role named by roleName.
            Me.Invoke("AddUserCollectionToRole", New Object() {roleName, usersInfoXml})
        End Sub

        <SoapDocumentMethod(ServiceNamespace & "AddGroup", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Sub AddGroup(ByVal groupName As String, ByVal ownerIdentifier As String, ByVal ownerType As String, ByVal defaultUserLoginName As String, ByVal description As String)
            ' The owner reaches the service as two strings, ownerIdentifier and ownerType,
            ' whatever form the caller holds it in. That includes the Integer and Boolean fields
            ' of XGroupAdd.
            Me.Invoke("AddGroup", New Object() {groupName, ownerIdentifier, ownerType, defaultUserLoginName, description})
        End Sub

        <SoapDocumentMethod(ServiceNamespace & "AddGroupToRole", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Sub AddGroupToRole(ByVal groupName As String, ByVal roleName As String)
            ' The group and the role are named in that order. Swapping the arguments sends each
            ' name in the other's place.
            Me.Invoke("AddGroupToRole", New Object() {groupName, roleName})
        End Sub

        <SoapDocumentMethod(ServiceNamespace & "GetUserCollectionFromWeb", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetUserCollectionFromWeb() As XmlNode
            ' The reply node is passed through ResultContent.Of. A node whose name ends in Result,
            ' such as GetUserCollectionFromWebResult, yields its first child element, or Nothing
            ' if it has none. Any other node comes back unchanged, and a reply that is not an
            ' XmlNode gives Nothing.
            Return ResultContent.Of(Me.Invoke("GetUserCollectionFromWeb", New Object() {})(0))
        End Function

        <SoapDocumentMethod(ServiceNamespace & "GetUserCollectionFromRole", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetUserCollectionFromRole(ByVal roleName As String) As XmlNode
            ' Unwrapped the same way as GetUserCollectionFromWeb, but the users come from the
            ' named role.
            Return ResultContent.Of(Me.Invoke("GetUserCollectionFromRole", New Object() {roleName})(0))
        End Function

        <SoapDocumentMethod(ServiceNamespace & "GetUserCollectionFromGroup", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetUserCollectionFromGroup(ByVal groupName As String) As XmlNode
            ' Unwrapped the same way, and lists the members of the named group.
            Return ResultContent.Of(Me.Invoke("GetUserCollectionFromGroup", New Object() {groupName})(0))
        End Function

        <SoapDocumentMethod(ServiceNamespace & "GetRolesAndPermissionsForSite", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetRolesAndPermissionsForSite() As XmlNode
            ' No arguments are sent. The site queried is the one the proxy's Url points at, so Url
            ' must be set to the right web first.
            Return ResultContent.Of(Me.Invoke("GetRolesAndPermissionsForSite", New Object() {})(0))
        End Function

        <SoapDocumentMethod(ServiceNamespace & "GetRoleCollectionFromWeb", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetRoleCollectionFromWeb() As XmlNode
            ' The reply is unwrapped to its inner element as in GetUserCollectionFromWeb.
            Return ResultContent.Of(Me.Invoke("GetRoleCollectionFromWeb", New Object() {})(0))
        End Function

    End Class

End Namespace
