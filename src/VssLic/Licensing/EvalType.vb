Namespace Pelvera.Windows.Application.Usage
    ''' <summary>The kind of evaluation a licence grants; Restricted withholds the site-collection level.</summary>
    Public Enum EvalTypeEnum
        None = 0
        Restricted = 1
    End Enum
End Namespace

Namespace Gauges
    Public NotInheritable Class Licensing
        Private Shared _evalType As Pelvera.Windows.Application.Usage.EvalTypeEnum

        ''' <summary>The evaluation kind of the licence read (its value "EvalType"); None without a licence.</summary>
        Public Shared Property EvalType As Pelvera.Windows.Application.Usage.EvalTypeEnum
            Get
                Return _evalType
            End Get
            Friend Set(value As Pelvera.Windows.Application.Usage.EvalTypeEnum)
                _evalType = value
            End Set
        End Property
    End Class
End Namespace
