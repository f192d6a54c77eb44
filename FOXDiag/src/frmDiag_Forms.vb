' The diagnostics windows Foxtrot's main window keeps fields for. Each lists, one line an item,
' what the main window hands it.

Public Class frmDiag_View : Inherits Form
    Private ReadOnly lstItems As New ListBox With {.Name = "lstItems", .Dock = DockStyle.Fill, .IntegralHeight = False}

    Public Sub New()
        MyBase.New()
        Me.Text = "Diagnostics - View"
        Me.Controls.Add(lstItems)
    End Sub

    ''' <summary>Lists the text of each item, in place of the items listed before.</summary>
    Public Sub ShowItems(ByVal colItems As IEnumerable)
        lstItems.BeginUpdate()
        lstItems.Items.Clear()
        For Each objItem As Object In colItems
            lstItems.Items.Add(Convert.ToString(objItem))
        Next
        lstItems.EndUpdate()
    End Sub
End Class

Public Class frmDiag_EmulatorDictionary : Inherits frmDiag_View
    Public Sub New()
        MyBase.New()
        Me.Text = "Diagnostics - Emulator Dictionary"
    End Sub
End Class

Public Class frmDiag_Stack : Inherits frmDiag_View
    Public Sub New()
        MyBase.New()
        Me.Text = "Diagnostics - Stack"
    End Sub
End Class

Public Class frmDiag_LoopTrackers : Inherits frmDiag_View
    Public Sub New()
        MyBase.New()
        Me.Text = "Diagnostics - Loop Trackers"
    End Sub
End Class

Public Class frmDiag_History : Inherits frmDiag_View
    Public Sub New()
        MyBase.New()
        Me.Text = "Diagnostics - History"
    End Sub
End Class

Public Class frmDiag_UnlockerStatus : Inherits frmDiag_View
    Public Sub New()
        MyBase.New()
        Me.Text = "Diagnostics - Unlocker Status"
    End Sub
End Class
