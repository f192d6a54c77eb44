' Part of CTarget_NoTarget. It releases the object's helper references through the standard
' dispose pattern and carries out several script actions. These actions check whether two operands
' are numeric, draw a box on every screen, evaluate a calculation into a variable or database
' field, clear the clipboard, clear data file templates, and pass task clearing on to the project
' object. Each routine uses On Error GoTo to reach a handler that reports through MyPrintErr and,
' when tracing is on, through mobjDiag. Action results come back as Boolean returns or through
' mobjRunSettings.Error_Action.
Imports FOXConstants
Imports FOXCore
Imports FOXDiag
Imports FOXEnum
Imports FOXProject
Imports FOXTimer
Imports FOXWin32
Imports FOXWin32API
Imports FOXEncryption
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports FOXTokens
Imports FOXLanguage
Imports FOXTechHllapi
Imports FOXClientLicense
Imports FOXTechFTP
Imports FOXTechPDF
Imports FOXTechSAP

Partial Public Class CTarget_NoTarget
	Implements IDisposable

	' ------------------------------------------------------------
	' ***** PRIVATE OBJECTS *****
	' ------------------------------------------------------------

	' ------------------------------------------------------------
	' ***DISPOSE METHODS***
	' ------------------------------------------------------------

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(ByVal blnDisposing As Boolean)
        ' The handler ends in Resume Next, so a failure while disposing one helper skips only that
        ' statement and cleanup goes on with the remaining references.
        On Error GoTo ErrorHandler

        'Free any unmanaged objects here
        If mblnDisposedValue Then Exit Sub

        ' Entry tracing records whether the call came from explicit disposal or from the
        ' finalizer, because blnDisposing is the only thing that tells the two paths apart.
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.blkEntryExit, -1)
            If blnDisposing Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "blnDisposing = True -> Explicitly called programmatically", , , , genmTraceLineColor.blkEntryExit, blnFoxOnly:=True)
            Else
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "blnDisposing = False -> Called by Garbage Collection via Finalize() method", , , , genmTraceLineColor.blkEntryExit, blnFoxOnly:=True)
            End If
        End If

        'Free any other managed objects here
        If mobjFTWin32API IsNot Nothing Then
            ' Only the helpers that are explicitly disposed here (FTWin32API, sound, encryption
            ' and NWCAPI) get Dispose calls; the other members are merely released by setting them
            ' to Nothing.
            mobjFTWin32API.Dispose()
            mobjFTWin32API = Nothing
        End If

        mobjConst = Nothing

        If mobjSound IsNot Nothing Then
            mobjSound.Dispose()
            mobjSound = Nothing
        End If

        mobjSessionSettings = Nothing
        mobjDataEng = Nothing
        mobjVariables = Nothing
        mobjScriptEngine = Nothing
        mobjWin32Helper = Nothing
        mobjEngine_Tokens = Nothing
        mobjRunSettings = Nothing
        mobjAbort = Nothing
        mobjFileTemplates = Nothing
        mobjCore = Nothing
        mobjActionDefs = Nothing
        mobjRunStack = Nothing
        mobjGlobals = Nothing
        mobjDataImport = Nothing
        mobjLicActivationHelper = Nothing
        If mobjEngine_Encryption IsNot Nothing Then
            mobjEngine_Encryption.Dispose()
            mobjEngine_Encryption = Nothing
        End If

        If mobjNWCAPI IsNot Nothing Then
            mobjNWCAPI.Dispose()
            mobjNWCAPI = Nothing
        End If

        ' The exit trace has to be written before mobjDiag is cleared below, so the diagnostics
        ' object is the last reference dropped.
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.blkEntryExit, -1)
        End If

        mobjDiag = Nothing

ExitSub:
        ' The disposed flag is set at ExitSub, which normal completion always reaches, so a later
        ' call returns at the guard above and nothing is disposed twice.
        mblnDisposedValue = True
        On Error Resume Next
        Exit Sub
ErrorHandler:

        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, , genmTraceLineColor.blkError)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)

        ' Resume Next goes back to the statement after the failing one, so the rest of the cleanup
        ' and the ExitSub label still run.
        Resume Next

    End Sub


    'This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' SuppressFinalize runs after Dispose(True) finishes, so once explicit disposal is done
        ' the finalizer path (Dispose(False)) is not run for this object.
        GC.SuppressFinalize(Me)
    End Sub

	' ------------------------------------------------------------
	' ***** PUBLIC METHODS *****
	' ------------------------------------------------------------
    Public Function AutoIsNumeric(ByRef strItemA As String, ByRef strItemB As String) As Boolean
        ' Returns True only when both operands are numeric after surrounding double quotes and
        ' spaces are removed; only in that case are both ByRef arguments replaced with their
        ' cleaned forms.
        Dim booAutoIsNumeric As Boolean = False
        Dim strItemCleanA As String
        Dim strItemCleanB As String
        On Error GoTo ErrorHandler

        ' strItemB is ByRef, so the caller receives the token-translated text even when the
        ' function later returns False; strItemA is never translated.
        strItemB = mobjEngine_Tokens.TranslateEntireString(strItemB)

        'Take ItemA and ItemB They can be: Numbers or Strings (using double quotes ")
        'Find out if they have double quotes or not. If so then removes them.
        If InStr(Len(strItemA), strItemA, Chr(34)) = Len(strItemA) Then
            If InStr(strItemA, Chr(34)) = 1 Then
                strItemCleanA = Mid(strItemA, 2, Len(strItemA) - 2)
            Else
                strItemCleanA = strItemA
            End If
        Else
            strItemCleanA = strItemA
        End If

        'Same for ItemB
        If InStr(Len(strItemB), strItemB, Chr(34)) = Len(strItemB) Then
            ' The same end-then-start quote test as for A. A value quoted only at its end, such as
            ' 7", fails the start check and is kept as is, so IsNumeric later rejects it.
            If InStr(strItemB, Chr(34)) = 1 Then
                strItemCleanB = Mid(strItemB, 2, Len(strItemB) - 2)
            Else
                strItemCleanB = strItemB
            End If
        Else
            strItemCleanB = strItemB
        End If

        'Trim ItemA and ItemB even though they should all start from the Left and not be padded with spaces.
        strItemCleanA = Trim(strItemCleanA)
        ' Trimming happens after quote removal, so spaces inside the quotes are removed too: a
        ' quoted " 5 " becomes 5.
        strItemCleanB = Trim(strItemCleanB)

        'Check if the Values are numeric
        If IsNumeric(strItemCleanA) = True Then
            If IsNumeric(strItemCleanB) = True Then
                booAutoIsNumeric = True
                strItemA = strItemCleanA
                strItemB = strItemCleanB
            Else
                booAutoIsNumeric = False
            End If
        Else
            booAutoIsNumeric = False
        End If

        AutoIsNumeric = booAutoIsNumeric

ExitFunction:
        On Error Resume Next
        Exit Function
ErrorHandler:

        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, , genmTraceLineColor.blkError)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)

        ' Resume Next continues after the failing statement; the result stays at its default of
        ' False unless it was already set.
        Resume Next
    End Function

    ''' <summary>
    ''' Builds a CBox from the action's extended properties, replaces invalid settings with
    ''' defaults, and shows the box on all screens. It returns whatever DisplayBoxOnAllScreens
    ''' returns, and error text is passed back through strError.
    ''' </summary>
    Public Function Execute_Box(ByRef objAction As CAction, ByRef strError As String) As Boolean
        Execute_Box = False
        Dim booDisplayBox As Boolean
        Dim objBox As CBox = Nothing
        Dim lngErrNum As Integer
        Dim strErrDesc As String
        On Error GoTo ErrorHandler

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.blkEntryExit, -1)
        End If

        Dim genBoxColor As genmBoxColor = Nothing
        Dim genBoxDisplayTimeType As genmBoxDisplayTimeType = Nothing
        Dim genBoxThickness As genmBoxThickness = Nothing
        Dim genBoxTransparency As genmBoxTransparency = Nothing
        Dim dblBoxDisplayTime As Double = Nothing

        If objAction Is Nothing Then
            strError = "The action is nothing."
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The action object is nothing.",,,, genmTraceLineColor.blkEntryExit)
            End If
            GoTo ExitFunction
        End If

        objBox = New CBox
        ' mobjBox holds the box only while this call runs; it is set back to Nothing at
        ' ExitFunction together with the local reference.
        mobjBox = objBox

        If objBox Is Nothing Then
            strError = "The box failed to be created."
            GoTo ExitFunction
        Else
            ' Diag and RunSettings are passed to the box only when a diagnostics object exists;
            ' otherwise the box keeps whatever defaults CBox has.
            If mobjDiag IsNot Nothing Then
                objBox.Diag = mobjDiag
                objBox.RunSettings = mobjRunSettings
            End If
        End If

        With objAction
            ' Each property value is converted with CInt or CDbl. A missing or non-numeric value
            ' raises an error that the handler records as unexpected, and then execution resumes
            ' at the next statement.
            genBoxColor = CInt(.ExtProp.Value(mobjConst.GetConst(genmActionDefPropertyConst.BoxColor)))
            genBoxThickness = CInt(.ExtProp.Value(mobjConst.GetConst(genmActionDefPropertyConst.BoxThickness)))
            genBoxTransparency = CInt(.ExtProp.Value(mobjConst.GetConst(genmActionDefPropertyConst.BoxTransparency)))
            genBoxDisplayTimeType = CInt(.ExtProp.Value(mobjConst.GetConst(genmActionDefPropertyConst.Box_DisplayTimeType)))
            dblBoxDisplayTime = CDbl(.ExtProp.Value(mobjConst.GetConst(genmActionDefPropertyConst.Box_DisplayTime)))
        End With

        'Set default values if values aren't what is expected, or are type "none"
        If genBoxColor = genmBoxColor.bclrInvalid_00000 Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The Box color is not a valid color -> [" & CInt(genBoxColor) & "].",,,, genmTraceLineColor.blkEntryExit)
            End If
            ' Each invalid setting is traced and then replaced: red color, medium thickness,
            ' transparent fill and timed display.
            genBoxColor = genmBoxColor.bclrRed
        End If
        If genBoxThickness = genmBoxThickness.bthkInvalid_00000 Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The Box Thickness is not a valid Thickness -> [" & CInt(genBoxThickness) & "].",,,, genmTraceLineColor.blkEntryExit)
            End If
            genBoxThickness = genmBoxThickness.bthkMedium
        End If
        If genBoxTransparency = genmBoxTransparency.btrnsInvalid_00000 Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The Box Transparency is not a valid Transparency -> [" & CInt(genBoxTransparency) & "].",,,, genmTraceLineColor.blkEntryExit)
            End If
            genBoxTransparency = genmBoxTransparency.btrnsTransparent
        End If
        If genBoxDisplayTimeType = genmBoxDisplayTimeType.bdpltypeInvalidNone Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The Box DisplayTimeType is not a valid DisplayTimeType -> [" & CInt(genBoxDisplayTimeType) & "].",,,, genmTraceLineColor.blkEntryExit)
            End If
            genBoxDisplayTimeType = genmBoxDisplayTimeType.bdpltypeTimed
        End If
        ' Display times must be between 0.5 and 60000 inclusive. For example, 0.2 or 90000 are
        ' traced and replaced with 1, while 0.5 and 60000 are kept.
        If dblBoxDisplayTime < 0.5 OrElse dblBoxDisplayTime > 60000 Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The display time is out of range -> [" & dblBoxDisplayTime & "].",,,, genmTraceLineColor.blkEntryExit)
            End If
            dblBoxDisplayTime = 1
        End If

        With objBox
            .hwnd = mobjSessionSettings.FTAppHandle
            .BoxColor = genBoxColor
            .BoxThickness = genBoxThickness
            .BoxTransparency = genBoxTransparency
            .BoxDisplayTimeType = genBoxDisplayTimeType
            .DisplayTime = dblBoxDisplayTime
        End With

        booDisplayBox = objBox.DisplayBoxOnAllScreens(strError)

        ' Failures are handled in order of priority: a pressed break button aborts as a user
        ' interruption, a running script aborts with an action error, and otherwise only an action
        ' error is recorded with the box's message.
        If booDisplayBox = False Then
            If mobjRunSettings.BreakButtonClicked Then
                mobjAbort.AbortScript(genmAbortCondition.girtnScriptAborted_UserInteraction)
            ElseIf mobjRunSettings.RunState = genmRunState.rstRunning Then
                'An error has occurred while the script is running
                mobjAbort.AbortScript(genmAbortCondition.gabtnActionError_Abort)
            Else
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.AEGeneralError, System.Reflection.MethodBase.GetCurrentMethod, strError)
            End If
        End If

        Execute_Box = booDisplayBox

ExitFunction:
        On Error Resume Next
        ' Both references are dropped on every exit path, including the early exits for a missing
        ' action.
        objBox = Nothing
        mobjBox = Nothing
        If mobjDiag Is Nothing Then
            Exit Function
        Else
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.blkEntryExit, -1)
            End If
        End If
        Exit Function
ErrorHandler:
        lngErrNum = Err.Number
        strErrDesc = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        ' Every trapped error is recorded as unexpected before Resume Next, so the method may
        ' still go on to display the box with whatever values were already set.
        mobjRunSettings.Error_Action.SetUnexpectedError(lngErrNum, strErrDesc, System.Reflection.MethodBase.GetCurrentMethod)
        Resume Next
    End Function

    ''' <summary>
    ''' Evaluates the action's equation after token translation and stores the result in a script
    ''' variable or a database field. The choice depends on the two-character prefix of the
    ''' translated destination. It returns True only when the store succeeds.
    ''' </summary>
    Public Function Execute_Calculate(ByRef objAction As CAction) As Boolean
        Dim strDestination As String
        Dim strVariableName As String
        Dim lngFieldSize As Integer
        Dim booResult As Boolean
        Dim strFieldName As String
        Dim varResult As Object = String.Empty
        ' The caller's culture is saved so ExitFunction can restore it on every path, including
        ' after an error, since the handler resumes at ExitFunction.
        Dim oldCulture As CultureInfo = Thread.CurrentThread.CurrentCulture

        On Error GoTo ErrorHandler

        ' Fixing the culture to en-US makes numbers parse and format with a period as the decimal
        ' separator, no matter what the machine's settings are.
        Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo("en-US")

        Execute_Calculate = False

        strDestination = objAction.ExtProp.Value("CALCULATEDESTINATION")
        strDestination = mobjEngine_Tokens.TranslateDownToLastToken(strDestination)

        Dim strEquation As String = Trim(objAction.ExtProp.Value("CALCULATEEQUATION"))
        strEquation = mobjEngine_Tokens.TranslateEntireString(strEquation)

        ' An equation containing a caret goes to the script engine as VBScript, where ^ is the
        ' power operator. All other equations are evaluated with DataTable.Compute and converted
        ' to Double.
        If strEquation.Contains("^") Then
            With mobjScriptEngine
                .Language = "VBScript"
                .Evaluate(strEquation, varResult)
            End With
        Else
            Dim dataTable As New DataTable
            varResult = Convert.ToDouble(dataTable.Compute(strEquation, Nothing))
        End If

        ' The first two characters of the destination are compared with the variable and database
        ' prefix constants; anything else falls to Case Else and is reported as an invalid
        ' destination.
        Select Case Mid(strDestination, 1, 2)

            Case mobjConst.GetConst(genmTokenFunctionConst.VariablePrefix)

                If mobjVariables Is Nothing Then GoTo ExitFunction

                ' Mid from position 3 with length Len - 3 drops the two-character prefix and one
                ' trailing character. For example, a 10-character destination yields the 7
                ' characters at positions 3 to 9.
                strVariableName = Mid(strDestination, 3, Len(strDestination) - 3)

                'Variable does not exist
                If Not mobjVariables.VariableExists(strVariableName) Then
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.AEVariableNotDefined, System.Reflection.MethodBase.GetCurrentMethod, strVariableName)
                    GoTo ExitFunction
                End If

                ' The result is stored as text through CStr, so the variable receives the
                ' culture-invariant en-US form set above.
                If mobjVariables.SetVariableValue(strVariableName, CStr(varResult)) = False Then
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.AEGeneralError, System.Reflection.MethodBase.GetCurrentMethod, "The destination for the calculation is invalid.")
                    GoTo ExitFunction
                End If


            Case mobjConst.GetConst(genmTokenFunctionConst.DatabasePrefix)

                strFieldName = Mid(strDestination, 3, Len(strDestination) - 3)

                ' The checks run in a fixed order: a record must be loaded, then the field must
                ' exist, then it must not be protected. Only after that is the size read and the
                ' value written.
                If mobjDataEng.RecIsNothing Then
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.AENoRecordLoaded, System.Reflection.MethodBase.GetCurrentMethod, "")
                    GoTo ExitFunction
                End If

                If Not mobjDataEng.FieldExists(strFieldName) Then
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.AEFieldNameNotFound, System.Reflection.MethodBase.GetCurrentMethod, strFieldName)
                    GoTo ExitFunction
                End If

                If mobjDataEng.IsProtectedField(strFieldName) Then
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.AEGeneralError, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("TARGET_GENERAL_ERROR_PROTECTEDFIELD").Replace("~#1", strFieldName))
                    GoTo ExitFunction
                End If

                lngFieldSize = mobjDataEng.FieldSize(strFieldName)

                'We can expect a string back from this
                If CStr(varResult).Length > lngFieldSize Then
                    ' Results longer than the field are cut from the right. For example, 3.14159
                    ' written to a field of size 4 is stored as 3.14.
                    varResult = Left(CStr(varResult), lngFieldSize)
                End If

                booResult = mobjDataEng.SetFieldVal(strFieldName, CStr(varResult))

                If booResult = False Then
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.AEGeneralError, System.Reflection.MethodBase.GetCurrentMethod, "Failed to copy the calculation result to the database field """ & strFieldName & """.")
                    GoTo ExitFunction
                End If

            Case Else

                mobjRunSettings.Error_Action.SetError(genmActionErrorType.AEGeneralError, System.Reflection.MethodBase.GetCurrentMethod, "The destination for the calculation is invalid.")
                GoTo ExitFunction

        End Select

        Execute_Calculate = True

ExitFunction:
        On Error Resume Next
        Thread.CurrentThread.CurrentCulture = oldCulture
        Exit Function
ErrorHandler:

        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        ' Visual Basic error 11 is division by zero, so it gets its own message; every other error
        ' gets the general calculation message.
        If lngErrNum = 11 Then
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.AEGeneralError, System.Reflection.MethodBase.GetCurrentMethod, "The calculation failed. Unable to divide by zero.")
        Else
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.AEGeneralError, System.Reflection.MethodBase.GetCurrentMethod, "An unexpected error occurred while performing the calculation.")
        End If
        Resume ExitFunction
    End Function

	''' <summary>
	''' Passes the request to the project's ClearAfterTask. Errors are traced and printed, and
	''' Resume Next then reaches the Exit Sub that follows the call.
	''' </summary>
	Public Sub Execute_ClearAfterTask()
		On Error GoTo ErrorHandler

        mobjProject.ClearAfterTask()
        Exit Sub

ExitSub:
		On Error Resume Next
		Exit Sub
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, , genmTraceLineColor.blkError)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
		Resume Next
	End Sub


	''' <summary>
	''' Passes the request to the project's ClearBeforeTask, with the same error handling as the
	''' after-task variant.
	''' </summary>
	Public Sub Execute_ClearBeforeTask()
		On Error GoTo ErrorHandler

        mobjProject.ClearBeforeTask()
        Exit Sub

ExitSub:
		On Error Resume Next
		Exit Sub
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, , genmTraceLineColor.blkError)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
		Resume Next
	End Sub


    ''' <summary>
    ''' Empties the clipboard through the Win32 helper, opening it against the application handle.
    ''' If any of these calls fails, it falls back to the .NET Clipboard.Clear.
    ''' </summary>
    Public Function Execute_ClearClipboard() As Boolean
        On Error GoTo NewErrorHandler

        Dim booError As Boolean = False
        mobjFTWin32API.OpenClipboardHelper(mobjSessionSettings.FTAppHandle)
        mobjFTWin32API.EmptyClipboardHelper()
        mobjFTWin32API.CloseClipboardHelper()
        ' booError is set only by the handler, which resumes at the next statement, so any failure
        ' in the three helper calls leads to this fallback.
        If booError = True Then
            ' The flag is reset before the fallback, so the function returns True when
            ' Clipboard.Clear succeeds; if Clipboard.Clear also fails, the handler sets the flag
            ' again and the function returns False.
            booError = False
            Clipboard.Clear()
        End If
        Execute_ClearClipboard = Not booError
        Exit Function

NewErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        booError = True
        Resume Next

    End Function


    ''' <summary>
    ''' Clears every file template named in the action's semicolon-separated list. It stops at the
    ''' first template whose Clear returns False and records an error for it.
    ''' </summary>
    Public Function Execute_ClearDataFile(ByRef objAction As CAction) As Boolean
        On Error GoTo ErrorHandler

        Execute_ClearDataFile = False
        Dim strArr() As String
        Dim objTemplate As CFileTemplate
        ' An empty property gives an array with one empty entry, which the blank check skips, so
        ' the function returns True without clearing anything.
        strArr = Split(objAction.ExtProp.Value(mobjConst.GetConst(genmActionDefPropertyConst.FileTemplateNames)), mobjConst.GetConst(genmTokenFunctionConst.Semicolon))
        For Each strFileTemplateName As String In strArr
            ' Trim is used only for the blank check; the template is looked up by the name exactly
            ' as it appears between the separators.
            If Trim(strFileTemplateName) <> "" Then
                objTemplate = mobjFileTemplates.FileTemplate(strFileTemplateName)
                With objTemplate
                    ' The template receives the shared core object before Clear is called.
                    .Core = mobjCore
                    Execute_ClearDataFile = .Clear()
                End With
                If Execute_ClearDataFile = False Then
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.AEGeneralError, System.Reflection.MethodBase.GetCurrentMethod, "Unable to clear the data file.")
                    GoTo ExitFunction
                End If
            End If
        Next

        Execute_ClearDataFile = True

ExitFunction:
        On Error Resume Next
        objTemplate = Nothing
        Exit Function
ErrorHandler:

            Dim lngErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, , genmTraceLineColor.blkError)
            End If
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            ' Any trapped error, such as an unknown template name, sets the result to False and
            ' jumps to ExitFunction, so later templates in the list are not cleared.
            Execute_ClearDataFile = False
            Resume ExitFunction
    End Function


	''' <summary>
	''' Passes the request to the project's ClearErrorTask, with the same trace-and-print error
	''' handling as the other task-clearing routines.
	''' </summary>
	Public Sub Execute_ClearErrorTask()
		On Error GoTo ErrorHandler

        mobjProject.ClearErrorTask()
        Exit Sub

ExitSub:
		On Error Resume Next
		Exit Sub
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, , genmTraceLineColor.blkError)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
		Resume Next
	End Sub

End Class
