Namespace Helpers

    ''' <summary>Builds values for DataTable.Select filters.</summary>
    Friend NotInheritable Class FilterHelper

        ''' <summary>The value as a whole quoted filter literal: O'Brien gives 'O''Brien'.</summary>
        Friend Shared Function EscapeValue(ByVal value As String) As String
            Return "'" & If(value, String.Empty).Replace("'", "''") & "'"
        End Function

    End Class

End Namespace
