' Carries out six actions from one class: clearing variables, closing the CD tray, closing the
' data file, converting a database field into a variable, converting one variable into another,
' and duplicating a list column. Each method reads its settings from the action's ExtProp
' collection. It works on shared engine objects such as mobjVariables, mobjProject, mobjDataEng
' and mobjEngine_Tokens. Failures are reported through mobjRunSettings.Error_Action, and an On
' Error handler traces to mobjDiag when tracing is on and calls MyPrintErr. The two conversion
' methods switch the thread culture while parsing and formatting, and they always restore the
' saved culture in Clean_Up.
Imports System.Reflection

Imports System.Globalization
Imports System.Threading

Imports FOXConstants.CConstants
Imports FOXConstants.CConstants.genm
Imports FOXCore
Imports FOXEnum
Imports FOXProject
Imports FOXDataEng
Imports FOXDiag.modDiag
Imports FOXEnum.genmActionDataType
Imports FOXEnum.genmActionErrorType
Imports FOXEnum.genmAttachMode
Imports FOXEnum.genmCalcVarDirection
Imports FOXEnum.genmCaseSensitivity
Imports FOXEnum.genmClick
Imports FOXEnum.genmClipboardPasteDataType
Imports FOXEnum.genmCompareModes
Imports FOXEnum.genmCountingDirection
Imports FOXEnum.genmDataEngErrorBehavior
Imports FOXEnum.genmDbDataTypes
Imports FOXEnum.genmDialogType
Imports FOXEnum.genmDuplicateFTPFileBehavior
Imports FOXEnum.genmDuplicateListColumnColumnPosition
Imports FOXEnum.genmEvaluateTokenError
Imports FOXEnum.genmExportDataFileOptions
Imports FOXEnum.genmFailureErrorType
Imports FOXEnum.genmFTPAccessMode
Imports FOXEnum.genmFTPTransferType
Imports FOXEnum.genmHTTPProtocolMethod
Imports FOXEnum.genmHTTPtoFTPTransferType
Imports FOXEnum.genmForAllObjectType
Imports FOXEnum.genmGetListItemPosition
Imports FOXEnum.genmGetNetworkSharesMode
Imports FOXEnum.genmGetNonProjectVariableRange
Imports FOXEnum.genmGotoMarkPosition
Imports FOXEnum.genmImapEmailAction
Imports FOXEnum.genmImapEmailSearchTest
Imports FOXEnum.genmLanguage
Imports FOXEnum.genmListPopulationCriteriaCompareMode
Imports FOXEnum.genmMoveRestriction
Imports FOXEnum.genmMapCDriveMode
Imports FOXEnum.genmNWLoginMode
Imports FOXEnum.genmOSClipboardType
Imports FOXEnum.genmPDFSearchTextActionOptions
Imports FOXEnum.genmPDFSearchTextMatchOptions
Imports FOXEnum.genmPerformFTPActionVerifyType
Imports FOXEnum.genmPlayProjectErrorLoggingLevel
Imports FOXEnum.genmPlayProjectExecutionMode
Imports FOXEnum.genmPlayProjectPassHandlingOption
Imports FOXEnum.genmPlayProjectSuccessLoggingLevel
Imports FOXEnum.genmProcessCloseType
Imports FOXEnum.genmProcessName
Imports FOXEnum.genmPut
Imports FOXEnum.genmRCMBoxContentsFilterType
Imports FOXEnum.genmScrollDirection
Imports FOXEnum.genmSetFilePropertiesAction
Imports FOXEnum.genmSetListPositionSubActionType
Imports FOXEnum.genmSetProcessStateState
Imports FOXEnum.genmSetVerificationMode
Imports FOXEnum.genmSortListDirection
Imports FOXEnum.genmStringPositionOption
Imports FOXEnum.genmSubString
Imports FOXEnum.genmTestAnnotationType
Imports FOXEnum.genmTestObjectDocumentType
Imports FOXEnum.genmTextEditor
Imports FOXEnum.genmToolBarNavigatory
Imports FOXEnum.genmTraceLineColor
Imports FOXEnum.genmTrueFalse
Imports FOXEnum.genmVariableDataType
Imports FOXEnum.genmVerificationType
Imports FOXEnum.genmVirtualKey
Imports FOXEnum.genmWait
Imports FOXEnum.genmWindowMessageTypes
Imports FOXEnum.genmWinHTTPClearOptions
Imports FOXEnum.genmWinHTTPSubmitOptions
Imports FOXEnum.genmZipRestrictions
Imports FOXFTPAPI.CAppFTP
Imports FOXHTTPAPI
Imports FOXImageEng
Imports FOXMouseHook.CMouse
Imports FOXProject.CAction
Imports FOXProject.CActions
Imports FOXTargetTech
Imports FOXTechFTP
Imports FOXTechHllapi
Imports IxsaZo
Imports FOXTechPDF.CPDF
Imports FOXTechPDF.mdlPDF
Imports FOXTechSlack.CApp
Imports LandeZa
Imports FOXTechUIA.CTechUIA
Imports FOXTechUIA.mdlTechUIA
Imports FOXUIAutoHelper.CUIAutomationHelper
Imports FOXUIAutoHelper.mdlUIAutomationHelper
Imports FOXWaitManager.CWaitManager
Imports System.ComponentModel
Imports FOXCore.CLookupLists
Imports FOXProject.CCommand
Imports FOXWin32.CPrint
Imports FOXWin32API.CWin32API
Imports FOXTokens.CEngine_Tokens
Imports FOXWin32.CWin32Helper
Imports FOXProject.CProject
Imports FOXCore.CProperty
Imports FOXCore.CVariable
Imports FOXCore.CVariables
Imports FOXLanguage.CLanguage
Imports FOXTech.CAppTech
Imports FOXEnum.genmMsgBoxIcon
Imports FOXEnum.genmApplicationMessage
Imports FOXEnum.genmFileAccess
Imports FOXEnum.genmFileShare
Imports FOXEnum.genmDeviceCapField
Imports FOXEnum.genmMouseButton
Imports FOXMouseHook.CMouseClickPoint
Imports FOXTokens.CEngine_Actions
Imports FOXTargetTech.CAppTargetTech
Imports FOXMenu.CApp
Imports FOXTechBrowser
Imports FOXEnum.genmExport
Imports FOXEnum.genmCreateDateFormat
Imports FOXCore.CProperties
Imports FOXSendInput.CVirtualInput
Imports GalvaTor
Imports FOXImapAPI.CImapAPI
Imports FOXEncryptionHelper.mdlEncryptionHelper
Imports FOXTechImages.CImageEng
Imports System.Configuration.ConfigurationManager
Imports FOXEnum.genmExecutionMode
Imports FOXEnum.genmActionExecutionResolution
Imports FOXWindowsService.CServiceTarget
Imports FOXPropertyGrid.CPropertyGrid
Imports FOXDataEngAPI.CAppDataEng
Imports FOXEncrypt.CTechEncrypt
Imports FOXPDFEngine.CPDFNativeEngine
Imports FOXPDFEngine.mdlPDFNativeEngine
Imports FOXEnum.genmSplitFileClearOption
Imports FOXEnum.genmGetMailItemsSortField
Imports FOXEnum.genmGetLinePosition
Imports FOXEnum.genmEncoding
Imports FOXEnum.genmOutlookFolder
Imports FOXEnum.genmSendKey

Partial Public Class CTarget_NoTarget
    Implements IDisposable


#Region "Action Procedures"

    ''' <summary>
    ''' Returns True only when execution reaches Clean_Up. A missing variable in the single-name
    ''' form, an unknown clear type, or a runtime error all return False.
    ''' </summary>
    Public Function Execute_ClearVariable(ByRef objAction As FOXProject.CAction) As Boolean
        ' Clears the value of a variable or all variables.
        On Error GoTo Error_Handler

        Dim objProp As FOXCore.CProperties
        Dim strVariable As String
        Dim lngCurVariable As Integer
        Dim blnHandled As Boolean
        Dim enmClearVariableClearType As FOXEnum.genmClearVariableClearType
        Dim objCurVar As FOXCore.CVariable
        Dim lngCurVariable2 As Integer
        Dim blnClear As Boolean
        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String
        ' Every setting for this action comes from the action's extended properties. No field of
        ' this class is read for configuration.
        objProp = objAction.ExtProp

        ' Without a clear type property, one name is read from the VARIABLE_NAME property. A name
        ' that does not exist makes the action fail instead of being ignored.
        If Not objProp.PropertyExists(mobjConst.GetConst(genmCLEAR_TYPE)) Then
            ' If CLEARTYPE is not specified, then it is the NAME type.
            strVariable = CStr(objProp.Value(mobjConst.GetConst(genmVARIABLE_NAME)))
            If mobjVariables.VariableExists(strVariable) Then
                mobjVariables.ClearVariable(strVariable)
            Else
                ' Jumping to ExitFunction skips the blnHandled = True line in Clean_Up, so the
                ' result is False.
                GoTo ExitFunction
            End If
        Else
            ' The stored value is converted with CInt and held as the clear-type enum. Any value
            ' outside the three handled cases falls to Case Else.
            enmClearVariableClearType = CInt(objProp.Value(mobjConst.GetConst(genmCLEAR_TYPE)))
            Select Case enmClearVariableClearType
                Case genmClearVariableClearType.genmClearVariableClearTypeName
                    ' Loops with no built-in end condition. It stops only at Exit Do, when the
                    ' next numbered name property is missing.
                    Do Until False
                        lngCurVariable = lngCurVariable + 1
                        ' Property names are the CLEAR_VARIABLE_NAME constant followed by a
                        ' counter that starts at 1. A gap in the numbering, such as entries 1 and
                        ' 3 with no 2, stops the scan at 2, so entry 3 is never read.
                        If objProp.PropertyExists(CStr(mobjConst.GetConst(genmCLEAR_VARIABLE_NAME)) & CStr(lngCurVariable)) Then
                            strVariable = CStr(objProp.Value(CStr(mobjConst.GetConst(genmCLEAR_VARIABLE_NAME)) & CStr(lngCurVariable)))
                            ' Names that do not match an existing variable are skipped without
                            ' error in the multi-name form. This differs from the single-name form
                            ' above.
                            If mobjVariables.VariableExists(strVariable) Then
                                mobjVariables.ClearVariable(strVariable)
                            End If
                        Else
                            Exit Do
                        End If
                    Loop
                Case genmClearVariableClearType.genmClearVariableClearTypeAllExcept
                    ' Walks every variable by 1-based index and rescans the whole numbered
                    ' exception list for each one. For example, with variables A, B and C and a
                    ' single exception entry "B", variables A and C are cleared and B keeps its
                    ' value.
                    For lngCurVariable2 = 1 To mobjVariables.Count
                        objCurVar = mobjVariables.Item(lngCurVariable2)

                        ' A variable is cleared unless one of the numbered exception names equals
                        ' its name.
                        blnClear = True
                        Do
                            lngCurVariable = lngCurVariable + 1
                            If objProp.PropertyExists(CStr(mobjConst.GetConst(genmCLEAR_VARIABLE_NAME)) & CStr(lngCurVariable)) Then
                                strVariable = CStr(objProp.Value(CStr(mobjConst.GetConst(genmCLEAR_VARIABLE_NAME)) & CStr(lngCurVariable)))
                            Else
                                Exit Do
                            End If
                            ' Compares the exception name with the variable name using the VB =
                            ' operator on strings, so a match requires equal text under the
                            ' project's string compare setting.
                            If strVariable = objCurVar.Name Then
                                blnClear = False
                                ' The counter is reset on a match so that the next variable's scan
                                ' restarts at exception entry 1.
                                lngCurVariable = 0
                                Exit Do
                            End If
                        Loop
                        ' This second reset covers the path where the scan ended because the list
                        ' ran out. Without it, the next variable's scan would start past the end
                        ' and find no exceptions.
                        lngCurVariable = 0
                        If blnClear Then
                            mobjVariables.ClearVariable(objCurVar.Name)
                        End If
                    Next
                Case genmClearVariableClearType.genmClearVariableClearTypeAll
                    ' The whole variable collection is handled by ClearAllVariableValues. No names
                    ' are read from the properties in this case.
                    mobjVariables.ClearAllVariableValues()
                Case Else
                    ' An unrecognised clear type skips Clean_Up, so the action returns False
                    ' without reporting an action error.
                    GoTo ExitFunction
            End Select
        End If

' Reached by falling through from a successful branch. This is the only place blnHandled becomes
' True.
Clean_Up:
        objProp = Nothing
        blnHandled = True
ExitFunction:
        On Error Resume Next

        objCurVar = Nothing
        ' blnHandled defaults to False, so every path that bypasses Clean_Up reports failure.
        Execute_ClearVariable = blnHandled

        Exit Function

' Resuming at ExitFunction skips blnHandled = True once the error has been traced, so the
' result stays False.
Error_Handler:

        ' The error number and text are copied first so that the later trace and print calls
        ' cannot overwrite Err before they are logged.
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription, 0, genmTraceLineColorRed, -1)
            End If
        End If

        Call MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
        Resume ExitFunction

    End Function

    ''' <summary>
    ''' Returns the Boolean result of the Win32 helper call. A False result is also raised as an
    ''' InvalidParameter action error so the run records why it failed.
    ''' </summary>
    Public Function Execute_CloseCDTray() As Boolean
        ' Closes the CD ROM tray.
        On Error GoTo Error_Handler

        Dim blnHandled As Boolean

        ' Shows a status message while the tray call runs. The message is cleared again afterwards
        ' on every path.
        mobjRunSettings.UpdateExecutionStatus("Closing CD tray...")

        ' The helper is called with False. Its True or False return alone decides the action's
        ' result.
        If Not mobjWin32Helper.Win32APIHelper.OpenCloseCDTray(False) Then
            blnHandled = False
        Else
            blnHandled = True
        End If
        ' From here on, errors are ignored so that clearing the status text and setting the action
        ' error always run.
        On Error Resume Next

        mobjRunSettings.UpdateExecutionStatus("")

        If Not blnHandled Then
            ' The final argument is False, which matches every other SetError call in this class.
            mobjRunSettings.Error_Action.SetError(genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod(), "Unable to close the CD tray.", False)
        End If

        Execute_CloseCDTray = blnHandled

        Exit Function

' The handler resumes at the next statement. blnHandled is never set True on that path, so an
' exception from the tray call still ends as a failure with the action error set.
Error_Handler:
        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description
        Call MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
        Resume Next
    End Function

    ''' <summary>
    ''' Closes the open data file, optionally marking the current record first. The result is False
    ''' only when the requested deletion fails, or when an error stops the function before the
    ''' result is assigned.
    ''' </summary>
    Public Function Execute_CloseData(ByRef objAction As FOXProject.CAction) As Boolean
        'Closes the current open data file.

        Dim strFileToDelete As String = ""
        On Error GoTo Error_Handler
        Dim blnDeleteCurrentTempFile As Boolean
        Dim lngCurRec As Integer
        ' The COM_OBJ property decides whether the data file is deleted after closing. Only when
        ' it is True is the path read.
        If CBool(objAction.ExtProp.Value(mobjConst.GetConst(genmCOM_OBJ))) = False Then
            blnDeleteCurrentTempFile = False
        Else
            blnDeleteCurrentTempFile = True
            ' The path is read while the database is still open, so the file deleted later is the
            ' one being closed here.
            strFileToDelete = mobjDataEng.DatabasePath
        End If

        ' The current record pointer is taken before the close, because marking has to happen on
        ' the still-open database.
        lngCurRec = mobjDataEng.CurRecPtr
        If CBool(objAction.ExtProp.Value(mobjConst.GetConst(genmMARKRECORDASPROCESSED))) = True Then
            ' Passing the same record as start and end marks exactly one record, the current one,
            ' as processed.
            Call mobjDataEng.MarkRecords(lngCurRec, lngCurRec, True)
        Else
            'don't mark the record
        End If

        ' Closing comes before the deletion step, so the file is no longer in use by the data
        ' engine when deletion is tried.
        Call mobjDataEng.CloseDatabase(True)

        If blnDeleteCurrentTempFile Then
            ' The deletion result decides the function result. A failed deletion also sets an
            ' InvalidParameter action error.
            If mobjWin32Helper.DeleteFile(strFileToDelete) Then
                Execute_CloseData = True
            Else
                mobjRunSettings.Error_Action.SetError(genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod(), "The data file could not be deleted.", False)
                Execute_CloseData = False
            End If
        Else
            Execute_CloseData = True
        End If

        Exit Function

' Resume Next continues with the statement after the one that failed. A failure in marking or
' closing therefore does not stop the remaining steps.
Error_Handler:
        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription, 0, genmTraceLineColorRed, -1)
            End If
        End If

        Call MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
        Resume Next
    End Function

    ''' <summary>
    ''' Copies a database field value into a project variable, reformatting dates and numbers for
    ''' the destination variable's culture. The current thread culture is saved first and restored
    ''' in Clean_Up on every path after that save.
    ''' </summary>
    Public Sub Execute_ConvertField(ByRef objAction As FOXProject.CAction)
        ' Converts a field from one data type to another.
        Dim objVar As FOXCore.CVariable = Nothing
        Dim enmDbSourceType As genmDbDataTypes = genmDbDataTypes.genmDbDataTypeUnknown
        Dim strSource As String = String.Empty
        Dim strDestination As String = String.Empty
        Dim enmSourceLanguage As genmLanguage = -1
        Dim enmDestinationLanguage As genmLanguage = -1
        Dim strValue As String = String.Empty
        Dim strResult As String = String.Empty
        Dim objCultureInfo As CultureInfo = Nothing
        On Error GoTo Error_Handler

        ' This exit happens before the culture is saved. objCultureInfo is still Nothing, so
        ' Clean_Up skips the restore.
        If objAction.ActionType <> genmActionConvertField Then GoTo Clean_Up
        ' The original culture is kept so that every branch below can switch cultures and still
        ' leave the thread as it was found.
        objCultureInfo = Thread.CurrentThread.CurrentCulture

        With objAction.ExtProp
            If .PropertyExists("CONVERTFIELD_SOURCE") Then
                strSource = CStr(.Value("CONVERTFIELD_SOURCE"))
            End If

            If .PropertyExists("CONVERTFIELD_DESTINATION") Then
                strDestination = CStr(.Value("CONVERTFIELD_DESTINATION"))
            End If
        End With

        ' The source property may hold nested tokens. It is reduced to its last token before its
        ' prefix is checked.
        strSource = mobjEngine_Tokens.TranslateDownToLastToken(strSource)

        ' The source must be a field token starting with "[!". Anything else sets an
        ' InvalidParameter error and exits.
        Select Case Mid(strSource, 1, 2)
            Case "[!"
                ' Strips the two-character prefix and one trailing character. For example,
                ' "[!Name]" has length 7, so Mid(s, 3, 4) gives "Name".
                strSource = Mid(strSource, 3, Len(strSource) - 3)
            Case Else
                mobjRunSettings.Error_Action.SetError(genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod(), "Invalid Source.", False)
                GoTo Clean_Up
        End Select

        strDestination = mobjEngine_Tokens.TranslateDownToLastToken(strDestination)

        ' The destination must be a variable token starting with "[%". It is stripped the same
        ' way, so "[%Total]" becomes "Total".
        Select Case Mid(strDestination, 1, 2)
            Case "[%"
                strDestination = Mid(strDestination, 3, Len(strDestination) - 3)
            Case Else
                mobjRunSettings.Error_Action.SetError(genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod(), "Invalid Destination.", False)
                GoTo Clean_Up
        End Select

        ' A missing field is traced only when tracing is on. It is always reported as
        ' FieldDoesNotExist, with the field name as the message.
        If Not mobjDataEng.FieldExists(strSource) Then
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then
                    Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Source Field Does not Exist!", 0, 0, True, genmTraceLineColorBlack, True, False, -1)
                End If
            End If
            mobjRunSettings.Error_Action.SetError(genmActionErrorTypeFieldDoesNotExist, MethodBase.GetCurrentMethod(), strSource, False)
            GoTo Clean_Up
        End If

        ' The field's database type chooses the conversion branch below. The field value is read
        ' as a string.
        enmDbSourceType = mobjDataEng.FieldType(strSource, False)
        ' Because the source language is fixed at -1, every source-culture switch below is
        ' skipped. The field text is therefore parsed under the culture that was current on entry.
        enmSourceLanguage = -1 'language always invariant for database..
        strValue = CStr(mobjDataEng.FieldVal(strSource, False))

        ' A missing destination variable sets the error and falls through to Clean_Up. No value is
        ' written.
        If Not mobjProject.Variables.VariableExists(strDestination) Then
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then
                    Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Destination Variable Does not Exist!", 0, 0, True, genmTraceLineColorBlack, True, False, -1)
                End If
            End If
            mobjRunSettings.Error_Action.SetError(genmActionErrorTypeVariableDoesNotExist, MethodBase.GetCurrentMethod(), strDestination, False)
        Else
            objVar = mobjProject.Variables.VariableByName(strDestination)
            ' The destination variable's Culture chooses the formatting culture. A value of -1
            ' means the saved original culture.
            enmDestinationLanguage = objVar.Culture

            ' Dates and numbers are parsed under one culture and formatted under another.
            ' Booleans, nulls and all other types are copied as text without change.
            Select Case enmDbSourceType

                Case genmDbDataTypeDate
                    If enmSourceLanguage <> -1 Then
                        Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo(mobjLanguage.LanguageDefs(enmSourceLanguage).CultureCode)
                    End If
                    Dim dteDate As Date
                    ' CDate parses strValue using the thread's current culture. Text that does not
                    ' form a date raises an error, which ends in the handler.
                    dteDate = CDate(strValue)
                    'just set the current culture right away to the destination, so we can properly
                    'format..
                    If enmDestinationLanguage <> -1 Then
                        ' The culture is switched before CStr, so the date text follows the
                        ' destination's culture. An unknown language index fails inside
                        ' LanguageDefs and goes to the handler.
                        Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo(mobjLanguage.LanguageDefs(enmDestinationLanguage).CultureCode)
                    Else
                        Thread.CurrentThread.CurrentCulture = objCultureInfo
                    End If
                    ' CStr of a Date uses the current culture's short date and time patterns.
                    strResult = CStr(dteDate)
                Case genmDbDataTypeInt
                    If enmSourceLanguage <> -1 Then
                        Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo(mobjLanguage.LanguageDefs(enmSourceLanguage).CultureCode)
                    End If
                    Dim intnum As Short
                    ' The integer type is parsed as a 16-bit Short. A value such as 40000
                    ' overflows, so the handler sets an InvalidParameter error with the overflow
                    ' description.
                    intnum = CShort(strValue)
                    If enmDestinationLanguage <> -1 Then
                        Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo(mobjLanguage.LanguageDefs(enmDestinationLanguage).CultureCode)
                    Else
                        Thread.CurrentThread.CurrentCulture = objCultureInfo
                    End If
                    strResult = CStr(intnum)
                Case genmDbDataTypeLong, genmDbDataTypeSignedLong
                    If enmSourceLanguage <> -1 Then
                        Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo(mobjLanguage.LanguageDefs(enmSourceLanguage).CultureCode)
                    End If
                    Dim lngnum As Integer
                    ' Long and SignedLong are parsed as a 32-bit Integer, so values outside about
                    ' plus or minus 2.1 billion overflow into the handler.
                    lngnum = CInt(strValue)
                    If enmDestinationLanguage <> -1 Then
                        Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo(mobjLanguage.LanguageDefs(enmDestinationLanguage).CultureCode)
                    Else
                        Thread.CurrentThread.CurrentCulture = objCultureInfo
                    End If
                    strResult = CStr(lngnum)
                ' Boolean text is copied without any culture handling.
                Case genmDbDataTypeBool
                    'no language issues
                    strResult = strValue
                Case genmDbDataTypeNull
                    'no language issues
                    strResult = strValue
                ' All four types are parsed as Double. For example, 1.5 becomes "1,5" under a
                ' destination culture that uses a comma as its decimal separator.
                Case genmDbDataTypeFloat, genmDbDataTypeDouble, genmDbDataTypeCurrency, genmDbDataTypeID
                    If enmSourceLanguage <> -1 Then
                        Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo(mobjLanguage.LanguageDefs(enmSourceLanguage).CultureCode)
                    End If
                    Dim dblNum As Double
                    dblNum = CDbl(strValue)
                    'just set the current culture right away to the destination, so we can properly format
                    If enmDestinationLanguage <> -1 Then
                        Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo(mobjLanguage.LanguageDefs(enmDestinationLanguage).CultureCode)
                    Else
                        Thread.CurrentThread.CurrentCulture = objCultureInfo
                    End If
                    strResult = CStr(dblNum)
                ' Character and any other unlisted types are copied as the raw field text.
                Case Else
                    'Character
                    'string
                    strResult = strValue
            End Select
            ' The value is written while the thread may still be in the destination culture. The
            ' original culture is restored only in Clean_Up.
            mobjProject.Variables.SetVariableValue(strDestination, strResult, True)
        End If

' Reached on success, on validation failure and after the handler. Errors are ignored from here so
' the restore always runs.
Clean_Up:
        On Error Resume Next
        ' Restoring here undoes any culture switch above, including one left active by a failed
        ' conversion.
        If objCultureInfo IsNot Nothing Then
            Thread.CurrentThread.CurrentCulture = objCultureInfo
        End If
        objCultureInfo = Nothing
        objVar = Nothing
        Exit Sub
' Any runtime error, such as a parse failure or overflow, is traced, printed and set as an
' InvalidParameter action error using the error text. Execution then goes to Clean_Up to restore
' the culture.
Error_Handler:
        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription, 0, genmTraceLineColorRed, -1)
            End If
        End If
        Call MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
        mobjRunSettings.Error_Action.SetError(genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod(), strErrorDescription, False)
        Resume Clean_Up
    End Sub

    ''' <summary>
    ''' Copies one project variable into another, parsing under the source variable's culture and
    ''' formatting under the destination's. Both names must be "[%" variable tokens, and both
    ''' variables must exist before anything is written.
    ''' </summary>
    Public Sub Execute_ConvertVariable(ByRef objAction As FOXProject.CAction)
        ' Converts a variable from one data type to another.
        Dim objVarSource As FOXCore.CVariable = Nothing
        Dim objVarDest As FOXCore.CVariable = Nothing
        Dim strSource As String = String.Empty
        Dim strDestination As String = String.Empty
        Dim enmSourceLanguage As genmLanguage = -1
        Dim enmDestinationLanguage As genmLanguage = -1
        Dim strValue As String = String.Empty
        Dim strResult As String = String.Empty
        Dim objCultureInfo As CultureInfo = Nothing
        On Error GoTo Error_Handler

        ' As in ConvertField, this early exit runs before the culture is saved, so Clean_Up does
        ' nothing to the culture.
        If objAction.ActionType <> genmActionConvertVariable Then GoTo Clean_Up

        objCultureInfo = Thread.CurrentThread.CurrentCulture

        With objAction.ExtProp
            If .PropertyExists("CONVERTVARIABLE_SOURCE") Then
                strSource = CStr(.Value("CONVERTVARIABLE_SOURCE"))
            End If
            If .PropertyExists("CONVERTVARIABLE_DESTINATION") Then
                strDestination = CStr(.Value("CONVERTVARIABLE_DESTINATION"))
            End If
        End With

        ' Unlike ConvertField, the source here must also be a "[%" variable token. It is stripped
        ' the same way, so "[%A]" becomes "A".
        strSource = mobjEngine_Tokens.TranslateDownToLastToken(strSource)
        Select Case Mid(strSource, 1, 2)
            Case "[%"
                strSource = Mid(strSource, 3, Len(strSource) - 3)
            Case Else
                mobjRunSettings.Error_Action.SetError(genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod(), "Invalid Source.", False)
                GoTo Clean_Up
        End Select

        strDestination = mobjEngine_Tokens.TranslateDownToLastToken(strDestination)
        Select Case Mid(strDestination, 1, 2)
            Case "[%"
                strDestination = Mid(strDestination, 3, Len(strDestination) - 3)
            Case Else
                mobjRunSettings.Error_Action.SetError(genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod(), "Invalid Destination.", False)
                GoTo Clean_Up
        End Select

        ' The source must exist before its value is read. A missing variable is reported as
        ' VariableDoesNotExist with its name.
        If Not mobjProject.Variables.VariableExists(strSource) Then
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then
                    Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Source Variable Does not Exist!", 0, 0, True, genmTraceLineColorBlack, True, False, -1)
                End If
            End If
            mobjRunSettings.Error_Action.SetError(genmActionErrorTypeVariableDoesNotExist, MethodBase.GetCurrentMethod(), strSource, False)
            GoTo Clean_Up
        Else
            objVarSource = mobjProject.Variables.VariableByName(strSource)
            ' The source variable's Culture is used for parsing, so text stored in that culture's
            ' format is read correctly.
            enmSourceLanguage = objVarSource.Culture
            ' The value is taken as a string whatever the variable's data type. The text is then
            ' reparsed below.
            strValue = CStr(objVarSource.Value(True))
            ' The destination is checked only after the source was read, so a missing destination
            ' still exits before any write.
            If Not mobjProject.Variables.VariableExists(strDestination) Then
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Destination Variable Does not Exist!", 0, 0, True, genmTraceLineColorBlack, True, False, -1)
                    End If
                End If
                mobjRunSettings.Error_Action.SetError(genmActionErrorTypeVariableDoesNotExist, MethodBase.GetCurrentMethod(), strDestination, False)
                GoTo Clean_Up
            End If
        End If


        objVarDest = mobjProject.Variables.VariableByName(strDestination)
        ' A destination Culture of -1 makes formatting fall back to the culture saved on entry.
        enmDestinationLanguage = objVarDest.Culture

        ' The source variable's DataType chooses the conversion. Any type other than Date, Double,
        ' Int and Long is copied as text without change.
        Select Case objVarSource.DataType
            Case genmVariableDataType.genmVariableDataTypeDate
                If enmSourceLanguage <> -1 Then
                    Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo(mobjLanguage.LanguageDefs(enmSourceLanguage).CultureCode)
                End If
                Dim dteDate As Date
                ' With a source culture set, a date such as "31/12/2020" parses only if that
                ' culture orders day before month. Otherwise CDate raises an error, which reaches
                ' the handler.
                dteDate = CDate(strValue)
                'just set the current culture right away to the destination, so we can properly
                'format..
                If enmDestinationLanguage <> -1 Then
                    ' Switching cultures between the parse and the CStr call converts the value's
                    ' text from the source format to the destination format.
                    Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo(mobjLanguage.LanguageDefs(enmDestinationLanguage).CultureCode)
                Else
                    Thread.CurrentThread.CurrentCulture = objCultureInfo
                End If
                strResult = CStr(dteDate)
            Case genmVariableDataType.genmVariableDataTypeDouble
                If enmSourceLanguage <> -1 Then
                    Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo(mobjLanguage.LanguageDefs(enmSourceLanguage).CultureCode)
                End If
                Dim dblNum As Double
                ' The Double is parsed in the source culture. For example, "1,5" under a
                ' comma-decimal culture is 1.5, which then formats as "1.5" under a point-decimal
                ' destination.
                dblNum = CDbl(strValue)
                'just set the current culture right away to the destination, so we can
                'properly format
                If enmDestinationLanguage <> -1 Then
                    Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo(mobjLanguage.LanguageDefs(enmDestinationLanguage).CultureCode)
                Else
                    Thread.CurrentThread.CurrentCulture = objCultureInfo
                End If
                strResult = CStr(dblNum)
            Case genmVariableDataType.genmVariableDataTypeInt
                If enmSourceLanguage <> -1 Then
                    Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo(mobjLanguage.LanguageDefs(enmSourceLanguage).CultureCode)
                End If
                Dim intnum As Short
                ' The Int type is parsed as a 16-bit Short, so values beyond -32768 to 32767
                ' overflow into the handler.
                intnum = CShort(strValue)
                If enmDestinationLanguage <> -1 Then
                    Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo(mobjLanguage.LanguageDefs(enmDestinationLanguage).CultureCode)
                Else
                    Thread.CurrentThread.CurrentCulture = objCultureInfo
                End If
                strResult = CStr(intnum)
            Case genmVariableDataType.genmVariableDataTypeLong
                If enmSourceLanguage <> -1 Then
                    Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo(mobjLanguage.LanguageDefs(enmSourceLanguage).CultureCode)
                End If
                Dim lngnum As Integer
                ' The Long type is parsed as a 32-bit Integer.
                lngnum = CInt(strValue)
                'just set the current culture right away to the destination, so we can properly format
                If enmDestinationLanguage <> -1 Then
                    Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo(mobjLanguage.LanguageDefs(enmDestinationLanguage).CultureCode)
                Else
                    Thread.CurrentThread.CurrentCulture = objCultureInfo
                End If
                strResult = CStr(lngnum)
            ' Text and other types skip parsing, so no culture is involved.
            Case Else
                strResult = strValue
        End Select
        ' Unlike ConvertField, the original culture is restored before the write, so
        ' SetVariableValue runs under the culture that was current on entry.
        Thread.CurrentThread.CurrentCulture = objCultureInfo

        mobjProject.Variables.SetVariableValue(strDestination, strResult, True)

' Errors are ignored from here so the restore and release steps always run, even when reached from
' the handler.
Clean_Up:
        On Error Resume Next

        If objCultureInfo IsNot Nothing Then
            Thread.CurrentThread.CurrentCulture = objCultureInfo
        End If
        objCultureInfo = Nothing

        objVarSource = Nothing
        objVarDest = Nothing
        Exit Sub
' A parse, overflow or lookup failure is logged and set as an InvalidParameter action error. The
' culture is then restored in Clean_Up.
Error_Handler:
        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription, 0, genmTraceLineColorRed, -1)
            End If
        End If
        Call MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
        mobjRunSettings.Error_Action.SetError(genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod(), strErrorDescription, False)
        Resume Clean_Up
    End Sub

    ''' <summary>
    ''' Validates the list, the source column, the new name and the target position, then asks the
    ''' project's lookup lists to copy the column. Every validation failure sets an action error and
    ''' skips the copy.
    ''' </summary>
    Public Sub Execute_DuplicateListColumn(ByRef objAction As FOXProject.CAction)

        ' duplicates a column in a list

        Dim strListName As String = String.Empty
        Dim strColumnName As String = String.Empty
        Dim strNewColumnName As String = String.Empty
        Dim enmColumnPosition As genmDuplicateListColumnColumnPosition
        Dim strColumnPosition As String = String.Empty

        On Error GoTo Error_Handler

        Dim objProp As FOXCore.CProperties
        Dim objList As FOXCore.CLookupList

        ' The list, column and new name are token-translated and trimmed. The position text is
        ' translated but not trimmed.
        objProp = objAction.ExtProp
        If objProp.PropertyExists("DUPLICATELISTCOLUMN_LIST") Then
            strListName = CStr(objProp.Value("DUPLICATELISTCOLUMN_LIST"))
            strListName = mobjEngine_Tokens.TranslateEntireString(strListName, False, False).Trim
        End If

        If objProp.PropertyExists("DUPLICATELISTCOLUMN_COLUMN") Then
            strColumnName = CStr(objProp.Value("DUPLICATELISTCOLUMN_COLUMN"))
            strColumnName = mobjEngine_Tokens.TranslateEntireString(strColumnName, False, False).Trim
        End If

        If objProp.PropertyExists("DUPLICATELISTCOLUMN_NAME") Then
            strNewColumnName = CStr(objProp.Value("DUPLICATELISTCOLUMN_NAME"))
            strNewColumnName = mobjEngine_Tokens.TranslateEntireString(strNewColumnName, False, False).Trim
        End If

        If objProp.PropertyExists("DUPLICATELISTCOLUMN_COLUMNPOSITION") Then
            ' When the position property is absent, the enum keeps its default value. If that
            ' value matches none of the cases below, it is rejected as an invalid selection.
            enmColumnPosition = DirectCast(objProp.Value("DUPLICATELISTCOLUMN_COLUMNPOSITION"), genmDuplicateListColumnColumnPosition)
        End If

        If objProp.PropertyExists("DUPLICATELISTCOLUMN_COLUMNPOSITIONSTRING") Then
            strColumnPosition = CStr(objProp.Value("DUPLICATELISTCOLUMN_COLUMNPOSITIONSTRING"))
            strColumnPosition = mobjEngine_Tokens.TranslateEntireString(strColumnPosition, False, False)
        End If
        ' The properties are no longer needed once every value has been read into locals.
        objProp = Nothing

        ' The list name must already exist in the project. A missing list is reported as
        ' NoListError with the name quoted.
        If mobjProject.LookupLists.LookupListExists(strListName) Then
            objList = mobjProject.LookupLists.LookupList(strListName)
        Else
            mobjRunSettings.Error_Action.SetError(genmActionErrorTypeNoListError, MethodBase.GetCurrentMethod(), "The specified list """ & strListName & """ does not exist.", False)
            GoTo Clean_Up
        End If

        ' An empty column name is rejected before any column lookup on the list.
        If strColumnName = "" Then
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then
                    Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The column field is empty", 0, genmTraceLineColorRed, -1)
                End If
            End If
            mobjRunSettings.Error_Action.SetError(genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod(), "The column field is empty.", False)
            GoTo Clean_Up
        End If

        With objList

            ' The column to copy must exist in the list.
            If Not .Columns.LookupListColExists(strColumnName) Then
                mobjRunSettings.Error_Action.SetError(genmActionErrorTypeNoListError, MethodBase.GetCurrentMethod(), "The specified column does not exist.", False)
                GoTo Clean_Up
            End If

            ' The new name must not already be a column, so the copy cannot create a duplicate
            ' name.
            If .Columns.LookupListColExists(strNewColumnName) Then
                mobjRunSettings.Error_Action.SetError(genmActionErrorTypeNoListError, MethodBase.GetCurrentMethod(), "A column with the specified name already exist.", False)
                GoTo Clean_Up
            End If

            ' An explicit position must be numeric text. Any other choice is turned into a
            ' position from the list's current columns.
            If enmColumnPosition = genmDuplicateListColumnColumnPositionAtPosition Then
                If Not IsNumeric(strColumnPosition) Then
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then
                            Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The column position field is not numeric", 0, genmTraceLineColorRed, -1)
                        End If
                    End If
                    mobjRunSettings.Error_Action.SetError(genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod(), "The column position field """ & strColumnPosition & """ is not numeric.", False)
                    GoTo Clean_Up
                Else
                    ' Accepted positions run from 2 to the column count. For example, with 4
                    ' columns, "1" and "5" are rejected and "2" to "4" are accepted. CInt rounds
                    ' fractional text, so "3.6" becomes 4.
                    If CInt(strColumnPosition) <= 1 OrElse CInt(strColumnPosition) > .Columns.Count Then
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then
                                Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The column position is outside the column range of the list", 0, genmTraceLineColorRed, -1)
                            End If
                        End If
                        mobjRunSettings.Error_Action.SetError(genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod(), "The column position """ & strColumnPosition & """ is outside the column range of the list.", False)
                        GoTo Clean_Up
                    End If
                End If
            Else
                Select Case enmColumnPosition
                    Case genmDuplicateListColumnColumnPositionFirst
                        ' First maps to position 2, which is the lowest position the explicit
                        ' check allows.
                        strColumnPosition = CStr(2)
                    Case genmDuplicateListColumnColumnPositionLast
                        ' Last maps to one past the column count. With 4 columns this gives 5, a
                        ' value that an explicit position would be refused.
                        strColumnPosition = CStr(.Columns.Count + 1)
                    Case genmDuplicateListColumnColumnPositionAfterSelected
                        ' After the selected column is its ColumnOrder plus one. For example, a
                        ' column at order 3 places the copy at 4.
                        strColumnPosition = CStr(.Columns.GetColumnByName(strColumnName).ColumnOrder + 1)
                    Case genmDuplicateListColumnColumnPositionBeforeSelected
                        ' Before the selected column reuses its ColumnOrder, so the copy takes the
                        ' source column's current position.
                        strColumnPosition = CStr(.Columns.GetColumnByName(strColumnName).ColumnOrder)
                    ' An unknown selection is traced and reported as invalid, and no copy is made.
                    Case Else
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then
                                Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "Unexpected column position selection", 0, genmTraceLineColorRed, -1)
                            End If
                        End If
                        mobjRunSettings.Error_Action.SetError(genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod(), "The column position selection is invalid.", False)
                        GoTo Clean_Up
                End Select
            End If

        End With
        ' The position text is converted with CInt at the call. A False return from
        ' DuplicateColumn is traced and reported as an InvalidParameter action error.
        If Not mobjProject.LookupLists.DuplicateColumn(objList.Name, strColumnName, strNewColumnName, CInt(strColumnPosition)) Then
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then
                    Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "An error occurred while copying the column to the list.", 0, genmTraceLineColorRed, -1)
                End If
            End If
            mobjRunSettings.Error_Action.SetError(genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod(), "An error occurred while copying the column to the list.", False)
        End If

' Every exit, whether success, validation failure or handler, goes through here to release the
' list reference.
Clean_Up:
        On Error Resume Next

        objList = Nothing
        Exit Sub

' The handler resumes at the statement after the one that failed. A runtime error therefore does
' not stop the method, and it sets no action error, only a trace and a print.
Error_Handler:
        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription, 0, genmTraceLineColorRed, -1)
            End If
        End If
        Call MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
        Resume Next
    End Sub

#End Region

End Class
