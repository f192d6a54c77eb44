Imports FOXLicenseControls
Imports FOXEnum

Public Class LicenseControlsTests

    ''' <summary>Runs objAction while a timer notes and closes every window it opens; returns their types and captions.</summary>
    Private Shared Function WindowsOpenedBy(objAction As Action, Optional objInspect As Action(Of Form) = Nothing) As List(Of String)
        ' Forms open before the action are remembered so that only windows the action opens are
        ' handled.
        Dim lstSeen As New List(Of String)
        Dim lstBefore As List(Of Form) = Application.OpenForms.Cast(Of Form).ToList()
        ' This Windows Forms timer ticks on the UI thread. It fires while a modal dialog opened by
        ' objAction is pumping messages, which lets the test close that dialog and lets objAction
        ' return.
        Using tmr As New Timer With {.Interval = 300}
            AddHandler tmr.Tick, Sub()
                                     ' The new forms are copied with ToList before any of them is
                                     ' closed, because closing a form changes OpenForms during the
                                     ' loop. Each form is recorded as "TypeName:Caption",
                                     ' inspected, then closed.
                                     For Each frm As Form In Application.OpenForms.Cast(Of Form).Except(lstBefore).ToList()
                                         lstSeen.Add(frm.GetType().Name & ":" & frm.Text)
                                         If objInspect IsNot Nothing Then objInspect(frm)
                                         frm.Close()
                                     Next
                                 End Sub
            tmr.Start()
            objAction()
            tmr.Stop()
        End Using
        Return lstSeen
    End Function

    ''' <summary>The error lines (MyPrintErr's trace) that objAction writes.</summary>
    Private Shared Function ErrorLinesOf(objAction As Action) As List(Of String)
        Dim objWriter As New IO.StringWriter
        Dim objListener As New TextWriterTraceListener(objWriter)
        Trace.Listeners.Add(objListener)
        Try
            objAction()
        Finally
            objListener.Flush()
            Trace.Listeners.Remove(objListener)
        End Try
        ' The output is split on line feeds, and only lines containing "-> ERROR" are kept. That
        ' is the marker MyPrintErr writes, as CDiagTests shows.
        Return objWriter.ToString.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(s) s.Contains("-> ERROR")).ToList
    End Function

    ''' <summary>The botflows dialog's rows and column keys, as a window inspector of WindowsOpenedBy.</summary>
    Private Shared Sub ReadBotflows(frm As Form, ByRef intRows As Integer, lstColumns As List(Of String))
        ' Other windows opened by the same action are ignored. intRows is ByRef so the caller's
        ' variable receives the grid's row count.
        If Not TypeOf frm Is frmBotflows Then Exit Sub
        With DirectCast(frm, frmBotflows).grdBotflows
            intRows = .RowCount
            For Each strKey As String In {"strBotflowFileName", "strStatus"}
                ' A column key counts as present only when ColumnNoByColumnKey returns a number
                ' above 0.
                If .ColumnNoByColumnKey(strKey) > 0 Then lstColumns.Add(strKey)
            Next
        End With
    End Sub

    Private Shared Function NewControls() As CFOXLicenseControls
        ' Each call gives a new license and language engine, so tests share no licensing state.
        Return New CFOXLicenseControls With {.License = New FOXClientLicense.CLicense, .LanguageEngine = New FOXLanguage.CLanguage}
    End Function

    ''' <summary>The library's botflows dialog for a key the server refuses (0 cool-down days): its empty list with no Status column, and no error line.</summary>
    <Fact>
    Public Sub ShowBotflowsListsNoBotflowOfARefusedKey()
        Dim intRows As Integer = -1
        Dim lstColumns As New List(Of String)
        Dim blnAddIcon As Boolean
        Dim objKey As New FOXClientLicense.CProductKeyInfo With {.ProductKey = "NO-SUCH-KEY"}
        Dim lstSeen As List(Of String) = Nothing
        ' ErrorLinesOf wraps the whole window run, so error lines written while the dialog is open
        ' are captured too. The inspector reads the grid and its image list before WindowsOpenedBy
        ' closes the form.
        Dim lstErrors = ErrorLinesOf(Sub() lstSeen = WindowsOpenedBy(Sub() NewControls().ShowBotflows(genmFormMode.genmFormMode_Activation, objKey, IntPtr.Zero),
                                      Sub(frm)
                                          ReadBotflows(frm, intRows, lstColumns)
                                          If TypeOf frm Is frmBotflows Then blnAddIcon = DirectCast(frm, frmBotflows).grdBotflows.MainImageList.Images.ContainsKey("ADD_LIGHT")
                                      End Sub))
        Assert.Contains(lstSeen, Function(s) s.StartsWith("frmBotflows:"))
        ' For the refused key, the grid is expected to be empty and to have no Status column,
        ' while the ADD_LIGHT image is still loaded.
        Assert.Equal(0, intRows)
        Assert.Equal({"strBotflowFileName"}, lstColumns)
        Assert.True(blnAddIcon)
        Assert.Empty(lstErrors)
    End Sub

    ''' <summary>Foxtrot behind the licence check (its session made by its own CreateSession): the Publish link opens the botflows dialog with the refusing server's empty list, and no error line.</summary>
    <Fact>
    Public Sub FoxtrotsPublishLinkOpensTheBotflowsOfTheRefusedKey()
        Const venmFLAGS As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim typMain As Type = GetType(Foxtrot.frmMain)
        Using frm As New Foxtrot.frmMain
            For Each objMember As Tuple(Of String, Object) In {Tuple.Create("mobjDiag", CObj(New FOXDiag.CDiag(False))), Tuple.Create("mobjTheme", CObj(New FOXThemes.CTheme)),
                                                               Tuple.Create("mobjBuildDef", CObj(New FOXCore.CBuildDef)), Tuple.Create("mobjBotRunState", CObj(New DraroRa.CBotRunState))}
                Dim objProperty As Reflection.PropertyInfo = typMain.GetProperty(objMember.Item1, venmFLAGS)
                ' Each member is set as a property when one exists by that name, otherwise as a
                ' field of the same name.
                If objProperty IsNot Nothing Then objProperty.SetValue(frm, objMember.Item2) Else typMain.GetField(objMember.Item1, venmFLAGS).SetValue(frm, objMember.Item2)
            Next
            ' CreateSession runs before the Publish link handler, which is then invoked directly
            ' through reflection as a click would call it.
            typMain.GetMethod("CreateSession", venmFLAGS).Invoke(frm, Nothing)
            Dim intRows As Integer = -1
            Dim lstColumns As New List(Of String)
            Dim lstSeen As List(Of String) = Nothing
            Dim lstErrors = ErrorLinesOf(Sub() lstSeen = WindowsOpenedBy(Sub() typMain.GetMethod("UcUnpublishedBar1_ClickedPublishLink", venmFLAGS).Invoke(frm, Nothing),
                                                                         Sub(frmSeen) ReadBotflows(frmSeen, intRows, lstColumns)))
            Assert.Contains(lstSeen, Function(s) s.StartsWith("frmBotflows:"))
            Assert.Equal(0, intRows)
            Assert.Equal({"strBotflowFileName"}, lstColumns)
            Assert.Empty(lstErrors)
        End Using
    End Sub

    <Fact>
    Public Sub ViewEditionShowsTheRefusalMessage()
        ' The refusal is expected as a message box captioned View Edition, not as the edition
        ' form.
        Dim lstSeen = WindowsOpenedBy(Sub() NewControls().ViewEdition(34, 0, IntPtr.Zero))
        Assert.DoesNotContain(lstSeen, Function(s) s.StartsWith("frmEdition:"))
        Assert.Contains(lstSeen, Function(s) s.EndsWith(":View Edition"))
    End Sub

    ''' <summary>A product key's features: each feature once, by its own name (not an alias's).</summary>
    <Fact>
    Public Sub ProductKeyFeaturesListEachFeatureOnce()
        Dim objKey As New FOXClientLicense.CProductKeyInfo With {.ProductKey = "NO-SUCH-KEY"}
        Dim lstNames As New List(Of String)
        ' Each ListBox item is split on ":", and only the part before it is kept as the feature
        ' name.
        Dim lstSeen = WindowsOpenedBy(Sub() NewControls().ViewProductKeyFeatures(objKey, IntPtr.Zero),
                                      Sub(frm) lstNames.AddRange(frm.Controls.OfType(Of ListBox).Single.Items.Cast(Of String).Select(Function(s) s.Split(":"c)(0))))
        Assert.Contains("frmEdition:Edition of NO-SUCH-KEY", lstSeen)
        ' The count is compared with the distinct integer values of genmFeatureID. Enum members
        ' that share a value therefore count once, and each must appear by exactly one name.
        Assert.Equal([Enum].GetValues(GetType(genmFeatureID)).Cast(Of Integer).Distinct.Count, lstNames.Count)
        Assert.Equal(lstNames.Count, lstNames.Distinct.Count)
        Assert.Contains("File_Triggers", lstNames)
        Assert.Contains("NoFeature", lstNames)
    End Sub

    <Fact>
    Public Sub BotflowFormRefusesEmptyFieldsOrABadDateAndTakesFilledOnes()
        Using frm As New frmBotflow With {.FormMode = genmFormMode.Creation}
            frm.Show()
            ' With every field empty, OK is expected to show a Warning box and leave DialogResult
            ' unset.
            Dim lstSeen = WindowsOpenedBy(Sub() frm.btnOkCancel.Item("OK").PerformClick())
            Assert.Contains(lstSeen, Function(s) s.EndsWith(":Warning"))
            Assert.NotEqual(DialogResult.OK, frm.DialogResult)

            frm.txtBotflowName.Text = "C:\Bots\Invoices.fox"
            frm.txtSignature.Text = "ABC123"
            frm.txtDomain.Text = "CORP"
            frm.txtMachineName.Text = "PC1"
            ' All fields are filled but the date text cannot be parsed, so OK must still warn.
            frm.txtDateLastModified.Text = "soon"
            lstSeen = WindowsOpenedBy(Sub() frm.btnOkCancel.Item("OK").PerformClick())
            Assert.Contains(lstSeen, Function(s) s.EndsWith(":Warning"))
            Assert.NotEqual(DialogResult.OK, frm.DialogResult)
            ' A parseable date lets OK close with DialogResult.OK and no warning.
            frm.txtDateLastModified.Text = "2026-01-02"
            lstSeen = WindowsOpenedBy(Sub() frm.btnOkCancel.Item("OK").PerformClick())
            Assert.DoesNotContain(lstSeen, Function(s) s.EndsWith(":Warning"))
            Assert.Equal(DialogResult.OK, frm.DialogResult)
        End Using
    End Sub
End Class
