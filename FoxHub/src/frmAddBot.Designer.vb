Imports FOXDiag.modDiag

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddBot
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        On Error GoTo CollectError
        'Release any object references

        mobjQueueItem = Nothing
        mobjSession = Nothing
        mobjControlCore = Nothing
        mobjDiag = Nothing
        mobjMainImageList = Nothing
        mobjTheme = Nothing
        mobjFormLayoutEngine = Nothing

        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If

        MyBase.Dispose(disposing)
        On Error Resume Next
        Exit Sub

CollectError:
        If (Not mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        SuspendLayout()
        ' 
        ' frmAddBot
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(392, 212)
        Name = "frmAddBot"
        Text = "frmAddBot"
        ResumeLayout(False)

    End Sub
End Class
