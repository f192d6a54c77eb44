''' <summary>
''' The UI Automation element helper that FOXTargetTech.CTarget_UIA creates and offers as
''' UIAElemHelper; it is handed the target's diagnostics object.
''' </summary>
Public Class CUIAElem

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
