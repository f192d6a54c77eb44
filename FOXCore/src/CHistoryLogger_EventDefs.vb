Imports FOXEnum

''' <summary>
''' The definition of every history event, keyed by the event ID's number as text. Each
''' description names the event and takes the caller's three values in %1 to %3.
''' </summary>
Public Class CHistoryLogger_EventDefs
    Private mdicEventDefs As New Dictionary(Of String, CHistoryLogger_EventDef)

    Public Sub New()
        For Each enmEventID As genmHistoryEventID In [Enum].GetValues(GetType(genmHistoryEventID))
            If Not mdicEventDefs.ContainsKey(CStr(CInt(enmEventID))) Then
                Dim objEventDef As New CHistoryLogger_EventDef
                With objEventDef
                    .EventID = enmEventID
                    .EventDescription = [Enum].GetName(GetType(genmHistoryEventID), enmEventID) & " %1 %2 %3"
                    .Detail1Description = "%1 %2 %3"
                    .Detail2Description = "%1 %2 %3"
                End With
                mdicEventDefs.Add(CStr(CInt(enmEventID)), objEventDef)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The definition for the key, or Nothing when there is none.
    ''' </summary>
    Public Function ItemByKey(ByVal strKey As String) As CHistoryLogger_EventDef
        Dim objEventDef As CHistoryLogger_EventDef = Nothing
        If strKey IsNot Nothing Then mdicEventDefs.TryGetValue(strKey, objEventDef)
        Return objEventDef
    End Function
End Class
