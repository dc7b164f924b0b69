Namespace Global.Pelvera.Office.Resources

    ''' <summary>
    ''' The field-mapping dialog's logger and product name: the shared file logger of the support
    ''' library under the name the dialog calls.
    ''' </summary>
    Public Class ResourceManager
        Inherits Logging.LogWriter

        Private Shared ReadOnly _instance As New ResourceManager() With {.ProductName = System.Windows.Forms.Application.ProductName}

        Public Shared ReadOnly Property GetInstance As ResourceManager
            Get
                Return _instance
            End Get
        End Property
    End Class

End Namespace
