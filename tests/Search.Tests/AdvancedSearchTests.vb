Imports TextResources
Imports Xunit

Public Class AdvancedSearchTests

    Private Const SiteUrl As String = "http://127.0.0.1:1/sites/none"

    Private Shared Function OpenDialog(ByVal settings As SearchSettings) As AdvancedSearchForm
        Dim form As New AdvancedSearchForm(New SearchContext(SiteUrl, Nothing), settings)
        form.Show()
        Return form
    End Function

    Private Shared Sub AddRule(ByVal form As AdvancedSearchForm, ByVal propertyIndex As Integer, ByVal operatorText As String, ByVal value As String)
        DialogDriver.Pick(form.PropertiesComboBox, propertyIndex)
        form.OperatorComboBox.SelectedItem = operatorText
        form.ValueTextBox.Text = value
        form.AddPropertyButton.PerformClick()
    End Sub

    <Fact>
    Public Sub QueryIsBuiltFromTwoKeywordsAndAPropertyRule()
        Using form As AdvancedSearchForm = OpenDialog(New SearchSettings())
            form.AllKeywordsTextBox.Text = "alpha beta"
            AddRule(form, 8, StringTable.Text307(), "1000")
            form.OkButton.PerformClick()
            Assert.Equal("CONTAINS('""alpha""') AND CONTAINS('""beta""') AND  size > 1000 ", form.ResultFilter)
        End Using
    End Sub

End Class
