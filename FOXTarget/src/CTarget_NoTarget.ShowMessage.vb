' Builds a message box request from the action's title, message and icon properties and raises
' RequestDisplayMsgBox; the event's handler does the actual display. The title and message are
' token-translated, and the icon name is matched case-insensitively.
Option Strict On
Option Explicit On

Imports FOXDiag.modDiag
Imports FOXProject
Imports FOXEnum
Imports System.Reflection

Partial Public Class CTarget_NoTarget

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Display a message box
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Public Sub Execute_ShowMessage(ByRef objAction As CAction)
        On Error GoTo ErrorHandler

        With objAction
            Dim strTitle As String = CStr(.ExtProp.Value("MESSAGETITLE"))
            strTitle = mobjEngine_Tokens.TranslateEntireString(strTitle, False, False)

            Dim strMessage As String = CStr(.ExtProp.Value("MESSAGEMESSAGE"))
            strMessage = mobjEngine_Tokens.TranslateEntireString(strMessage, False, False)
            Dim enmIcon As MsgBoxStyle

            Select Case UCase(CStr(.ExtProp.Value("MESSAGEICON")))
                Case "INFORMATION"
                    enmIcon = MsgBoxStyle.Information
                    ' A default title is filled in only for the three named icons. Any other icon
                    ' text gives OkOnly, which shows no icon, and keeps the title as given, even
                    ' when it is empty.
                    If strTitle = "" Then
                        strTitle = "Information"
                    End If
                Case "WARNING"
                    enmIcon = MsgBoxStyle.Exclamation
                    If strTitle = "" Then
                        strTitle = "Warning"
                    End If
                Case "ERROR"
                    enmIcon = MsgBoxStyle.Critical
                    If strTitle = "" Then
                        strTitle = "Error"
                    End If
                Case Else
                    enmIcon = MsgBoxStyle.OkOnly
            End Select

            ' Focus goes to the application window first. In target operating mode with run mode
            ' X, as set by the SetMode action, the window is also activated unless it is
            ' minimized.
            mobjWin32Helper.SetFocus(mobjSessionSettings.FTAppHandle)
            If mobjSessionSettings.OpMode = genmOpMode.genmOpModeTarget Then
                If mobjRunSettings.Mode = genmMode.genmModeX Then
                    If mobjFTWin32API.IsIconic_API(mobjSessionSettings.FTAppHandle) = False Then mobjWin32Helper.ActivateWindow(mobjSessionSettings.FTAppHandle)
                End If
            End If

            RaiseEvent RequestDisplayMsgBox(strMessage, enmIcon, strTitle)

        End With

        Exit Sub

ErrorHandler:
        ' Any runtime error is recorded as an unexpected action error, and no message is
        ' requested.
        mobjRunSettings.Error_Action.SetUnexpectedError(Err.Number, Err.Description, MethodBase.GetCurrentMethod)
        Exit Sub
    End Sub

End Class
