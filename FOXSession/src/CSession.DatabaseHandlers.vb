' Relays events from the session's component objects outward as CSession events, or routes them
' into session-level members. The components are the credentials store, current user, data import,
' diagnostics, language, database and token engines, linked projects, lookup lists and project.
' The session-level members are SessionError, SessionNotify, the view refresh calls and the core
' history logger. Each handler is bound with Handles, so it runs synchronously when the component
' raises its event, and every listener of the relayed session event has returned before control
' goes back to the component. Every handler shares one unstructured error pattern: it records the
' failure through MyPrintErr, in most handlers also in the trace log when tracing is on, and
' resumes at the next statement instead of passing the error back to the raising component.
Option Explicit On

Imports FOXCore
Imports FOXDataDef
Imports FOXDiag
Imports FOXEnum
Imports FOXHistoryEngine
Imports FOXLanguage
Imports FOXProject
Imports FOXToken
Imports FOXWin32

Partial Public Class CSession
#Region "Events"

	''' <summary>
	''' Runs after a credential is removed. strName is not used, so the whole credentials center
	''' view is selected and redrawn rather than one entry being dropped.
	''' </summary>
	Private Sub mobjCredentials_CredentialDeleted(strName As String) Handles mobjCredentials.CredentialDeleted
	  ' From here on any runtime error jumps to ErrorHandler, which logs it and resumes at the
	  ' statement after the one that failed.
	  On Error GoTo ErrorHandler

		'update view
		Me.UpdateView(genmViewCenterView.eSes_CredentialsCenWind)
		' The view is selected first and redrawn second. If UpdateView fails, Resume Next in the
		' handler still lets RefreshCurrentView run, so the current view is redrawn even then.
		Me.RefreshCurrentView()

		On Error Resume Next
		Exit Sub

' Err.Number and Err.Description are copied into locals first, because the trace and print calls
' below may change the Err object; the locals keep the original error for both calls.
ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		' The diagnostics object may be Nothing, so it is tested before IsTraceOn is read; when it
		' is missing or tracing is off, the error still reaches MyPrintErr below.
		If Not mobjDiag Is Nothing Then
			' The entry is drawn red; the 0 and -1 arguments are the same in every AddTraceErr
			' call in this class.
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		' MyPrintErr runs whether or not tracing is on, so each caught error is printed at least
		' once.
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		' Resume Next continues at the statement after the failing one: a failure in UpdateView is
		' followed by RefreshCurrentView, and a failure there falls through to Exit Sub. The error
		' is never rethrown to the credentials object.
		Resume Next

	End Sub

	''' <summary>
	''' Forwards the user object's PrefsSaved as the session's own PrefsSaved, so UI code only needs
	''' to listen to the session.
	''' </summary>
	Private Sub mobjCurrentUser_PrefsSaved() Handles mobjCurrentUser.PrefsSaved
	  On Error GoTo ErrorHandler

		'pass it on to the UI
		RaiseEvent PrefsSaved()

		On Error Resume Next
		Exit Sub

' Unlike most handlers here, this one does not write to the trace log; the error goes only to
' MyPrintErr.
ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' The relayed event carries no list, so listeners have to read the recent documents from
	''' elsewhere when it fires.
	''' </summary>
	Private Sub mobjCurrentUser_RefreshRecentDocs() Handles mobjCurrentUser.RefreshRecentDocs
	  On Error GoTo ErrorHandler

		'refresh the recent docs list
		RaiseEvent RefreshRecentDocs()

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub
#End Region

	''' <summary>
	''' Import errors go to SessionError with the same four values, so import failures are reported
	''' on the same path as database and token engine failures.
	''' </summary>
	Private Sub mobjDataImport_FTError(ByRef strMsg As String, ByRef strMsgTitle As String, intErrNum As Integer, intFlags As Integer) Handles mobjDataImport.FTError
	  On Error GoTo ErrorHandler

		SessionError(strMsg, strMsgTitle, intErrNum, intFlags)

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' Import notifications go straight to SessionNotify, the same sink used by the database
	''' engine's notifications and the open and close table messages.
	''' </summary>
	Private Sub mobjDataImport_FTNotify(ByRef strMsg As String) Handles mobjDataImport.FTNotify
	  On Error GoTo ErrorHandler

		SessionNotify(strMsg)

		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

#Region "Raise customer facing events"

	''' <summary>
	''' Relays the importer's question to the session's FTQuery listeners. btnResponse is ByRef, so
	''' an answer a listener assigns during RaiseEvent is written back to the importer's variable;
	''' if no listener assigns one, the importer keeps the value it passed in.
	''' </summary>
	Private Sub mobjDataImport_FTQuery(ByRef strMsg As String, _
																		 ByRef strMsgTitle As String, _
																		 ByRef btnResponse As genmMsgBoxResult, _
																		 btnDefault As genmMsgBoxResult) Handles mobjDataImport.FTQuery
	  On Error GoTo ErrorHandler

		' The database engine's FTQuery handler raises this same session event, so one listener
		' answers questions from both sources.
		RaiseEvent FTQuery(strMsg, strMsgTitle, btnResponse, btnDefault)

		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' The new diagnostics tools mode is passed through unchanged.
	''' </summary>
	Private Sub mobjDiag_DiagToolsModeChanged(ByVal venmDiagToolsMode As genmDiagToolsMode) Handles mobjDiag.DiagToolsModeChanged
	  On Error GoTo ErrorHandler

		RaiseEvent DiagToolsModeChanged(venmDiagToolsMode)

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' The CDiag instance is passed on exactly as the diagnostics component supplied it, so
	''' listeners show that object's log.
	''' </summary>
	Private Sub mobjDiag_DisplayTraceLog(ByRef objDiagnostics As CDiag) Handles mobjDiag.DisplayTraceLog
	  On Error GoTo ErrorHandler

		RaiseEvent DisplayTraceLog(objDiagnostics)

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' The diagnostics component's StopDiagnosticTrace reaches listeners under the session event
	''' name StopTrace.
	''' </summary>
	Private Sub mobjDiag_StopDiagnosticTrace() Handles mobjDiag.StopDiagnosticTrace
	  On Error GoTo ErrorHandler

		RaiseEvent StopTrace()

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' On a language change, action and group names are translated again before the theme trigger
	''' fires, so anything that reacts synchronously to the trigger already sees the new names. If
	''' translation fails, Resume Next still runs the theme trigger.
	''' </summary>
	Private Sub mobjLanguage_LangChanged() Handles mobjLanguage.LangChanged
	  On Error GoTo ErrorHandler

		TranslateActionAndGroupNames()

		mobjTheme.TriggerThemedChanged()

		On Error Resume Next
		Exit Sub

' Like the PrefsSaved handler, this one skips the trace log and only prints the error.
ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' BOF and EOF from the database engine are relayed as two separate session events with no
	''' arguments.
	''' </summary>
	Private Sub mobjEngine_Database_DatabaseBOF() Handles mobjEngine_Database.DatabaseBOF
	  On Error GoTo ErrorHandler

		RaiseEvent DatabaseBOF()

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next
	End Sub

	Private Sub mobjEngine_Database_DatabaseEOF() Handles mobjEngine_Database.DatabaseEOF
	  On Error GoTo ErrorHandler

		RaiseEvent DatabaseEOF()

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next
	End Sub

	''' <summary>
	''' Listeners get the name the engine passes as strOldTableName, while the matching after-open
	''' handler receives strNewTableName.
	''' </summary>
	Private Sub mobjEngine_Database_BeforeOpenDatabase(ByVal strOldTableName As String) Handles mobjEngine_Database.BeforeOpenDatabase
	  On Error GoTo ErrorHandler

		RaiseEvent BeforeOpenDatabase(strOldTableName)

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' After an open, AfterOpenDatabase reaches listeners first, then BeginSessionRecordUpdate,
	''' then a status line. For strNewTableName = "Orders" the line is "Open Table: Orders". Because
	''' RaiseEvent is synchronous, record-update listeners run only after every AfterOpenDatabase
	''' listener has returned.
	''' </summary>
	Private Sub mobjEngine_Database_AfterOpenDatabase(ByVal strNewTableName As String) Handles mobjEngine_Database.AfterOpenDatabase
	  On Error GoTo ErrorHandler

		RaiseEvent AfterOpenDatabase(strNewTableName)
		RaiseEvent BeginSessionRecordUpdate()

		SessionNotify("Open Table: " & strNewTableName)

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' The table name is relayed unchanged; nothing else happens before the close.
	''' </summary>
	Private Sub mobjEngine_Database_BeforeCloseDatabase(ByVal strTableName As String) Handles mobjEngine_Database.BeforeCloseDatabase
	  On Error GoTo ErrorHandler

		RaiseEvent BeforeCloseDatabase(strTableName)

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' After a close the order is the same as after an open: the close event first, then
	''' BeginSessionRecordUpdate.
	''' </summary>
	Private Sub mobjEngine_Database_AfterCloseDatabase(ByVal strTableName As String) Handles mobjEngine_Database.AfterCloseDatabase
	  On Error GoTo ErrorHandler

		RaiseEvent AfterCloseDatabase(strTableName)
		RaiseEvent BeginSessionRecordUpdate()

		' The status line is written only for a non-empty name; with an empty name both events
		' above are still raised. For "Orders" the line reads "Close Table: Orders".
		If strTableName <> "" Then SessionNotify("Close Table: " & strTableName)

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' Unlike most relays here, the status notification is written before the session event is
	''' raised, so the message is already recorded if a DSNInvalid listener fails and the handler
	''' resumes past it.
	''' </summary>
	Private Sub mobjEngine_Database_DSNInvalid(ByVal strDSN As String) Handles mobjEngine_Database.DSNInvalid
	  On Error GoTo ErrorHandler
		SessionNotify("DSN falilure:" & strDSN)
		RaiseEvent DSNInvalid(strDSN)

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' Database engine errors reach SessionError with message, title, number and flags unchanged.
	''' The strings are ByVal here, unlike the import handler's ByRef strings, so nothing
	''' SessionError does to them reaches the engine.
	''' </summary>
	Private Sub mobjEngine_Database_FTError(strMsg As String,
																					strMsgTitle As String,
																					intErrNum As Integer,
																					intFlags As Integer) Handles mobjEngine_Database.FTError
	  On Error GoTo ErrorHandler

		SessionError(strMsg, strMsgTitle, intErrNum, intFlags)

		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' Database engine notifications share SessionNotify with the importer's notifications.
	''' </summary>
	Private Sub mobjEngine_Database_FTNotify(strMsg As String) Handles mobjEngine_Database.FTNotify
	  On Error GoTo ErrorHandler

		SessionNotify(strMsg)

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' Raises the same FTQuery session event as the import handler. Only btnResponse is ByRef here,
	''' so a listener's answer flows back to the engine, while changes a listener makes to the
	''' message or title stay in this handler's local copies.
	''' </summary>
	Private Sub mobjEngine_Database_FTQuery(strMsg As String,
																					strMsgTitle As String,
																					ByRef btnResponse As genmMsgBoxResult,
																					btnDefault As genmMsgBoxResult) Handles mobjEngine_Database.FTQuery
	  On Error GoTo ErrorHandler

		RaiseEvent FTQuery(strMsg, strMsgTitle, btnResponse, btnDefault)

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' Forwards a history entry to the core history logger. The engine's twelve values are passed
	''' through in order: event ID, three description parameters, two groups of three detail
	''' parameters, the verify flag and the alternate path. The logger's last three arguments are
	''' fixed at False, "" and 0 for every entry from the database engine.
	''' </summary>
	Private Sub mobjEngine_Database_LogHistory(venmHistoryEventID As genmHistoryEventID,
																						 strDescriptionParam1 As String,
																						 strDescriptionParam2 As String,
																						 strDescriptionParam3 As String,
																						 strDetail1Param1 As String,
																						 strDetail1Param2 As String,
																						 strDetail1Param3 As String,
																						 strDetail2Param1 As String,
																						 strDetail2Param2 As String,
																						 strDetail2Param3 As String,
																						 blnVerifyFile As Boolean,
																						 strAlternatePath As String) Handles mobjEngine_Database.LogHistory
	  On Error GoTo ErrorHandler

		mobjCore.HistoryLogger.LogHistory(venmHistoryEventID,
																			strDescriptionParam1,
																			strDescriptionParam2,
																			strDescriptionParam3,
																			strDetail1Param1,
																			strDetail1Param2,
																			strDetail1Param3,
																			strDetail2Param1,
																			strDetail2Param2,
																			strDetail2Param3,
																			blnVerifyFile,
																			strAlternatePath,
																			False,
																			"",
																			0)

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' Record pointer moves arrive as a before and after pair: for a move from record 4 to 5, 4 is
	''' relayed here and 5 comes through RecPtrChangeCompleted.
	''' </summary>
	Private Sub mobjEngine_Database_RecPtrWillChange(ByVal intOldRecPtr As Integer) Handles mobjEngine_Database.RecPtrWillChange
	  On Error GoTo ErrorHandler

		RaiseEvent RecPtrWillChange(intOldRecPtr)

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	Private Sub mobjEngine_Database_RecPtrChangeCompleted(ByVal intNewRecPtr As Integer) Handles mobjEngine_Database.RecPtrChangeCompleted
	  On Error GoTo ErrorHandler

		RaiseEvent RecPtrChangeCompleted(intNewRecPtr)

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' Field value changes follow the same pair pattern, keyed by field name. The values are typed
	''' Object, so listeners must cast them to the field's own type.
	''' </summary>
	Private Sub mobjEngine_Database_RecValWillChange(ByVal strFieldName As String, ByVal vntOldFieldVal As Object) Handles mobjEngine_Database.RecValWillChange
	  On Error GoTo ErrorHandler

		RaiseEvent RecValWillChange(strFieldName, vntOldFieldVal)

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	Private Sub mobjEngine_Database_RecValChangeCompleted(ByVal strFieldName As String, ByVal vntNewFieldVal As Object) Handles mobjEngine_Database.RecValChangeCompleted
	  On Error GoTo ErrorHandler

		RaiseEvent RecValChangeCompleted(strFieldName, vntNewFieldVal)

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' Opens a wait message with a caption, a progress range and two display flags, all passed
	''' through untouched. No range check is made here, so an intMin larger than intMax reaches
	''' listeners as is.
	''' </summary>
	Private Sub mobjEngine_Database_WaitMsgLoad(strLabel As String,
																							intMin As Integer,
																							intMax As Integer,
																							bShowProgBar As Boolean,
																							bModal As Boolean) Handles mobjEngine_Database.WaitMsgLoad
	  On Error GoTo ErrorHandler

		RaiseEvent WaitMsgLoad(strLabel, intMin, intMax, bShowProgBar, bModal)

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' Per-record progress goes out as given, with no clamping. A listener turning 25 of 100 into
	''' 25% must guard against intMaxRec = 0 itself.
	''' </summary>
	Private Sub mobjEngine_Database_WaitMsgRecProcessed(intCurRec As Integer,
																											intMaxRec As Integer) Handles mobjEngine_Database.WaitMsgRecProcessed
	  On Error GoTo ErrorHandler

		RaiseEvent WaitMsgRecProcessed(intCurRec, intMaxRec)

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' An argument-free progress tick, relayed as is.
	''' </summary>
	Private Sub mobjEngine_Database_WaitMsgProgress() Handles mobjEngine_Database.WaitMsgProgress
	  On Error GoTo ErrorHandler

		RaiseEvent WaitMsgProgress()

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' The session does not check that WaitMsgLoad came first, so listeners see load, progress and
	''' close in exactly the engine's order.
	''' </summary>
	Private Sub mobjEngine_Database_WaitMsgClose() Handles mobjEngine_Database.WaitMsgClose
	  On Error GoTo ErrorHandler

		RaiseEvent WaitMsgClose()

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next


	End Sub

	''' <summary>
	''' Token engine errors take the same SessionError route as database and import errors, so all
	''' three components report through one path.
	''' </summary>
	Private Sub mobjEngine_Tokens_FTError(strMsg As String, strMsgTitle As String, intErrNum As Integer, intFlags As Integer) Handles mobjEngine_Tokens.FTError
	  On Error GoTo ErrorHandler

		SessionError(strMsg, strMsgTitle, intErrNum, intFlags)

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' Adds and deletes of linked projects carry no data, so listeners must read the linked project
	''' list again when either event fires.
	''' </summary>
	Private Sub mobjLinkedProjects_LinkedProjectAdded() Handles mobjLinkedProjects.LinkedProjectAdded
	  On Error GoTo ErrorHandler

		RaiseEvent LinkedProjectAdded()

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	Private Sub mobjLinkedProjects_LinkedProjectDeleted() Handles mobjLinkedProjects.LinkedProjectDeleted
	  On Error GoTo ErrorHandler

		RaiseEvent LinkedProjectDeleted()

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' A new lookup list's name, description, entry count and list type are relayed unchanged.
	''' </summary>
	Private Sub mobjLookupLists_LookupListAdded(strLookupListName As String,
																							strDescription As String,
																							intEntries As Integer,
																							venmListType As genmListType) Handles mobjLookupLists.LookupListAdded
	  On Error GoTo ErrorHandler

		RaiseEvent LookupListAdded(strLookupListName, strDescription, intEntries, venmListType)

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	Private Sub mobjLookupLists_LookupListDeleted(strLookupListName As String) Handles mobjLookupLists.LookupListDeleted
	  On Error GoTo ErrorHandler

		RaiseEvent LookupListDeleted(strLookupListName)

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' Entry count changes are keyed by list name, and the count is passed on as received.
	''' </summary>
	Private Sub mobjLookupLists_ListRowCountChanged(strLookupListName As String,
																									intEntries As Integer) Handles mobjLookupLists.ListRowCountChanged
	  On Error GoTo ErrorHandler

		RaiseEvent ListRowCountChanged(strLookupListName, intEntries)

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc, 0, genmTraceLineColor.eTraceLineRed, -1)
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub

	''' <summary>
	''' The task GUID and the list of action indexes to select are relayed. The List object itself
	''' is passed on, not a copy, so a listener that changes it changes the project's list as well.
	''' </summary>
	Private Sub mobjProject_ActionsInTaskModified(strTaskGUID As String,
																								lstActionIndexesToBeSelected As List(Of Integer)) Handles mobjProject.ActionsInTaskModified
	  On Error GoTo ErrorHandler

		RaiseEvent ActionsInTaskModified(strTaskGUID, lstActionIndexesToBeSelected)

		On Error Resume Next
		Exit Sub

ErrorHandler:
		Dim intErr As Integer = Err.Number
		Dim strErrDesc As String = Err.Description
		If Not mobjDiag Is Nothing Then
			' This handler writes the error as a black trace item with the text Error = '...'
			' instead of the red AddTraceErr entry the other handlers use. The error number only
			' reaches MyPrintErr.
			If mobjDiag.IsTraceOn = True Then
				mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Error = '" & strErrDesc & "'", 0, 0, False, genmTraceLineColor.eTraceLineBlack, True, False, -1)
			End If
		End If
		MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
		Resume Next

	End Sub
#End Region

End Class
