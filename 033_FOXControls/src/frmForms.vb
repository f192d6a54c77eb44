''' <summary>Edits an image or a user's photo in a picture box.</summary>
Public Class frmImageEditor
    Inherits Form

    Public Enum menmImageEditorMode
        View = 0
        Edit = 1
        Spray = 2
    End Enum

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
        Return objInfo.MajorVersion & "." & objInfo.MinorVersion & "." & objInfo.RevisionVersion
    End Function
End Class

''' <summary>The window that listens for messages to the bot.</summary>
Public Class frmMsgListener
    Inherits Form
End Class

''' <summary>The mouse recorder's window.</summary>
Public Class frmMouseRoutine
    Inherits Form
End Class

''' <summary>The small window of a bot run from the hub.</summary>
Public Class frmRunRemote_Tiny
    Inherits Form
End Class
