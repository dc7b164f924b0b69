''' <summary>
''' Instances are created through a parameterless constructor that runs no code.
''' </summary>
Public Class Browser

    Public Sub New()
    End Sub

End Class
