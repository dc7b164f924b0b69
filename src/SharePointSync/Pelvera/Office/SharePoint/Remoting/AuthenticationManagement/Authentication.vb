' Holds two XML-serialized enums for a SharePoint authentication SOAP client: one for a login's
' outcome code and one for the server's authentication mode, each bound by member name to the
' shown namespace.
Namespace Pelvera.Office.SharePoint.Remoting.AuthenticationManagement

    <System.Serializable(), System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.42"), System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> Public Enum LoginErrorCode

        NoError

        NotInFormsAuthenticationMode

        PasswordNotMatch
    End Enum

    <System.Serializable(), System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.42"), System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> Public Enum AuthenticationMode

        None

        Windows

        Passport

        Forms
    End Enum
End Namespace
