Imports FOXEnum
Imports FOXWin32API

''' <summary>
''' Sound of the workstation: volume, mute and system sounds act on the workstation stand-in
''' (CWorkstationStandIn), never on this machine's own devices.
''' </summary>
Public Class CSound
    Implements IDisposable

    Public Property Diag As FOXDiag.CDiag

    ''' <summary>
    ''' Sets the volume (0 to 100): a preset level, the exact level, or the level raised or lowered
    ''' by intLevel. blnUnmute also turns mute off.
    ''' </summary>
    Public Function Execute_Volume(ByVal enmType As genmVolumeLevel, ByVal intLevel As Integer, ByVal blnUnmute As Boolean, ByVal blnShowError As Boolean, ByRef strError As String) As Boolean
        Dim intNew As Integer
        Select Case enmType
            Case genmVolumeLevel.vlIncrease
                intNew = CWorkstationStandIn.Volume + intLevel
            Case genmVolumeLevel.vlDecrease
                intNew = CWorkstationStandIn.Volume - intLevel
            Case genmVolumeLevel.vlNone
                strError = "No volume level was given."
                Return False
            Case Else
                intNew = intLevel
        End Select
        CWorkstationStandIn.Volume = Math.Max(0, Math.Min(100, intNew))
        If blnUnmute Then CWorkstationStandIn.IsMuted = False
        CWorkstationStandIn.RecordAction("Volume " & CWorkstationStandIn.Volume)
        strError = ""
        Return True
    End Function

    Public Function ChangeMuteState(ByVal enmType As genmMuteUnmuteType, ByVal blnShowError As Boolean, Optional ByRef strError As String = "") As Boolean
        Select Case enmType
            Case genmMuteUnmuteType.genmMute : CWorkstationStandIn.IsMuted = True
            Case genmMuteUnmuteType.genmUnmute : CWorkstationStandIn.IsMuted = False
            Case Else : CWorkstationStandIn.IsMuted = Not CWorkstationStandIn.IsMuted
        End Select
        CWorkstationStandIn.RecordAction(If(CWorkstationStandIn.IsMuted, "Mute", "Unmute"))
        Return True
    End Function

    ''' <summary>Plays a system sound on the workstation stand-in.</summary>
    Public Function PlaySound(ByVal intSound As Integer, ByVal blnWaitToFinish As Boolean, ByVal blnShowError As Boolean, Optional ByRef strError As String = "") As Boolean
        CWorkstationStandIn.RecordAction("PlaySound " & intSound)
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Diag = Nothing
    End Sub

End Class
