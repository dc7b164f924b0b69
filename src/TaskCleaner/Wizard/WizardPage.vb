Namespace Wizard

#Region "Wizard view"
''' <summary>
''' The buttons a wizard page offers; the wizard window reads them to enable its buttons.
''' </summary>
Public Interface IWizardView
    ReadOnly Property SupportsCancel() As Boolean
    ReadOnly Property SupportsFinish() As Boolean
    ReadOnly Property SupportsBack() As Boolean
    ReadOnly Property SupportsNext() As Boolean
    ReadOnly Property ValidateOnBack() As Boolean
End Interface
#End Region

#Region "Wizard page"
''' <summary>
''' Base of the wizard pages: keeps the view name it was created with, its title, description,
''' help id and dirty flag, and the navigator of the wizard it belongs to.
''' </summary>
Public Class WizardPage
    Inherits UserControl

    Private ReadOnly m_viewName As String

    Public Sub New(ByVal viewName As String)
        m_viewName = viewName
    End Sub

    ''' <summary>
    ''' The name the navigator knows the page by (the constructor's value; the designer sets Name and Title).
    ''' </summary>
    Public ReadOnly Property ViewName() As String
        Get
            Return m_viewName
        End Get
    End Property

    Public Property Title() As String
    Public Property Description() As String
    Public Property CurrentHelpId() As String
    Public Property IsDirty() As Boolean
    Public Property Navigator() As WizardNavigator

    ''' <summary>
    ''' Checks the page before the wizard moves on; True when nothing stops it.
    ''' </summary>
    Public Overridable Shadows Function Validate() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Keeps the page's choices; the page is clean afterwards.
    ''' </summary>
    Public Overridable Sub Save()
        IsDirty = False
    End Sub
End Class
#End Region

#Region "Navigator"
''' <summary>
''' The ordered pages of a wizard and the current position among them.
''' </summary>
Public Class WizardNavigator
    Private ReadOnly m_views As New List(Of WizardPage)
    Private m_position As Integer

    ''' <summary>
    ''' Raised when a page asks the wizard to read its buttons again; the sender is the page.
    ''' </summary>
    Public Event InvalidateRequested As EventHandler

    Public Sub Add(ByVal view As WizardPage)
        view.Navigator = Me
        m_views.Add(view)
    End Sub

    Public ReadOnly Property Current() As WizardPage
        Get
            Return m_views(m_position)
        End Get
    End Property

    ''' <summary>
    ''' The view name of the page after the current one, or an empty string on the last page.
    ''' </summary>
    Public ReadOnly Property NextViewName() As String
        Get
            Return If(m_position + 1 < m_views.Count, m_views(m_position + 1).ViewName, String.Empty)
        End Get
    End Property

    ''' <summary>
    ''' The view name of the page before the current one, or an empty string on the first page.
    ''' </summary>
    Public ReadOnly Property PreviousViewName() As String
        Get
            Return If(m_position > 0, m_views(m_position - 1).ViewName, String.Empty)
        End Get
    End Property

    Public Sub MoveNext()
        If NextViewName <> String.Empty Then m_position += 1
    End Sub

    Public Sub MovePrevious()
        If PreviousViewName <> String.Empty Then m_position -= 1
    End Sub

    Public Sub SendInvalidateRequest(ByVal view As IWizardView)
        RaiseEvent InvalidateRequested(view, EventArgs.Empty)
    End Sub
End Class
#End Region

End Namespace
