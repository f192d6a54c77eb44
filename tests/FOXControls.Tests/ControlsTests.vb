Imports DAO = Microsoft.Office.Interop.Access.Dao
Imports FOXControls
Imports FOXEnum
Imports FOXThemes
Imports ValleMex

''' <summary>
''' Exercises FOXControls' user controls and its layout and import classes without a running
''' application: a theme switch recolouring a control, a login checked against a freshly prepared
''' configuration database, panel and sub-panel clicks, the layout engine's events, hotkeys and cell
''' hiding, and import error reporting. The tests act the way a user would, through PerformClick,
''' ClickRow, or a protected OnClick reached by reflection. They observe the results only through
''' events and public properties.
''' </summary>
Public Class ControlsTests

    <Fact>
    Public Sub ThemeSwitchRecolorsAControl()
        Dim objTheme As New CTheme
        Dim uc As New ucStartupMsg_MsgWithOk With {.Theme = objTheme}
        ' The colour under the default theme is captured so the test can show that the switch
        ' changes it.
        Dim clrLight As Color = uc.BackColor
        objTheme.SwitchTheme(genmAppThemes.Dark)
        Assert.NotEqual(clrLight, uc.BackColor)
        ' The control follows the theme's FormBackcolor after the switch, so it must react to the
        ' theme changing rather than read it only once.
        Assert.Equal(objTheme.FormBackcolor, uc.BackColor)
    End Sub

    <Fact>
    Public Sub LoginOkHandsBackTheUserWhosePasswordMatches()
        Dim strFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "foxcontrols-" & Guid.NewGuid.ToString("N"))
        Dim strConfig As String = IO.Path.Combine(strFolder, "FTConfiguration.mdb")
        IO.Directory.CreateDirectory(strFolder)
        ' Creates the configuration, globals and system databases in the temporary folder. The
        ' login test uses only the configuration database's Users table.
        Assert.True(New FOXCore.CCorePrep().PrepAllCoreFiles(strConfig, IO.Path.Combine(strFolder, "FTGlobals.mdb"), IO.Path.Combine(strFolder, "FTSystem.mdb"), ""))
        Dim objDB As DAO.Database = New DAO.DBEngine().OpenDatabase(strConfig)
        Dim rst As DAO.Recordset = objDB.OpenRecordset("Users", DAO.RecordsetTypeEnum.dbOpenTable)
        Using objEncryption As New FOXEncryption.CAESEncryption
            rst.AddNew() : rst.Fields("Username").Value = "Bob" : rst.Fields("ProfileType").Value = 1
            ' AccessCode holds the encrypted password as its first pipe-separated field, followed
            ' by further fields. The login decrypts that first field to compare it with what was
            ' typed.
            rst.Fields("AccessCode").Value = objEncryption.Encrypt("s3cret") & "|2|{U}|{D}|0|0|0|0|0" : rst.Update()
        End Using
        rst.Close() : objDB.Close()

        Dim uc As New ucStartupMsg_Login With {.UserDatabasePath = strConfig, .AppSecurity = New FOXCore.CCore().AppSecurity}
        Dim lstLogons As New List(Of String)
        AddHandler uc.UserLogon, Sub(bln, str, int) lstLogons.Add(bln & ":" & str & ":" & int)
        ' The name is typed in lower case against the stored "Bob", so the match ignores case. The
        ' event reports the name as typed. The wrong password yields False with 0, and the right
        ' one yields True with 1.
        uc.txtUserName.Text = "bob"
        uc.txtPassword.Text = "wrong"
        uc.btnOk.PerformClick()
        uc.txtPassword.Text = "s3cret"
        uc.btnOk.PerformClick()
        Assert.Equal({"False:bob:0", "True:bob:1"}, lstLogons)
    End Sub

    <Fact>
    Public Sub AccountPanelSignOutRaisesItsEvent()
        Dim uc As New ucAccountPanel
        Dim blnSignedOut As Boolean
        AddHandler uc.SignOutClicked, Sub() blnSignedOut = True
        uc.ClickRow("SignOut")
        Assert.True(blnSignedOut)
    End Sub

    <Fact>
    Public Sub ThemeSubPanelSwitchesTheTheme()
        Dim objTheme As New CTheme
        Dim uc As New ucAccountSubPanel With {.Theme = objTheme, .MenuType = genmAccountPanelMenuType.eTheme}
        Dim lbl As Label = uc.Controls.OfType(Of Label).First(Function(o) o.Name = "itemDark")
        ' OnClick is protected on Control, so reflection is the only way to raise the label's
        ' click without a mouse.
        Dim mi = GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        mi.Invoke(lbl, {EventArgs.Empty})
        Assert.True(objTheme.IsThemeDark)
    End Sub

    <Fact>
    Public Sub LayoutEngineHandsOnEventsWithTheirKeysAndHotkeys()
        Dim objEngine As New CFormLayoutEngine
        Dim frm As New Form With {.Size = New Size(600, 400)}
        Dim strKey As String = Nothing
        Dim enmButton As CFormLayoutEngine.menmButtonBarButton
        ' The lambda must take the combo ByRef to match the event's signature. Only the key is
        ' kept.
        AddHandler objEngine.ComboSelectionChanged, Sub(ByRef cbo As ccCombo, k As String) strKey = k
        AddHandler objEngine.ButtonBarButtonClick, Sub(b, r) enmButton = b
        With objEngine.AddSection("SECTION1", 1).Column(1)
            .AddLabelTextbox("LBL_NAME", "Name:", "TXT_NAME")
            .AddLabelCombo("LBL_KIND", "Kind:", "CBO_KIND").AddItem("File", 1)
        End With
        objEngine.AddBottomButtonBar(CFormLayoutEngine.menmButtonBarButtonCombo.OKCancelHelp, True)
        ' Only Enter is bound, to OK, so Escape finds no button below and HandleHotkeys returns
        ' False.
        objEngine.BottomButtonBar.ButtonBarItem(CFormLayoutEngine.menmButtonBarButton.OK).HotKeys = New KeyEventArgs(Keys.Enter)
        objEngine.Display(frm)
        ' The form is shown because WinForms reports Visible as False for any control whose form
        ' is hidden. Without this, the visibility assertion below would pass whatever
        ' SetCellVisibility did.
        frm.Show()

        ' The True argument makes the selection raise ComboSelectionChanged, which hands on the
        ' key the combo was added under.
        DirectCast(objEngine.Control("CBO_KIND"), ccCombo).SelectItemByIndex(0, True)
        Assert.Equal("CBO_KIND", strKey)
        Assert.True(objEngine.BottomButtonBar.HandleHotkeys(Keys.Enter))
        Assert.Equal(CFormLayoutEngine.menmButtonBarButton.OK, enmButton)
        Assert.False(objEngine.BottomButtonBar.HandleHotkeys(Keys.Escape))

        Dim txt As Control = DirectCast(objEngine.Control("TXT_NAME"), Control)
        objEngine.SetCellVisibility("TXT_NAME", False)
        Assert.False(txt.Visible)
        ' Once the name row is hidden, the kind row moves up to within 30 pixels of the top.
        Assert.True(DirectCast(objEngine.Control("CBO_KIND"), Control).Top < 30)
        frm.Close()
    End Sub

    <Fact>
    Public Sub ImportRefusesADatabaseItCannotOpen()
        Dim objImport As New CImport
        Dim strMsg As String = Nothing
        ' The failure arrives through SessionError rather than as an exception. Its message names
        ' the path that could not be opened.
        AddHandler objImport.SessionError, Sub(m As String, ByRef t As String, n As Integer, f As Integer) strMsg = m
        Assert.False(objImport.OpenDatabase("/nonexistent/data.mdb"))
        Assert.Contains("/nonexistent/data.mdb", strMsg)
    End Sub
End Class
