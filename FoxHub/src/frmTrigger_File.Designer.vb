<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTrigger_File
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary> overrides Dispose to explicitly dereference objects set to nothing
    ''' <\summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        Try
            If Not mobjFormLayoutEngine Is Nothing Then
                mobjFormLayoutEngine.Dispose()
                mobjFormLayoutEngine = Nothing
            End If

            mobjSession = Nothing
            mobjTheme = Nothing
            mobjMainImageList = Nothing
            mobjCurrentUser = Nothing

            If Not mdicJobID Is Nothing Then
                mdicJobID.Clear()
                mdicJobID = Nothing
            End If

            If Not mdicAvailableJobs Is Nothing Then
                mdicAvailableJobs.Clear()
                mdicAvailableJobs = Nothing
            End If

            mobjDiag = Nothing
            If disposing AndAlso Not components Is Nothing Then components.Dispose()
            MyBase.Dispose(disposing)
        Catch ex As Exception
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Text = "frmAddTrigger"
    End Sub
End Class
