' Signals failures concerning an area, optionally keeping the underlying exception as
' InnerException.
Namespace App.SharePointFiles
    Public Class AreaException : Inherits ApplicationException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub

    End Class
End Namespace
