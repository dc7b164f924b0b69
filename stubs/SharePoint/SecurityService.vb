' Stand-in for a SharePoint server (stubs/SharePoint): UserGroup.asmx, Permissions.asmx and People.asmx,
' computed from the users, groups and roles of the store.
Imports System.Text

Namespace SharePointStub

    ''' <summary>Users, groups, role definitions, permissions and principal search.</summary>
    Friend Module SecurityService

        Private Const DirectoryNs As String = "http://schemas.microsoft.com/sharepoint/soap/directory/"

        Friend Function Invoke(ByVal soap As SoapCall) As String
            Dim site As XmlElement = Store.Site
            Select Case soap.Operation
                Case "GetUserCollectionFromWeb"
                    Return Wrap(soap, "Users", UsersXml(site.SelectNodes("Users/User")))
                Case "GetUserCollectionFromGroup"
                    Return Wrap(soap, "Users", UsersXml(MembersOf(Named("Groups/Group", soap.Required("groupName"), "Group"))))
                Case "GetUserCollectionFromRole"
                    Return Wrap(soap, "Users", UsersXml(MembersOf(Named("Roles/Role", soap.Required("roleName"), "Role"))))
                Case "GetRoleCollectionFromWeb"
                    Return Wrap(soap, "Roles", RolesXml())
                Case "GetRolesAndPermissionsForSite"
                    ' The role definitions stand directly in the reply element, where the collector reads them.
                    Return Wrap(soap, Nothing, RolesXml())
                Case "AddRoleDef"
                    Dim name As String = soap.Required("roleName")
                    If site.SelectSingleNode("Roles/Role[@Name='" & name.Replace("'", "") & "']") IsNot Nothing Then Throw New SoapFaultException("A role definition with the name """ & name & """ already exists.", "0x80131600")
                    Dim role As XmlElement = Store.Doc.CreateElement("Role")
                    role.SetAttribute("ID", CStr(Store.NextId(DirectCast(site.SelectSingleNode("Roles"), XmlElement), "Role")))
                    role.SetAttribute("Name", name)
                    role.SetAttribute("Description", If(soap.Text("description"), ""))
                    role.SetAttribute("Type", "0")
                    role.SetAttribute("BasePermissions", If(soap.Text("permissionMask"), "0"))
                    site.SelectSingleNode("Roles").AppendChild(role)
                    Return Nothing
                Case "UpdateRoleDefInfo"
                    Dim role As XmlElement = Named("Roles/Role", soap.Required("oldRoleName"), "Role")
                    role.SetAttribute("Name", soap.Required("roleName"))
                    role.SetAttribute("Description", If(soap.Text("description"), ""))
                    role.SetAttribute("BasePermissions", If(soap.Text("permissionMask"), "0"))
                    Return Nothing
                Case "RemoveRole"
                    Dim role As XmlElement = Named("Roles/Role", soap.Required("roleName"), "Role")
                    role.ParentNode.RemoveChild(role)
                    Return Nothing
                Case "AddGroup"
                    Dim name As String = soap.Required("groupName")
                    If site.SelectSingleNode("Groups/Group[@Name='" & name.Replace("'", "") & "']") IsNot Nothing Then Throw New SoapFaultException("The specified name is already in use.", "0x80131600")
                    Dim group As XmlElement = Store.Doc.CreateElement("Group")
                    group.SetAttribute("ID", CStr(Math.Max(Store.NextId(DirectCast(site.SelectSingleNode("Groups"), XmlElement), "Group"), Store.NextId(DirectCast(site.SelectSingleNode("Users"), XmlElement), "User"))))
                    group.SetAttribute("Name", name)
                    group.SetAttribute("Description", If(soap.Text("description"), ""))
                    group.SetAttribute("OwnerID", If(soap.Text("ownerIdentifier"), ""))
                    group.SetAttribute("OwnerIsUser", Bool(If(soap.Text("ownerType"), "user").ToLowerInvariant() = "user"))
                    site.SelectSingleNode("Groups").AppendChild(group)
                    Return Nothing
                Case "AddGroupToRole"
                    AddMember(Named("Roles/Role", soap.Required("roleName"), "Role"), Named("Groups/Group", soap.Required("groupName"), "Group").GetAttribute("ID"))
                    Return Nothing
                Case "AddUserCollectionToGroup", "AddUserCollectionToRole"
                    Dim target As XmlElement = If(soap.Operation.EndsWith("Group"), Named("Groups/Group", soap.Required("groupName"), "Group"), Named("Roles/Role", soap.Required("roleName"), "Role"))
                    Dim users As XmlElement = soap.Xml("usersInfoXml")
                    If users Is Nothing Then Throw New SoapFaultException("The usersInfoXml parameter holds no Users.", "0x80070057")
                    For Each user As XmlElement In users.SelectNodes(".//*[local-name()='User']")
                        AddMember(target, EnsureUser(user).GetAttribute("ID"))
                    Next
                    Return Nothing
                Case "GetPermissionCollection"
                    Return Wrap(soap, "Permissions", PermissionsXml(soap))
                Case "SearchPrincipals"
                    Return Principals(soap)
            End Select
            ' Any other operation of these services, such as GetGroupCollectionFromWeb or
            ' GetUserInfo, is answered by NotSupported instead of being served.
            Return NotSupported(soap)
        End Function

        ''' <summary>UserGroup and Permissions replies wrap their data in an element named after the operation.</summary>
        Private Function Wrap(ByVal soap As SoapCall, ByVal collection As String, ByVal inner As String) As String
            If collection IsNot Nothing Then inner = "<" & collection & ">" & inner & "</" & collection & ">"
            Return "<" & soap.Operation & " xmlns=""" & DirectoryNs & """>" & inner & "</" & soap.Operation & ">"
        End Function

        Private Function Named(ByVal path As String, ByVal name As String, ByVal kind As String) As XmlElement
            For Each element As XmlElement In Store.Site.SelectNodes(path)
                If element.GetAttribute("Name").Equals(name, StringComparison.OrdinalIgnoreCase) Then Return element
            Next
            Throw New SoapFaultException(kind & " cannot be found.", "0x80131600")
        End Function

        ''' <summary>The users of a group or role, the users of member groups included.</summary>
        Private Function MembersOf(ByVal owner As XmlElement) As List(Of XmlElement)
            Dim result As New List(Of XmlElement)
            For Each member As XmlElement In owner.SelectNodes("Member")
                Dim user As XmlElement = DirectCast(Store.Site.SelectSingleNode("Users/User[@ID='" & member.GetAttribute("ID") & "']"), XmlElement)
                Dim group As XmlElement = DirectCast(Store.Site.SelectSingleNode("Groups/Group[@ID='" & member.GetAttribute("ID") & "']"), XmlElement)
                If user IsNot Nothing AndAlso Not result.Contains(user) Then result.Add(user)
                If group IsNot Nothing Then result.AddRange(MembersOf(group).FindAll(Function(u) Not result.Contains(u)))
            Next
            Return result
        End Function

        Private Sub AddMember(ByVal owner As XmlElement, ByVal id As String)
            If owner.SelectSingleNode("Member[@ID='" & id & "']") IsNot Nothing Then Return
            DirectCast(owner.AppendChild(Store.Doc.CreateElement("Member")), XmlElement).SetAttribute("ID", id)
        End Sub

        Private Function EnsureUser(ByVal given As XmlElement) As XmlElement
            Dim login As String = given.GetAttribute("LoginName")
            If login = "" Then Throw New SoapFaultException("The user has no login name.", "0x80070057")
            For Each user As XmlElement In Store.Site.SelectNodes("Users/User")
                If user.GetAttribute("LoginName").Equals(login, StringComparison.OrdinalIgnoreCase) Then Return user
            Next
            Dim users As XmlElement = DirectCast(Store.Site.SelectSingleNode("Users"), XmlElement)
            Dim created As XmlElement = Store.Doc.CreateElement("User")
            created.SetAttribute("ID", CStr(Math.Max(Store.NextId(users, "User"), Store.NextId(DirectCast(Store.Site.SelectSingleNode("Groups"), XmlElement), "Group"))))
            created.SetAttribute("LoginName", login)
            created.SetAttribute("Name", If(given.GetAttribute("Name") = "", login, given.GetAttribute("Name")))
            created.SetAttribute("Email", given.GetAttribute("Email"))
            created.SetAttribute("Notes", given.GetAttribute("Notes"))
            users.AppendChild(created)
            Return created
        End Function

        Private Function UserXml(ByVal user As XmlElement) As String
            Return "<User" & SiteStore.Attr(user, "ID", "Sid", "Name", "LoginName", "Email", "Notes", "IsSiteAdmin", "IsDomainGroup") & " />"
        End Function

        Private Function UsersXml(ByVal users As IEnumerable) As String
            Dim sb As New StringBuilder()
            For Each user As XmlElement In users
                sb.Append(UserXml(user))
            Next
            Return sb.ToString()
        End Function

        Private Function RolesXml() As String
            Dim sb As New StringBuilder()
            For Each role As XmlElement In Store.Site.SelectNodes("Roles/Role")
                sb.Append("<Role").Append(SiteStore.Attr(role, "ID", "Name", "Description", "Type", "BasePermissions")).Append(" />")
            Next
            Return sb.ToString()
        End Function

        ''' <summary>GetPermissionCollection: one permission per role of the web (its member is the role), with the role's 2003 rights mask.</summary>
        Private Function PermissionsXml(ByVal soap As SoapCall) As String
            ' objectName is only checked when the object is a list. The same permissions come back
            ' for every object, one per role with MemberIsUser False. The real service lists the
            ' actual users and groups given rights on that object.
            If soap.Text("objectType") = "List" Then ListParam(soap, "objectName")
            Dim sb As New StringBuilder()
            For Each role As XmlElement In Store.Site.SelectNodes("Roles/Role")
                sb.AppendFormat("<Permission MemberID=""{0}"" Mask=""{1}"" MemberIsUser=""False"" MemberGlobal=""False"" RoleName=""{2}"" />", role.GetAttribute("ID"), If(role.GetAttribute("Rights") = "", "0", role.GetAttribute("Rights")), SiteStore.Escape(role.GetAttribute("Name")))
            Next
            Return sb.ToString()
        End Function

        ''' <summary>People.SearchPrincipals: users and SharePoint groups whose name, login or e-mail fit.</summary>
        Private Function Principals(ByVal soap As SoapCall) As String
            ' Only the users and SharePoint groups of the store are searched, and each match is
            ' reported as resolved. Other principal types the real service can return, such as
            ' security groups or distribution lists, never appear.
            Dim keys As New List(Of String) From {soap.Text("searchText")}
            Dim types As String = If(soap.Text("principalType"), "All")
            Dim limit As Integer = CInt(Val(If(soap.Text("maxResults"), "100")))
            Dim sb As New StringBuilder()
            Dim count As Integer = 0
            For Each key As String In keys
                If String.IsNullOrEmpty(key) Then Throw New SoapFaultException("The search text is empty.", "0x80070057")
                If types.Contains("User") OrElse types.Contains("All") Then
                    For Each user As XmlElement In Store.Site.SelectNodes("Users/User")
                        If count < limit AndAlso Fits(user, key) Then sb.Append(PrincipalXml(user.GetAttribute("LoginName"), user.GetAttribute("ID"), user.GetAttribute("Name"), user.GetAttribute("Email"), "User")) : count += 1
                    Next
                End If
                If types.Contains("SharePointGroup") OrElse types.Contains("All") Then
                    For Each group As XmlElement In Store.Site.SelectNodes("Groups/Group")
                        If count < limit AndAlso Fits(group, key) Then sb.Append(PrincipalXml(group.GetAttribute("Name"), group.GetAttribute("ID"), group.GetAttribute("Name"), "", "SharePointGroup")) : count += 1
                    Next
                End If
            Next
            Return sb.ToString()
        End Function

        Private Function Fits(ByVal principal As XmlElement, ByVal key As String) As Boolean
            For Each name As String In New String() {"Name", "LoginName", "Email"}
                If principal.GetAttribute(name).IndexOf(key, StringComparison.OrdinalIgnoreCase) >= 0 Then Return True
            Next
            Return False
        End Function

        Private Function PrincipalXml(ByVal account As String, ByVal id As String, ByVal name As String, ByVal email As String, ByVal type As String) As String
            Return String.Format("<PrincipalInfo><AccountName>{0}</AccountName><UserInfoID>{1}</UserInfoID><DisplayName>{2}</DisplayName><Email>{3}</Email><Department /><Title /><IsResolved>true</IsResolved><PrincipalType>{4}</PrincipalType></PrincipalInfo>", SiteStore.Escape(account), id, SiteStore.Escape(name), SiteStore.Escape(email), type)
        End Function

    End Module

End Namespace
