<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmScheduleItemJob
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        On Error GoTo PROC_ERR

        If Not mobjFormLayoutEngine Is Nothing Then
            mobjFormLayoutEngine.Dispose()
            mobjFormLayoutEngine = Nothing
        End If

        mobjSession = Nothing
        mobjTheme = Nothing
        mobjMainImageList = Nothing
        mobjCurrentUser = Nothing

        If mdicJobID IsNot Nothing Then
            mdicJobID.Clear()
            mdicJobID = Nothing
        End If

        If mdicAvailableJobs IsNot Nothing Then
            mdicAvailableJobs.Clear()
            mdicAvailableJobs = Nothing
        End If
        mobjDiag = Nothing

        If disposing AndAlso (Not (components) Is Nothing) Then
            components.Dispose()
        End If

PROC_EXIT:
        MyBase.Dispose(disposing)
        On Error Resume Next
        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'frmSchedule
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(339, 262)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmSchedule"
        Me.Text = "Schedule Job"
        Me.ResumeLayout(False)

    End Sub

End Class
