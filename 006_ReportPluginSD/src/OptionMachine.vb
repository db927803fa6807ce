''' <summary>
''' Serializable holder for one Boolean option flag, assigned only through setSum.
''' </summary>
<Serializable()> _
Public Class OptionMachine
    Private _SumManualMaterial As Boolean

    Public Sub New()

    End Sub

    Public Sub setSum(ByVal SumManualMaterial As Boolean)
        Me._SumManualMaterial = SumManualMaterial
    End Sub
End Class
