''' <summary>
''' Shows the trace lines of ControlCore.Diag (the session hands itself in), one row each: line,
''' time, thread, module, procedure and the indented detail; error lines are red. The session is
''' read through late binding because it sits above this part.
''' </summary>
Public Class frmDiag_LogViewer : Inherits Form

    Private mobjControlCore As Object
    Private mlvwTrace As New ListView

    Public Sub New()
        MyBase.New()
        Me.Text = "Diagnostic Trace Log"
        Me.Size = New Size(900, 500)
        With mlvwTrace
            .Dock = DockStyle.Fill
            .View = View.Details
            .FullRowSelect = True
            .Columns.Add("Line", 50)
            .Columns.Add("Time", 150)
            .Columns.Add("Thread", 50)
            .Columns.Add("Module", 120)
            .Columns.Add("Procedure", 140)
            .Columns.Add("Detail", 380)
        End With
        Me.Controls.Add(mlvwTrace)
    End Sub

    Public Property ControlCore As Object
        Get
            Return mobjControlCore
        End Get
        Set(ByVal value As Object)
            mobjControlCore = value
            Call PopulateTrace()
        End Set
    End Property

    Private Sub PopulateTrace()

        Dim objTraceItems As CDiagTraceItems = Nothing
        Dim objRow As ListViewItem

        mlvwTrace.Items.Clear()
        If mobjControlCore Is Nothing Then Exit Sub
        If TypeOf mobjControlCore Is CDiag Then
            objTraceItems = DirectCast(mobjControlCore, CDiag).TraceItems
        ElseIf mobjControlCore.Diag IsNot Nothing Then
            objTraceItems = mobjControlCore.Diag.TraceItems
        End If
        If objTraceItems Is Nothing Then Exit Sub

        mlvwTrace.BeginUpdate()
        For Each objTraceItem As CDiagTraceItem In objTraceItems
            With objTraceItem
                objRow = New ListViewItem(New String() {.LineNumber.ToString, .TimeStampString, .ThreadID.ToString, .ModuleName, .ProcedureName, New String(" "c, 2 * .IndentLev) & .Detail})
                If .IsError Then objRow.ForeColor = System.Drawing.Color.Red
            End With
            mlvwTrace.Items.Add(objRow)
        Next
        mlvwTrace.EndUpdate()

    End Sub

End Class
