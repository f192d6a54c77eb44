Imports FOXDiag

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTrigger_Idle
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Overriden Dispose method to perform cleanup
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        Const strMETHOD_NAME As String = "Dispose"

        On Error GoTo ErrorHandler

        'Dispose Form Layout Engine object
        '---------------------------------
        If Not Me.mobjFormLayoutEngine Is Nothing Then
            Me.mobjFormLayoutEngine.Dispose()
            Me.mobjFormLayoutEngine = Nothing
        End If

        'Release Session object
        mobjSession = Nothing
        mobjTheme = Nothing
        mobjMainImageList = Nothing
        mobjCurrentUser = Nothing

        'Clear/Dispose the JobID collection
        If Not Me.mdicJobID Is Nothing Then
            Me.mdicJobID.Clear()
            Me.mdicJobID = Nothing
        End If

        'Clear/Dispose the JobID collection
        If Not Me.mdicAvailableJobs Is Nothing Then
            Me.mdicAvailableJobs.Clear()
            Me.mdicAvailableJobs = Nothing
        End If

        'This nulls mobjDiag 
        mobjDiag = Nothing

        'Let the default Dispose()
        '-------------------------
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)

        '-----------------------------
        On Error Resume Next
        '-----------------------------
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Text = "frmTrigger_Idle"
    End Sub

End Class
