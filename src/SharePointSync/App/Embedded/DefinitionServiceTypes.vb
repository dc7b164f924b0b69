Imports System.Xml.Serialization

Namespace Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement

    ''' <summary>
    ''' Each enum here carries the SOAP namespace, so XmlSerializer reads and writes it under that
    ''' schema. Values travel as member names, so renaming a member changes what is sent and
    ''' received, while reordering members does not.
    ''' </summary>
    <XmlType([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Enum SecurableObjectType
        Web
        List
        ListItem
    End Enum

    ''' <summary>
    ''' Same namespace mapping as SecurableObjectType, so BreakAndCopy, Break and Reset go over the
    ''' wire as these exact texts.
    ''' </summary>
    <XmlType([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Enum RoleInheritanceModifyType
        BreakAndCopy
        Break
        Reset
    End Enum

    <XmlType([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Enum AclType
        Inherited
        Unique
    End Enum

    ''' <summary>
    ''' Names, not numbers, are serialized, and this is not a flags enum, so All is sent as its own
    ''' text and is not a combination of Details and Navigation.
    ''' </summary>
    <XmlType([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Enum WebUpdateType
        Details
        Navigation
        All
    End Enum

End Namespace

Namespace App.Embedded

    ''' <summary>
    ''' Uses the plain AsyncCompletedEventArgs, so handlers get only Error, Cancelled and UserState
    ''' and no result value, unlike the delegates below.
    ''' </summary>
    Public Delegate Sub ModifyRoleInheritanceCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    ''' <summary>
    ''' Each remaining delegate pairs a completion with an args class from this file whose generic
    ''' argument fixes the result type.
    ''' </summary>
    Public Delegate Sub HasUniqueAclCompletedEventHandler(ByVal sender As Object, ByVal e As AclTypeCompletedEventArgs)
    Public Delegate Sub GetWebDefinitionCompletedEventHandler(ByVal sender As Object, ByVal e As WebDetailsCompletedEventArgs)
    Public Delegate Sub UpdateWebCompletedEventHandler(ByVal sender As Object, ByVal e As UpdateWebCompletedEventArgs)
    Public Delegate Sub UpdateListCompletedEventHandler(ByVal sender As Object, ByVal e As UpdateListCompletedEventArgs)

    ''' <summary>
    ''' Constructors are Friend, so only code in this assembly can create these args. Each forwards
    ''' the results array, error, cancel flag and caller state unchanged to
    ''' ResultCompletedEventArgs(Of T), here with T as Boolean.
    ''' </summary>
    Public Class VerifyCompletedEventArgs : Inherits Pelvera.Office.SharePoint.Remoting.ResultCompletedEventArgs(Of Boolean)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' The type argument is AclType, so HasUniqueAcl handlers receive Inherited or Unique rather
    ''' than a Boolean.
    ''' </summary>
    Public Class AclTypeCompletedEventArgs : Inherits Pelvera.Office.SharePoint.Remoting.ResultCompletedEventArgs(Of Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.AclType)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Public Class CreateWebCompletedEventArgs : Inherits Pelvera.Office.SharePoint.Remoting.ResultCompletedEventArgs(Of Boolean)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Public Class WebDetailsCompletedEventArgs : Inherits Pelvera.Office.SharePoint.Remoting.ResultCompletedEventArgs(Of Pelvera.Office.SharePoint.Remoting.ROMDefinitionManagement.WebDefintionDetails)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Public Class UpdateWebCompletedEventArgs : Inherits Pelvera.Office.SharePoint.Remoting.ResultCompletedEventArgs(Of Boolean)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Shares the Boolean result type with UpdateWebCompletedEventArgs but stays a separate class,
    ''' so each delegate names its own args type.
    ''' </summary>
    Public Class UpdateListCompletedEventArgs : Inherits Pelvera.Office.SharePoint.Remoting.ResultCompletedEventArgs(Of Boolean)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

End Namespace
