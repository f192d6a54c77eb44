Imports FOXDiag.modDiag

''' <summary>
''' The record moves and counts that the other pieces of CEngine_Database call.
''' </summary>
Partial Public Class CEngine_Database

    ''' <summary>
    ''' Makes the record whose RECORDNMBR is intRecNum current. False when there is none; the
    ''' events are raised only when blnRaiseEvents is set.
    ''' </summary>
    Public Function MoveTo(ByVal intRecNum As Integer, Optional ByVal blnRaiseEvents As Boolean = False, Optional ByVal blnIgnoreErrorObj As Boolean = False) As Boolean
        MoveTo = False
        If mobjRecordset Is Nothing OrElse Not mblnIsDatabaseOpen Then Exit Function
        If IsEmpty() Then Exit Function
        If blnRaiseEvents Then RaiseEvent RecPtrWillChange(CurRecPtr)
        MoveTo = SetCurrentRec(intRecNum, blnIgnoreErrorObj)
        mblnBOF = mobjRecordset.BOF
        mblnEOF = mobjRecordset.EOF
        If blnRaiseEvents Then RaiseEvent RecPtrChangeCompleted(CurRecPtr)
    End Function

    ''' <summary>
    ''' Counts the records of the open recordset without moving the current record, and stores the
    ''' count: as the filtered count when blnFiltered is set, else as the total (and, with no filter,
    ''' as the filtered count too).
    ''' </summary>
    Private Function GetRecordCount(ByVal blnFiltered As Boolean) As Integer
        Dim intCount As Integer = 0
        Dim intPosition As Integer
        On Error GoTo ErrHnd
        If mobjRecordset IsNot Nothing AndAlso mblnIsDatabaseOpen AndAlso Not IsEmpty() Then
            intPosition = mobjRecordset.AbsolutePosition
            mobjRecordset.MoveLast()
            intCount = mobjRecordset.RecordCount
            If intPosition >= 0 Then
                mobjRecordset.AbsolutePosition = intPosition
            Else
                mobjRecordset.MoveFirst()
            End If
        End If
ExitProc:
        If blnFiltered Then
            mintFilteredRecCount = intCount
        Else
            mintRecCount = intCount
            If mstrFilter = "" Then mintFilteredRecCount = intCount
        End If
        Return intCount
ErrHnd:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume ExitProc
    End Function

    ''' <summary>
    ''' True when the recordset holds no record.
    ''' </summary>
    Private Function IsEmpty() As Boolean
        If mobjRecordset Is Nothing Then Return True
        Return mobjRecordset.BOF AndAlso mobjRecordset.EOF
    End Function

    ''' <summary>
    ''' Makes the first record whose field's text equals strValue current (for sources where DAO's
    ''' FindFirst is not available). When none matches, the current record stays as it was.
    ''' </summary>
    Private Function FindFirstFieldVal(ByVal strFieldName As String, ByVal strValue As String, Optional ByVal blnRaiseEvents As Boolean = False,
                                       Optional ByVal blnIgnoreErrorObj As Boolean = False) As Boolean
        Dim intPosition As Integer
        FindFirstFieldVal = False
        On Error GoTo ErrHnd
        If mobjRecordset Is Nothing OrElse Not mblnIsDatabaseOpen OrElse IsEmpty() Then Exit Function
        If blnRaiseEvents Then RaiseEvent RecPtrWillChange(CurRecPtr)
        intPosition = mobjRecordset.AbsolutePosition
        mobjRecordset.MoveFirst()
        Do While Not mobjRecordset.EOF
            If Trim(CStr(mobjRecordset.Fields(strFieldName).Value & "")) = strValue Then
                FindFirstFieldVal = True
                Exit Do
            End If
            mobjRecordset.MoveNext()
        Loop
        If Not FindFirstFieldVal Then
            If intPosition >= 0 Then mobjRecordset.AbsolutePosition = intPosition Else mobjRecordset.MoveFirst()
        End If
        mblnBOF = mobjRecordset.BOF
        mblnEOF = mobjRecordset.EOF
        If blnRaiseEvents Then RaiseEvent RecPtrChangeCompleted(CurRecPtr)
        Exit Function
ErrHnd:
        FindFirstFieldVal = False
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        If blnIgnoreErrorObj Then
            RaiseEvent FTError(Err.Description, System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
        Else
            mobjRunSettings.Error_Action.SetUnexpectedError(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod)
        End If
    End Function
End Class
