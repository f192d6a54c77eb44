Imports System.Reflection

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTriggerType
   Inherits System.Windows.Forms.Form

   Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
      On Error GoTo MyError

      If mobjFormLayoutEngine IsNot Nothing Then
         mobjFormLayoutEngine.Dispose()
         mobjFormLayoutEngine = Nothing
      End If

      mobjTheme = Nothing
      mobjMainImageList = Nothing
      mobjSession = Nothing
      mobjDiag = Nothing

      If disposing Then
         If components IsNot Nothing Then
            components.Dispose()
         End If
      End If
      MyBase.Dispose(disposing)

      On Error Resume Next
   Exit Sub

MyError:
      Call MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next
   End Sub

   'Windows Form-Designer benötigt diese Angabe.
   Private components As System.ComponentModel.IContainer

   'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
   'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
   'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
   <System.Diagnostics.DebuggerStepThrough()> _
   Private Sub InitializeComponent()
      components = New System.ComponentModel.Container()
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.Text = "frmTriggerType"
   End Sub
End Class
