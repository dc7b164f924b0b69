' Declares the completion event signatures for the asynchronous login and mode calls; each
' receives the sender and its own typed args.
Namespace Pelvera.Office.SharePoint.Remoting.AuthenticationManagement

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub LoginCompletedEventHandler(ByVal sender As Object, ByVal e As LoginCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> Public Delegate Sub ModeCompletedEventHandler(ByVal sender As Object, ByVal e As ModeCompletedEventArgs)
End Namespace
