' Runs script actions that need no target window: duplicating a variable, emptying a folder or the
' Recycle Bin, changing a service's startup mode, reformatting a lookup list column, evaluating a
' formula into a variable or field, and reading facts about a list. Each method reads its settings
' from the action's ExtProp bag and expands tokens in them through mobjEngine_Tokens or mobjCore.
' It then checks them against the project's variables, lists or current data record, and acts.
' Failures the code foresees are recorded through mobjRunSettings.Error_Action.SetError instead of
' being raised, and the method then leaves. With Option Strict Off, ExtProp values become Boolean,
' enum and String values through implicit run-time conversion.
Option Strict Off
Option Explicit On

Imports System.Reflection
Imports System.ServiceProcess
Imports FOXConstants
Imports FOXCore
Imports FOXDiag.modDiag
Imports FOXEnum
Imports FOXLanguage
Imports FOXProject

Partial Public Class CTarget_NoTarget
	Implements IDisposable

	'Assign variables

	''' <summary> Duplicates a variable under a new name. </summary>
	Public Sub Execute_DuplicateVariable(ByRef objAction As CAction)
		' Copies an existing variable to a new name. The source name has tokens expanded and is
		' trimmed, but the new name is used as stored in the action. If the new name is taken, the
		' copy is refused unless the replace flag is set; with the flag set, the old variable is
		' deleted first.
		Dim strVariable As String = String.Empty ' Variable of the variable to duplicate
		Dim strNewVariable As String = String.Empty ' Variable that duplicate will be saved as
		Dim blnOverWrite As Boolean = False ' Determines whether to overwrite the destination variable if it already exists
		Dim objVariable As CVariable = Nothing ' The source Variable
		Dim objDuplicateVariable As CVariable = Nothing ' Represents the copied source variable with the duplicate name

		' An unexpected error is logged at PROC_ERR, and Resume Next then carries on with the
		' statement after the one that failed, so one failure does not stop the remaining steps.
		On Error GoTo PROC_ERR

		With objAction
			If .ActionType = genmActionTypes.SOPExecDuplicateVariable Then

				With .ExtProp

					If .PropertyExists("DUPLICATEVARIABLE_VARIABLE") Then
						strVariable = CStr(.Value("DUPLICATEVARIABLE_VARIABLE"))
					End If

					If .PropertyExists("DUPLICATEVARIABLE_SAVEAS") Then
						strNewVariable = CStr(.Value("DUPLICATEVARIABLE_SAVEAS"))
					End If

					If .PropertyExists("DUPLICATEVARIABLE_REPLACE") Then
						blnOverWrite = CBool(.Value("DUPLICATEVARIABLE_REPLACE"))
					End If

				End With

				strVariable = mobjCore.TranslateEntireString(strVariable).Trim

				' The source must exist in the project's variables. If it does not, a
				' variable_notfound error naming it is recorded and control jumps straight to
				' cleanup, so nothing is copied or deleted.
				If Not mobjProject.Variables.VariableExists(strVariable) Then

					If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Source Variable Does not Exist!", 0, 0, True, genmTraceLineColor.clrNormal, True, False, -1)

					mobjRunSettings.Error_Action.SetError(genmActionErrorType.variable_notfound, MethodBase.GetCurrentMethod(), strVariable, False)

					GoTo EXISTS
				End If

				objVariable = mobjProject.Variables.VariableByName(strVariable)

				' The destination is looked up in mobjVariables, the same collection the copy is
				' added to below.
				If mobjVariables.VariableExists(strNewVariable) Then

					If blnOverWrite = False Then

						mobjRunSettings.Error_Action.SetError(genmActionErrorType.general_failure, MethodBase.GetCurrentMethod(), "Unable to create the variable because a variable named " & Chr(34) & strNewVariable & Chr(34) & " already exists.", False)

						GoTo EXISTS
					Else
						' With overwrite set, the existing destination is removed before the add,
						' so the add below works on a free name.
						mobjVariables.DeleteVariable(strNewVariable, True)
					End If

				End If

				' The copy is a new CVariable filled from the source and then renamed, so the
				' rename touches only the new object and not objVariable.
				objDuplicateVariable = New CVariable
				objDuplicateVariable.Copy(objVariable)
				objDuplicateVariable.Name = strNewVariable

				If Not mobjVariables.AddVariableByObject(objDuplicateVariable, True) Then
					mobjRunSettings.Error_Action.SetError(genmActionErrorType.general_failure, MethodBase.GetCurrentMethod(), "Failed to create the variable.", False)
				End If
			End If
		End With

EXISTS:
		' Both the early exits above and normal completion reach this label. Errors during the
		' cleanup are ignored.
		On Error Resume Next

		objVariable = Nothing
		objDuplicateVariable = Nothing

		Exit Sub

PROC_ERR:
		Dim lngErrNo As Integer = Err.Number
		Dim strErrDesc As String = Err.Description

		If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErrNo, strErrDesc, 0, genmTraceLineColor.clrError, -1)

		MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNo, strErrDesc)

		Resume Next

	End Sub

	''' <summary> EMPTY FOLDER </summary>
	Public Function Execute_EmptyFolder(ByRef objAction As CAction) As Boolean
		' Deletes the contents of a folder, optionally sending them to the Recycle Bin. It returns
		' True only when the folder exists and EmptyDirectory reports success. A missing action or
		' Win32 helper returns False without recording an error.
		Execute_EmptyFolder = False

		Dim lngErrNo As Integer
		Dim strErrDesc As String
		Dim blnUseRecycleBin As Boolean = False
		Dim strDirectory As String = String.Empty

		On Error GoTo PROC_ERR

		If (objAction Is Nothing) Then GoTo PROC_EXIT
		If (mobjWin32Helper Is Nothing) Then GoTo PROC_EXIT

		Execute_EmptyFolder = False

		With objAction.ExtProp

			' Both properties are optional. Without them the folder path stays empty and the
			' Recycle Bin is not used.
			If .PropertyExists("FOLDER") Then strDirectory = .Value("FOLDER")
			If .PropertyExists("USERECYCLEBIN") Then blnUseRecycleBin = .Value("USERECYCLEBIN")

		End With

		With mobjEngine_Tokens
			' Tokens in the folder path are expanded before the existence check, so the check, the
			' status text and the emptying all use the same final path.
			strDirectory = .TranslateEntireString(strDirectory, False, False)
		End With

		If Not mobjWin32Helper.DirectoryExists(strDirectory) Then
			mobjRunSettings.Error_Action.SetError(genmActionErrorType.general_failure, MethodBase.GetCurrentMethod(), "Directory '" & strDirectory & "' not found.", False)
			GoTo PROC_EXIT
		End If

		' The status text stays visible while the folder is emptied and is cleared at PROC_EXIT.
		mobjRunSettings.UpdateExecutionStatus("Emptying Folder '" & strDirectory & "'")

		If Not mobjWin32Helper.EmptyDirectory(strDirectory, blnUseRecycleBin) Then
			mobjRunSettings.Error_Action.SetError(genmActionErrorType.general_failure, MethodBase.GetCurrentMethod(), "FAILED to empty '" & strDirectory & "'.", False)
			GoTo PROC_EXIT
		End If

		Execute_EmptyFolder = True

		GoTo PROC_EXIT

PROC_ERR:
		lngErrNo = Err.Number
		strErrDesc = Err.Description

		If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErrNo, strErrDesc, 0, genmTraceLineColor.clrError, -1)

		MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNo, strErrDesc)

		Resume Next

PROC_EXIT:
		' Every exit passes here, including the early ones for a missing action or folder, so the
		' status text is always reset to empty.
		On Error Resume Next

		mobjRunSettings.UpdateExecutionStatus("")

		Exit Function

	End Function

	''' <summary> EMPTY RECYCLE BIN </summary>
	Public Function Execute_EmptyRecycleBin() As Boolean
		' Empties the Recycle Bin through the Win32 helper, passing the application's window
		' handle. It returns True only when the helper's call returns 0. Any other result leaves
		' the return value False, and no error is recorded through Error_Action.
		On Error GoTo PROC_ERR

		Execute_EmptyRecycleBin = False

		Dim lngResult As Integer

		mobjRunSettings.UpdateExecutionStatus("Emptying Recycle Bin...")

		lngResult = mobjWin32Helper.Win32APIHelper.SHEmptyRecycleBinHelper(mobjSessionSettings.FTAppHandle, "", 1UI)

		If (lngResult = 0) Then Execute_EmptyRecycleBin = True

		mobjRunSettings.UpdateExecutionStatus("")

		GoTo PROC_EXIT

PROC_ERR:
		Dim lngErrNo As Integer = Err.Number
		Dim strErrDesc As String = Err.Description

		If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErrNo, strErrDesc, 0, genmTraceLineColor.clrError, -1)

		MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNo, strErrDesc)

		Resume Next

PROC_EXIT:

		Exit Function

	End Function

	''' <summary> Execute Enable Service SOP Action </summary>
	Public Sub Execute_EnableService(ByRef objAction As CAction)
		' Sets a service's startup mode from the action's settings. Only the project's Automatic
		' and Manual choices are mapped to ServiceStartMode. Any other value is reported as an
		' invalid startup type, and the service is left unchanged.
		Dim strServiceName As String

		Dim enmStartupType As genmEnableServiceStartupType = CType(0, genmEnableServiceStartupType)

		Dim enumStartupType As ServiceStartMode = ServiceStartMode.Automatic

		Dim strError As String = String.Empty

		On Error GoTo PROC_ERR
		mobjRunSettings.UpdateExecutionStatus("Enabling service...")

		' Unlike the other actions here, both properties are read without a PropertyExists check.
		strServiceName = objAction.ExtProp.Value("ENABLESERVICE_SERVICE")
		strServiceName = mobjEngine_Tokens.TranslateEntireString(strServiceName, False, False)

		' The stored value is converted to the enum implicitly. A value matching neither handled
		' member falls to Case Else.
		enmStartupType = objAction.ExtProp.Value("ENABLESERVICE_STARTUPTYPE")

		Select Case enmStartupType
			Case genmEnableServiceStartupType.Automatic
				enumStartupType = ServiceStartMode.Automatic
			Case genmEnableServiceStartupType.Manual
				enumStartupType = ServiceStartMode.Manual
			Case Else
				strError = "Invalid service startup type specified."

				mobjRunSettings.Error_Action.SetError(genmActionErrorType.general_failure, MethodBase.GetCurrentMethod(), strError, False)
				GoTo PROC_EXIT
		End Select

		' strError is passed to the helper. After a False return, whatever text it holds becomes
		' the recorded error message.
		If Not mobjWin32Helper.SetServiceStartupState(strServiceName, enumStartupType, strError) Then
			mobjRunSettings.Error_Action.SetError(genmActionErrorType.general_failure, MethodBase.GetCurrentMethod(), strError, False)
			GoTo PROC_EXIT
		End If

		GoTo PROC_EXIT

PROC_ERR:
		Dim lngErrNo As Integer = Err.Number
		Dim strErrDesc As String = Err.Description

		If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErrNo, strErrDesc, 0, genmTraceLineColor.clrError, -1)

		MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNo, strErrDesc)

		Resume Next

PROC_EXIT:
		' The status text set at the start is cleared on every exit, including the invalid startup
		' type path.
		On Error Resume Next

		mobjRunSettings.UpdateExecutionStatus("")

	End Sub

	''' <summary>
	''' Applies a text or number formula to one column of a lookup list. Before formatting it
	''' checks, in order, that the list exists, that the named column exists, that the text boxes
	''' the method needs are filled, and that they are numeric where required. List and column names
	''' are token-expanded and trimmed. The two text box values are expanded but not trimmed, so
	''' spaces in them are kept. The formatting itself is done by LookupLists.FormatColumn, and any
	''' failed check records an error and skips it.
	''' </summary>
	Public Sub Execute_FormatListColumn(ByRef objAction As CAction)
		Dim strList As String = String.Empty
		Dim enumColumn As genmFormatListColumnColumn = CType(0, genmFormatListColumnColumn)
		Dim strColumn As String = String.Empty
		Dim blnIncludeHeaders As Boolean = False
		Dim enumFormulaType As genmFormatListColumnFormulaType = CType(0, genmFormatListColumnFormulaType)
		Dim enumFormula As genmFormatListColumnFormulaMethod = CType(0, genmFormatListColumnFormulaMethod)
		Dim strTextBox1 As String = String.Empty
		Dim strTextBox2 As String = String.Empty
		Dim objLookupList As CLookupList

		On Error GoTo PROC_ERR

		' Get the SOP's properties
		With objAction.ExtProp
			If .PropertyExists("FORMATLISTCOLUMN_LIST") Then
				strList = .Value("FORMATLISTCOLUMN_LIST")
				strList = mobjEngine_Tokens.TranslateEntireString(strList, False, False).Trim
			End If
			If .PropertyExists("FORMATLISTCOLUMN_COLUMN") Then enumColumn = .Value("FORMATLISTCOLUMN_COLUMN")
			If .PropertyExists("FORMATLISTCOLUMN_COLUMNSTRING") Then
				strColumn = .Value("FORMATLISTCOLUMN_COLUMNSTRING")
				strColumn = mobjEngine_Tokens.TranslateEntireString(strColumn, False, False).Trim
			End If
			If .PropertyExists("FORMATLISTCOLUMN_INCLUDEHEADERS") Then blnIncludeHeaders = .Value("FORMATLISTCOLUMN_INCLUDEHEADERS")
			If .PropertyExists("FORMATLISTCOLUMN_FORMULATYPE") Then enumFormulaType = .Value("FORMATLISTCOLUMN_FORMULATYPE")
			If .PropertyExists("FORMATLISTCOLUMN_FORMULAMETHOD") Then enumFormula = .Value("FORMATLISTCOLUMN_FORMULAMETHOD")
			If .PropertyExists("FORMATLISTCOLUMN_TEXTBOX1") Then
				strTextBox1 = .Value("FORMATLISTCOLUMN_TEXTBOX1")
				strTextBox1 = mobjEngine_Tokens.TranslateEntireString(strTextBox1, False, False)
			End If
			If .PropertyExists("FORMATLISTCOLUMN_TEXTBOX2") Then
				strTextBox2 = .Value("FORMATLISTCOLUMN_TEXTBOX2")
				strTextBox2 = mobjEngine_Tokens.TranslateEntireString(strTextBox2, False, False)
			End If
		End With

		' The list is looked up by its translated, trimmed name. A missing list ends the action
		' before any column or formula checks.
		If mobjProject.LookupLists.LookupListExists(strList) Then
			objLookupList = mobjProject.LookupLists.LookupList(strList)
		Else
			' Throw error if list does not exist
			mobjRunSettings.Error_Action.SetError(genmActionErrorType.list_failure, MethodBase.GetCurrentMethod(), "The specified list " & Chr(34) & strList & Chr(34) & " does not exist.", False)
			GoTo PROC_EXIT
		End If

		' Error check the columns
		If enumColumn = genmFormatListColumnColumn.genstrColumn Then
			' The column name is validated only when the column is chosen by name. For other
			' column choices, strColumn is still passed to FormatColumn but is not checked here.
			If strColumn = "" Then
				If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The column field is empty", 0, genmTraceLineColor.clrError, -1)
				' Throw error if column field is empty
				mobjRunSettings.Error_Action.SetError(genmActionErrorType.general_failure, MethodBase.GetCurrentMethod(), "The column field is empty.", False)
				GoTo PROC_EXIT
			End If
			If objLookupList.Columns.LookupListColExists(strColumn) Then
				' Item No exists as a column but may not be formatted. It is compared with the
				' literal name after trimming.
				If strColumn = "Item No" Then
					mobjRunSettings.Error_Action.SetError(genmActionErrorType.list_failure, MethodBase.GetCurrentMethod(), "You cannot format the Item No column.", False)
					GoTo PROC_EXIT
				End If
			Else
				' Throw error if column does not exist
				mobjRunSettings.Error_Action.SetError(genmActionErrorType.list_failure, MethodBase.GetCurrentMethod(), "The specified column does not exist.", False)
				GoTo PROC_EXIT
			End If
		End If

		' Error check the formula and textboxes
		Select Case enumFormula
			' Replace uses both text boxes, so both must be non-empty.
			Case genmFormatListColumnFormulaMethod.genReplace
				If strTextBox1 = "" Then
					If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The first textbox field is empty", 0, genmTraceLineColor.clrError, -1)
					' Throw error if the first textbox field is empty
					mobjRunSettings.Error_Action.SetError(genmActionErrorType.general_failure, MethodBase.GetCurrentMethod(), "The first textbox field is empty.", False)
					GoTo PROC_EXIT
				End If
				If strTextBox2 = "" Then
					If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The second textbox field is empty", 0, genmTraceLineColor.clrError, -1)
					' Throw error if the second textbox field is empty
					mobjRunSettings.Error_Action.SetError(genmActionErrorType.general_failure, MethodBase.GetCurrentMethod(), "The second textbox field is empty.", False)
					GoTo PROC_EXIT
				End If
			' Grouping delimiter and thousands separator need no text box content. Every other
			' method needs at least the first box filled.
			Case genmFormatListColumnFormulaMethod.genGroupingDelimiter, genmFormatListColumnFormulaMethod.genThousandsSeparator
				' Pass.
			Case Else
				If strTextBox1 = "" Then
					If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The first textbox field is empty", 0, genmTraceLineColor.clrError, -1)
					' Throw error if the first textbox field is empty
					mobjRunSettings.Error_Action.SetError(genmActionErrorType.general_failure, MethodBase.GetCurrentMethod(), "The first textbox field is empty.", False)
					GoTo PROC_EXIT
				End If
		End Select

		' Error check the textbox contents based on the formula and type
		If enumFormulaType = genmFormatListColumnFormulaType.genNumber Then
			Dim decValue As Decimal = 0
			' Verify that first textbox value is decimal
			If enumFormula <> genmFormatListColumnFormulaMethod.genGroupingDelimiter AndAlso enumFormula <> genmFormatListColumnFormulaMethod.genThousandsSeparator AndAlso Not Decimal.TryParse(strTextBox1, decValue) Then
				If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The first textbox field is not numeric", 0, genmTraceLineColor.clrError, -1)
				' Throw error if not decimal
				mobjRunSettings.Error_Action.SetError(genmActionErrorType.general_failure, MethodBase.GetCurrentMethod(), "The first textbox field is not numeric.", False)
				GoTo PROC_EXIT
			End If
		ElseIf enumFormula = genmFormatListColumnFormulaMethod.genExtract OrElse enumFormula = genmFormatListColumnFormulaMethod.genInsert Then
			' Verify that first textbox value is numeric for extract / insert formulas
			If Not IsNumeric(strTextBox1) Then
				' For any other formula type, only Extract and Insert need a number in the first
				' box. They are checked with IsNumeric instead of Decimal.TryParse, and other
				' methods accept any first-box text.
				If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The first textbox field is not numeric", 0, genmTraceLineColor.clrError, -1)
				' Throw error if not numeric
				mobjRunSettings.Error_Action.SetError(genmActionErrorType.general_failure, MethodBase.GetCurrentMethod(), "The first textbox field is not numeric.", False)
				GoTo PROC_EXIT
			End If
		End If

		' Select the formula to be used on the list column
		Select Case enumFormula
			' Only methods whose enum values lie in genAppend to genSuppressTrailingDecimals or
			' genInsert to genThousandsSeparator are sent to FormatColumn. A value outside both
			' ranges, including one between them, is rejected as an invalid selection. Reordering
			' or inserting enum members therefore changes which methods are accepted.
			Case genmFormatListColumnFormulaMethod.genAppend To genmFormatListColumnFormulaMethod.genSuppressTrailingDecimals, genmFormatListColumnFormulaMethod.genInsert To genmFormatListColumnFormulaMethod.genThousandsSeparator
				' Format the list
				If mobjProject.LookupLists.FormatColumn(objLookupList.Name, enumColumn, strColumn, blnIncludeHeaders, enumFormula, strTextBox1, strTextBox2) Then
					' Success
				Else
					' A False result from FormatColumn is reported without detail. No jump is
					' needed because flow reaches PROC_EXIT next anyway.
					If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "An error occurred while formatting the column in the list.", 0, genmTraceLineColor.clrError, -1)
					' Throw error if failed to format
					mobjRunSettings.Error_Action.SetError(genmActionErrorType.general_failure, MethodBase.GetCurrentMethod(), "An error occurred while formatting the column in the list.", False)
				End If
			Case Else
				If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "Unexpected formula selection", 0, genmTraceLineColor.clrError, -1)
				' Throw error if unexpected formula selection
				mobjRunSettings.Error_Action.SetError(genmActionErrorType.general_failure, MethodBase.GetCurrentMethod(), "The formula selection is invalid.", False)
		End Select

' Normal completion and every failed check arrive here. PROC_ERR sits below this label, so it is
' reached only through On Error.
PROC_EXIT:
		On Error Resume Next

		objLookupList = Nothing

		Exit Sub

PROC_ERR:
		Dim lngErrNo As Integer = Err.Number
		Dim strErrDesc As String = Err.Description

		If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErrNo, strErrDesc, 0, genmTraceLineColor.clrError, -1)

		MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNo, strErrDesc)

		Resume Next

	End Sub

	''' <summary>
	''' Evaluates a formula and stores the resulting text in an existing variable or in a field of
	''' the current data record. It returns True only when the value was written. The formula is
	''' checked with IsValidFormula, rewritten by CastFunctionParams to wrap variables in casts, and
	''' then turned into the result string by TranslateEntireString. An unexpected error goes to
	''' FatalError, which records it and exits with False instead of resuming.
	''' </summary>
	Public Function Execute_Formula(ByRef objAction As CAction) As Boolean
		Dim strOrigFormula As String
		Dim strDestination As String
		Dim strError As String

		Execute_Formula = False

		On Error GoTo FatalError

		Dim blnDestinationIsVariable As Boolean
		Dim strDestinationVariable As String = ""
		Dim strDestinationField As String = ""

		' Get Formula Information
		If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 3, genmTraceLineColor.clrNormal, -1)

		With objAction.ExtProp
			' The property keys are fetched from the constants table through mobjConst, not
			' written as literals.
			strOrigFormula = .Value(CStr(mobjConst.GetConst(CConstants.genm.SOPFormula_Formula)))
			strDestination = .Value(CStr(mobjConst.GetConst(CConstants.genm.SOPFormula_SaveTo)))
		End With

		' Only the destination is reduced here with TranslateDownToLastToken. The formula text is
		' translated later, after the cast pass.
		strDestination = mobjEngine_Tokens.TranslateDownToLastToken(strDestination)

		If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "strOrigFormula='" & strOrigFormula & "' -> strDestination='" & strDestination & "'", 0, 0, False, genmTraceLineColor.clrNormal, True, False, -1)

		Dim strResult As String = ""

		With mobjEngine_Tokens
			.Engine_ScriptControl.RespondToVBScriptErrors = False

			' An invalid formula stops here with a general failure. The trace shows an empty
			' result because nothing has been evaluated yet.
			If Not .IsValidFormula(strOrigFormula, False) Then
				If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "EvaluateFormula('" & strOrigFormula & "') => strResult='" & strResult & "' => Return = False", 0, 0, False, genmTraceLineColor.clrNormal, True, False, -1)
				strError = "The formula expression is invalid and could not be evaluated."
				mobjRunSettings.Error_Action.SetError(genmActionErrorType.general_failure, MethodBase.GetCurrentMethod(), strError, False)
				GoTo PROC_EXIT
			End If

			' Call the casting function using the formula as a parameter. The
			' function modifies the paramter adding any variables that had to
			' be cast. This way the formula changed to something like this...
			'
			' (CStr(var_str1) + CStr(var_str2) + CStr(var_str3))

			If Not .CastFunctionParams(strOrigFormula) Then
				' A failed cast pass is only traced. Evaluation continues with the formula as
				' CastFunctionParams left it.
				If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The call to CastFunctionParams(" & strOrigFormula & ") Failed.", 1, 0, False, genmTraceLineColor.clrNormal, True, False, -1)
			End If

			' call on the function that performs translation - pass the
			' formula and it is translated. This function must be located
			' in one of the various API Token classes
			strResult = .TranslateEntireString(strOrigFormula, False, False)

			If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "EvaluateFormula('" & strOrigFormula & "') => strResult='" & strResult & "' => Return = True", 0, 0, False, genmTraceLineColor.clrNormal, True, False, -1)

			' Validate Destination
			Select Case Mid(strDestination, 1, 2)
				' The first two characters pick the destination kind by matching the variable or
				' field prefix constant. The name is Mid(strDestination, 3, Len - 3), which drops
				' those two characters and the last one. For example, an 8-character destination
				' yields characters 3 to 7, a 5-character name.
				Case CStr(mobjConst.GetConst(CConstants.genm.SOPFormula_VariablePrefix))
					blnDestinationIsVariable = True
					strDestinationVariable = Mid(strDestination, 3, Len(strDestination) - 3)
				Case CStr(mobjConst.GetConst(CConstants.genm.SOPFormula_FieldPrefix))
					blnDestinationIsVariable = False
					strDestinationField = Mid(strDestination, 3, Len(strDestination) - 3)
				Case Else
					' A destination that starts with neither prefix is rejected, and nothing is
					' written.
					mobjRunSettings.Error_Action.SetError(genmActionErrorType.general_failure, MethodBase.GetCurrentMethod(), "Invalid Destination.", False)
					GoTo PROC_EXIT
			End Select

			' Save Formula
			If blnDestinationIsVariable Then
				' Without a variables collection, the method exits with False and no error
				' recorded.
				If mobjVariables Is Nothing Then GoTo PROC_EXIT
				' The destination variable must already exist; it is not created here.
				If Not mobjVariables.VariableExists(strDestinationVariable) Then
					mobjRunSettings.Error_Action.SetError(genmActionErrorType.variable_notfound, MethodBase.GetCurrentMethod(), strDestinationVariable, False)
					GoTo PROC_EXIT
				End If
				mobjVariables.SetVariableValue(strDestinationVariable, strResult, True)
			Else
				' A field destination needs a current record, an existing field and a field that
				' is not protected, checked in that order. The protected-field message comes from
				' the language table with ~#1 replaced by the field name.
				If mobjDataEng.RecIsNothing Then
					mobjRunSettings.Error_Action.SetError(genmActionErrorType.field_dataenvrecnotset, MethodBase.GetCurrentMethod(), "", False)
					GoTo PROC_EXIT
				Else
					If Not mobjDataEng.FieldExists(strDestinationField) Then
						mobjRunSettings.Error_Action.SetError(genmActionErrorType.field_notfound, MethodBase.GetCurrentMethod(), strDestinationField, False)
						GoTo PROC_EXIT
					Else
						If mobjDataEng.IsProtectedField(strDestinationField) Then
							mobjRunSettings.Error_Action.SetError(genmActionErrorType.general_failure, MethodBase.GetCurrentMethod(), mobjLanguage.Lang("TARGET_GENERAL_ERROR_PROTECTEDFIELD", genmLanguage.genLanguageDefault).Replace("~#1", strDestinationField), False)
							GoTo PROC_EXIT
						End If
					End If
					' If SetFieldVal fails, the method returns False without recording an error of
					' its own.
					If Not mobjDataEng.SetFieldVal(strDestinationField, strResult, True, False) Then GoTo PROC_EXIT
				End If
			End If

		End With

		' Reached only after the value has been stored in the variable or field.
		Execute_Formula = True

PROC_EXIT:
		On Error Resume Next
		If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
			mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Exit Function -> Return = " & CStr(Execute_Formula), 0, 0, False, genmTraceLineColor.clrNormal, True, False, -1)
			mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.clrNormal, -1)
		End If

		Exit Function

FatalError:
		' Unlike the PROC_ERR handlers above, this handler records the error through
		' SetUnexpectedError and leaves without resuming, so the return value stays False.
		mobjRunSettings.Error_Action.SetUnexpectedError(Err.Number, Err.Description, MethodBase.GetCurrentMethod())
		GoTo PROC_EXIT

	End Function

	''' <summary>
	''' Stores one fact about a lookup list in an existing variable: its column count, the name of a
	''' column chosen by 1-based number, its row count, or its list type as an integer. Nothing
	''' happens unless the action is a list-info action. The list name goes through
	''' mobjEngine_Tokens and is trimmed. The column number and variable name go through
	''' mobjCore.TranslateEntireString and are not trimmed.
	''' </summary>
	Public Sub Execute_GetListInfo(ByRef objAction As CAction)
		Dim strList As String = String.Empty
		Dim enumGet As genmGetListInfoGet = CType(0, genmGetListInfoGet)
		Dim strColumnNum As String = String.Empty
		Dim strSaveTo As String = String.Empty
		Dim objLookupList As CLookupList = Nothing

		On Error GoTo PROC_ERR

		If objAction.ActionType = genmActionTypes.SOPListInfo Then

			' Get the SOP's properties
			With objAction.ExtProp
				If .PropertyExists("GETLISTINFOLIST") Then
					strList = .Value("GETLISTINFOLIST")
					strList = mobjEngine_Tokens.TranslateEntireString(strList, False, False).Trim
				End If
				If .PropertyExists("GETLISTINFOGET") Then enumGet = .Value("GETLISTINFOGET")
				If .PropertyExists("GETLISTINFOGETSTRING") Then
					strColumnNum = .Value("GETLISTINFOGETSTRING")
					strColumnNum = mobjCore.TranslateEntireString(strColumnNum)
				End If
				If .PropertyExists("GETLISTINFOSAVETO") Then
					strSaveTo = .Value("GETLISTINFOSAVETO")
					strSaveTo = mobjCore.TranslateEntireString(strSaveTo)
				End If
			End With

			' Verify that the list exists and retain a reference to it
			If mobjProject.LookupLists.LookupListExists(strList) Then
				objLookupList = mobjProject.LookupLists.LookupList(strList)
			Else
				' Throw error if list does not exist
				mobjRunSettings.Error_Action.SetError(genmActionErrorType.list_failure, MethodBase.GetCurrentMethod(), "The specified list " & Chr(34) & strList & Chr(34) & " does not exist.", False)
				GoTo PROC_EXIT
			End If

			' Verify that variable exists
			If Not mobjVariables.VariableExists(strSaveTo) Then
				mobjRunSettings.Error_Action.SetError(genmActionErrorType.variable_notfound, MethodBase.GetCurrentMethod(), strSaveTo, False)
				GoTo PROC_EXIT
			End If

			With objLookupList
				' Save the requested list information
				Select Case enumGet
					Case genmGetListInfoGet.genGetColumns
						mobjProject.Variables.SetVariableValue(strSaveTo, CStr(.Columns.Count), True)
					Case genmGetListInfoGet.genGetColumnNum
						' The column number is 1-based. With a 4-column list, "2" saves the name
						' of Columns(2), while "0" and "5" are out of range. IsNumeric accepts
						' fractions, and CInt rounds them half to even, so "2.5" selects column 2
						' and "3.5" selects column 4.
						If Not IsNumeric(strColumnNum) Then
							' Throw error if not numeric
							mobjRunSettings.Error_Action.SetError(genmActionErrorType.list_failure, MethodBase.GetCurrentMethod(), "The specified column number " & Chr(34) & strColumnNum & Chr(34) & " is not numeric.", False)
							GoTo PROC_EXIT
						ElseIf CInt(strColumnNum) < 1 OrElse CInt(strColumnNum) > .Columns.Count Then
							' Throw error if column does not exist
							mobjRunSettings.Error_Action.SetError(genmActionErrorType.list_failure, MethodBase.GetCurrentMethod(), "The specified column number " & Chr(34) & strColumnNum & Chr(34) & " is outside the column range of the list " & Chr(34) & strList & Chr(34) & ".", False)
							GoTo PROC_EXIT
						End If
						mobjProject.Variables.SetVariableValue(strSaveTo, .Columns(CInt(strColumnNum)).ColumnName, True)
					Case genmGetListInfoGet.genGetRows
						mobjProject.Variables.SetVariableValue(strSaveTo, CStr(.RowCount), True)
					Case genmGetListInfoGet.genGetType
						' The list type is saved as its underlying integer value, not as its
						' member name.
						mobjProject.Variables.SetVariableValue(strSaveTo, CStr(CInt(.ListType)), True)
					Case Else
						If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "Invalid get info selection", 0, genmTraceLineColor.clrError, -1)
						' Throw error if invalid get info selection
						mobjRunSettings.Error_Action.SetError(genmActionErrorType.list_failure, MethodBase.GetCurrentMethod(), "Invalid get info selection.", False)
						GoTo PROC_EXIT
				End Select
			End With
		End If

PROC_EXIT:
		' All exits end here, including an action of another type, which skips the whole body.
		On Error Resume Next

		objLookupList = Nothing

		Exit Sub

PROC_ERR:
		Dim lngErrNo As Integer = Err.Number
		Dim strErrDesc As String = Err.Description

		If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErrNo, strErrDesc, 0, genmTraceLineColor.clrError, -1)

		MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNo, strErrDesc)

		Resume Next

	End Sub

End Class
