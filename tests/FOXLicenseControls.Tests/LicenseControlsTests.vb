Imports FOXLicenseControls
Imports FOXEnum

Public Class LicenseControlsTests

    ''' <summary>Runs objAction while a timer notes and closes every window it opens; returns their types and captions.</summary>
    Private Shared Function WindowsOpenedBy(objAction As Action, Optional objInspect As Action(Of Form) = Nothing) As List(Of String)
        Dim lstSeen As New List(Of String)
        Dim lstBefore As List(Of Form) = Application.OpenForms.Cast(Of Form).ToList()
        Using tmr As New Timer With {.Interval = 300}
            AddHandler tmr.Tick, Sub()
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

    Private Shared Function NewControls() As CFOXLicenseControls
        Return New CFOXLicenseControls With {.License = New FOXClientLicense.CLicense, .LanguageEngine = New FOXLanguage.CLanguage}
    End Function

    <Fact>
    Public Sub ShowBotflowsListsNoBotflowOfARefusedKey()
        Dim intRows As Integer = -1
        Dim blnAddIcon As Boolean
        Dim objKey As New FOXClientLicense.CProductKeyInfo With {.ProductKey = "NO-SUCH-KEY"}
        Dim lstSeen = WindowsOpenedBy(Sub() NewControls().ShowBotflows(genmFormMode.genmFormMode_Activation, objKey, IntPtr.Zero),
                                      Sub(frm)
                                          If Not TypeOf frm Is frmBotflows Then Exit Sub
                                          intRows = DirectCast(frm, frmBotflows).grdBotflows.RowCount
                                          blnAddIcon = DirectCast(frm, frmBotflows).grdBotflows.MainImageList.Images.ContainsKey("ADD_LIGHT")
                                      End Sub)
        Assert.Contains(lstSeen, Function(s) s.StartsWith("frmBotflows:"))
        Assert.Equal(0, intRows)
        Assert.True(blnAddIcon)
    End Sub

    <Fact>
    Public Sub ViewEditionShowsTheRefusalMessage()
        Dim lstSeen = WindowsOpenedBy(Sub() NewControls().ViewEdition(34, 0, IntPtr.Zero))
        Assert.DoesNotContain(lstSeen, Function(s) s.StartsWith("frmEdition:"))
        Assert.Contains(lstSeen, Function(s) s.EndsWith(":View Edition"))
    End Sub

    <Fact>
    Public Sub AddShowAndProductKeyDialogsOpen()
        Dim objKey As New FOXClientLicense.CProductKeyInfo With {.ProductKey = "NO-SUCH-KEY"}
        Assert.Contains(WindowsOpenedBy(Sub() NewControls().AddEdition(IntPtr.Zero)), Function(s) s.StartsWith("frmEdition:"))
        Assert.Contains(WindowsOpenedBy(Sub() NewControls().ShowEditions(IntPtr.Zero)), Function(s) s.StartsWith("frmEditions:"))
        Assert.Contains(WindowsOpenedBy(Sub() NewControls().ViewProductKeyFeatures(objKey, IntPtr.Zero)), Function(s) s = "frmEdition:Edition of NO-SUCH-KEY")
    End Sub

    <Fact>
    Public Sub BotflowFormRefusesEmptyFieldsAndTakesFilledOnes()
        Using frm As New frmBotflow With {.FormMode = genmFormMode.Creation}
            frm.Show()
            Dim lstSeen = WindowsOpenedBy(Sub() frm.btnOkCancel.Item("OK").PerformClick())
            Assert.Contains(lstSeen, Function(s) s.EndsWith(":Warning"))
            Assert.NotEqual(DialogResult.OK, frm.DialogResult)

            frm.txtBotflowName.Text = "C:\Bots\Invoices.fox"
            frm.txtSignature.Text = "ABC123"
            frm.txtDomain.Text = "CORP"
            frm.txtMachineName.Text = "PC1"
            frm.txtDateLastModified.Text = "2026-01-02"
            lstSeen = WindowsOpenedBy(Sub() frm.btnOkCancel.Item("OK").PerformClick())
            Assert.DoesNotContain(lstSeen, Function(s) s.EndsWith(":Warning"))
            Assert.Equal(DialogResult.OK, frm.DialogResult)
        End Using
    End Sub
End Class
