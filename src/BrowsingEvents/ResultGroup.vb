''' <summary>
''' Pairs a caption and query with a SearchRule; neither constructor sets Rule, so it starts as
''' Nothing.
''' </summary>
Public Class ResultGroup

    Public Caption As String
    Public Query As String
    Public Rule As SearchRule


    Public Sub New()
        Caption = ""
        Query = ""
    End Sub


    Public Sub New(ByVal groupCaption As String, ByVal groupQuery As String)
        Caption = groupCaption
        Query = groupQuery
    End Sub
End Class
