Namespace Pelvera.XPlica.Exporting.Model

    ''' <summary>
    ''' What the runner exports: the site of the task, and for a list or folder task the list (its
    ''' title) and the folder within it (its server-relative URL).
    ''' </summary>
    Partial Public Class TaskSettings
        Public Property SiteUrl As String
        Public Property ListName As String
        Public Property FolderUrl As String
    End Class

End Namespace
