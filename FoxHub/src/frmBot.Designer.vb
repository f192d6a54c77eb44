Imports FOXDiag.modDiag
Imports System.Reflection

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBot
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        On Error GoTo Err_Renamed

        If Not mlstNetworkBotNames Is Nothing Then
            mlstNetworkBotNames.Clear()
            mlstNetworkBotNames = Nothing
        End If

        If Not mlstNetworkBotDropdownItems Is Nothing Then
            mlstNetworkBotDropdownItems.Clear()
            mlstNetworkBotDropdownItems = Nothing
        End If

        mobjSession = Nothing
        mobjTheme = Nothing
        mobjMainImageList = Nothing
        mobjControlCore = Nothing
        mobjFTWin32 = Nothing

        If mobjFormLayoutEngine Is Nothing = False Then
            mobjFormLayoutEngine.Dispose()
            mobjFormLayoutEngine = Nothing
        End If
        mobjDiag = Nothing

        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
        On Error Resume Next
        Exit Sub
Err_Renamed:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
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
        'frmBot
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(596, 393)
        Me.Name = "frmBot"
        Me.Text = "Bot"
        Me.ResumeLayout(False)

    End Sub
End Class
