<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHubEmailAccount
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(disposing As Boolean)
        On Error GoTo ErrorHandler

        If Not mobjFormLayoutEngine Is Nothing Then
            mobjFormLayoutEngine.Dispose()
            mobjFormLayoutEngine = Nothing
        End If

        mobjTheme = Nothing
        mobjMainImageList = Nothing
        mobjSession = Nothing
        mobjDiag = Nothing

        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrorDesc)
        Resume Next
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Text = "frmHubEmailAccount"
    End Sub

End Class
