Imports ValleMex

''' <summary>
''' Lays out a dialog in sections of labelled cells (textboxes, combos, checkboxes, grids, buttons)
''' over a bottom button bar, and hands the events of its controls on with the control's key.
''' </summary>
Public Class CFormLayoutEngine
    Implements IDisposable

    ''' <summary>
    ''' Many names share one value: Help, BUTTON_HELP and Button1 are all 1, and OK, FINISH and
    ''' Button2 are all 2. The bar keys its buttons by the number, which is the same for every
    ''' alias, so aliases never make separate buttons.
    ''' </summary>
    Public Enum menmButtonBarButton
        None = 0
        Help = 1
        HelpButton = 1
        BUTTON_HELP = 1
        Button1 = 1
        gsBBobjHelp = 1
        zzmButtonHelp = 1
        genmButtonBarButton_Help = 1
        OK = 2
        OKButton = 2
        BUTTON_OK = 2
        Button2 = 2
        FINISH = 2
        gsBBobjOk = 2
        zzmButtonOK = 2
        mctlButtonBarButtoncmdOK = 2
        genmButtonBarButton_OK = 2
        Cancel = 3
        CancelButton = 3
        BUTTON_CANCEL = 3
        Button3 = 3
        gsBBobjCancel = 3
        zzmButtonCancel = 3
        mctlButtonBarButtoncmdCancel = 3
        genmButtonBarButton_Cancel = 3
        Close = 4
    End Enum

    ''' <summary>
    ''' Help_Close, Msg_Help_Cancel_Btns and Cancel have one name each. AddBottomButtonBar gives
    ''' Cancel (4), and any value it does not list, a single Cancel button.
    ''' </summary>
    Public Enum menmButtonBarButtonCombo
        OKCancelHelp = 0
        HelpOKCancel = 0
        OK_Cancel_Help = 0
        _OK_CANCEL_HELP = 0
        genmButtonBarButtonCombo_OKCancelHelp = 0
        OKCancel = 1
        mctlButtonBarButtonCombo_OkCancel = 1
        zzmOKCancel = 1
        Help_Close = 2
        Msg_Help_Cancel_Btns = 3
        Cancel = 4
    End Enum

    ''' <summary>
    ''' Raised from the bar's ItemClicked with the item key turned back into the enum, e.g. key "3"
    ''' gives Cancel.
    ''' </summary>
    Public Event ButtonBarButtonClick(venmButton As menmButtonBarButton, rectItemLoc As Rectangle)
    ''' <summary>
    ''' Each control event carries the key the control was registered under, so one handler can
    ''' serve every control of a kind. A control added without a key still raises these events, with
    ''' an empty or Nothing key.
    ''' </summary>
    Public Event ButtonClicked(ByRef objSender As ccButton, e As EventArgs, strKey As String)
    Public Event ComboSelectionChanged(ByRef objSender As ccCombo, strKey As String)
    Public Event CheckboxCheckedChanged(ByRef objSender As ccCheckbox, e As EventArgs, strKey As String)
    Public Event TextboxGenericButtonClicked(ByRef sender As ucTextbox, ByRef objClickedButton As CTextboxButton, strKey As String)
    Public Event TextboxTextChanged(ByRef objSender As ucTextbox, e As EventArgs, strKey As String)

    ''' <summary>
    ''' This is the gap around the sections, between them and before the notes box; the notes box is
    ''' always laid out 80 high.
    ''' </summary>
    Private Const mintMARGIN As Integer = 12
    Private Const mintNOTES_HEIGHT As Integer = 80

    Private mlstSections As New List(Of CLayoutSection)
    ''' <summary>
    ''' Both maps ignore case, so "Name" and "NAME" reach the same control; registering a key again
    ''' replaces its control and its cell.
    ''' </summary>
    Private mdicControls As New Dictionary(Of String, Control)(StringComparer.OrdinalIgnoreCase)
    Private mdicCells As New Dictionary(Of String, CLayoutCell)(StringComparer.OrdinalIgnoreCase)
    Private mpnlMain As Panel
    Private mtxtNotes As ucTextbox
    Private mobjButtonBar As CLayoutButtonBar
    Private mctlHost As Control
    ''' <summary>
    ''' While this is False, RefreshDisplay returns at once; setting Redraw back to True lays out
    ''' once, so many changes cost a single layout.
    ''' </summary>
    Private mblnRedraw As Boolean = True

    ''' <summary>The session or control core (theme, image list, strings), late-bound.</summary>
    Public Property ControlCore As Object
    ''' <summary>
    ''' ThemeOf uses ControlCore and falls back to Session only when ControlCore is Nothing.
    ''' </summary>
    Public Property Session As Object

    Public ReadOnly Property BottomButtonBar As CLayoutButtonBar
        Get
            Return mobjButtonBar
        End Get
    End Property

    Public ReadOnly Property SectionsList As List(Of CLayoutSection)
        Get
            Return mlstSections
        End Get
    End Property

    ''' <summary>The section with this key, or Nothing.</summary>
    Public ReadOnly Property Sections(strKey As String) As CLayoutSection
        Get
            ' AddSection does not check keys, so when two sections share a key, the default empty
            ' key included, the first one added is returned.
            Return mlstSections.FirstOrDefault(Function(o) String.Equals(o.Key, strKey, StringComparison.OrdinalIgnoreCase))
        End Get
    End Property

    ''' <summary>The control added under this key (textbox, combo, checkbox, label, grid, button), or Nothing.</summary>
    Public ReadOnly Property Control(strKey As String) As Object
        Get
            Dim ctl As Control = Nothing
            ' A Nothing key is answered here, since a Dictionary throws on a null key.
            If strKey IsNot Nothing Then mdicControls.TryGetValue(strKey, ctl)
            Return ctl
        End Get
    End Property

    ''' <summary>The cell holding the control with this key, or Nothing.</summary>
    Public Function CellFromControl(strKey As String) As CLayoutCell
        Dim objCell As CLayoutCell = Nothing
        If strKey IsNot Nothing Then mdicCells.TryGetValue(strKey, objCell)
        Return objCell
    End Function

    Public Property Redraw As Boolean
        Get
            Return mblnRedraw
        End Get
        Set(value As Boolean)
            mblnRedraw = value
            ' Setting False only stops layouts; nothing is redrawn until Redraw is set True again.
            If value Then Call RefreshDisplay()
        End Set
    End Property

    Public Property NotesText As String
        Get
            ' Without AddNotesField this reads as empty, and setting it is ignored.
            If mtxtNotes Is Nothing Then Return String.Empty
            Return mtxtNotes.Text
        End Get
        Set(value As String)
            If mtxtNotes IsNot Nothing Then mtxtNotes.Text = value
        End Set
    End Property

    Public Function AddSection(Optional strKey As String = "", Optional intColumns As Integer = 1) As CLayoutSection
        ' Columns below 1 become 1, e.g. AddSection("x", 0) gives a one-column section.
        Dim objSection As New CLayoutSection(Me, strKey, Math.Max(1, intColumns))
        mlstSections.Add(objSection)
        Return objSection
    End Function

    ''' <summary>A multi-line notes box under the sections; NotesText reads and sets it.</summary>
    Public Sub AddNotesField(Optional blnVisible As Boolean = True)
        ' The box is placed on the form only by Display, so a box added after Display appears at
        ' the next Display call.
        mtxtNotes = New ucTextbox With {.Multiline = True, .Height = mintNOTES_HEIGHT, .Visible = blnVisible, .PlaceholderText = "Notes"}
        Call ApplyTheme(mtxtNotes)
    End Sub

    Public Sub AddBottomButtonBar(Optional venmCombo As menmButtonBarButtonCombo = menmButtonBarButtonCombo.OKCancelHelp, Optional blnOKIsAccept As Boolean = False)
        Dim lstButtons As New List(Of menmButtonBarButton)

        Select Case venmCombo
            Case menmButtonBarButtonCombo.OKCancelHelp
                ' The order of lstButtons is the order the buttons are added to the bar: Help, OK,
                ' Cancel for the default combo.
                lstButtons.AddRange({menmButtonBarButton.Help, menmButtonBarButton.OK, menmButtonBarButton.Cancel})
            Case menmButtonBarButtonCombo.OKCancel
                lstButtons.AddRange({menmButtonBarButton.OK, menmButtonBarButton.Cancel})
            Case menmButtonBarButtonCombo.Help_Close
                lstButtons.AddRange({menmButtonBarButton.Help, menmButtonBarButton.Close})
            Case menmButtonBarButtonCombo.Msg_Help_Cancel_Btns
                lstButtons.AddRange({menmButtonBarButton.Help, menmButtonBarButton.Cancel})
            Case Else
                lstButtons.Add(menmButtonBarButton.Cancel)
        End Select

        ' With no theme from ControlCore or Session, the bar keeps its default back colour.
        mobjButtonBar = New CLayoutButtonBar With {.Dock = DockStyle.Bottom, .Theme = ThemeOf()}
        If ThemeOf() IsNot Nothing Then mobjButtonBar.BackColor = ThemeOf().ButtonBarBackcolor
        For Each enmButton As menmButtonBarButton In lstButtons
            ' The key is the button's number as text, e.g. OK gives "2", which
            ' ButtonBar_ItemClicked turns back into the enum. Only OK is marked as accept, and
            ' only when blnOKIsAccept is True.
            mobjButtonBar.AddItem(CStr(CInt(enmButton)), ccButtonBar.genmButtonBarItemType.TYPICAL_BUTTON, "", ButtonText(enmButton), enmButton,
                                  blnAccept:=(blnOKIsAccept AndAlso enmButton = menmButtonBarButton.OK))
        Next
        AddHandler mobjButtonBar.ItemClicked, AddressOf ButtonBar_ItemClicked
    End Sub

    ''' <summary>Places the sections, the notes and the button bar on ctlHost (a form or panel).</summary>
    Public Sub Display(ctlHost As Control)
        mctlHost = ctlHost
        ' The main panel is made once and kept, so the Resize handler is attached only once even
        ' when Display runs again.
        If mpnlMain Is Nothing Then
            mpnlMain = New Panel With {.Dock = DockStyle.Fill, .AutoScroll = True}
            AddHandler mpnlMain.Resize, Sub(s, e) RefreshDisplay()
        End If
        If ThemeOf() IsNot Nothing Then mpnlMain.BackColor = ThemeOf().FormBackcolor
        For Each objSection As CLayoutSection In mlstSections
            ' The parent checks let Display run again without adding a section or the notes box
            ' twice; sections added since the last call are placed too.
            If objSection.RealSectionPanel.Parent IsNot mpnlMain Then mpnlMain.Controls.Add(objSection.RealSectionPanel)
        Next
        If mtxtNotes IsNot Nothing AndAlso mtxtNotes.Parent IsNot mpnlMain Then mpnlMain.Controls.Add(mtxtNotes)
        ctlHost.Controls.Add(mpnlMain)
        If mobjButtonBar IsNot Nothing Then ctlHost.Controls.Add(mobjButtonBar)
        ' Docking is applied from the back of the z-order forward, so bringing the Fill panel to
        ' the front lets the bottom bar take its strip first and the panel fill what is left.
        mpnlMain.BringToFront()
        Call RefreshDisplay()
    End Sub

    ''' <summary>Lays out again: sections top-down, their columns side by side, hidden cells left out.</summary>
    Public Sub RefreshDisplay()
        Dim intTop As Integer = mintMARGIN
        Dim intWidth As Integer

        If mpnlMain Is Nothing OrElse Not mblnRedraw Then Exit Sub
        ' The width is the client width less both margins, but at least 200: a 500-wide panel
        ' gives 476, while a 150-wide one still gives 200.
        intWidth = Math.Max(200, mpnlMain.ClientSize.Width - 2 * mintMARGIN)
        For Each objSection As CLayoutSection In mlstSections
            ' Hidden sections take no space, and no margin is added for them.
            If Not objSection.RealSectionPanel.Visible Then Continue For
            ' Arrange gets the width and answers the section's height, which sets the panel's
            ' bounds; the next section starts 12 below it. For example, heights 100 and 60 put the
            ' sections at 12 and 124 and the notes at 196.
            objSection.RealSectionPanel.SetBounds(mintMARGIN, intTop, intWidth, objSection.Arrange(intWidth))
            intTop += objSection.RealSectionPanel.Height + mintMARGIN
        Next
        ' The notes box goes under the last visible section, at full width.
        If mtxtNotes IsNot Nothing AndAlso mtxtNotes.Visible Then mtxtNotes.SetBounds(mintMARGIN, intTop, intWidth, mintNOTES_HEIGHT)
    End Sub

    ''' <summary>Shows or hides the cell that holds the control with this key, and lays out again.</summary>
    Public Sub SetCellVisibility(strKey As String, blnVisible As Boolean)
        Dim objCell As CLayoutCell = CellFromControl(strKey)
        ' A key with no cell, whether unknown or empty, does nothing.
        If objCell IsNot Nothing Then objCell.SetVisiblity(blnVisible)
    End Sub

    ''' <summary>Takes every section, the notes and the button bar off the host, so the layout can be built again.</summary>
    Public Sub Reset()
        If mpnlMain IsNot Nothing Then
            ' Clearing the panel only takes the section panels off it; they are not disposed.
            mpnlMain.Controls.Clear()
            If mpnlMain.Parent IsNot Nothing Then mpnlMain.Parent.Controls.Remove(mpnlMain)
        End If
        If mobjButtonBar IsNot Nothing AndAlso mobjButtonBar.Parent IsNot Nothing Then mobjButtonBar.Parent.Controls.Remove(mobjButtonBar)
        ' mpnlMain is kept, so a later Display reuses it with its single Resize handler.
        mlstSections.Clear()
        mdicControls.Clear()
        mdicCells.Clear()
        mtxtNotes = Nothing
        mobjButtonBar = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Reset runs first, so the section panels are already off mpnlMain and are not disposed
        ' along with it.
        Call Reset()
        If mpnlMain IsNot Nothing Then mpnlMain.Dispose()
        mpnlMain = Nothing
    End Sub

    Friend Function ThemeOf() As FOXThemes.CTheme
        Dim objCore As Object = If(ControlCore, Session)
        If objCore Is Nothing Then Return Nothing
        Try
            ' Theme is read late-bound: a core without that member lands in Catch, and a value
            ' that is not a CTheme gives Nothing through TryCast, so callers only check for
            ' Nothing.
            Return TryCast(objCore.Theme, FOXThemes.CTheme)
        Catch
            Return Nothing
        End Try
    End Function

    Friend Sub ApplyTheme(ctl As Control)
        Dim objTheme As FOXThemes.CTheme = ThemeOf()
        If objTheme Is Nothing Then Exit Sub
        If TypeOf ctl Is Label Then
            ctl.ForeColor = objTheme.LabelForecolor
        ElseIf TypeOf ctl Is ucTextbox Then
            DirectCast(ctl, ucTextbox).Theme = objTheme
            ctl.BackColor = objTheme.TextboxBackcolor_Enabled
            ctl.ForeColor = objTheme.TextboxForecolor_Enabled
        Else
            Try
                ' Any other control gets the theme late-bound; one without a settable Theme member
                ' is left as it is.
                CObj(ctl).Theme = objTheme
            Catch
            End Try
        End If
    End Sub

    ''' <summary>Keeps ctl under strKey in objCell and hands its events on.</summary>
    Friend Sub Register(strKey As String, ctl As Control, objCell As CLayoutCell)
        ' An empty key is not stored, so Control and CellFromControl cannot find the control, but
        ' it is still themed and its events are still raised.
        If Not String.IsNullOrEmpty(strKey) Then
            mdicControls(strKey) = ctl
            mdicCells(strKey) = objCell
        End If
        Call ApplyTheme(ctl)
        If TypeOf ctl Is ucTextbox Then
            ' Each lambda captures strKey, so the event reports the key this control was
            ' registered with, not a later one.
            AddHandler DirectCast(ctl, ucTextbox).TextChanged, Sub(s, e)
                                                                   Dim txt As ucTextbox = DirectCast(s, ucTextbox)
                                                                   RaiseEvent TextboxTextChanged(txt, e, strKey)
                                                               End Sub
            AddHandler DirectCast(ctl, ucTextbox).GenericButtonClicked, Sub(s As Object, ByRef btn As CTextboxButton)
                                                                            Dim txt As ucTextbox = DirectCast(s, ucTextbox)
                                                                            RaiseEvent TextboxGenericButtonClicked(txt, btn, strKey)
                                                                        End Sub
        ElseIf TypeOf ctl Is ccCombo Then
            AddHandler DirectCast(ctl, ccCombo).SelectionChanged, Sub(s, e)
                                                                      Dim cbo As ccCombo = DirectCast(s, ccCombo)
                                                                      RaiseEvent ComboSelectionChanged(cbo, strKey)
                                                                  End Sub
        ElseIf TypeOf ctl Is ccCheckbox Then
            AddHandler DirectCast(ctl, ccCheckbox).CheckedChanged, Sub(s, e)
                                                                       Dim chk As ccCheckbox = DirectCast(s, ccCheckbox)
                                                                       RaiseEvent CheckboxCheckedChanged(chk, e, strKey)
                                                                   End Sub
        ElseIf TypeOf ctl Is ccButton Then
            ' Buttons are wired through the plain Click event, and the sender is cast back to
            ' ccButton.
            AddHandler ctl.Click, Sub(s, e)
                                      Dim btn As ccButton = DirectCast(s, ccButton)
                                      RaiseEvent ButtonClicked(btn, e, strKey)
                                  End Sub
        End If
    End Sub

    Private Sub ButtonBar_ItemClicked(venmItemType As ccButtonBar.genmButtonBarItemType, strKey As String, rectItemLoc As Rectangle)
        ' CInt works because AddBottomButtonBar keyed every item with a number; a key that is not
        ' a number would throw here.
        RaiseEvent ButtonBarButtonClick(CType(CInt(strKey), menmButtonBarButton), rectItemLoc)
    End Sub

    Private Function ButtonText(venmButton As menmButtonBarButton) As String
        Select Case venmButton
            Case menmButtonBarButton.Help : Return "Help"
            Case menmButtonBarButton.OK : Return "OK"
            Case menmButtonBarButton.Cancel : Return "Cancel"
            Case Else : Return "Close"
        End Select
    End Function

End Class

''' <summary>The bottom button bar of a layout: its buttons are keyed by their menmButtonBarButton number.</summary>
Public Class CLayoutButtonBar
    Inherits ccButtonBar

    ''' <summary>
    ''' These are the wrappers made by ButtonBarItem, kept so that HotKeys set on one are still
    ''' there on later calls.
    ''' </summary>
    Private mdicItems As New Dictionary(Of String, CLayoutButtonBarItem)

    ''' <summary>The item of this button (its number, as text or enum), or Nothing.</summary>
    Public ReadOnly Property ButtonBarItem(strKey As String) As CLayoutButtonBarItem
        Get
            Dim objItem As CLayoutButtonBarItem = Nothing
            ' When the bar has no item under strKey, nothing is wrapped or cached.
            If Me.Item(strKey) Is Nothing Then Return Nothing
            If Not mdicItems.TryGetValue(strKey, objItem) Then
                objItem = New CLayoutButtonBarItem(Me.Item(strKey))
                mdicItems(strKey) = objItem
            End If
            Return objItem
        End Get
    End Property

    ''' <summary>Clicks the enabled, visible button whose HotKeys match keyData; True when one did.</summary>
    Public Function HandleHotkeys(keyData As Keys) As Boolean
        ' Only items fetched at least once through ButtonBarItem are in mdicItems, so a button
        ' never asked for is never clicked by a hot key; the first match wins.
        For Each objItem As CLayoutButtonBarItem In mdicItems.Values
            ' KeyData includes the modifiers, so Ctrl+S does not match S.
            If objItem.HotKeys IsNot Nothing AndAlso objItem.HotKeys.KeyData = keyData AndAlso objItem.Button.Enabled AndAlso objItem.Button.Visible Then
                objItem.Button.PerformClick()
                Return True
            End If
        Next
        Return False
    End Function
End Class

Public Class CLayoutButtonBarItem
    ''' <summary>
    ''' Set once by the Friend constructor, so only this assembly and FOXControls.Tests can make an
    ''' item.
    ''' </summary>
    Public ReadOnly Property Button As ccButton
    Public Property HotKeys As KeyEventArgs

    Friend Sub New(btn As ccButton)
        Button = btn
    End Sub
End Class
