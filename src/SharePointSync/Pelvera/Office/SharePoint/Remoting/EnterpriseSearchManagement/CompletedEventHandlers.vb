' Declares the completion event signatures for asynchronous search service calls; each handler
' gets the sender and an args object belonging to its call.
Namespace Pelvera.Office.SharePoint.Remoting.EnterpriseSearchManagement

    ''' <summary>
    ''' Status, Registration and the query handlers take call-specific args types rather than the
    ''' base AsyncCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub StatusCompletedEventHandler(ByVal sender As Object, ByVal e As StatusCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub RegistrationCompletedEventHandler(ByVal sender As Object, ByVal e As RegistrationCompletedEventArgs)

    ''' <summary>
    ''' RecordClick completes with plain AsyncCompletedEventArgs, so its handler sees only Error,
    ''' Cancelled and UserState, with no result value.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub RecordClickCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub GetPortalSearchInfoCompletedEventHandler(ByVal sender As Object, ByVal e As GetPortalSearchInfoCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub QueryCompletedEventHandler(ByVal sender As Object, ByVal e As QueryCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub QueryExCompletedEventHandler(ByVal sender As Object, ByVal e As QueryExCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub GetSearchMetadataCompletedEventHandler(ByVal sender As Object, ByVal e As GetSearchMetadataCompletedEventArgs)
End Namespace
