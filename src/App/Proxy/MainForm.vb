Namespace Proxy
Partial Public Class MainForm
    Inherits Form
    Implements FormHostContracts.IFormHost, FormHostContracts.IDocumentView, FormHostContracts.IFormLayout, FormHostContracts.IBusyAware, UIContracts.ILocalizable

End Class
End Namespace
