''' <summary>
''' The context that raises a browse event; a BrowseEventArgs hands it to the handler as Source.
''' </summary>
Public Class SourceContext
End Class
