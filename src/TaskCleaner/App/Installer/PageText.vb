Namespace App.Installer

''' <summary>
''' The hidden strings of the options page; each returns its own name.
''' </summary>
Friend NotInheritable Class PageText
    ''' <summary>
    ''' Each is a Shared ReadOnly auto-property, so its value is set once when the class is first
    ''' used and can be reassigned only from inside this class.
    ''' </summary>
    Friend Shared ReadOnly Property FontName As String = "FontName"
    Friend Shared ReadOnly Property HelpId As String = "HelpId"
    ''' <summary>
    ''' The wizard passes this as the options page's view name. The navigator moves onto or past a
    ''' page only when the neighbouring view name is not empty, so this value must stay non-empty or
    ''' Next on the welcome page and Back on the progress page do nothing.
    ''' </summary>
    Friend Shared ReadOnly Property PageName As String = "PageName"
    Friend Shared ReadOnly Property PageTitle As String = "PageTitle"
    ''' <summary>
    ''' The four options follow one pattern: a Name and a Text for the box, then a Name and a Text
    ''' for its description.
    ''' </summary>
    Friend Shared ReadOnly Property FirstOptionBoxName As String = "FirstOptionBoxName"
    Friend Shared ReadOnly Property FirstOptionBoxText As String = "FirstOptionBoxText"
    Friend Shared ReadOnly Property FirstOptionDescriptionName As String = "FirstOptionDescriptionName"
    Friend Shared ReadOnly Property FirstOptionDescriptionText As String = "FirstOptionDescriptionText"
    Friend Shared ReadOnly Property SecondOptionBoxName As String = "SecondOptionBoxName"
    Friend Shared ReadOnly Property SecondOptionBoxText As String = "SecondOptionBoxText"
    Friend Shared ReadOnly Property SecondOptionDescriptionName As String = "SecondOptionDescriptionName"
    Friend Shared ReadOnly Property SecondOptionDescriptionText As String = "SecondOptionDescriptionText"
    Friend Shared ReadOnly Property ThirdOptionBoxName As String = "ThirdOptionBoxName"
    Friend Shared ReadOnly Property ThirdOptionBoxText As String = "ThirdOptionBoxText"
    Friend Shared ReadOnly Property ThirdOptionDescriptionName As String = "ThirdOptionDescriptionName"
    Friend Shared ReadOnly Property ThirdOptionDescriptionText As String = "ThirdOptionDescriptionText"
    Friend Shared ReadOnly Property FourthOptionBoxName As String = "FourthOptionBoxName"
    Friend Shared ReadOnly Property FourthOptionBoxText As String = "FourthOptionBoxText"
    Friend Shared ReadOnly Property FourthOptionDescriptionName As String = "FourthOptionDescriptionName"
    Friend Shared ReadOnly Property FourthOptionDescriptionText As String = "FourthOptionDescriptionText"
End Class

End Namespace
