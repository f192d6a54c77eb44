''' <summary>
''' The UI Automation wrapper that FOXTargetTech.CTarget_UIA creates; it is handed the target's
''' diagnostics object.
''' </summary>
Public Class CUIAWrapper

    Private mobjDiag As FOXDiag.CDiag

    Public Property Diag() As FOXDiag.CDiag
        Get
            Return mobjDiag
        End Get
        Set(ByVal value As FOXDiag.CDiag)
            mobjDiag = value
        End Set
    End Property

End Class
