' Adds to IRemoteItem calls that break or reset role inheritance, plus a read-only flag for unique
' role assignments.
Namespace SharePointSync
    Public Interface IRoleInheritable
        Inherits IRemoteItem
        Sub BreakRoleInheritance(ByVal copyRoleAssignments As Boolean)
        Sub ResetRoleInheritance()

        ReadOnly Property HasUniquleRoleAssignments() As Boolean
    End Interface
End Namespace
