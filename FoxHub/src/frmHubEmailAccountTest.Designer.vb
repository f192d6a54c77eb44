Imports System.Reflection
Imports FOXDiag

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHubEmailAccountTest
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        On Error GoTo ErrHandler
        If Not Me.mobjFormLayoutEngine Is Nothing Then
            Me.mobjFormLayoutEngine.Dispose()
            Me.mobjFormLayoutEngine = Nothing
        End If
        mobjTheme = Nothing
        mobjMainImageList = Nothing
        mobjSession = Nothing
        mobjDiag = Nothing
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
        On Error Resume Next
        Exit Sub
ErrHandler:
        Call MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'frmEmailAccountTest
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(471, 304)
        Me.Name = "frmEmailAccountTest"
        Me.Text = "frmEmailAccountTest"
        Me.ResumeLayout(False)

    End Sub

End Class
