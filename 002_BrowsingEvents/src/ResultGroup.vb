Public Class ResultGroup

    Public Id As String
    Public Title As String
    Public Rule As SearchRule


    ''' <summary>
    ''' Rule stays Nothing in both constructors and must be assigned separately.
    ''' </summary>
    Public Sub New()
        Id = ""
        Title = ""
    End Sub


    Public Sub New(ByVal groupId As String, ByVal groupTitle As String)
        Id = groupId
        Title = groupTitle
    End Sub
End Class
