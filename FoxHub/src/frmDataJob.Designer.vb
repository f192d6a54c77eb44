Imports System.Reflection
Imports FOXDiag

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmDataJob
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overrides Sub Dispose(disposing As Boolean)

		On Error GoTo ErrorHandler

		If mobjFormLayoutEngine IsNot Nothing Then
			mobjFormLayoutEngine.Dispose()
			mobjFormLayoutEngine = Nothing
		End If

		mobjSession = Nothing

		mobjTheme = Nothing
		mobjMainImageList = Nothing

		mobjCurrentUser = Nothing
		mobjDataEng = Nothing
		mobjDataImport = Nothing
		mobjEngineTokens = Nothing

		mobjJobToEdit = Nothing
		mobjProject = Nothing

		mobjDiag = Nothing

		If disposing Then
			If components IsNot Nothing Then
				components.Dispose()
			End If
		End If

		MyBase.Dispose(disposing)

		On Error Resume Next
		Return
ErrorHandler:
		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Text = "frmJob"
	End Sub

End Class
