Imports FOXEnum

''' <summary>A startup message with a Close button; Close is raised when it is pressed.</summary>
Public Class ucStartupMsg_MsgWithClose
    Inherits ucThemed

    Public Event Close()

    Private mlblMessage As Label
    Friend btnClose As ValleMex.ccButton

    Public Sub New()
        Me.Size = New Size(420, 200)
        ' The third argument is the font size, not a left position: the label sits at top 20 in an
        ' 11-point font. Its default height would be CInt(11 * 2.6) = 29, so the next line resets
        ' it.
        mlblMessage = AddLabel("", 20, 11)
        ' A height of 110 lets a long message wrap onto several lines. The label then ends at 20 +
        ' 110 = 130, just above the button at top 140.
        mlblMessage.Height = 110
        ' AddButton makes the button 110 by 30, so at top 140 it ends at 170, inside the 200-high
        ' control.
        btnClose = AddButton("Close", 12, 140, Sub(s, e) RaiseEvent Close())
    End Sub

    Public Property Message As String
        Get
            Return mlblMessage.Text
        End Get
        Set(value As String)
            mlblMessage.Text = value
        End Set
    End Property
End Class

''' <summary>A startup message with an OK button; Ok hands back the startup step to go on with.</summary>
Public Class ucStartupMsg_MsgWithOk
    Inherits ucThemed

    Public Event Ok(venmNextStartupStepAfterOk As Integer)

    Private mlblMessage As Label
    Friend btnOk As ValleMex.ccButton

    Public Sub New()
        Me.Size = New Size(420, 200)
        mlblMessage = AddLabel("", 20, 11)
        mlblMessage.Height = 110
        ' NextStartupStepAfterOk is read when the button is clicked, not when the control is
        ' built, so a value set after construction is the one handed back.
        btnOk = AddButton("OK", 12, 140, Sub(s, e) RaiseEvent Ok(NextStartupStepAfterOk))
    End Sub

    ''' <summary>The startup step that Ok hands back.</summary>
    Public Property NextStartupStepAfterOk As Integer

    Public Property Message As String
        Get
            Return mlblMessage.Text
        End Get
        Set(value As String)
            mlblMessage.Text = value
        End Set
    End Property
End Class

''' <summary>Says that the machine has fewer processor cores than the program needs.</summary>
Public Class ucStartupMsg_UnsupportedCoreCount
    Inherits ucThemed

    Private mlblMessage As Label

    Public Sub New()
        Me.Size = New Size(420, 200)
        ' The core count is read once, when the control is built. Setting Message afterwards
        ' replaces this whole text, count included.
        mlblMessage = AddLabel("This computer has too few processor cores (" & Environment.ProcessorCount & ") to run this program.", 20, 11)
        mlblMessage.Height = 110
    End Sub

    Public Property Message As String
        Get
            Return mlblMessage.Text
        End Get
        Set(value As String)
            mlblMessage.Text = value
        End Set
    End Property
End Class

''' <summary>Asks the user for an experience level at first start.</summary>
Public Class ucStartupMsg_SelectExperienceLevel
    Inherits ucThemed

    Public Event RequestHelp()
    Public Event ExperienceLevelSelected(venmExperienceLevel As genmExperienceLevel)

    Public Sub New()
        Dim intLeft As Integer = 12
        Me.Size = New Size(420, 200)
        AddLabel("Select your experience level:", 20, 11)
        For Each enmLevel As genmExperienceLevel In {genmExperienceLevel.Beginner, genmExperienceLevel.Intermediate, genmExperienceLevel.Advanced}
            ' Each lambda captures its own copy, so each button raises its own level rather than
            ' whichever level the loop reached last.
            Dim enmThis As genmExperienceLevel = enmLevel
            ' The buttons are named btnBeginner, btnIntermediate and btnAdvanced, so they can be
            ' found by name.
            AddButton(enmLevel.ToString(), intLeft, 80, Sub(s, e) RaiseEvent ExperienceLevelSelected(enmThis)).Name = "btn" & enmLevel.ToString()
            ' This places the buttons at left 12, 132 and 252. The last one ends at 252 + 110 =
            ' 362, within the 420-wide control.
            intLeft += 120
        Next
        AddButton("Help", 12, 140, Sub(s, e) RaiseEvent RequestHelp()).Name = "btnHelp"
    End Sub
End Class

''' <summary>
''' The login message: user name and password; OK checks them against the users of
''' UserDatabasePath through AppSecurity and raises UserLogon with the result.
''' </summary>
Public Class ucStartupMsg_Login
    Inherits ucThemed

    Public Event UserLogon(blnAuthenticated As Boolean, strAuthenticatedUsername As String, intAuthenticatedProfileID As Integer)
    Public Event btnLogOutClickEvent()
    Public Event SwitchUser()

    Friend txtUserName As ValleMex.ucTextbox
    Friend txtPassword As ValleMex.ucTextbox
    Friend btnOk As ValleMex.ccButton
    Friend btnLogOut As ValleMex.ccButton

    Public Property AppSecurity As Object
    Public Property HistoryLogger As Object
    Public Property UserDatabasePath As String = String.Empty
    Public Property UseLDAPAuthentication As Boolean
    Public Property RequireAdminPrivileges As Boolean
    Public Property LockHub As Boolean
    Public Property LogOutStart As Boolean
    Public Property LogOutComplete As Boolean

    Public Sub New()
        Me.Size = New Size(420, 220)
        ' With the default 10-point size the label is CInt(10 * 2.6) = 26 high, so a text box at
        ' top 46 sits directly below a label at top 20. The password pair follows the same rule:
        ' 78 + 26 = 104.
        AddLabel("User name:", 20)
        txtUserName = New ValleMex.ucTextbox With {.Left = 12, .Top = 46, .Width = 260, .Height = 24}
        AddLabel("Password:", 78)
        txtPassword = New ValleMex.ucTextbox With {.Left = 12, .Top = 104, .Width = 260, .Height = 24, .UseSystemPasswordChar = True}
        Me.Controls.Add(txtUserName)
        Me.Controls.Add(txtPassword)
        btnOk = AddButton("OK", 12, 150, Sub(s, e) Logon())
        ' Log out only raises btnLogOutClickEvent; nothing here reads or sets the LogOutStart or
        ' LogOutComplete flags.
        btnLogOut = AddButton("Log out", 132, 150, Sub(s, e) RaiseEvent btnLogOutClickEvent())
    End Sub

    ''' <summary>A locked hub keeps the user name of its user: it shows and cannot be changed.</summary>
    Public Property LockedUserName As String
        Get
            ' Reading gives an empty string unless the box is locked. Setting an empty or null
            ' value unlocks the box again.
            Return If(txtUserName.Locked, txtUserName.Text, String.Empty)
        End Get
        Set(value As String)
            txtUserName.Text = value
            txtUserName.Locked = Not String.IsNullOrEmpty(value)
        End Set
    End Property

    Private Sub Logon()
        ' The user name is trimmed, and that trimmed name is used both for the lookup and in
        ' UserLogon. The password is passed untrimmed.
        Dim strUser As String = txtUserName.Text.Trim()
        Dim intProfileID As Integer = 0
        Dim blnAuthenticated As Boolean = Authenticate(strUser, txtPassword.Text, intProfileID)
        ' The password box is cleared whether or not the logon succeeded, and before the handlers
        ' run.
        txtPassword.Text = String.Empty
        ' Authenticate may already have set a positive profile ID when it fails on the disabled,
        ' locked or password checks. Sending 0 on failure keeps that ID from going out.
        RaiseEvent UserLogon(blnAuthenticated, strUser, If(blnAuthenticated, intProfileID, 0))
    End Sub

    ''' <summary>True when the user exists, is neither disabled nor locked, and the password is his.</summary>
    Private Function Authenticate(strUser As String, strPassword As String, ByRef intProfileID As Integer) As Boolean
        Dim objUsers As FOXCore.CUsers
        ' AppSecurity is Object, so the call below is late-bound. Any result of 0 or less counts
        ' as no such user.
        If AppSecurity Is Nothing OrElse strUser = "" OrElse Not IO.File.Exists(UserDatabasePath) Then Return False
        intProfileID = CInt(AppSecurity.GetProfileIDFromUsername(UserDatabasePath, strUser))
        If intProfileID <= 0 Then Return False
        ' The user records are read from the folder that holds UserDatabasePath.
        objUsers = New FOXCore.CUsers With {.Core = New FOXCore.CCore, .UserCfgPath = IO.Path.GetDirectoryName(UserDatabasePath)}
        If Not objUsers.ReadUser(intProfileID) Then Return False
        With objUsers.CurrentUser
            Return Not .Disabled AndAlso Not .Locked AndAlso .Password = strPassword
        End With
    End Function
End Class

''' <summary>Asks for a password; Confrim hands it back.</summary>
Public Class ucPassword
    Inherits ucThemed

    ''' <summary>
    ''' The password is handed back exactly as typed, and the box is not cleared afterwards.
    ''' </summary>
    Public Event Confrim(strPassword As String)

    Friend txtPassword As ValleMex.ucTextbox

    Public Sub New()
        Me.Size = New Size(320, 120)
        AddLabel("Password:", 12)
        txtPassword = New ValleMex.ucTextbox With {.Left = 12, .Top = 40, .Width = 200, .Height = 24, .UseSystemPasswordChar = True}
        Me.Controls.Add(txtPassword)
        ' At top 76 the 30-high button ends at 106, inside the 120-high control.
        AddButton("OK", 12, 76, Sub(s, e) RaiseEvent Confrim(txtPassword.Text))
    End Sub
End Class
