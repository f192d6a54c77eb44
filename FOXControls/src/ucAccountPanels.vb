Imports FOXEnum

''' <summary>
''' The account menu under the user's name: experience level, language and theme rows (which open
''' a ucAccountSubPanel beside them), preferences, photo, password, lock, switch user and sign out.
''' </summary>
Public Class ucAccountPanel
    Inherits ucThemed

    Public Event ChangePassword()
    Public Event ExperienceLevelChanged(venmMinExperienceLevel As genmExperienceLevel)
    Public Event LockHubClicked()
    Public Event MenuHovered(venmMenuType As genmAccountPanelMenuType)
    Public Event RequestEditPhotoEvent()
    Public Event ShowPreferencesForm()
    Public Event ShowMyWebsitesForm()
    Public Event SignOutClicked()
    Public Event SwitchUserClicked()

    ''' <summary>
    ''' Row pitch in pixels. The user's name takes the first slot and each row sits one pitch below
    ''' the previous one.
    ''' </summary>
    Private Const mintROW As Integer = 30
    Private mlblUser As Label
    ''' <summary>
    ''' Rows by key. The Top properties and ClickRow look labels up here, so their keys must match
    ''' those given in New; an unknown key throws.
    ''' </summary>
    Private mdicRows As New Dictionary(Of String, Label)

    Public Property SessionStarter As Object
    Public Property AppSecurity As Object

    Public Sub New()
        ' The height fits the name line plus ten rows: 11 * 30 + 16 = 346. Adding a row without
        ' raising the 11 would push the last row past the bottom edge.
        Me.Size = New Size(300, 11 * mintROW + 16)
        mlblUser = AddLabel("", 8, 11)
        ' Only these three rows pass True, so hovering over them (not just clicking) raises
        ' MenuHovered to open their sub-panel. The order of the AddRow calls sets the rows' order
        ' from top to bottom.
        AddRow("ExperienceLevel", "Experience level", Sub() RaiseEvent MenuHovered(genmAccountPanelMenuType.eExperienceLevel), True)
        AddRow("Language", "Language", Sub() RaiseEvent MenuHovered(genmAccountPanelMenuType.eLanguage), True)
        AddRow("Theme", "Theme", Sub() RaiseEvent MenuHovered(genmAccountPanelMenuType.eTheme), True)
        AddRow("Preferences", "Preferences", Sub() RaiseEvent ShowPreferencesForm())
        AddRow("Websites", "My websites", Sub() RaiseEvent ShowMyWebsitesForm())
        AddRow("Photo", "Edit photo", Sub() RaiseEvent RequestEditPhotoEvent())
        AddRow("Password", "Change password", Sub() RaiseEvent ChangePassword())
        AddRow("Lock", "Lock", Sub() RaiseEvent LockHubClicked())
        AddRow("SwitchUser", "Switch user", Sub() RaiseEvent SwitchUserClicked())
        AddRow("SignOut", "Sign out", Sub() RaiseEvent SignOutClicked())
    End Sub

    ''' <summary>The signed-in user (a FOXCore CUser); its name heads the panel.</summary>
    Public Property CurrentUser As Object
        Get
            Return mobjCurrentUser
        End Get
        Set(value As Object)
            mobjCurrentUser = value
            Try
                ' UserName is read late-bound. Any failure reading or converting it is caught, so
                ' the setter never throws and the name line is left empty, as it is for Nothing.
                mlblUser.Text = If(value Is Nothing, "", CStr(value.UserName))
            Catch
                mlblUser.Text = ""
            End Try
        End Set
    End Property
    Private mobjCurrentUser As Object

    Public ReadOnly Property ExperienceLevelTop As Integer
        Get
            ' The row's Top within this panel, so a sub-panel can be placed level with it.
            Return mdicRows("ExperienceLevel").Top
        End Get
    End Property

    Public ReadOnly Property LanguageTop As Integer
        Get
            Return mdicRows("Language").Top
        End Get
    End Property

    Public ReadOnly Property ThemeTop As Integer
        Get
            Return mdicRows("Theme").Top
        End Get
    End Property

    ''' <summary>Clicks the row with this key (as a press of it does).</summary>
    Friend Sub ClickRow(strKey As String)
        ' Tag holds the Action that AddRow stored. Invoking it runs exactly what a click runs,
        ' including raising the row's event.
        mdicRows(strKey).Tag.Invoke()
    End Sub

    Private Sub AddRow(strKey As String, strText As String, objAction As Action, Optional blnOnHover As Boolean = False)
        ' Top = (rows already added + 1) * 30 + 8. The first row gets 38 and the second 68, which
        ' keeps the slot above free for the user's name.
        Dim lbl As Label = AddLabel(strText, (mdicRows.Count + 1) * mintROW + 8)
        lbl.Cursor = Cursors.Hand
        lbl.Tag = objAction
        ' The action also runs on every MouseEnter, so MenuHovered fires again each time the
        ' pointer re-enters the row.
        If blnOnHover Then AddHandler lbl.MouseEnter, Sub(s, e) objAction()
        AddHandler lbl.Click, Sub(s, e) objAction()
        ' A repeated key replaces the dictionary entry, but the earlier label stays on the panel.
        mdicRows(strKey) = lbl
    End Sub
End Class

''' <summary>
''' The list beside the account panel for one menu: languages (sets the language), experience
''' levels (raises ExperienceLevelChanged) or themes (switches the theme). A language is set through
''' the control core, which keeps it as the user's preference.
''' </summary>
Public Class ucAccountSubPanel
    Inherits ucThemed

    Public Event ExperienceLevelChanged(venmMinExperienceLevel As genmExperienceLevel)

    Private menmMenuType As genmAccountPanelMenuType

    Public Property SessionStarter As Object
    Public Property CurrentUser As Object

    Public Sub New()
        Me.Size = New Size(200, 120)
    End Sub

    Public Property MenuType As genmAccountPanelMenuType
        Get
            Return menmMenuType
        End Get
        Set(value As genmAccountPanelMenuType)
            menmMenuType = value
            ' Any set, even to the same value, clears the panel and rebuilds its items.
            Call FillItems()
        End Set
    End Property

    Private Sub FillItems()
        Dim lstItems As New List(Of KeyValuePair(Of String, Action))
        ' Clearing first matters because item tops and the final height are counted from
        ' Controls.Count; leftover labels would push new items down.
        Me.Controls.Clear()
        Select Case menmMenuType
            Case genmAccountPanelMenuType.eExperienceLevel
                For Each enmLevel As genmExperienceLevel In {genmExperienceLevel.Beginner, genmExperienceLevel.Intermediate, genmExperienceLevel.Advanced}
                    ' Each lambda captures its own copy, so every row raises its own level.
                    Dim enmThis As genmExperienceLevel = enmLevel
                    lstItems.Add(New KeyValuePair(Of String, Action)(enmLevel.ToString(), Sub() RaiseEvent ExperienceLevelChanged(enmThis)))
                Next
            Case genmAccountPanelMenuType.eTheme
                For Each enmTheme As genmAppThemes In {genmAppThemes.DefaultTheme, genmAppThemes.Dark, genmAppThemes.Raspberry}
                    Dim enmThis As genmAppThemes = enmTheme
                    ' Does nothing while no Theme is attached.
                    lstItems.Add(New KeyValuePair(Of String, Action)(enmTheme.ToString(), Sub() If Theme IsNot Nothing Then Theme.SwitchTheme(enmThis)))
                Next
            Case Else
                Dim objLanguage As Object = Nothing
                ' If reading the engine fails, the error is swallowed. The language list is then
                ' left empty rather than raising an error.
                Try
                    objLanguage = ControlCore.LanguageEngine
                Catch
                End Try
                Dim objLang As FOXLanguage.CLanguage = TryCast(objLanguage, FOXLanguage.CLanguage)
                ' Several enum values can lead to the same definition. lstSeen keeps one row per
                ' definition, for the first value that reaches it, and disabled definitions are
                ' skipped.
                Dim lstSeen As New List(Of FOXLanguage.CLanguageDef)
                If objLang IsNot Nothing Then
                    For Each enmLanguage As genmLanguage In [Enum].GetValues(GetType(genmLanguage))
                        If Not objLang.LanguageDefs.Exists(enmLanguage) Then Continue For
                        Dim objDef As FOXLanguage.CLanguageDef = objLang.LanguageDefs(enmLanguage)
                        If Not objDef.Enabled OrElse lstSeen.Contains(objDef) Then Continue For
                        lstSeen.Add(objDef)
                        Dim enmThis As genmLanguage = enmLanguage
                        ' The caption is the language's display name; a click hands the value to
                        ' ControlCore.SetLanguage.
                        lstItems.Add(New KeyValuePair(Of String, Action)(objLang.GetLanguageName(enmThis), Sub() ControlCore.SetLanguage(enmThis)))
                    Next
                End If
        End Select
        For Each objItem In lstItems
            ' Top = labels so far * 28 + 8, so three items sit at 8, 36 and 64.
            Dim lbl As Label = AddLabel(objItem.Key, Me.Controls.Count * 28 + 8)
            Dim objAction As Action = objItem.Value
            ' For example, "itemBeginner" for the first experience level.
            lbl.Name = "item" & objItem.Key
            lbl.Cursor = Cursors.Hand
            AddHandler lbl.Click, Sub(s, e) objAction()
        Next
        ' Three items give a height of 100; an empty list gives 16.
        Me.Height = Me.Controls.Count * 28 + 16
        ' Run again so the labels just created take the current theme's look.
        Call ApplyTheme()
    End Sub
End Class
