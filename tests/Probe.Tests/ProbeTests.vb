Imports Xunit
Public Class ProbeTests
    <Fact>
    Public Sub FormOpens()
        Using f As New System.Windows.Forms.Form()
            f.Show()
            Assert.True(f.Visible)
        End Using
    End Sub
End Class
