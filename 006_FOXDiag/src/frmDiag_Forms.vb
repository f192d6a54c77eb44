' The diagnostics windows Foxtrot's main window keeps fields for. Its lines hand them nothing yet,
' so each is a plain window with its caption.

Public Class frmDiag_View : Inherits Form
    Public Sub New()
        MyBase.New()
        Me.Text = "Diagnostics - View"
    End Sub
End Class

Public Class frmDiag_EmulatorDictionary : Inherits Form
    Public Sub New()
        MyBase.New()
        Me.Text = "Diagnostics - Emulator Dictionary"
    End Sub
End Class

Public Class frmDiag_Stack : Inherits Form
    Public Sub New()
        MyBase.New()
        Me.Text = "Diagnostics - Stack"
    End Sub
End Class

Public Class frmDiag_LoopTrackers : Inherits Form
    Public Sub New()
        MyBase.New()
        Me.Text = "Diagnostics - Loop Trackers"
    End Sub
End Class

Public Class frmDiag_History : Inherits Form
    Public Sub New()
        MyBase.New()
        Me.Text = "Diagnostics - History"
    End Sub
End Class

Public Class frmDiag_UnlockerStatus : Inherits Form
    Public Sub New()
        MyBase.New()
        Me.Text = "Diagnostics - Unlocker Status"
    End Sub
End Class
