Imports FOXEnum
Imports FOXProject

''' <summary>The home screen: new and open buttons, help, and the recent projects.</summary>
Public Class ucHomeScreen
    Inherits ucThemed

    Public Event HelpButtonClicked()
    Public Event NewProjectButtonClicked()
    Public Event OpenProject(strProjectPath As String)
    Public Event OpenProjectButtonClicked()
    Public Event ShowRecentItemMenu(strProjectPath As String, ptLocation As Point)
    Public Event ShowRecentListMenu(ptLocation As Point)

    Public Property BotMode As Boolean

    Private mlstRecent As ListBox

    Public Sub New()
        AddButton("New", 12, 12, Sub(s, e) RaiseEvent NewProjectButtonClicked())
        AddButton("Open", 132, 12, Sub(s, e) RaiseEvent OpenProjectButtonClicked())
        AddButton("Help", 252, 12, Sub(s, e) RaiseEvent HelpButtonClicked())
        mlstRecent = New ListBox With {.Name = "lstRecent", .Left = 12, .Top = 48, .Width = 360, .Height = 120}
        AddHandler mlstRecent.DoubleClick, Sub(s, e) If mlstRecent.SelectedItem IsNot Nothing Then RaiseEvent OpenProject(CStr(mlstRecent.SelectedItem))
        AddHandler mlstRecent.MouseUp, AddressOf mlstRecent_MouseUp
        Me.Controls.Add(mlstRecent)
    End Sub

    ''' <summary>The recent projects' paths, newest first.</summary>
    Public Property RecentProjects As List(Of String)
        Get
            Return mlstRecent.Items.Cast(Of String).ToList
        End Get
        Set(value As List(Of String))
            mlstRecent.Items.Clear()
            mlstRecent.Items.AddRange(value.ToArray)
        End Set
    End Property

    Private Sub mlstRecent_MouseUp(sender As Object, e As MouseEventArgs)
        If e.Button <> MouseButtons.Right Then Exit Sub
        Dim intIndex As Integer = mlstRecent.IndexFromPoint(e.Location)
        Dim ptScreen As Point = mlstRecent.PointToScreen(e.Location)
        If intIndex = ListBox.NoMatches Then
            RaiseEvent ShowRecentListMenu(ptScreen)
        Else
            RaiseEvent ShowRecentItemMenu(CStr(mlstRecent.Items(intIndex)), ptScreen)
        End If
    End Sub
End Class

''' <summary>
''' The builder's bar: the action types of the session's ActionDefs (ControlCore), by name, under a
''' filter box. A double click or Enter on one adds a new action of that type to the current task,
''' after the last line selected in TaskEditor (at the end when none is), through FOXProject's
''' CAddActionsCommand, so Undo takes it back, and asks the session to edit its settings. An If comes with its End If and a Loop with its End Loop, paired by one IFGUID
''' or LOOPGUID. No action type names a group, so the list is by name.
''' </summary>
Public Class ucBuilderBar
    Inherits ucThemed

    Public Enum menmBuilderBarStyle
        [Default] = 0
    End Enum

    Public Event DiagOn()
    Public Event FTError(strMsg As String)
    Public Event RecorderStopped()
    Public Event StartBlackout()
    Public Event StopBlackOut()

    Public Property Style As menmBuilderBarStyle
    ''' <summary>The task editor whose selected line new actions follow.</summary>
    Public Property TaskEditor As ucTaskEditor

    Private WithEvents mtxtFilter As TextBox
    Private WithEvents mlstActions As ListBox

    ''' <summary>One action type of the list, shown by its name.</summary>
    Private Class CActionItem
        Public Property ActionType As genmAction
        Public Property Name As String
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    Public Sub New()
        mlstActions = New ListBox With {.Name = "lstActions", .Dock = DockStyle.Fill, .IntegralHeight = False}
        mtxtFilter = New TextBox With {.Name = "txtFilter", .Dock = DockStyle.Top}
        Me.Controls.Add(mlstActions)
        Me.Controls.Add(mtxtFilter)
    End Sub

    ''' <summary>The session's action definitions (Nothing without a session).</summary>
    Friend Shared Function SessionActionDefs(objControlCore As Object) As CActionDefs
        If objControlCore Is Nothing Then Return Nothing
        Try
            Return TryCast(objControlCore.ActionDefs, CActionDefs)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The name of an action type in objDefs; a name not translated (still the type's own or its
    ''' language key) shows as the type's name without its prefix, its words apart.
    ''' </summary>
    Friend Shared Function ActionName(objDefs As CActionDefs, venmAction As genmAction) As String
        Dim objDef As CActionDef = If(objDefs Is Nothing, Nothing, objDefs.Item(venmAction))
        Dim strType As String = venmAction.ToString
        If objDef IsNot Nothing AndAlso objDef.ActionName <> "" AndAlso objDef.ActionName <> objDef.ActionNameLangKey AndAlso objDef.ActionName <> strType Then Return objDef.ActionName
        For Each strPrefix As String In {"genmAction", "ceAction", "action", "act"}
            If strType.StartsWith(strPrefix) AndAlso strType.Length > strPrefix.Length Then
                strType = strType.Substring(strPrefix.Length)
                Exit For
            End If
        Next
        Return System.Text.RegularExpressions.Regex.Replace(strType.Replace("_", " "), "(?<=[a-z])(?=[A-Z])", " ").Trim
    End Function

    Protected Overrides Sub OnControlCoreChanged()
        Call ShowActionTypes()
    End Sub

    Private Sub mtxtFilter_TextChanged(sender As Object, e As EventArgs) Handles mtxtFilter.TextChanged
        Call ShowActionTypes()
    End Sub

    Private Sub ShowActionTypes()
        Dim objDefs As CActionDefs = SessionActionDefs(ControlCore)
        mlstActions.BeginUpdate()
        mlstActions.Items.Clear()
        If objDefs IsNot Nothing Then
            mlstActions.Items.AddRange(objDefs.Cast(Of CActionDef).Where(Function(o) o.ActionType <> genmAction.None) _
                .Select(Function(o) New CActionItem With {.ActionType = o.ActionType, .Name = ActionName(objDefs, o.ActionType)}) _
                .Where(Function(o) o.Name.IndexOf(mtxtFilter.Text, StringComparison.OrdinalIgnoreCase) >= 0).OrderBy(Function(o) o.Name).ToArray)
        End If
        mlstActions.EndUpdate()
    End Sub

    Private Sub mlstActions_DoubleClick(sender As Object, e As EventArgs) Handles mlstActions.DoubleClick
        Call AddSelectedType()
    End Sub

    Private Sub mlstActions_KeyDown(sender As Object, e As KeyEventArgs) Handles mlstActions.KeyDown
        If e.KeyCode = Keys.Enter Then Call AddSelectedType()
    End Sub

    Private Sub AddSelectedType()
        Dim objItem As CActionItem = TryCast(mlstActions.SelectedItem, CActionItem)
        If objItem Is Nothing Then Exit Sub
        Dim objProject As CProject = Nothing
        Try
            objProject = TryCast(ControlCore.Project, CProject)
        Catch
        End Try
        If objProject Is Nothing OrElse objProject.CurrentTask Is Nothing Then Exit Sub
        Dim objTask As CTask = objProject.CurrentTask
        Dim intLine As Integer = objTask.ActionCount
        If TaskEditor IsNot Nothing AndAlso TaskEditor.SelectedActionsIndexes.Count > 0 Then intLine = Math.Min(intLine, TaskEditor.SelectedActionsIndexes.Max)
        Dim lstActions As New List(Of CAction) From {New CAction With {.ActionType = objItem.ActionType}}
        Dim strPairKey As String = If(objItem.ActionType = genmAction.actIf, "IFGUID", If(objItem.ActionType = genmAction.actLoop, "LOOPGUID", ""))
        If strPairKey <> "" Then
            Dim strGUID As String = Guid.NewGuid.ToString.ToUpper
            lstActions(0).ExtProp.SetValue(strPairKey, strGUID)
            If objItem.ActionType = genmAction.actIf Then lstActions(0).ExtProp.SetValue("COMPLEX", True)
            lstActions.Add(New CAction With {.ActionType = If(objItem.ActionType = genmAction.actIf, genmAction.actEnd_Of_If, genmAction.actEnd_Loop)})
            lstActions(1).ExtProp.SetValue(strPairKey, strGUID)
        End If
        objProject.Command.RunNewCommand(New CCommand.CAddActionsCommand(objProject, objTask, lstActions, intLine, False, True, New List(Of CTask)))
        ControlCore.RequestEditAction(objTask.TaskName, intLine + 1)
    End Sub
End Class

''' <summary>The project bar: the views of the open project and its import button.</summary>
Public Class ucProjectBar
    Inherits ucThemed

    Public Enum menmProjectBarType
        [Default] = 0
    End Enum

    Public Event ImportClicked()
    Public Event StartBlackout()
    Public Event StopBlackOut()
    Public Event ViewChanged(intView As Integer)

    Public Property BotMode As Boolean
    Public Property FullSpeedLock As Boolean
    Public Property ProjectBarType As menmProjectBarType
    ''' <summary>The open project (FOXProject's CProject), late-bound.</summary>
    Public Property Project As Object
End Class

''' <summary>The run bar: Pause and Resume of the run, and the button that shows the run settings.</summary>
Public Class ucRunBar
    Inherits ucThemed

    Public Event BotPaused()
    Public Event BotResumed()
    Public Event HideRunSettingsPanel()
    Public Event ResetInfoPanelStats()
    Public Event ShowRunSettingsPanel()
    Public Event UpdateRunSettingsPanelAfterDatabaseChange()

    Public Sub New()
        AddButton("Pause", 12, 8, Sub(s, e) RaiseEvent BotPaused()).Name = "btnPause"
        AddButton("Resume", 132, 8, Sub(s, e) RaiseEvent BotResumed()).Name = "btnResume"
        AddButton("Run Settings", 252, 8, Sub(s, e) RaiseEvent ShowRunSettingsPanel()).Name = "btnRunSettings"
    End Sub
End Class

''' <summary>
''' The task editor: the actions of TaskToDisplay (FOXProject's CTask), a row each in a ValleMex grid:
''' line number, marks (● breakpoint, ◆ bookmark, ✎ note), the action's name from the session's
''' ActionDefs indented inside its If, Else or loop block, and its detail caption. A disabled action
''' is grey, a coloured one takes its theme colour, and while DrawHighlight is on the running line
''' (ActiveAction holds its number; None when nothing runs) is shaded. Click, Ctrl-click and
''' Shift-click select (the builder bar adds after the last line selected). A right click raises
''' ShowContextMenu, typing StartActionSearch, a double click asks the session (ControlCore) to edit
''' the action. Refresh reads the task again.
''' </summary>
Public Class ucTaskEditor
    Inherits ucThemed

    Public Event MenuButtonClicked(ptLocation As Point)
    Public Event SelectionChanged()
    Public Event ShowContextMenu(ptLocation As Point)
    Public Event StartActionSearch()

    Public Property ActiveAction As genmAction
    Public Property DrawHighlight As Boolean
    Public Property FullSpeedLock As Boolean
    Public Property ShowingTaskRecording As Boolean

    Private WithEvents mgrdActions As ValleMex.ucGrid
    Private mbtnMenu As ValleMex.ccButton
    Private mobjTask As Object
    Private mlstSelected As New List(Of Integer)
    Private mintAnchor As Integer

    Public Sub New()
        mgrdActions = New ValleMex.ucGrid With {.Name = "grdActions", .Dock = DockStyle.Fill, .MultiSelect = True, .ShowHeaders = False, .BorderThickness = 0, .ShowGridlines = False}
        mgrdActions.AddColumn("#", 36, venmTextAlignment:=ValleMex.CGridCol.menmTextAlignment.Right)
        mgrdActions.AddColumn("", 40)
        mgrdActions.AddColumn("Action", 200)
        mgrdActions.AddColumn("Details", 600)
        mbtnMenu = AddButton("...", 0, 0, Sub(s, e) RaiseEvent MenuButtonClicked(mbtnMenu.PointToScreen(New Point(0, mbtnMenu.Height))))
        mbtnMenu.Width = 30
        mbtnMenu.Visible = False
        Me.Controls.Add(mgrdActions)
    End Sub

    ''' <summary>The task shown (FOXProject's CTask); another task starts with no line selected.</summary>
    Public Property TaskToDisplay As Object
        Get
            Return mobjTask
        End Get
        Set(value As Object)
            If value IsNot mobjTask Then mlstSelected.Clear()
            mobjTask = value
            Call ShowActions()
        End Set
    End Property

    ''' <summary>The selected actions' indexes in TaskToDisplay (from 1), for the Edit menu.</summary>
    Public Property SelectedActionsIndexes As List(Of Integer)
        Get
            Return mlstSelected
        End Get
        Set(value As List(Of Integer))
            mlstSelected = New List(Of Integer)(value)
            Call ShowActions()
        End Set
    End Property

    ''' <summary>Shows the button (top right) that raises MenuButtonClicked.</summary>
    Public Property ShowMenuButton As Boolean
        Get
            Return mbtnMenu.Visible
        End Get
        Set(value As Boolean)
            mbtnMenu.Left = Me.ClientSize.Width - mbtnMenu.Width
            mbtnMenu.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            mbtnMenu.Visible = value
            mbtnMenu.BringToFront()
        End Set
    End Property

    ''' <summary>Reads the task again and redraws.</summary>
    Public Overrides Sub Refresh()
        Call ShowActions()
        MyBase.Refresh()
    End Sub

    Private Sub ShowActions()
        Dim objTask As CTask = TryCast(mobjTask, CTask)
        Dim objDefs As CActionDefs = ucBuilderBar.SessionActionDefs(ControlCore)
        Dim lstRows As New List(Of ValleMex.ucGrid.CGridRow)
        Dim intIndent As Integer = 0
        For intLine As Integer = 1 To If(objTask Is Nothing, 0, objTask.ActionCount)
            Dim objAction As CAction = objTask.Action(intLine)
            Dim objDef As New CActionDef With {.ActionType = objAction.ActionType}
            If objDef.EndsIndentBlock Then intIndent = Math.Max(0, intIndent - 1)
            Dim objRow As New ValleMex.ucGrid.CGridRow With {.Enabled = Not objAction.Disabled, .Forecolor = ActionColor(objAction.Color)}
            If DrawHighlight AndAlso intLine = CInt(ActiveAction) Then objRow.Backcolor = Color.FromArgb(255, 245, 160)
            For Each strText As String In {CStr(intLine), If(objAction.Breakpoint, "●", "") & If(objAction.Bookmarked, "◆", "") & If(String.IsNullOrEmpty(objAction.Notes), "", "✎"),
                                           New String(" "c, intIndent * 4) & ucBuilderBar.ActionName(objDefs, objAction.ActionType), objAction.GetDetailLineCaption.Replace(Environment.NewLine, "  |  ")}
                objRow.Cells.Add(New ValleMex.CGridCell With {.Text = strText})
            Next
            lstRows.Add(objRow)
            If objDef.StartsIndentBlock Then intIndent += 1
        Next
        mgrdActions.BlackedOut = BlackedOut
        mgrdActions.GridContents = New ValleMex.ucGrid.structGridContents With {.lstCols = mgrdActions.Columns, .lstRows = lstRows}
        mlstSelected.RemoveAll(Function(i) i < 1 OrElse i > lstRows.Count)
        For Each intRow As Integer In mlstSelected
            mgrdActions.AddToSelectedRowList(intRow, False)
        Next
    End Sub

    ''' <summary>The theme's colour of an action colour (none for black).</summary>
    Private Function ActionColor(venmColor As genmActionColors) As Color
        If venmColor = genmActionColors.genmActionColors_Black OrElse Theme Is Nothing Then Return Color.Empty
        Dim objProperty As Reflection.PropertyInfo = Theme.GetType.GetProperty("ActionColor_" & venmColor.ToString.Replace("genmActionColors_", ""))
        Return If(objProperty Is Nothing, Color.Empty, CType(objProperty.GetValue(Theme), Color))
    End Function

    ''' <summary>The row under intY (0 for none).</summary>
    Private Function RowAt(intY As Integer) As Integer
        For intRow As Integer = 1 To mgrdActions.RowCount
            If intY >= mgrdActions.GetCellBounds(intRow, 1).Top AndAlso intY < mgrdActions.GetCellBounds(intRow, 1).Bottom Then Return intRow
        Next
        Return 0
    End Function

    ''' <summary>Shift extends the grid's selection from the last plain click; a click under the rows clears it.</summary>
    Private Sub mgrdActions_MouseDown(sender As Object, e As MouseEventArgs) Handles mgrdActions.MouseDown
        Dim intRow As Integer = RowAt(e.Y)
        mgrdActions.Focus()
        If intRow = 0 AndAlso e.Button = MouseButtons.Left Then
            mgrdActions.ClearGridHighlights()
        ElseIf intRow > 0 AndAlso (Control.ModifierKeys And Keys.Shift) = Keys.Shift AndAlso mintAnchor > 0 Then
            mgrdActions.SetSelectedRow(mintAnchor)
            For intEach As Integer = Math.Min(mintAnchor, intRow) To Math.Max(mintAnchor, intRow)
                mgrdActions.AddToSelectedRowList(intEach)
            Next
        ElseIf intRow > 0 AndAlso (Control.ModifierKeys And Keys.Control) <> Keys.Control Then
            mintAnchor = intRow
        End If
        mlstSelected = mgrdActions.SelectedRows.OrderBy(Function(i) i).ToList
        RaiseEvent SelectionChanged()
        If e.Button = MouseButtons.Right Then RaiseEvent ShowContextMenu(mgrdActions.PointToScreen(e.Location))
    End Sub

    Private Sub mgrdActions_SelectionChangedByDoubleClick(intRowNumber As Integer) Handles mgrdActions.SelectionChangedByDoubleClick
        Dim objTask As CTask = TryCast(mobjTask, CTask)
        If objTask Is Nothing OrElse ControlCore Is Nothing Then Exit Sub
        ControlCore.RequestEditAction(objTask.TaskName, intRowNumber)
    End Sub

    Private Sub mgrdActions_KeyPress(sender As Object, e As KeyPressEventArgs) Handles mgrdActions.KeyPress
        If Not Char.IsControl(e.KeyChar) Then RaiseEvent StartActionSearch()
    End Sub
End Class

''' <summary>
''' The items view of a project: a list of the open project's items for its View (the project bar's
''' view number, picked in the box above the list too): tasks, variables with their values,
''' credentials, lists, deployment buttons, linked projects and each connection type. A click sets
''' SelectedItem; a right click raises ShowContextMenu with that view's popup; a double click on a
''' task makes it the current task and shows it (RefreshProjectView). Refresh reads the project
''' again.
''' </summary>
Public Class ucItemsView
    Inherits ucThemed

    Public Enum menmItemsViewType
        Full = 0
    End Enum

    Public Event ApplyCredentialSelectionToContextMenus()
    Public Event ApplyTaskSelectionToContextMenus()
    Public Event SessionError(strMsg As String, ByRef strMsgTitle As String, intErrNum As Integer, intFlags As Integer)
    Public Event MenuButtonClicked(ptLocation As Point)
    Public Event RefreshProjectView()
    Public Event SetMenuItemCheck(strKey As String, blnChecked As Boolean)
    Public Event SetMenuItemVisibility(strKey As String, blnVisible As Boolean)
    Public Event ShowContextMenu(strKey As String, ptLocation As Point)
    Public Event ShowContextMenuByName(strName As String, ptLocation As Point)
    Public Event ShowFilterMenu(ptLocation As Point)
    Public Event StartBlackout()
    Public Event StopBlackout()
    Public Event ViewChanged(intView As Integer)

    Public Property ItemsViewType As menmItemsViewType
    Public Property ProjectBar As ucProjectBar
    ''' <summary>The item selected in the view (a task, credential, connection...), for its popups.</summary>
    Public Property SelectedItem As Object

    ' The views the list offers, each with its caption and its popup menu's key.
    Private Shared ReadOnly maryViews As (View As genmViewCenterView, Caption As String, Popup As String)() = {
        (genmViewCenterView.genmvwTasksView, "Tasks", "mnuPopupTasks"), (genmViewCenterView.genmvwVariables, "Variables", "mnuPopupVariables"),
        (genmViewCenterView.genmvwCredentials, "Credentials", "mnuPopupPasswords"), (genmViewCenterView.genmvwLookupLists, "Lists", "mnuPopupLists"),
        (genmViewCenterView.genmViewCenterView_Panels_Deployment, "Buttons", "mnuPopupButtons"), (genmViewCenterView.genmVIEWCENTERLinkedProjects, "Linked Projects", "mnuPopupLinkedProjects"),
        (genmViewCenterView.genmvwEmailAccounts, "Email Accounts", "mnuPopupEmailAccount"), (genmViewCenterView.genmvwEmulatorConnections, "Emulator Connections", "mnuPopupEmulators"),
        (genmViewCenterView.genmvwExcelConnections, "Excel Connections", "mnuPopupExcel"), (genmViewCenterView.genmvwFTPConnections, "FTP Connections", "mnuPopupFTP"),
        (genmViewCenterView.genmvwNWCConnections, "NWC Connections", "mnuPopupNWC"), (genmViewCenterView.genmvwPdfConnections, "PDF Connections", "mnuPopupPDF"),
        (genmViewCenterView.genmvwSlackConnections, "Slack Connections", "mnuPopupSlack"), (genmViewCenterView.genmvwSQLConnections, "SQL Connections", "mnuPopupSQL")}

    Private WithEvents mcboView As ComboBox
    Private WithEvents mgrdItems As ValleMex.ucGrid
    Private mbtnMenu As ValleMex.ccButton
    Private mobjProject As Object
    Private mintView As Integer
    Private mblnShowingView As Boolean

    Public Sub New()
        mgrdItems = New ValleMex.ucGrid With {.Name = "grdItems", .Dock = DockStyle.Fill, .ShowHeaders = False, .BorderThickness = 0, .ShowGridlines = False}
        mgrdItems.AddColumn("Name", 160)
        mgrdItems.AddColumn("Value", 200)
        mcboView = New ComboBox With {.Name = "cboView", .Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList}
        mcboView.Items.AddRange(maryViews.Select(Function(o) o.Caption).ToArray)
        mcboView.SelectedIndex = 0
        mbtnMenu = AddButton("...", 0, 0, Sub(s, e) RaiseEvent MenuButtonClicked(mbtnMenu.PointToScreen(New Point(0, mbtnMenu.Height))))
        mbtnMenu.Width = 30
        mbtnMenu.Visible = False
        Me.Controls.Add(mgrdItems)
        Me.Controls.Add(mcboView)
    End Sub

    ''' <summary>The open project (FOXProject's CProject).</summary>
    Public Property Project As Object
        Get
            Return mobjProject
        End Get
        Set(value As Object)
            mobjProject = value
            Call ShowItems()
        End Set
    End Property

    ''' <summary>The view shown, the project bar's view number (genmViewCenterView).</summary>
    Public Property View As Integer
        Get
            Return mintView
        End Get
        Set(value As Integer)
            mintView = value
            mblnShowingView = True
            mcboView.SelectedIndex = Array.FindIndex(maryViews, Function(o) o.View = value)
            mblnShowingView = False
            Call ShowItems()
        End Set
    End Property

    ''' <summary>Shows the button (top right) that raises MenuButtonClicked.</summary>
    Public Property ShowMenuButton As Boolean
        Get
            Return mbtnMenu.Visible
        End Get
        Set(value As Boolean)
            mbtnMenu.Left = Me.ClientSize.Width - mbtnMenu.Width
            mbtnMenu.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            mbtnMenu.Visible = value
            mbtnMenu.BringToFront()
        End Set
    End Property

    Private Sub mcboView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles mcboView.SelectedIndexChanged
        If mblnShowingView OrElse mcboView.SelectedIndex < 0 Then Exit Sub
        SelectedItem = Nothing
        Me.View = maryViews(mcboView.SelectedIndex).View
        RaiseEvent ViewChanged(mintView)
    End Sub

    ''' <summary>Reads the project again and redraws.</summary>
    Public Overrides Sub Refresh()
        Call ShowItems()
        MyBase.Refresh()
    End Sub

    ''' <summary>The project's items of the view shown (Nothing for a view it has no list of).</summary>
    Private Function ViewItems(objProject As CProject) As IEnumerable
        Select Case CType(mintView, genmViewCenterView)
            Case genmViewCenterView.genmvwTasksView : Return objProject.SystemTaskGroup.Tasks
            Case genmViewCenterView.genmvwVariables : Return objProject.Variables
            Case genmViewCenterView.genmvwCredentials : Return objProject.Credentials
            Case genmViewCenterView.genmvwLookupLists : Return objProject.LookupLists
            Case genmViewCenterView.genmViewCenterView_Panels_Deployment : Return objProject.IntegrationPackage.PackageButtons
            Case genmViewCenterView.genmVIEWCENTERLinkedProjects : Return objProject.LinkedProjects
            Case genmViewCenterView.genmvwEmailAccounts : Return objProject.EmailAccounts
            Case genmViewCenterView.genmvwEmulatorConnections : Return objProject.EmulatorConnections
            Case genmViewCenterView.genmvwExcelConnections : Return objProject.ExcelConnections
            Case genmViewCenterView.genmvwFTPConnections : Return objProject.FTPConnections
            Case genmViewCenterView.genmvwNWCConnections : Return objProject.NWCConnections
            Case genmViewCenterView.genmvwPdfConnections : Return objProject.PdfConnections
            Case genmViewCenterView.genmvwSlackConnections : Return objProject.SlackConnections
            Case genmViewCenterView.genmvwSQLConnections : Return objProject.SQLConnections
        End Select
        Return Nothing
    End Function

    ''' <summary>An item's name: the first it has of TaskName, ButtonText, Letter and Name.</summary>
    Private Shared Function ItemName(objItem As Object) As String
        For Each strProperty As String In {"TaskName", "ButtonText", "Letter", "Name"}
            Dim objProperty As Reflection.PropertyInfo = objItem.GetType.GetProperty(strProperty)
            If objProperty IsNot Nothing Then Return CStr(objProperty.GetValue(objItem))
        Next
        Return CStr(objItem)
    End Function

    Private Sub ShowItems()
        If mlstImport IsNot Nothing Then Exit Sub
        Dim objProject As CProject = TryCast(mobjProject, CProject)
        Dim colItems As IEnumerable = If(objProject Is Nothing, Nothing, ViewItems(objProject))
        Dim lstRows As New List(Of ValleMex.ucGrid.CGridRow)
        For Each objItem As Object In If(colItems, New Object() {})
            Dim objVariable As FOXCore.CVariable = TryCast(objItem, FOXCore.CVariable)
            Dim objRow As New ValleMex.ucGrid.CGridRow With {.Tag = objItem}
            objRow.Cells.Add(New ValleMex.CGridCell With {.Text = ItemName(objItem)})
            objRow.Cells.Add(New ValleMex.CGridCell With {.Text = If(objVariable Is Nothing, "", CStr(objVariable.Value(True)))})
            lstRows.Add(objRow)
        Next
        mgrdItems.BlackedOut = BlackedOut
        mgrdItems.GridContents = New ValleMex.ucGrid.structGridContents With {.lstCols = mgrdItems.Columns, .lstRows = lstRows}
        Dim intRow As Integer = lstRows.FindIndex(Function(o) o.Tag Is SelectedItem) + 1
        If intRow > 0 Then mgrdItems.SetSelectedRow(intRow)
    End Sub

    Private Sub mgrdItems_SelectionChanged() Handles mgrdItems.SelectionChanged
        If mgrdItems.SelectedRows.Count > 0 Then SelectedItem = mgrdItems.GetRowTag(mgrdItems.SelectedRows(0))
    End Sub

    ''' <summary>A right click picks the item under it (none in the empty part) and shows the view's popup.</summary>
    Private Sub mgrdItems_MouseDown(sender As Object, e As MouseEventArgs) Handles mgrdItems.MouseDown
        If e.Button <> MouseButtons.Right OrElse mcboView.SelectedIndex < 0 Then Exit Sub
        SelectedItem = Nothing
        mgrdItems.ClearGridHighlights()
        For intRow As Integer = 1 To mgrdItems.RowCount
            Dim rectRow As Rectangle = mgrdItems.GetCellBounds(intRow, 1)
            If e.Y >= rectRow.Top AndAlso e.Y < rectRow.Bottom Then
                mgrdItems.SetSelectedRow(intRow)
                SelectedItem = mgrdItems.GetRowTag(intRow)
            End If
        Next
        If mintView = genmViewCenterView.genmvwCredentials Then RaiseEvent ApplyCredentialSelectionToContextMenus()
        RaiseEvent ShowContextMenu(maryViews(mcboView.SelectedIndex).Popup, mgrdItems.PointToScreen(e.Location))
    End Sub

    Private Sub mgrdItems_SelectionChangedByDoubleClick(intRowNumber As Integer) Handles mgrdItems.SelectionChangedByDoubleClick
        Dim objTask As CTask = TryCast(mgrdItems.GetRowTag(intRowNumber), CTask)
        Dim objProject As CProject = TryCast(mobjProject, CProject)
        If objTask Is Nothing OrElse objProject Is Nothing Then Exit Sub
        objProject.SetCurrentTask(objTask.TaskName, True, False)
        RaiseEvent RefreshProjectView()
    End Sub

    Private mlstImport As CheckedListBox
    Private mobjImportInfo As Dictionary(Of genmViewCenterView, Tuple(Of List(Of Object), List(Of Boolean)))

    ''' <summary>
    ''' The items a project import offers, by view, each with whether it is picked (as FOXProject's
    ''' CProjectImport takes them): set, they are listed to tick; read, the ticks are handed back.
    ''' </summary>
    Public Property ImportInfo As Dictionary(Of genmViewCenterView, Tuple(Of List(Of Object), List(Of Boolean)))
        Get
            Dim intRow As Integer = 0
            If mobjImportInfo Is Nothing Then Return Nothing
            For Each objEntry In mobjImportInfo
                For intItem As Integer = 0 To objEntry.Value.Item1.Count - 1
                    objEntry.Value.Item2(intItem) = mlstImport.GetItemChecked(intRow)
                    intRow += 1
                Next
            Next
            Return mobjImportInfo
        End Get
        Set(value As Dictionary(Of genmViewCenterView, Tuple(Of List(Of Object), List(Of Boolean))))
            mobjImportInfo = value
            If mlstImport Is Nothing Then
                mlstImport = New CheckedListBox With {.Name = "lstImport", .Dock = DockStyle.Fill, .CheckOnClick = True}
                mgrdItems.Visible = False
                mcboView.Visible = False
                Me.Controls.Add(mlstImport)
            End If
            mlstImport.Items.Clear()
            For Each objEntry In value
                For intItem As Integer = 0 To objEntry.Value.Item1.Count - 1
                    mlstImport.Items.Add(objEntry.Key.ToString & ": " & CStr(objEntry.Value.Item1(intItem)), objEntry.Value.Item2(intItem))
                Next
            Next
        End Set
    End Property
End Class

''' <summary>A bar across the top with a message, a "more info" link and a close button.</summary>
Public Class ucNotificationBar
    Inherits ucThemed

    Public Event ClickedMoreInfoLink()
    Public Event NotificationBarClosed()

    Private mlblText As Label

    Public Sub New()
        Me.Height = 32
        mlblText = AddLabel("", 6)
        Dim lnk As New LinkLabel With {.Text = "More info", .AutoSize = True, .Top = 8, .Anchor = AnchorStyles.Top Or AnchorStyles.Right, .Left = Me.Width - 160}
        AddHandler lnk.Click, Sub(s, e) RaiseEvent ClickedMoreInfoLink()
        Me.Controls.Add(lnk)
        Dim lnkClose As New LinkLabel With {.Text = "x", .AutoSize = True, .Top = 8, .Anchor = AnchorStyles.Top Or AnchorStyles.Right, .Left = Me.Width - 20}
        AddHandler lnkClose.Click, Sub(s, e)
                                       Me.Visible = False
                                       RaiseEvent NotificationBarClosed()
                                   End Sub
        Me.Controls.Add(lnkClose)
    End Sub

    Public Property DisplayText As String
        Get
            Return mlblText.Text
        End Get
        Set(value As String)
            mlblText.Text = value
        End Set
    End Property
End Class

''' <summary>The bar that counts down the days left of a trial.</summary>
Public Class ucTrialCountdownBar
    Inherits ucThemed

    Private mlblText As Label

    Public Sub New()
        Me.Height = 28
        mlblText = AddLabel("", 4)
    End Sub

    Public Property DisplayText As String
        Get
            Return mlblText.Text
        End Get
        Set(value As String)
            mlblText.Text = value
        End Set
    End Property
End Class

''' <summary>Says the botflow is not published yet, with a link to publish it.</summary>
Public Class ucUnpublishedBar
    Inherits ucThemed

    Public Event ClickedPublishLink()

    Public Sub New()
        Me.Height = 28
        AddLabel("This botflow is not published.", 4)
        Dim lnk As New LinkLabel With {.Name = "lnkPublish", .Text = "Publish", .AutoSize = True, .Top = 6, .Anchor = AnchorStyles.Top Or AnchorStyles.Right, .Left = Me.Width - 80}
        AddHandler lnk.Click, Sub(s, e) RaiseEvent ClickedPublishLink()
        Me.Controls.Add(lnk)
        lnk.BringToFront()
    End Sub
End Class

''' <summary>The run settings (data, speed) shown from the run bar.</summary>
Public Class ucRunSettingsPanel
    Inherits ucThemed

    Public Event UpdateRunSettingsText(strText As String)
    Public Event OpenData()

    Public Sub New()
        Me.Size = New Size(300, 120)
        AddButton("Open data", 12, 12, Sub(s, e) RaiseEvent OpenData())
    End Sub
End Class

''' <summary>A picture drawn inside a circle (the user's photo).</summary>
Public Class ucRoundedImage
    Inherits UserControl

    Public Property Image As Image

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        If Image Is Nothing Then Exit Sub
        Using objPath As New Drawing2D.GraphicsPath
            objPath.AddEllipse(Me.ClientRectangle)
            e.Graphics.SetClip(objPath)
            e.Graphics.DrawImage(Image, Me.ClientRectangle)
        End Using
    End Sub
End Class
