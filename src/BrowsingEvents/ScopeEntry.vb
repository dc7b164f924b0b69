''' <summary>
''' Holds one label and value string pair; the parameterless constructor starts both as empty
''' strings.
''' </summary>
Public Class ScopeEntry

    Public Label As String
    Public Value As String


    Public Sub New()
        Label = ""
        Value = ""
    End Sub


    Public Sub New(ByVal labelText As String, ByVal valueText As String)
        Label = labelText
        Value = valueText
    End Sub
End Class
