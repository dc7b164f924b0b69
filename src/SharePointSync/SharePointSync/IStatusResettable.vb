' Declares two parameterless calls, VerifyStatus and ResetStatus, with no base interface.
Namespace SharePointSync
    Public Interface IStatusResettable
        Sub VerifyStatus()
        Sub ResetStatus()
    End Interface
End Namespace
