''' <summary>
''' Holds one name and value string pair; the parameterless constructor starts both as empty
''' strings.
''' </summary>
Public Class PropertyItem

    Public Name As String
    Public Value As String


    Public Sub New()
        Name = ""
        Value = ""
    End Sub


    Public Sub New(ByVal nameText As String, ByVal valueText As String)
        Name = nameText
        Value = valueText
    End Sub
End Class
