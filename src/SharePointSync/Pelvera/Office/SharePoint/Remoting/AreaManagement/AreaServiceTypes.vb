' Declares the enums and completion delegates used by a generated SOAP client for portal area and
' listing calls. XmlSerializer binds the enums to the shown XML namespace and writes each member's
' name as its wire text, so renaming a member changes what is sent and accepted. Each delegate is
' the signature of an event raised when the matching asynchronous call finishes.
Namespace Pelvera.Office.SharePoint.Remoting.AreaManagement

    ''' <summary>
    ''' Listing kinds exchanged with the service; they are matched by name, so the implicit numbers
    ''' 0 to 5 matter only inside this program.
    ''' </summary>
    <System.Serializable(), System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://microsoft.com/webservices/SharePointPortalServer/WebQueryService/"), System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.42")> Public Enum ListingType

        Keyword

        Site

        TeamSite

        News

        ExternalUrl

        Person
    End Enum

    ''' <summary>
    ''' Approval states of a listing, carried as element text by name in the same way as
    ''' ListingType.
    ''' </summary>
    <System.Serializable(), System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.42"), System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://microsoft.com/webservices/SharePointPortalServer/WebQueryService/")> Public Enum ListingStatus

        Pending

        Approved

        Rejected

        Archived
    End Enum

    ''' <summary>
    ''' Two-value setting serialized by member name, so only the spellings Show and Hide are valid
    ''' on the wire.
    ''' </summary>
    <System.Serializable(), System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.42"), System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://microsoft.com/webservices/SharePointPortalServer/WebQueryService/")> Public Enum AreaNavigation

        Show

        Hide
    End Enum

    ''' <summary>
    ''' Each handler receives the sender and one args object; handlers declared with a call-specific
    ''' args class get that class instead of the base AsyncCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub GetSubAreasCompletedEventHandler(ByVal sender As Object, ByVal e As GetSubAreasCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub GetAreaListingsCompletedEventHandler(ByVal sender As Object, ByVal e As GetAreaListingsCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub CreateAreaListingCompletedEventHandler(ByVal sender As Object, ByVal e As CreateAreaListingCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub GetAreaListingDataCompletedEventHandler(ByVal sender As Object, ByVal e As GetAreaListingDataCompletedEventArgs)

    ''' <summary>
    ''' Uses plain AsyncCompletedEventArgs, which exposes only Error, Cancelled and UserState, so
    ''' the handler can learn whether the call failed but receives no returned data.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub SetAreaListingDataCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub DeleteAreaListingCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub CreateAreaCompletedEventHandler(ByVal sender As Object, ByVal e As CreateAreaCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub GetAreaDataCompletedEventHandler(ByVal sender As Object, ByVal e As GetAreaDataCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub SetAreaDataCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub DeleteAreaCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    ''' <summary>
    ''' The area-ID handlers from here down share one shape, yet each takes its own args type, so a
    ''' handler cannot be attached to a different call's event.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub GetTopicsAreaIDCompletedEventHandler(ByVal sender As Object, ByVal e As GetTopicsAreaIDCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub GetHomeAreaIDCompletedEventHandler(ByVal sender As Object, ByVal e As GetHomeAreaIDCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub GetKeywordsAreaIDCompletedEventHandler(ByVal sender As Object, ByVal e As GetKeywordsAreaIDCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub GetNewsAreaIDCompletedEventHandler(ByVal sender As Object, ByVal e As GetNewsAreaIDCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub GetDocumentsAreaIDCompletedEventHandler(ByVal sender As Object, ByVal e As GetDocumentsAreaIDCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub GetSitesDirectoryAreaIDCompletedEventHandler(ByVal sender As Object, ByVal e As GetSitesDirectoryAreaIDCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub GetSearchAreaIDCompletedEventHandler(ByVal sender As Object, ByVal e As GetSearchAreaIDCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub GetMySiteAreaIDCompletedEventHandler(ByVal sender As Object, ByVal e As GetMySiteAreaIDCompletedEventArgs)
End Namespace
