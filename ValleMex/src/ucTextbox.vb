Imports FOXEnum

''' <summary>
''' A bordered textbox with optional buttons at its right: a dropdown list, a calendar, file or
''' folder browse, spin up/down, an edit lock and custom buttons (GenericButtonClicked). An edit
''' raises TextChanged.
''' </summary>
Public Class ucTextbox
    Inherits UserControl

    ''' <summary>
    ''' Which case of HandleButtonClick a button runs. DropdownFromList, Calendar, BrowseFiles,
    ''' BrowseFolders, Spin and Edit each have their own handling there. None and Custom fall to
    ''' Case Else, which only raises GenericButtonClicked.
    ''' </summary>
    Public Enum genmTextboxButtonTypes
        None = 0
        DropdownFromList = 1
        Calendar = 2
        BrowseFiles = 3
        BrowseFolders = 4
        Spin = 5
        Edit = 6
        Custom = 7
    End Enum

    ''' <summary>
    ''' Raised only from the Case Else branch of HandleButtonClick, that is, for Custom and None
    ''' buttons. It carries the CTextboxButton stored in the clicked Button's Tag, so a handler can
    ''' tell buttons apart by Key.
    ''' </summary>
    Public Event GenericButtonClicked(sender As Object, ByRef objClickedButton As CTextboxButton)

    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses below can forward the inner box's
    ''' TextChanged and MouseDown as this control's own events.
    ''' </summary>
    Private WithEvents mtxtMain As New TextBox
    ''' <summary>
    ''' Holds every added button in one row at the right. AutoSize with WrapContents off makes the
    ''' strip exactly as wide as its buttons.
    ''' </summary>
    Private mpnlButtons As New FlowLayoutPanel
    Private mlstButtons As New List(Of CTextboxButton)
    ''' <summary>
    ''' Set by AddButton_BrowseFiles and read when the OpenFileDialog opens. It is one field for the
    ''' whole control, so a second call replaces the filter for every browse-files button.
    ''' </summary>
    Private mstrFileFilter As String = String.Empty
    ''' <summary>
    ''' The spin click reads these three fields, not the public Spin* properties. AddSpinButtons
    ''' sets all three whenever it adds spin buttons.
    ''' </summary>
    Private mdblSpinMin As Double
    Private mdblSpinMax As Double = Double.MaxValue
    Private mdblSpinStep As Double = 1
    Private mstrEditPrompt As String = String.Empty
    Private mblnLocked As Boolean
    ''' <summary>
    ''' Editable and Locked both feed TextBox.ReadOnly, so each is kept apart and the two are
    ''' combined again on every change.
    ''' </summary>
    Private mblnEditable As Boolean = True

    Public Sub New()
        ' The inner box draws no border of its own, so the rectangle painted in OnPaint is the
        ' only frame.
        mtxtMain.BorderStyle = BorderStyle.None
        mtxtMain.Dock = DockStyle.Fill
        mpnlButtons.Dock = DockStyle.Right
        mpnlButtons.AutoSize = True
        mpnlButtons.WrapContents = False
        mpnlButtons.Margin = New Padding(0)
        ' The 3-pixel padding keeps the docked children inside the frame that OnPaint draws on the
        ' outer pixel.
        Me.Padding = New Padding(3)
        Me.BackColor = Color.White
        ' The textbox is added first, so the panel sits at the back of the z-order. WinForms docks
        ' that control first, so the right-docked strip takes its width before the Fill textbox
        ' takes the rest. Swapping the two Add calls would let the textbox spread under the strip.
        Me.Controls.Add(mtxtMain)
        Me.Controls.Add(mpnlButtons)
    End Sub

#Region " Properties "
    Public Property BlackedOut As Boolean
    Public Property BlackedOutColor As Color
    Public Property BorderColor As Color = Color.Silver
    Public Property BorderThickness As Integer = 1
    Public Property ClearTextOnDropdownSelected As Boolean
    Public Property ControlCore As Object
    Public Property Culture As genmLanguage
    Public Property DropdownItems As List(Of CDropdownItem)
    Public Property DropdownGridContents As ucGrid.structGridContents
    Public Property MainImagelist As ImageList
    Public Property MaxDropdownItems As Integer = 10
    Public Property PlaceholderText As String = String.Empty
    Public Property PlaceholderTextForecolor As Color = Color.Silver
    Public Property RaiseEventTextChangedSettled As Boolean
    Public Property SpinAllowsTokens As Boolean
    Public Property SpinIsDouble As Boolean
    Public Property SpinMaxIncrement As Double = 1
    Public Property SpinMaxValue As Double = 999999
    Public Property SpinMinValue As Double
    Public Property Theme As Object

    ''' <summary>
    ''' Writes go straight to the inner box. That raises its TextChanged, which mtxtMain_TextChanged
    ''' forwards, so text set by a calendar, browse, spin or dropdown pick also raises this
    ''' control's TextChanged.
    ''' </summary>
    Public Overrides Property Text As String
        Get
            Return mtxtMain.Text
        End Get
        Set(value As String)
            mtxtMain.Text = value
        End Set
    End Property

    Public Property Alignment As HorizontalAlignment
        Get
            Return mtxtMain.TextAlign
        End Get
        Set(value As HorizontalAlignment)
            mtxtMain.TextAlign = value
        End Set
    End Property

    Public Property MaxLength As Integer
        Get
            Return mtxtMain.MaxLength
        End Get
        Set(value As Integer)
            mtxtMain.MaxLength = value
        End Set
    End Property

    Public Property Multiline As Boolean
        Get
            Return mtxtMain.Multiline
        End Get
        Set(value As Boolean)
            mtxtMain.Multiline = value
        End Set
    End Property

    Public Property PasswordChar As Char
        Get
            Return mtxtMain.PasswordChar
        End Get
        Set(value As Char)
            mtxtMain.PasswordChar = value
        End Set
    End Property

    Public Property UseSystemPasswordChar As Boolean
        Get
            Return mtxtMain.UseSystemPasswordChar
        End Get
        Set(value As Boolean)
            mtxtMain.UseSystemPasswordChar = value
        End Set
    End Property

    Public Property SelectionStart As Integer
        Get
            Return mtxtMain.SelectionStart
        End Get
        Set(value As Integer)
            mtxtMain.SelectionStart = value
        End Set
    End Property

    Public Property SelectionLength As Integer
        Get
            Return mtxtMain.SelectionLength
        End Get
        Set(value As Integer)
            mtxtMain.SelectionLength = value
        End Set
    End Property

    ''' <summary>False makes the text read-only.</summary>
    Public Property Editable As Boolean
        Get
            Return mblnEditable
        End Get
        Set(value As Boolean)
            mblnEditable = value
            ' ReadOnly is recomputed from both flags, so either flag alone keeps the text
            ' read-only. For example, with Locked False and Editable False the box stays
            ' read-only.
            mtxtMain.ReadOnly = mblnLocked OrElse Not mblnEditable
        End Set
    End Property

    ''' <summary>True makes the text read-only and disables the buttons.</summary>
    Public Property Locked As Boolean
        Get
            Return mblnLocked
        End Get
        Set(value As Boolean)
            mblnLocked = value
            ' Same combined rule as in Editable. Unlocking does not make the text writable while
            ' Editable is False.
            mtxtMain.ReadOnly = mblnLocked OrElse Not mblnEditable
            ' Disabling the panel disables every button in it without touching each button's own
            ' Enabled. Unlocking therefore brings back whatever state each button had before.
            mpnlButtons.Enabled = Not value
        End Set
    End Property
#End Region

#Region " Buttons "
    ''' <summary>
    ''' Stores the wrapper in the Button's Tag so that HandleButtonClick can recover it from the
    ''' sender. List order is the order of adding, which ExecuteClick relies on. Buttons keep a
    ''' fixed width of 24 unless the caller turns on AutoSize, as AddButton_Custom does.
    ''' </summary>
    Private Function AddTextboxButton(strKey As String, venmType As genmTextboxButtonTypes, strText As String) As CTextboxButton
        Dim objButton As New CTextboxButton With {.Key = strKey, .ButtonType = venmType, .Text = strText}
        objButton.Button = New Button With {.Text = strText, .Width = 24, .Height = 20, .Margin = New Padding(1, 0, 0, 0), .FlatStyle = FlatStyle.Flat, .Tag = objButton}
        AddHandler objButton.Button.Click, AddressOf HandleButtonClick
        mlstButtons.Add(objButton)
        mpnlButtons.Controls.Add(objButton.Button)
        Return objButton
    End Function

    Public Sub AddButton(venmType As genmTextboxButtonTypes, Optional blnEnabled As Boolean = True)
        ' The key is the enum name, such as "Calendar". A Calendar button shows "…" and every
        ' other type shows "▾".
        Dim objButton As CTextboxButton = AddTextboxButton(venmType.ToString(), venmType, If(venmType = genmTextboxButtonTypes.Calendar, "…", "▾"))
        objButton.Button.Enabled = blnEnabled
    End Sub

    Public Sub AddButton_Custom(strKey As String, strText As String, Optional blnEnabled As Boolean = True, Optional blnHidden As Boolean = False)
        Dim objButton As CTextboxButton = AddTextboxButton(strKey, genmTextboxButtonTypes.Custom, strText)
        objButton.Button.Enabled = blnEnabled
        objButton.Button.Visible = Not blnHidden
        objButton.Button.AutoSize = True
    End Sub

    Public Sub AddButton_BrowseFiles(blnEnabled As Boolean, strFilter As String, Optional strInitialDirectory As String = "", Optional strTitle As String = "", Optional blnMultiselect As Boolean = False, Optional blnSaveDialog As Boolean = False, Optional intFilterIndex As Integer = 1, Optional intUnused As Integer = 1, Optional strDefaultExt As String = "", Optional strFileName As String = "", Optional blnCheckFileExists As Boolean = False)
        mstrFileFilter = strFilter
        AddTextboxButton(genmTextboxButtonTypes.BrowseFiles.ToString(), genmTextboxButtonTypes.BrowseFiles, "…").Button.Enabled = blnEnabled
    End Sub

    Public Sub AddButton_BrowseFolders(strInitialPath As String, Optional blnEnabled As Boolean = True)
        AddTextboxButton(genmTextboxButtonTypes.BrowseFolders.ToString(), genmTextboxButtonTypes.BrowseFolders, "…").Button.Enabled = blnEnabled
    End Sub

    ''' <summary>Up and down buttons that step the number in the box by dblStep, kept within dblMin..dblMax.</summary>
    Public Sub AddSpinButtons(dblMin As Double, dblMax As Double, dblStep As Double, Optional blnAllowsTokens As Boolean = False, Optional blnUnused1 As Boolean = False, Optional blnUnused2 As Boolean = False)
        mdblSpinMin = dblMin
        mdblSpinMax = dblMax
        mdblSpinStep = dblStep
        SpinAllowsTokens = blnAllowsTokens
        ' Both spin buttons share the Spin type. Only the keys "SPINUP" and "SPINDOWN" tell
        ' HandleButtonClick which direction to step.
        AddTextboxButton("SPINUP", genmTextboxButtonTypes.Spin, "▴")
        AddTextboxButton("SPINDOWN", genmTextboxButtonTypes.Spin, "▾")
    End Sub

    ''' <summary>Locks the text behind an edit button; the button asks strPrompt first and unlocks on Yes.</summary>
    Public Sub AddEditButton(blnLocked As Boolean, strPrompt As String, Optional blnEnabled As Boolean = True)
        mstrEditPrompt = strPrompt
        ' Passing blnLocked True sets Editable to False, so the text is read-only until the prompt
        ' is answered Yes. Locked is not changed, so the edit button itself stays clickable.
        Editable = Not blnLocked
        AddTextboxButton(genmTextboxButtonTypes.Edit.ToString(), genmTextboxButtonTypes.Edit, "✎").Button.Enabled = blnEnabled
    End Sub

    Public Sub SetMultilineProperties(blnMultiline As Boolean, blnWordWrap As Boolean)
        mtxtMain.Multiline = blnMultiline
        mtxtMain.WordWrap = blnWordWrap
        ' A vertical scrollbar is shown only when the box is multiline.
        mtxtMain.ScrollBars = If(blnMultiline, ScrollBars.Vertical, ScrollBars.None)
    End Sub

    Public Sub ScrollToCaret()
        mtxtMain.ScrollToCaret()
    End Sub

    ''' <summary>Acts as a click on the first button.</summary>
    Public Sub ExecuteClick(sender As Object, e As EventArgs)
        ' Runs whichever button was added first, for example the dropdown. The sender passed in is
        ' ignored, and the call does nothing when no button has been added.
        If mlstButtons.Count > 0 Then Call HandleButtonClick(mlstButtons(0).Button, e)
    End Sub

    Private Sub HandleButtonClick(sender As Object, e As EventArgs)
        ' Relies on the Tag set in AddTextboxButton. If that Tag is replaced, this cast throws.
        Dim objButton As CTextboxButton = DirectCast(DirectCast(sender, Button).Tag, CTextboxButton)
        Select Case objButton.ButtonType
            Case genmTextboxButtonTypes.DropdownFromList
                Call ShowDropdown()
            Case genmTextboxButtonTypes.Calendar
                ' A new calendar is hosted in a ToolStripDropDown each time and shown just under
                ' the control (y = Me.Height). Picking a date writes it in the current culture's
                ' short date form and closes the popup.
                Dim objCalendar As New MonthCalendar With {.MaxSelectionCount = 1}
                Dim objDropdown As New ToolStripDropDown
                objDropdown.Items.Add(New ToolStripControlHost(objCalendar))
                AddHandler objCalendar.DateSelected, Sub(s, ev)
                                                         Me.Text = ev.Start.ToShortDateString()
                                                         objDropdown.Close()
                                                     End Sub
                objDropdown.Show(Me, 0, Me.Height)
            Case genmTextboxButtonTypes.BrowseFiles
                Using objDialog As New OpenFileDialog With {.Filter = mstrFileFilter}
                    ' Cancelling leaves the text unchanged. Using disposes the dialog either way.
                    If objDialog.ShowDialog(Me) = DialogResult.OK Then Me.Text = objDialog.FileName
                End Using
            Case genmTextboxButtonTypes.BrowseFolders
                Using objDialog As New FolderBrowserDialog
                    If objDialog.ShowDialog(Me) = DialogResult.OK Then Me.Text = objDialog.SelectedPath
                End Using
            Case genmTextboxButtonTypes.Spin
                Dim dblValue As Double
                ' A failed parse leaves dblValue at 0, so text that is not a number steps from 0;
                ' "abc" with step 1 and Up gives "1". Parsing and ToString both use the current
                ' culture.
                Double.TryParse(Me.Text, dblValue)
                dblValue += If(objButton.Key = "SPINUP", mdblSpinStep, -mdblSpinStep)
                ' Clamps into min..max. With min 0, max 10 and step 3: "9" Up gives 12, which Min
                ' makes 10. "1" Down gives -2, which Max makes 0.
                Me.Text = Math.Max(mdblSpinMin, Math.Min(mdblSpinMax, dblValue)).ToString()
            Case genmTextboxButtonTypes.Edit
                ' Yes sets only Editable. If Locked is True the text stays read-only.
                If MsgBox(mstrEditPrompt, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then Editable = True
            Case Else
                RaiseEvent GenericButtonClicked(Me, objButton)
        End Select
    End Sub

    ''' <summary>Lists DropdownItems, or else the first column of DropdownGridContents; a pick sets the text.</summary>
    Private Sub ShowDropdown()
        ' A new menu is built on each click. DropdownItems wins when it is set; otherwise the
        ' first cell of each grid row is listed, and rows with no cells are skipped. Grid items
        ' get no Tag.
        Dim objMenu As New ContextMenuStrip
        If DropdownItems IsNot Nothing Then
            For Each objItem As CDropdownItem In DropdownItems
                Dim objMenuItem As ToolStripItem = objMenu.Items.Add(objItem.Text)
                objMenuItem.Tag = objItem
            Next
        ElseIf DropdownGridContents.lstRows IsNot Nothing Then
            For Each objRow As ucGrid.CGridRow In DropdownGridContents.lstRows
                If objRow.Cells.Count > 0 Then objMenu.Items.Add(objRow.Cells(0).Text)
            Next
        End If
        AddHandler objMenu.ItemClicked, Sub(s, ev)
                                            ' Only list items carry a CDropdownItem Tag. Comparing
                                            ' by reference marks exactly the picked item Selected
                                            ' and clears the flag on all the others.
                                            If TypeOf ev.ClickedItem.Tag Is CDropdownItem AndAlso DropdownItems IsNot Nothing Then
                                                For Each objItem As CDropdownItem In DropdownItems
                                                    objItem.Selected = objItem Is ev.ClickedItem.Tag
                                                Next
                                            End If
                                            ' The menu item's text becomes the box text for both
                                            ' list and grid picks.
                                            Me.Text = ev.ClickedItem.Text
                                        End Sub
        objMenu.Show(Me, 0, Me.Height)
    End Sub
#End Region

    Private Sub mtxtMain_TextChanged(sender As Object, e As EventArgs) Handles mtxtMain.TextChanged
        ' Re-raises the inner box's change as this control's TextChanged, so subscribers hear
        ' keystrokes as well as programmatic sets.
        Me.OnTextChanged(e)
    End Sub

    Private Sub mtxtMain_MouseDown(sender As Object, e As MouseEventArgs) Handles mtxtMain.MouseDown
        ' Forwards the inner box's mouse-down, which would otherwise never reach handlers of this
        ' control.
        Me.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        If BorderThickness > 0 Then
            Using objPen As New Pen(BorderColor, BorderThickness)
                ' Width-1 and Height-1 keep the last row and column of the rectangle on the
                ' control, because DrawRectangle includes its end pixels.
                e.Graphics.DrawRectangle(objPen, 0, 0, Me.Width - 1, Me.Height - 1)
            End Using
        End If
    End Sub
End Class
