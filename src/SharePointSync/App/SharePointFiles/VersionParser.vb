Namespace App.SharePointFiles

    ''' <summary>
    ''' Reads a version label such as "3.0" or "4" into a Version.
    ''' </summary>
    Friend NotInheritable Class VersionParser

        Private Sub New()
        End Sub

        Friend Shared Function Parse(ByVal text As String) As Version
            Dim label As String = If(text, String.Empty).Trim()
            If label.IndexOf("."c) < 0 Then label &= ".0"
            Dim result As Version = Nothing
            If Version.TryParse(label, result) Then Return result
            Return New Version(0, 0)
        End Function

    End Class

End Namespace
