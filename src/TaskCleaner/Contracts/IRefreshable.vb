' Declares one parameterless Refresh operation for implementing types.
Namespace Contracts

Friend Interface IRefreshable
    Sub Refresh()
End Interface

End Namespace
