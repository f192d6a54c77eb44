Imports FOXEnum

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

''' <summary>The builder's tool bar (recorder and diagnostics).</summary>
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

''' <summary>The run bar: pause, resume and the run settings.</summary>
Public Class ucRunBar
    Inherits ucThemed

    Public Event BotPaused()
    Public Event BotResumed()
    Public Event HideRunSettingsPanel()
    Public Event ResetInfoPanelStats()
    Public Event ShowRunSettingsPanel()
    Public Event UpdateRunSettingsPanelAfterDatabaseChange()
End Class

''' <summary>The task editor: the actions of TaskToDisplay.</summary>
Public Class ucTaskEditor
    Inherits ucThemed

    Public Event MenuButtonClicked(ptLocation As Point)
    Public Event SelectionChanged()
    Public Event ShowContextMenu(ptLocation As Point)
    Public Event StartActionSearch()

    Public Property ActiveAction As genmAction
    Public Property DrawHighlight As Boolean
    Public Property FullSpeedLock As Boolean
    Public Property ShowMenuButton As Boolean
    Public Property ShowingTaskRecording As Boolean
    ''' <summary>The task shown (FOXProject's CTask), late-bound.</summary>
    Public Property TaskToDisplay As Object
    ''' <summary>The selected actions' indexes in TaskToDisplay (from 1), for the Edit menu.</summary>
    Public Property SelectedActionsIndexes As New List(Of Integer)
End Class

''' <summary>The items view of a project (tasks, credentials, connections...).</summary>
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
    Public Property Project As Object
    Public Property ProjectBar As ucProjectBar
    Public Property ShowMenuButton As Boolean
    ''' <summary>The item selected in the view (a task, credential, connection...), for its popups.</summary>
    Public Property SelectedItem As Object
    ''' <summary>The view shown, the project bar's view number.</summary>
    Public Property View As Integer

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
