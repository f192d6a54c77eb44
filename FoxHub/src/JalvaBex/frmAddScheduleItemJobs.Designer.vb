Imports FoxHub
Imports FOXDiag

Namespace Global.JalvaBex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddScheduleItemJobs
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(disposing As Boolean)
        On Error GoTo eh
        If Not mobjFormLayoutEngine Is Nothing Then
            mobjFormLayoutEngine.Dispose()
            mobjFormLayoutEngine = Nothing
        End If
        mobjSession = Nothing
        mobjTheme = Nothing
        mobjMainImageList = Nothing
        If Not mdicJobID Is Nothing Then
            mdicJobID.Clear()
            mdicJobID = Nothing
        End If
        mobjDiag = Nothing
        If disposing AndAlso (components IsNot Nothing) Then components.Dispose()
        MyBase.Dispose(disposing)
        Exit Sub
eh:
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout
        '
        'frmAddScheduledJobs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(339, 262)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Name = "frmAddScheduledJobs"
        Me.Text = "Add Jobs"
        Me.ResumeLayout(false)

End Sub
End Class
End Namespace
