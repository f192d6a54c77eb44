' Gives field-level access to the current record of the engine's DAO recordset, and to the
' dictionary that stands in for a record when mblnRPABotMode is set; it also lists the tables in
' an Access file. Most field methods first check mobjRecordset and an open flag, and return a
' neutral 0, "" or False when there is nothing to read. On an error they jump to PROC_ERR, which
' logs through MyPrintErr and then either raises FTError or records the error through
' mobjRunSettings.Error_Action, depending on blnIgnoreErrorObj. The search helpers move the shared
' record pointer with MoveFirst, MoveNext and MoveTo, reading each record through FieldVal, so
' they depend on the same open state and pointer as the field readers.
#Region "Option Statements"
Option Explicit On
Option Strict On
#End Region

#Region "Imports Statements"
Imports FOXDiag.modDiag
Imports FOXEnum
#End Region

Partial Public Class CEngine_Database

#Region " Module Level Declarations "

#End Region

#Region " Events section "
#End Region

#Region " Public Methods in Class CEngine_Database "
	' NOTE -> DAOFieldSize is used by CEngine_Database::GetFieldLen() when the object reference is out of sync or invalid
	'         or where mobjRecordset IS Nothing. This function makes sure that when it exits to the caller
	'         the INT return value is ALWAYS initialized to ZERO unless the field size could be read.
	Public Function DAOFieldSize(strFieldName As String, Optional blnIgnoreErrorObj As Boolean = False) As Integer
		On Error GoTo PROC_ERR
		'If the code below fails for ANY reason then this function returns ZERO - intentionally.
		If mobjRecordset Is Nothing OrElse mblnIsDatabaseOpen = False Then
			DAOFieldSize = 0
		Else
			' Returns DAO's raw Size for any type, unlike FieldSize, which maps by type; there is
			' no bot-mode branch here. An unknown field name raises inside Fields() and lands in
			' PROC_ERR.
			DAOFieldSize = mobjRecordset.Fields(strFieldName).Size
		End If

PROC_EXIT:
		On Error Resume Next
		Exit Function

PROC_ERR:
		DAOFieldSize = 0
		Dim lngErrNumber As Integer = Err.Number
		Dim strErrDescription = Err.Description
		Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
		' With blnIgnoreErrorObj set, the error goes out only as an FTError event with zero codes;
		' otherwise it goes to the run settings' error action. The other handlers in this class
		' use the same switch.
		If blnIgnoreErrorObj Then
			RaiseEvent FTError(strErrDescription, System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
		Else
			mobjRunSettings.Error_Action.SetUnexpectedError(lngErrNumber, strErrDescription, System.Reflection.MethodBase.GetCurrentMethod)
		End If
	End Function


	''' <summary>
	''' Has no bot-mode branch, so it counts recordset columns whatever mblnRPABotMode holds;
	''' FieldName uses it as its upper bound.
	''' </summary>
	Public Function FieldCount(Optional ByVal blnIgnoreErrorObj As Boolean = False) As Integer
		On Error GoTo PROC_ERR

		If mobjRecordset Is Nothing OrElse mblnIsDatabaseOpen = False Then
			FieldCount = 0
		Else
			FieldCount = mobjRecordset.Fields.Count
		End If

PROC_EXIT:
		On Error Resume Next
		Exit Function

PROC_ERR:
		FieldCount = 0
		Dim lngErrNumber As Integer = Err.Number
		Dim strErrDescription = Err.Description
		Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
		If blnIgnoreErrorObj Then
			RaiseEvent FTError(strErrDescription, System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
		Else
			mobjRunSettings.Error_Action.SetUnexpectedError(lngErrNumber, strErrDescription, System.Reflection.MethodBase.GetCurrentMethod)
		End If
	End Function


	Public Function FieldExists(ByVal strFieldName As String) As Boolean

		On Error GoTo PROC_ERR

		If mblnRPABotMode = True Then
			FieldExists = mobjRPABotRecord.ContainsKey(strFieldName)
		Else
			If mobjRecordset Is Nothing OrElse IsOpen = False Then Return False

			' Reading the value forces DAO to resolve the name; a name missing from Fields raises,
			' jumps to PROC_ERR and yields False.
			Dim objField As Object = mobjRecordset.Fields(strFieldName).Value
			FieldExists = True
		End If

PROC_EXIT:
		On Error Resume Next
		Exit Function

' This handler neither logs nor raises events, so a missing field produces only the False result.
PROC_ERR:
		FieldExists = False
	End Function


	Public Function FieldName(intFieldIndex As Integer, Optional blnIgnoreErrorObj As Boolean = False) As String
		On Error GoTo PROC_ERR

		If mobjRecordset Is Nothing OrElse mblnIsDatabaseOpen = False Then Return ""
		' The valid range is 0 to FieldCount-1; with 5 fields, index 4 is read and index 5 returns
		' "".
		If intFieldIndex < 0 OrElse intFieldIndex >= FieldCount Then Return ""

		FieldName = mobjRecordset.Fields(intFieldIndex).Name

PROC_EXIT:
		On Error Resume Next
		Exit Function

PROC_ERR:
		FieldName = ""
		Dim lngErrNumber As Integer = Err.Number
		Dim strErrDescription = Err.Description
		Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
		If blnIgnoreErrorObj Then
			RaiseEvent FTError(strErrDescription, System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
		Else
			mobjRunSettings.Error_Action.SetUnexpectedError(lngErrNumber, strErrDescription, System.Reflection.MethodBase.GetCurrentMethod)
		End If
	End Function


	Public Function FieldSize(ByVal strFieldName As String, Optional ByVal blnIgnoreErrorObj As Boolean = False) As Integer
		On Error GoTo PROC_ERR

		If mblnRPABotMode = True Then
			' In bot mode every field reports 255, whatever its name or content.
			FieldSize = 255
		ElseIf mobjRecordset Is Nothing OrElse mblnIsDatabaseOpen = False Then
			FieldSize = 0
		Else
			With mobjRecordset.Fields(strFieldName)
				' Only codes 10 and 9 return the field's defined Size; the other codes get fixed widths,
				' and every code not listed falls to 255.
				Select Case .Type
					Case 10, 9  'text, binary
						FieldSize = .Size
					' For example, a field of type 8 reports 10 whatever DAO stores as its Size,
					' and a type-4 field falls to Case Else and reports 255.
					Case 8, 23  'date/time
						FieldSize = 10
					Case 1      'boolean
						FieldSize = 1
					Case Else   'numeric
						FieldSize = 255
				End Select
			End With
		End If

PROC_EXIT:
		On Error Resume Next
		Exit Function

PROC_ERR:
		FieldSize = 0
		Dim lngErrNumber As Integer = Err.Number
		Dim strErrDescription = Err.Description
		Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
		If blnIgnoreErrorObj Then
			RaiseEvent FTError(strErrDescription, System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
		Else
			mobjRunSettings.Error_Action.SetUnexpectedError(lngErrNumber, strErrDescription, System.Reflection.MethodBase.GetCurrentMethod)
		End If
	End Function


	Public Function FieldType(ByVal strFieldName As String, Optional ByVal blnIgnoreErrorObj As Boolean = False) As Integer
		On Error GoTo PROC_ERR

		' Bot-mode records are reported as dbText, which sends null handling in FieldVal to its
		' text branch.
		If mblnRPABotMode = True Then
			Return CInt(Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbText)
		ElseIf mobjRecordset Is Nothing OrElse mblnIsDatabaseOpen = False Then
			Return 0
		Else
			Return mobjRecordset.Fields(strFieldName).Type
		End If

' Every branch above returns directly, so control reaches this label only through On Error.
PROC_ERR:
		FieldType = 0
		Dim lngErrNumber As Integer = Err.Number
		Dim strErrDescription = Err.Description
		Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
		If blnIgnoreErrorObj Then
			RaiseEvent FTError(strErrDescription, System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
		Else
			mobjRunSettings.Error_Action.SetUnexpectedError(lngErrNumber, strErrDescription, System.Reflection.MethodBase.GetCurrentMethod)
		End If
	End Function

	Public Function FieldVal(ByVal strFieldName As String, Optional blnIgnoreErrorObj As Boolean = False) As Object
		On Error GoTo PROC_ERR

		If mblnRPABotMode = True Then
			' Values come straight from the bot record; a lookup failure goes to PROC_ERR, which
			' returns "".
			Return mobjRPABotRecord.Item(strFieldName)
		ElseIf mobjRecordset Is Nothing OrElse Me.IsOpen = False Then
			' A closed recordset gives numeric 0, while the error path gives "", so callers can
			' get either type for no data.
			Return 0
		ElseIf IsDBNull(mobjRecordset.Fields(strFieldName).Value) Then
			'If the value of a numeric field is NULL, then return ZERO, otherwise an empty string
			Select Case FieldType(strFieldName)
				Case Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbBigInt, Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbByte, Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbCurrency, Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbDecimal, Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbDouble, Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbFloat
					Return 0
				Case Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbInteger, Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbLong, Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbNumeric, Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbSingle
					Return 0
				Case Else
					Return ""
			End Select
		Else
			Return mobjRecordset.Fields(strFieldName).Value
		End If

PROC_ERR:
		' Any failure, including an unknown field name, makes FieldVal return an empty string.
		FieldVal = ""
		Dim lngErrNumber As Integer = Err.Number
		Dim strErrDescription = Err.Description
		Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
		If blnIgnoreErrorObj Then
			RaiseEvent FTError(strErrDescription, System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
		Else
			mobjRunSettings.Error_Action.SetUnexpectedError(lngErrNumber, strErrDescription, System.Reflection.MethodBase.GetCurrentMethod)
		End If

	End Function


	Public Function FieldValIsNull(ByVal strFieldName As String, Optional ByVal blnIgnoreErrorObj As Boolean = False) As Boolean
		On Error GoTo PROC_ERR
		' Starting at True means each early exit (no bot record, no recordset, closed database)
		' reports the field as null.
		FieldValIsNull = True
		If mblnRPABotMode = True Then
			'===> In the event that the records have been filtered out due to not having the FIELD_TEST_CARD
			'     then the RecIsNothing() will Add a dummy record to AVOID a Runtime error.
			If RecIsNothing() = True Then
				GoTo PROC_EXIT
			End If
			' In bot mode an empty string also counts as null. A Nothing item makes ToString
			' raise, and the result stays True.
			FieldValIsNull = String.IsNullOrEmpty(mobjRPABotRecord.Item(strFieldName).ToString)
		Else
			If mobjRecordset Is Nothing OrElse IsOpen = False Then GoTo PROC_EXIT

			' Here only DBNull counts; an empty text value is reported as not null, unlike the
			' bot-mode test above.
			FieldValIsNull = IsDBNull(mobjRecordset.Fields(strFieldName).Value)
		End If

PROC_EXIT:
		On Error Resume Next
		Exit Function

		'#################################################################################################
PROC_ERR:
		'#################################################################################################
		Dim lngErrNumber As Integer
		Dim strErrDescription As String

		' The handler leaves the return value untouched, so an error reports True from the initial
		' assignment.
		lngErrNumber = Err.Number
		strErrDescription = Err.Description
		Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
		If blnIgnoreErrorObj Then
			RaiseEvent FTError(strErrDescription, System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
		Else
			mobjRunSettings.Error_Action.SetUnexpectedError(lngErrNumber, strErrDescription, System.Reflection.MethodBase.GetCurrentMethod)
		End If
	End Function


	Public Function FindFirst(ByVal strSrchCriteria As String, Optional blnRaiseEvents As Boolean = False, Optional blnIgnoreErrorObj As Boolean = False) As Boolean
		On Error GoTo PROC_ERR
		If mobjRecordset Is Nothing OrElse mblnIsDatabaseOpen = False Then Return False
		' Connections whose Connect string contains "ODBC;" are never searched and give False.
		If InStr(mobjDatabase.Connect, "ODBC;") > 0 Then Return False

		Dim lngCurRecPtr As Integer
		With mobjRecordset
			If blnRaiseEvents Then
				' RecPtrWillChange fires before the search, even when the pointer ends up back
				' where it started.
				RaiseEvent RecPtrWillChange(Me.CurRecPtr)
			End If
			' The starting position is saved so a failed search can return to it. MoveFirst makes
			' DAO's FindFirst scan the whole set, not from the current row.
			lngCurRecPtr = Me.CurRecPtr
			.MoveFirst()
			.FindFirst(strSrchCriteria)
			' The class flags are copied from the recordset right after the search, before any
			' MoveTo on the no-match path.
			mblnBOF = .BOF
			mblnEOF = .EOF
			FindFirst = Not .NoMatch
			If .NoMatch Then
				MoveTo(lngCurRecPtr, blnRaiseEvents, False)
			Else
				' The +1 turns DAO's zero-based AbsolutePosition into the one-based numbering this
				' comparison assumes for CurRecPtr. For example, a match at position 4 while
				' CurRecPtr was 5 counts as unchanged and raises no completed event.
				If .AbsolutePosition + 1 <> lngCurRecPtr Then
					If blnRaiseEvents Then
						RaiseEvent RecPtrChangeCompleted(Me.CurRecPtr)
					End If
				End If
			End If
		End With
		' There is no PROC_EXIT here; this Exit keeps the success path out of the handler.
		Exit Function

PROC_ERR:
		FindFirst = False
		Dim lngErrNumber As Integer = Err.Number
		Dim strErrDescription = Err.Description
		Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
		If blnIgnoreErrorObj Then
			RaiseEvent FTError(strErrDescription, System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
		Else
			mobjRunSettings.Error_Action.SetUnexpectedError(lngErrNumber, strErrDescription, System.Reflection.MethodBase.GetCurrentMethod)
		End If
	End Function


	Public Function FindNextUnassignedRecord(ByVal lstAssignedRecordIndices As List(Of Integer), Optional blnRaiseEvents As Boolean = False, Optional blnIgnoreErrorObj As Boolean = False) As Boolean
		' The thread id is taken before error trapping and is used only in the trace exit record.
		Dim lngThreadID As Integer = System.Threading.Thread.CurrentThread.ManagedThreadId
		On Error GoTo PROC_ERR

		' Scans forward from the current pointer and stops on the first record whose ADDED field
		' is not "A" and whose pointer is not in the list, leaving the pointer there. For example,
		' with list {3,4} and pointer 3: record 3 is unmarked but listed, record 4 is "A", and
		' record 5 is returned. If nothing qualifies, it returns False with the pointer at the
		' end.
		FindNextUnassignedRecord = False
		'found unassigned record
		Do While CurRecPtr <= mintRecCount AndAlso mblnEOF = False
			' FieldVal returns "" when the read fails, which is not "A", so such a record is
			' treated as unmarked.
			If CStr(FieldVal("ADDED", False)) <> "A" Then
				If lstAssignedRecordIndices.Contains(CurRecPtr) = False Then
					FindNextUnassignedRecord = True
					If blnRaiseEvents Then
						RaiseEvent RecPtrChangeCompleted(Me.CurRecPtr)
					End If
					Exit Do
				End If
			End If
			MoveNext(False)

		Loop

PROC_EXIT:
		'If the code fails, then exit and don't worry about tracing
		On Error Resume Next
		If mobjDiag Is Nothing Then Exit Function
		If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, Nothing, lngThreadID)
		Exit Function

PROC_ERR:
		Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		' Resume Next continues with the statement after the failing one, so a failure inside the
		' loop does not end the scan.
		Resume Next
	End Function
	'FUNCTION: FindNextUnassignedRecord


	Public Function FindNextUnmarkedRecord(ByVal intEndRec As Integer, Optional blnRaiseEvents As Boolean = False) As Boolean
		On Error GoTo PROC_ERR

		' Works like FindNextUnassignedRecord but stops at intEndRec and has no list of assigned
		' pointers. The end test includes intEndRec, and EOF is checked at the top of each pass.
		FindNextUnmarkedRecord = False
		'found unassigned record
		Do While CurRecPtr <= intEndRec
			If mblnEOF Then Exit Do
			If CStr(FieldVal("ADDED")) <> "A" Then
				FindNextUnmarkedRecord = True
				If blnRaiseEvents Then
					RaiseEvent RecPtrChangeCompleted(Me.CurRecPtr)
				End If
				' Exiting here leaves the recordset on the found record for the caller.
				Exit Function
			End If
			MoveNext(False)
		Loop

PROC_EXIT:
		Exit Function

PROC_ERR:
		Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next

	End Function
	'FUNCTION: FindNextUnmarkedRecord

	''##################################################################################################
	Public Function GetAccessNames(ByVal strAccessFilePath As String) As String
		''##################################################################################################

		Dim strDSN As String = String.Empty
		Dim strTableName As String
		Dim vntTableNameArray() As Object = Nothing
		Dim strAccessFileNames As String = String.Empty
		Dim blnNewAccessFileFormat As Boolean
		Dim objConnection As ADODB.Connection = Nothing
		Dim objRecordset As ADODB.Recordset = Nothing

		' Returns the table names as one comma-separated string. Without a DSN it defers to
		' GetSheetNames with the Access connection string. With a DSN, a non-.accdb path first
		' tries the ODBC helpers and returns their result if the DSN validates; otherwise it falls
		' through to reading the ADO table schema.
		On Error GoTo PROC_ERR
		If mobjDiag IsNot Nothing Then
			If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 1)
			If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Inbound params -> (strAccessFilePath='" & strAccessFilePath & "')", 1)
		End If
		GetAccessNames = ""
		If mblnUseDSN = False Then
			If mobjDiag IsNot Nothing Then
				If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "mblnUseDSN = False -> Bef Call to -> GetSheetNames(" & strAccessFilePath & ", ConTypeToConStr(genmDataSourceType.OLD_Access) = " & ConTypeToConStr(genmDataSourceType.OLD_Access, False) & ")", 1)
			End If
			GetAccessNames = GetSheetNames(strAccessFilePath, ConTypeToConStr(genmDataSourceType.OLD_Access, False), False)
			If mobjDiag IsNot Nothing Then
				If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "mblnUseDSN = False -> Aft Call to -> GetSheetNames() -> Return = [" & GetAccessNames & "]", 1)
			End If
		Else
			blnNewAccessFileFormat = False
			strAccessFilePath = strAccessFilePath.Trim
			' The extension test needs at least six characters and compares the upper-cased tail,
			' so "Data.accdb" matches and "Data.mdb" does not.
			If Len(strAccessFilePath) >= Len(".ACCDB") Then
				If Right$(strAccessFilePath.ToUpper, 6) = ".ACCDB" Then
					blnNewAccessFileFormat = True
				End If
			End If
			If blnNewAccessFileFormat = False Then
				If mobjDiag IsNot Nothing Then
					If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Opening MDB Access File (Access 97-2003)", 1)
					If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "strDSN = " & strDSN, 1)
				End If
				strAccessFileNames = ""
				strDSN = ("Driver={Microsoft Access Driver (*.mdb)};DBQ=" & strAccessFilePath)
				' If validation fails, control falls through to the ADO path below, using the
				' driver string that accepts both formats.
				If mobjFTWin32.ValidateDSN(strDSN, "") Then
					If mobjDiag IsNot Nothing Then
						If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef call to -> mobjFTWin32.GetODBCTableNames('" & strDSN & "')", 1)
					End If
					GetAccessNames = mobjFTWin32.GetODBCTableNames(strDSN)
					If mobjDiag IsNot Nothing Then
						If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft call to -> mobjFTWin32.GetODBCTableNames('" & strDSN & "') -> Returned String of Table Names => '" & strAccessFileNames & "'", 1)
					End If
					GoTo PROC_EXIT
				End If
			End If
			If mobjDiag IsNot Nothing Then
				If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Opening 2007-2013 Access File", 1)
			End If
			objConnection = New ADODB.Connection
			objRecordset = New ADODB.Recordset
			Dim strConnection As String = "Driver={Microsoft Access Driver (*.mdb, *.accdb)};DBQ=" & strAccessFilePath

			If mobjDiag IsNot Nothing Then
				If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef call to -> objConnection.Open() -> Connection String='" & strConnection & "'", 1)
			End If
			objConnection.Open(strConnection)
			If mobjDiag IsNot Nothing Then
				If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft call to -> objConnection.Open() -> Bef call to -> objConnection.OpenSchema(adSchemaTables)", 1)
			End If
			objRecordset = objConnection.OpenSchema(ADODB.SchemaEnum.adSchemaTables)
			If mobjDiag IsNot Nothing Then
				If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft call to -> objConnection.OpenSchema(adSchemaTables) -> " & CStr(IIf(objRecordset Is Nothing, "objRecordset IS NOTHING -> FAILED to Open Database!", "objRecordset is NOT Nothing -> SUCCESSFULLY Opened Database!")), 1)
			End If
			With objRecordset
				' One Field reference is kept across MoveNext calls; an ADO Field reads the value
				' of whichever row is current.
				Dim objField As ADODB.Field = .Fields("TABLE_NAME")
				Dim intTableCount As Integer = 0
				' This gives the array one slot even when no TABLE rows are found, so the join
				' loop below runs at least once.
				ReDim Preserve vntTableNameArray(intTableCount)
				Do While .EOF = False
					' Only rows whose TABLE_TYPE is "TABLE" are kept, so other schema entries such
					' as views and system tables are skipped.
					If CStr(.Fields("TABLE_TYPE").Value) = "TABLE" Then
						ReDim Preserve vntTableNameArray(intTableCount)
						vntTableNameArray(intTableCount) = objField.Value
						If mobjDiag IsNot Nothing Then
							If mobjDiag.IsTraceOn Then
								mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Found Table in Database -> TableName[" & intTableCount & "] = '" & CStr(vntTableNameArray(intTableCount)) & "'", 1)
							End If
						End If
						intTableCount += 1
					End If
					.MoveNext()
				Loop
			End With
			' A comma goes before every name after the first, so three tables give "A,B,C". Each
			' name passes through RemoveChar for "." and then "$" before it is appended.
			For I As Integer = 0 To UBound(vntTableNameArray)
				If I > 0 Then
					strAccessFileNames &= ","
				End If
				strTableName = CStr(vntTableNameArray(I))
				strTableName = mobjFTWin32.RemoveChar(strTableName, ".")
				strTableName = mobjFTWin32.RemoveChar(strTableName, "$")
				strAccessFileNames &= strTableName
			Next I

			GetAccessNames = strAccessFileNames
			If mobjDiag IsNot Nothing Then
				If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Return -> [" & strAccessFileNames & "]", 1)
			End If
		End If

PROC_EXIT:
		' Every path, including errors, ends here so the ADO recordset and connection are closed.
		' Resume Next keeps a Close on an unopened object from re-entering the handler.
		On Error Resume Next
		If mobjDiag IsNot Nothing Then
			If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Entering cleanup routine.", 1)
		End If
		If objRecordset IsNot Nothing Then
			objRecordset.Close()
			objRecordset = Nothing
		End If
		If objConnection IsNot Nothing Then
			objConnection.Close()
			objConnection = Nothing
		End If
		If mobjDiag Is Nothing Then Exit Function
		If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 1)
		Exit Function

PROC_ERR:
		Dim lngErrNumber As Integer
		Dim strErrDescription As String

		lngErrNumber = Err.Number
		strErrDescription = Err.Description
		If mobjDiag IsNot Nothing Then
			If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 1)
			If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Return EMPTY String -> GetAccessNames=''", 1)
		End If
		Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
		GetAccessNames = ""
		' Jumping to PROC_EXIT rather than exiting ensures cleanup still closes any ADO objects
		' opened before the failure.
		GoTo PROC_EXIT

	End Function
	'==> End Function: GetAccessNames()
#End Region

End Class
'CLASS: CEngine_Database
