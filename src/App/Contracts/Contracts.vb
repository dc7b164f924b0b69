' The contracts the main window names. None of its members is called through them, so they hold none.

Namespace Global.FormHostContracts
    Public Interface IFormHost
    End Interface

    Public Interface IDocumentView
    End Interface

    Public Interface IFormLayout
    End Interface

    Public Interface IBusyAware
    End Interface
End Namespace

Namespace Global.UIContracts
    Public Interface ILocalizable
    End Interface
End Namespace

Namespace Global.HostContracts
    Public Interface IHostedForm
    End Interface
End Namespace

Namespace Global.Observers
    Public Interface IRootView
    End Interface
End Namespace

Namespace Global.SharePointRemoteWCFClient
    ''' <summary>The contract of the named-pipe service that PingServiceChannel opens and closes.</summary>
    <System.ServiceModel.ServiceContract()>
    Public Interface IPipeService
        Inherits System.ServiceModel.IClientChannel
    End Interface
End Namespace
