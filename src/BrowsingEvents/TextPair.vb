''' <summary>
''' Value-type pair of key and value strings, copied on assignment.
''' </summary>
Public Structure TextPair

    Public Key As String
    Public Value As String


    Public Sub New(ByVal keyText As String, ByVal valueText As String)
        Key = keyText
        Value = valueText
    End Sub
End Structure
