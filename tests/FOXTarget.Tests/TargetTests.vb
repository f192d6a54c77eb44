Imports FOXTarget

Public Class TargetTests
    Private WithEvents mobjTarget As CTarget
    Private mstrShown As String

    Private Sub mobjTarget_RequestDisplayMsgBox(strMessage As String, venmMessageStyle As MsgBoxStyle, strTitle As String) Handles mobjTarget.RequestDisplayMsgBox
        mstrShown = strTitle & ": " & strMessage & " (" & CInt(venmMessageStyle) & ")"
    End Sub

    <Fact>
    Public Sub ShowMessage_ReachesTheSessionThroughTheTargetsEvent()
        Dim objSession As New CSessionLike
        mobjTarget = objSession.Target
        objSession.AddVariable("Count", "3")

        objSession.Target.Target_None.Execute_ShowMessage(objSession.NewAction("MESSAGETITLE", "", "MESSAGEMESSAGE", "[%Count] rows done", "MESSAGEICON", "Warning"))

        Assert.Equal("Warning: 3 rows done (" & CInt(MsgBoxStyle.Exclamation) & ")", mstrShown)
    End Sub
End Class
