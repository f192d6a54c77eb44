Imports System.IO
Imports System.Reflection
Imports FOXDiag

Public Class CDiagTests

    ''' <summary>
    ''' Each call gives a unique temp file name. An empty extension gives a bare name, which the
    ''' export test relies on.
    ''' </summary>
    Private Shared Function TempPath(ByVal strExt As String) As String
        Return Path.Combine(Path.GetTempPath(), "foxdiag_" & Guid.NewGuid().ToString("N") & strExt)
    End Function

    ''' <summary>
    ''' The trace files hold one AES cipher text a line.
    ''' </summary>
    Private Shared Function DecryptLines(ByVal strPath As String) As List(Of String)
        Dim objAES As New FOXEncryption.CAESEncryption()
        ' Blank lines are skipped, and each remaining line is decrypted with a default-key
        ' instance, the same as the one writing the trace.
        Return File.ReadAllLines(strPath).Where(Function(s) s <> "").Select(Function(s) objAES.Decrypt(s)).ToList()
    End Function

    <Fact>
    Public Sub TracingOnWritesEachLineToTheTraceFile()
        Dim strPath As String = TempPath(".txt")
        Dim objDiag As New CDiag With {.SilentMode = True}
        ' Starting with False and a path writes the trace straight to that file. The file is
        ' expected to open with the column header line and to hold a start marker.
        objDiag.StartTrace(False, strPath)
        ' An indent of 2 puts four spaces before the detail, two per level, as the expected "[
        ' hello trace]" shows.
        objDiag.AddTraceItem(MethodBase.GetCurrentMethod, "hello trace", 2)

        Dim lstLines As List(Of String) = DecryptLines(strPath)
        Assert.Equal("[LineNumber],[Time],[ModuleName],[ProcedureName],[Description]", lstLines(0))
        Assert.Contains("  -->  START NEW LOG", lstLines)
        Assert.EndsWith("{CDiagTests}, (TracingOnWritesEachLineToTheTraceFile), [    hello trace]", lstLines.Last)
    End Sub

    <Fact>
    Public Sub ADiagMadeWithTraceOnKeepsItsLines()
        ' Built with tracing on and Virtual set, the item is kept in TraceItems. The collection is
        ' read from index 1, so the first item is item 1.
        Dim objDiag As New CDiag(True) With {.Virtual = True}
        objDiag.AddTraceEnter(MethodBase.GetCurrentMethod, "id=5")
        Assert.Equal(1, objDiag.TraceItems.Count)
        Assert.Equal(">>>-- ENTER - id=5 -->>>", objDiag.TraceItems(1).Detail)
    End Sub

    <Fact>
    Public Sub WriteDiagnosticTraceExportsTheTraceToATxtFile()
        ' The path has no extension; the export is expected to add ".txt", which is why the file
        ' is read as strPath & ".txt".
        Dim strPath As String = TempPath("")
        Dim objDiag As New CDiag()
        objDiag.StartTrace(True)
        objDiag.AddTraceItem(MethodBase.GetCurrentMethod, "exported line", 1)
        objDiag.WriteDiagnosticTrace(strPath, True, False, True, True)

        Dim lstLines As List(Of String) = DecryptLines(strPath & ".txt")
        Assert.Contains("  -->  START NEW LOG -> Total Diagnostic Lines: 1", lstLines)
        ' An exported line starts with the item's number and puts the procedure in braces. The
        ' live file line above uses parentheses instead.
        Assert.Equal("1, {CDiagTests}, {WriteDiagnosticTraceExportsTheTraceToATxtFile}, [  exported line]", lstLines.Last)
    End Sub

    <Fact>
    Public Sub WriteDiagnosticTraceNotesABadItemAndExportsTheRest()
        Dim strPath As String = TempPath(".txt")
        Dim objDiag As New CDiag()
        objDiag.StartTrace(True)
        ' A negative indent makes the padding of that item fail.
        objDiag.AddTraceItem(MethodBase.GetCurrentMethod, "bad line", -1)
        objDiag.AddTraceItem(MethodBase.GetCurrentMethod, "good line", 1)
        ' The bad item is expected to produce a line naming its position, "1 of 2", and the export
        ' goes on to write the good item.
        objDiag.WriteDiagnosticTrace(strPath, True, False, True, True)

        Dim lstLines As List(Of String) = DecryptLines(strPath)
        Assert.Contains(lstLines, Function(s) s.Contains("TraceItem 1 of 2 -> Error "))
        Assert.EndsWith("[  good line]", lstLines.Last)
    End Sub

    <Fact>
    Public Sub StartTraceInSilentModeWithoutAPathShowsNoMessage()
        Dim strShown As String = Nothing
        ' While the trace starts, the Idle handler finds any modal dialog, records its caption and
        ' closes it, so a message box cannot hang the test. strShown stays Nothing if no dialog
        ' appeared.
        Dim hdlIdle As EventHandler = Sub(sender, e)
                                          Dim frmModal As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal)
                                          If frmModal Is Nothing Then Exit Sub
                                          strShown = frmModal.Text
                                          frmModal.DialogResult = DialogResult.OK
                                      End Sub
        AddHandler Application.Idle, hdlIdle
        Try
            Dim objDiag As New CDiag With {.SilentMode = True}
            ' In silent mode with no path, the trace is expected to stay off, and no dialog should
            ' appear.
            objDiag.StartTrace(False)
            Assert.False(objDiag.IsTraceOn)
        Finally
            RemoveHandler Application.Idle, hdlIdle
        End Try
        Assert.Null(strShown)
    End Sub

    <Fact>
    Public Sub TheLiveViewReceivesEachLineOfALongDetail()
        Dim lstShown As New List(Of String)
        Dim objDiag As New CDiag With {.ShowDetailsInLiveView = True}
        AddHandler objDiag.ShowInLiveView, Sub(strDetails) lstShown.Add(strDetails)
        objDiag.StartTrace(True)
        ' A 300-character detail is split into lines of at most 254 characters, giving 254 + 46.
        ' Each line reaches the live view as its own event.
        objDiag.AddTraceItem(MethodBase.GetCurrentMethod, New String("x"c, 300))

        ' Split into lines of 254 characters: 254 + 46.
        Assert.Equal(2, lstShown.Count)
        Assert.EndsWith("(TheLiveViewReceivesEachLineOfALongDetail), [" & New String("x"c, 46) & "]", lstShown(1))
    End Sub

    <Fact>
    Public Sub SwitchingDiagToolsOffStopsTheTraceAndHandsOverTheLog()
        Dim intShownLines As Integer = -1
        Dim objDiag As New CDiag With {.DiagToolsMode = FOXEnum.genmDiagToolsMode.FullDiagTools}
        ' The handler counts the items at the moment the event fires, before they are cleared.
        AddHandler objDiag.DisplayTraceLog, Sub(ByRef objShown As CDiag) intShownLines = objShown.TraceItems.Count
        objDiag.StartTrace(True)
        objDiag.AddTraceItem(MethodBase.GetCurrentMethod, "line")
        ' Switching the mode to Off is expected to stop the trace, raise DisplayTraceLog with the
        ' one logged line, and then empty TraceItems.
        objDiag.DiagToolsMode = FOXEnum.genmDiagToolsMode.Off

        Assert.False(objDiag.IsTraceOn)
        Assert.Equal(1, intShownLines)
        Assert.Equal(0, objDiag.TraceItems.Count)
    End Sub

    <Fact>
    Public Sub MyPrintErrReportsTheErrorWithItsMethod()
        Dim objWriter As New StringWriter
        ' MyPrintErr writes through System.Diagnostics.Trace, so a listener on a StringWriter
        ' captures its text. The listener is removed in Finally so other tests do not write into
        ' it.
        Dim objListener As New TextWriterTraceListener(objWriter)
        Trace.Listeners.Add(objListener)
        Try
            modDiag.MyPrintErr(MethodBase.GetCurrentMethod, 91, "Object variable not set")
            objListener.Flush()
        Finally
            Trace.Listeners.Remove(objListener)
        End Try
        Assert.Contains("{CDiagTests}.(MyPrintErrReportsTheErrorWithItsMethod) -> ERROR 91: Object variable not set", objWriter.ToString)
    End Sub

End Class
