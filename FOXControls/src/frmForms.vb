''' <summary>Edits an image or a user's photo in a picture box.</summary>
Public Class frmImageEditor
    Inherits Form

    Public Enum menmImageEditorMode
        View = 0
        Edit = 1
        Spray = 2
    End Enum

    ''' <summary>
    ''' The picture box fills the form and zooms its image to fit.
    ''' </summary>
    Public ReadOnly Property MyPicturebox As New PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom}
    Public Property ControlCore As Object
    Public Property TargetImages As Object
    Public Property Win32Helper As Object
    Public Property CurrentUser As Object
    Public Property ParentHandle As IntPtr
    Public Property Mode As menmImageEditorMode

    Public Sub New()
        Me.Text = "Image Editor"
        Me.Size = New Size(480, 360)
        Me.Controls.Add(MyPicturebox)
    End Sub
End Class

''' <summary>Says that this version of the program may not run, shown inside the activation panel.</summary>
Public Class frmMsg_UnauthorizedVersion
    Inherits Form

    Private mlblMessage As New Label With {.Dock = DockStyle.Fill, .Font = New Font("Segoe UI", 11)}
    Private mobjCurrentVersionInfo As FOXClientLicense.CVersionInfo
    Private mobjLastAllowedVersionInfo As FOXClientLicense.CVersionInfo

    Public Sub New()
        ' Not a top-level window, so it can be placed inside another control such as the
        ' activation panel; it also has no border.
        Me.TopLevel = False
        Me.FormBorderStyle = FormBorderStyle.None
        Me.Size = New Size(420, 200)
        Me.Controls.Add(mlblMessage)
    End Sub

    Public Property CurrentVersionInfo As FOXClientLicense.CVersionInfo
        Get
            Return mobjCurrentVersionInfo
        End Get
        Set(value As FOXClientLicense.CVersionInfo)
            mobjCurrentVersionInfo = value
            ' Each setter rebuilds the message, so the two may be set in either order; until both
            ' are set, the missing one shows as "?".
            Call ShowMessage()
        End Set
    End Property

    Public Property LastAllowedOfficialVersionInfo As FOXClientLicense.CVersionInfo
        Get
            Return mobjLastAllowedVersionInfo
        End Get
        Set(value As FOXClientLicense.CVersionInfo)
            mobjLastAllowedVersionInfo = value
            Call ShowMessage()
        End Set
    End Property

    Private Sub ShowMessage()
        mlblMessage.Text = "This version (" & VersionText(mobjCurrentVersionInfo) & ") is not authorized for your licence. The last version allowed is " &
                           VersionText(mobjLastAllowedVersionInfo) & "."
    End Sub

    Private Shared Function VersionText(objInfo As FOXClientLicense.CVersionInfo) As String
        If objInfo Is Nothing Then Return "?"
        ' Joins the three parts with dots: 2, 5 and 1 give "2.5.1".
        Return objInfo.MajorVersion & "." & objInfo.MinorVersion & "." & objInfo.RevisionVersion
    End Function
End Class

''' <summary>The window that listens for messages to the bot.</summary>
Public Class frmMsgListener
    Inherits Form
End Class

''' <summary>
''' The mouse recorder's window: between Start and Stop it samples the pointer as Mono reads it
''' from the display (off this window) and records its moves and button presses and releases as
''' mouse events; Stop hands them on through Recorded.
''' </summary>
Public Class frmMouseRoutine
    Inherits Form

    Public Event Recorded(colMouseEvents As ValraRa.CMouseEvents)

    ''' <summary>
    ''' Table used by tmrSample_Tick: each mouse button with the events recorded when it goes down
    ''' and when it comes up.
    ''' </summary>
    Private Shared ReadOnly maryButtons As (Button As MouseButtons, Down As genmMouseButtonEvent, Up As genmMouseButtonEvent)() = {
        (MouseButtons.Left, genmMouseButtonEvent.LeftButtonDown, genmMouseButtonEvent.LeftButtonUp),
        (MouseButtons.Right, genmMouseButtonEvent.RightButtonDown, genmMouseButtonEvent.RightButtonUp),
        (MouseButtons.Middle, genmMouseButtonEvent.MiddleButtonDown, genmMouseButtonEvent.MiddleButtonUp)}
    Private WithEvents btnStart As New Button With {.Name = "btnStart", .Text = "Start", .Location = New Point(8, 8)}
    Private WithEvents btnStop As New Button With {.Name = "btnStop", .Text = "Stop", .Location = New Point(90, 8), .Enabled = False}
    Private lblCount As New Label With {.Name = "lblCount", .Location = New Point(8, 40), .AutoSize = True, .Text = "0 mouse events"}
    ''' <summary>
    ''' The timer ticks on the UI thread every 20 ms, up to 50 samples a second; only the pointer's
    ''' state at each tick is recorded, not the path between ticks.
    ''' </summary>
    Private WithEvents tmrSample As New Timer With {.Interval = 20}
    Private mcolMouseEvents As ValraRa.CMouseEvents
    Private mptLast As Point
    Private menmLastButtons As MouseButtons

    Public Sub New()
        Me.ClientSize = New Size(180, 64)
        Me.Controls.AddRange({btnStart, btnStop, lblCount})
    End Sub

    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        mcolMouseEvents = New ValraRa.CMouseEvents
        ' A start point no real pointer position matches, so the first sample outside the window
        ' always records a move.
        mptLast = New Point(Integer.MinValue, Integer.MinValue)
        menmLastButtons = MouseButtons.None
        btnStart.Enabled = False
        btnStop.Enabled = True
        tmrSample.Start()
    End Sub

    Private Sub tmrSample_Tick(sender As Object, e As EventArgs) Handles tmrSample.Tick
        Dim ptNow As Point = Control.MousePosition
        Dim enmButtons As MouseButtons = Control.MouseButtons
        ' While the pointer is over this window the sample is dropped without updating the last
        ' position and buttons, so the first sample outside records a move and any button change
        ' made inside.
        If Bounds.Contains(ptNow) Then Return
        ' The move is recorded before any button change at the same point.
        If ptNow <> mptLast Then AddMouseEvent(genmMouseButtonEvent.MouseMove, ptNow)
        For Each objButton In maryButtons
            ' Only this button's bit is compared: last None and now Left gives LeftButtonDown, and
            ' releasing Left and Right together gives two up events.
            If (enmButtons And objButton.Button) <> (menmLastButtons And objButton.Button) Then
                AddMouseEvent(If((enmButtons And objButton.Button) <> 0, objButton.Down, objButton.Up), ptNow)
            End If
        Next
        mptLast = ptNow
        menmLastButtons = enmButtons
    End Sub

    Private Sub AddMouseEvent(enmEvent As genmMouseButtonEvent, ptAt As Point)
        mcolMouseEvents.Add(New ValraRa.CMouseEvent(Nothing, enmEvent, ptAt.X, ptAt.Y))
        lblCount.Text = mcolMouseEvents.Count & " mouse events"
    End Sub

    Private Sub btnStop_Click(sender As Object, e As EventArgs) Handles btnStop.Click
        tmrSample.Stop()
        btnStart.Enabled = True
        btnStop.Enabled = False
        ' Start makes a new collection, so the one handed on here is not added to by a later
        ' recording.
        RaiseEvent Recorded(mcolMouseEvents)
    End Sub
End Class

''' <summary>The small window of a bot run from the hub.</summary>
Public Class frmRunRemote_Tiny
    Inherits Form
End Class
