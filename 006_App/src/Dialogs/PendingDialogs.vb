' The settings, information and about dialogs the main window opens. Their content is the work of
' issue 3 items 5-6 (branch b/006d), which replaces this file; until then each is an empty dialog.

Namespace Proxy

    Public Class ProxySettingsForm
        Inherits Form

        Public Sub New()
        End Sub

        Public Sub New(ByVal settings As HttpProxySettings)
        End Sub
    End Class

    Public Class OptionsForm
        Inherits Form

        Public Sub New(ByVal saveOnClose As Boolean)
        End Sub
    End Class

    Public Class InfoForm
        Inherits Form
    End Class

    Public Class AboutDialog
        Inherits Form

        Public Shared Sub ResetState()
        End Sub

        Public Sub New(ByVal text As String)
        End Sub
    End Class

End Namespace
