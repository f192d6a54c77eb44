''' <summary>
''' The Voice action's speech: the text is spoken by espeak-ng (Debian's espeak-ng package).
''' </summary>
Public Class CSpeech
    ''' <summary>
    ''' Speaks strText and waits until it is done. intRate is -10 to 10 around the normal speed and
    ''' intVolume 0 to 100. False when nothing could be spoken.
    ''' </summary>
    Public Function Talk(ByVal strText As String, ByVal intRate As Integer, ByVal intVolume As Integer) As Boolean
        Try
            Dim intWordsPerMinute As Integer = 175 + Math.Max(-10, Math.Min(10, intRate)) * 15
            Dim intAmplitude As Integer = Math.Max(0, Math.Min(100, intVolume)) * 2
            Dim objInfo As New ProcessStartInfo("espeak-ng") With {.UseShellExecute = False, .RedirectStandardError = True,
                .Arguments = "-s " & intWordsPerMinute & " -a " & intAmplitude & " """ & If(strText, "").Replace("""", "'") & """"}
            Using objProcess As Process = Process.Start(objInfo)
                objProcess.WaitForExit()
                Return objProcess.ExitCode = 0
            End Using
        Catch
            Return False
        End Try
    End Function
End Class
