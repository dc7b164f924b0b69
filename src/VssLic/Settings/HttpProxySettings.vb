''' <summary>The HTTP proxy the program's web requests go through, as the proxy settings dialog saves it.</summary>
<Serializable()>
Public Class HttpProxySettings
    Public Property UseProxy As Boolean
    Public Property Address As String = String.Empty
    Public Property Port As Integer = 8080
    Public Property BypassOnLocal As Boolean = True
End Class
