<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSoloJob
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(disposing As Boolean)

        'Error Handler
        On Error GoTo PROC_ERR

        'Dispose of form layout engine
        If Not mobjFormLayoutEngine Is Nothing Then
            mobjFormLayoutEngine.Dispose()
            mobjFormLayoutEngine = Nothing
        End If

        'Release objects
        mobjSession = Nothing
        mobjTheme = Nothing
        mobjMainImageList = Nothing
        mobjCurrentUser = Nothing
        mobjEngineTokens = Nothing
        mobjJobToEdit = Nothing
        mobjProject = Nothing
        mobjDiag = Nothing

        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        Call MyPrintErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
        Resume PROC_EXIT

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
        ' frmSoloJob
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(339, 262)
        Font = New Font("Segoe UI", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        Name = "frmSoloJob"
        Text = "Solo Job"
        ResumeLayout( False )
    End Sub

End Class
