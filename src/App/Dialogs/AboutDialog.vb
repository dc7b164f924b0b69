Namespace Global.Dialogs

    ''' <summary>
    ''' The about box: logo, product name and version and an optional extra line.
    ''' The product text is built once and kept until <see cref="ResetState"/>.
    ''' </summary>
    Public Class AboutDialog
        Inherits System.Windows.Forms.Form

        Private Shared productText As String

        Friend WithEvents LogoBox As PictureBox
        Friend WithEvents ProductLabel As Label

        ''' <summary>Forgets the kept product text, so the next dialog reads the product afresh.</summary>
        Public Shared Sub ResetState()
            productText = Nothing
        End Sub

        ''' <param name="extraText">A line shown under the product text; empty for none.</param>
        Public Sub New(ByVal extraText As String)
            If productText Is Nothing Then
                productText = Support.ProductInfo.ProductLongName & Support.ProductInfo.GetVersion()
            End If
            LogoBox = New PictureBox With {.Image = App.My.Resources.Resources.AboutLogo, .Location = New Point(12, 12), .Size = New Size(62, 61)}
            ProductLabel = New Label With {.Text = productText & Environment.NewLine & extraText, .Location = New Point(84, 12), .Size = New Size(270, 80)}
            Controls.AddRange(New Control() {LogoBox, ProductLabel})
            DialogLayout.Apply(Me, "About", New Size(366, 140))
        End Sub

    End Class

End Namespace
