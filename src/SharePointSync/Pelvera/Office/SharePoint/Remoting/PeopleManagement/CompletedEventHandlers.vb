' Declares the completion event signature for the asynchronous principal resolution call and its
' typed args.
Namespace Pelvera.Office.SharePoint.Remoting.PeopleManagement

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub ResolvePrincipalsCompletedEventHandler(ByVal sender As Object, ByVal e As ResolvePrincipalsCompletedEventArgs)
End Namespace
