Imports Wizard
Imports Cleaner

#Region "Namespace Declaration "
Namespace App.Installer
#End Region

#Region "Class "
''' <summary>
''' summary of welcome view component in Task XPlicaTaskCleaner
''' </summary>
''' <remarks>
''' Inherits the baseclass view and implements methods to handle data in
''' XPlicaTaskCleaner task
''' </remarks>
Friend Class FolderPage

#Region "Common Code For All Views"

    Inherits WizardPage
    Implements IWizardView
#End Region

#Region "Declarations"
#Region "Variables"
    ''' <summary>
    ''' Private variable which holds the option settings
    ''' </summary>
    ''' <remarks></remarks>
    Private optionSettings As OptionSettings

#End Region
#End Region

    ''' <summary>
    ''' Creates the view
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub New(ByVal viewName As String, ByVal settings As OptionSettings)
        ' The base constructor takes the view name; the settings are stored before the controls are
        ' built.
        MyBase.New(viewName)
        Me.optionSettings = settings
        InitializeComponent()
    End Sub

#Region "Properties"
    ''' <summary>
    ''' SupportsCancel Description :
    ''' Cancel is supported in welcome view
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SupportsCancel() As Boolean Implements IWizardView.SupportsCancel
        Get
            ' Cancel is always offered on the welcome page.
            Return True
        End Get
    End Property

    ''' <summary>
    ''' SupportsFinish Description :
    ''' Finish is supported when there is no next view
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SupportsFinish() As Boolean Implements IWizardView.SupportsFinish
        Get
            ' Finish is offered only when the navigator has no next view name, that is, it holds
            ' an empty string.
            Return Navigator.NextViewName = String.Empty
        End Get
    End Property

    ''' <summary>
    ''' SupportsBack Description :
    ''' Back is supported when there is a previous view
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SupportsBack() As Boolean Implements IWizardView.SupportsBack
        Get
            ' Back is offered only when a previous view name is set.
            Return Not (Navigator.PreviousViewName = String.Empty)
        End Get
    End Property

    ''' <summary>
    ''' SupportsNext Description :
    ''' Next is supported when there is a next view
    ''' to redirect to
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SupportsNext() As Boolean Implements IWizardView.SupportsNext
        Get
            ' The opposite of SupportsFinish, so exactly one of Next and Finish is offered.
            Return Not (Navigator.NextViewName = String.Empty)
        End Get
    End Property

    ''' <summary>
    ''' ValidateOnBack Description :
    ''' ValidateOnBack is not enabled
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ValidateOnBack() As Boolean Implements IWizardView.ValidateOnBack
        Get
            ' Going back from this page skips validation.
            Return False
        End Get
    End Property
#End Region

End Class
#End Region
#Region "End of  Namespace"
End Namespace
#End Region
