' Handles the events raised by the session settings, target, SQL connection list, variables and
' database engine objects that this class holds in WithEvents fields. Most handlers re-raise the
' event from the session under the same or a similar name, so a form or other subscriber of the
' session answers it. ByRef arguments pass straight through RaiseEvent, so answers written by that
' subscriber reach the object that raised the first event. A few handlers act in place: the domain
' check, view updates, session termination, message boxes, reports, and writing a bot record's
' field values to the manager Access database. Most error blocks print the error, also trace it
' when tracing is on, and resume, so a failing subscriber does not throw back into the raiser.
Imports FOXDiag.modDiag
Imports FOXWin32.modWin32
Imports FOXEnum.modEnum
Imports FOXProject
Imports FOXTechPDF
Imports MibeVik
Imports LandeZa


Imports FOXEnum.CEnums

Imports FOXCore

Imports FOXTarget
Imports FOXTechFTP
Imports FOXTokens.CTokens
Imports FOXConstants.modConstants
Imports FOXEncrypt.mEncrypt
Imports DraroRa
Imports FOXBrowser
Imports FOXWin32API.modWin32API
Partial Public Class CSession





    ''' <summary>
    ''' Answers the settings object's domain query through the ByRef flag. If IsDomainAllowed raises
    ''' an error, the flag keeps whatever value the raiser passed in.
    ''' </summary>
    Private Sub mobjSessionSettings_IsDomainAllowedEvent(strURL As String, blnWebsiteJustDeclared As Boolean, blnIsEmbeddedBrowser As Boolean, ByRef blnIsDomainAllowed As Boolean) Handles mobjSessionSettings.IsDomainAllowedEvent
        On Error GoTo ErrorHandler

        blnIsDomainAllowed = IsDomainAllowed(strURL, blnWebsiteJustDeclared, blnIsEmbeddedBrowser)

        ' The normal path and Resume Next from ErrorHandler both land here, because Resume Next
        ' continues after the failing statement. The sub then exits instead of falling into the
        ' handler again.
        On Error Resume Next
        Exit Sub

ErrorHandler:
        ' Err is copied at once, so both logging calls below report the same error even if the
        ' first call changes Err.
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        ' A trace entry is written only when a diag object exists and tracing is on. MyPrintErr
        ' below runs either way.
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        ' Resumes at the statement after the one that failed, which clears the handler and exits.
        Resume Next
    End Sub
    ''' <summary>
    ''' Relays the settings object's operating-mode change to the session's own subscribers, with no
    ''' arguments.
    ''' </summary>
    Private Sub mobjSessionSettings_OpModeChanged() Handles mobjSessionSettings.OpModeChanged
        On Error GoTo ErrorHandler
        RaiseEvent OpModeChanged()

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Passes the requested window state through unchanged. Errors here are printed but never
    ''' traced.
    ''' </summary>
    Private Sub mobjSessionSettings_RequestMainFormStateChangeEvent(ByVal venmNewState As System.Windows.Forms.FormWindowState) Handles mobjSessionSettings.RequestMainFormStateChangeEvent
        On Error GoTo ErrorHandler
        RaiseEvent RequestMainFormStateChangeEvent(venmNewState)
        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' A new SQL connection updates the SQL connections view before the current view is refreshed.
    ''' </summary>
    Private Sub mobjSqlConnections_SQLConnectionAdded(ByVal objCredential As LandeZa.CSQLConnection) Handles mobjSQLConnections.SQLConnectionAdded
        On Error GoTo ErrorHandler
        UpdateView(FOXEnum.genmViewCenterView.viewSQLConnections)
        RefreshCurrentView()
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Re-raised with no arguments, matching the target's event.
    ''' </summary>
    Private Sub mobjTarget_ExcelConnectionAdded() Handles mobjTarget.ExcelConnectionAdded
        On Error GoTo ErrorHandler
        RaiseEvent ExcelConnectionAdded()

        On Error Resume Next

        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Forwards the changed connection and strOriginalLetter untouched. Errors are printed only.
    ''' </summary>
    Private Sub mobjTarget_ExcelConnectionChanged(objExcelConnection As CExcelConnection, strOriginalLetter As String) Handles mobjTarget.ExcelConnectionChanged
        On Error GoTo ErrorHandler
        RaiseEvent ExcelConnectionChanged(objExcelConnection, strOriginalLetter)
        On Error Resume Next

        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' The extra parentheses around strMsg pass a copy, so SessionNotify cannot change the target's
    ''' ByRef string.
    ''' </summary>
    Private Sub mobjTarget_FTNotify(ByRef strMsg As String) Handles mobjTarget.FTNotify
        On Error GoTo ErrorHandler
        SessionNotify((strMsg))
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Forwards the new PDF connection object as received. Errors are printed only.
    ''' </summary>
    Private Sub mobjTarget_PdfConnectionAdded(ByVal objPdfConnection As FOXTechPDF.CPdfConnection) Handles mobjTarget.PdfConnectionAdded
        On Error GoTo ErrorHandler
        RaiseEvent PdfConnectionAdded(objPdfConnection)
        On Error Resume Next

        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Same relay as the Excel change handler, carrying the PDF connection and strOriginalLetter.
    ''' </summary>
    Private Sub mobjTarget_PdfConnectionChanged(objPdfConnection As CPdfConnection, strOriginalLetter As String) Handles mobjTarget.PdfConnectionChanged
        On Error GoTo ErrorHandler
        RaiseEvent PdfConnectionChanged(objPdfConnection, strOriginalLetter)
        On Error Resume Next

        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' A view change requested by the target is not applied here. It is re-raised for the session's
    ''' subscribers to act on.
    ''' </summary>
    Private Sub mobjTarget_RequestViewChangeEvent(ByVal venmNewView As FOXEnum.genmViewCenterView) Handles mobjTarget.RequestViewChangeEvent
        On Error GoTo ErrorHandler

        RaiseEvent RequestViewChangeEvent(venmNewView)

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' strMsg, strMsgTitle and btnResponse go out ByRef, so the button a subscriber stores in
    ''' btnResponse reaches the target when RaiseEvent returns. With no subscriber, btnResponse
    ''' keeps the value the target passed.
    ''' </summary>
    Private Sub mobjTarget_FTQuery(ByRef strMsg As String, ByRef strMsgTitle As String, ByRef btnResponse As FOXEnum.genmMsgBoxResult, btnDefault As FOXEnum.genmMsgBoxResult) Handles mobjTarget.FTQuery
        On Error GoTo ErrorHandler
        RaiseEvent FTQuery(strMsg, strMsgTitle, btnResponse, btnDefault)
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Re-raised with no arguments. Errors are printed only.
    ''' </summary>
    Private Sub mobjTarget_RequestResetFoxtrot() Handles mobjTarget.RequestResetFoxtrot
        On Error GoTo ErrorHandler

        RaiseEvent RequestResetFoxtrot()

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Handled in place rather than re-raised. TerminateSession gets the target's prompt and
    ''' autosave flags unchanged.
    ''' </summary>
    Private Sub mobjTarget_TerminateSession(blnPromptForDirtySave As Boolean, blnAutoSave As Boolean) Handles mobjTarget.TerminateSession
        On Error GoTo ErrorHandler
        TerminateSession(blnPromptForDirtySave, blnAutoSave)
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next

    End Sub
    Private Sub mobjTarget_HTMLDocLog(strMsg As String, strCallerName As String, ByRef objHTMLDoc As mshtml.HTMLDocument) Handles mobjTarget.HTMLDocLog
        On Error GoTo ErrorHandler

        If mobjDiag.IsTraceOn = False Then Exit Sub
        On Error Resume Next
        Exit Sub
' This error block ends at End Sub with no Resume, so after logging the sub simply returns.
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
    End Sub
    ''' <summary>
    ''' The DDE command and channel are forwarded as given.
    ''' </summary>
    Private Sub mobjTarget_SendDDECommand(strCommand As String, strChannel As String) Handles mobjTarget.SendDDECommand
        On Error GoTo ErrorHandler
        RaiseEvent SendDDECommand(strCommand, strChannel)
        On Error Resume Next

        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' All three arguments are ByRef, so the selection and success flag set by a subscriber flow
    ''' back to the target.
    ''' </summary>
    Private Sub mobjTarget_ShowFileFolderPromptDialog(ByRef objAction As FOXProject.CAction, ByRef strUserSelection As String, ByRef blnSuccess As Boolean) Handles mobjTarget.ShowFileFolderPromptDialog
        On Error GoTo ErrorHandler

        RaiseEvent ShowFileFolderPromptDialog(objAction, strUserSelection, blnSuccess)

        On Error Resume Next

        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' strValue, Response and blnSuccess come back ByRef from the subscriber that shows the prompt.
    ''' </summary>
    Private Sub mobjTarget_ShowPrompt(ByRef objAction As FOXProject.CAction, ByRef strValue As String, ByRef Response As FOXEnum.genmMsgBoxResult, ByRef blnSuccess As Boolean) Handles mobjTarget.ShowPrompt
        On Error GoTo ErrorHandler
        RaiseEvent ShowPrompt(objAction, strValue, Response, blnSuccess)
        On Error Resume Next

        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' The credential name, username, password, response and success flag are all ByRef. Whatever
    ''' the answering subscriber fills in is what the target reads afterwards.
    ''' </summary>
    Private Sub mobjTarget_ShowPromptCredential(ByRef objAction As FOXProject.CAction, ByRef strCredential As String, ByRef strUsername As String, ByRef strPassword As String, ByRef Response As FOXEnum.genmMsgBoxResult, ByRef blnSuccess As Boolean) Handles mobjTarget.ShowPromptCredential
        On Error GoTo ErrorHandler
        RaiseEvent ShowPromptCredential(objAction, strCredential, strUsername, strPassword, Response, blnSuccess)
        On Error Resume Next

        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub

    Private Sub mobjTarget_WinLog(strMsg As String, intAPIRetCode As Integer, strCallerName As String) Handles mobjTarget.WinLog
        On Error GoTo ErrorHandler

        If mobjDiag.IsTraceOn = False Then Exit Sub
        On Error Resume Next

        Exit Sub
' As in the HTML log handler, the error block has no Resume, so the sub returns after logging.
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
    End Sub
    Private Sub mobjTarget_WinLogSimpleEntry(strMsg As String, intNumOfBlankLines As Integer) Handles mobjTarget.WinLogSimpleEntry
        On Error GoTo ErrorHandler

        If mobjDiag.IsTraceOn = False Then Exit Sub
        On Error Resume Next

        Exit Sub
' Same error block as the other log handlers: log, then return.
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
    End Sub
    ''' <summary>
    ''' Address, subject and body are forwarded as given.
    ''' </summary>
    Private Sub mobjTarget_EmailWebpage(strEmailAddress As String, strSubject As String, strBody As String) Handles mobjTarget.EmailWebpage
        On Error GoTo ErrorHandler

        RaiseEvent EmailWebpage(strEmailAddress, strSubject, strBody)
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Re-raised with no arguments. Errors are printed only.
    ''' </summary>
    Private Sub mobjTarget_RequestCloseImagePreviewForm() Handles mobjTarget.RequestCloseImagePreviewForm
        On Error GoTo ErrorHandler

        RaiseEvent RequestCloseImagePreviewForm()

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Re-raised with no arguments. Errors are printed only.
    ''' </summary>
    Private Sub mobjTarget_RequestCloseImageViewerForm() Handles mobjTarget.RequestCloseImageViewerForm
        On Error GoTo ErrorHandler

        RaiseEvent RequestCloseImageViewerForm()
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Shown by this session through DisplayMsgBox rather than re-raised, using the target's text,
    ''' style and title.
    ''' </summary>
    Private Sub mobjTarget_RequestDisplayMsgBox(strMessage As String, venmMessageStyle As MsgBoxStyle, strTitle As String) Handles mobjTarget.RequestDisplayMsgBox
        On Error GoTo ErrorHandler
        DisplayMsgBox(strMessage, venmMessageStyle, strTitle)
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Re-raised with no arguments. Errors are printed only.
    ''' </summary>
    Private Sub mobjTarget_RequestOpenImagePreviewForm() Handles mobjTarget.RequestOpenImagePreviewForm
        On Error GoTo ErrorHandler
        RaiseEvent RequestOpenImagePreviewForm()
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Re-raised with no arguments. Errors are printed only.
    ''' </summary>
    Private Sub mobjTarget_RequestOpenImageViewerForm() Handles mobjTarget.RequestOpenImageViewerForm
        On Error GoTo ErrorHandler
        RaiseEvent RequestOpenImageViewerForm()
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Re-raised with no arguments. Errors are printed only.
    ''' </summary>
    Private Sub mobjTarget_BringTinyFormToFront() Handles mobjTarget.BringTinyFormToFront
        On Error GoTo ErrorHandler

        RaiseEvent BringTinyFormToFront()
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Re-raised with no arguments. Errors are printed only.
    ''' </summary>
    Private Sub mobjTarget_BasicTargetingToggled() Handles mobjTarget.BasicTargetingToggled
        On Error GoTo ErrorHandler
        RaiseEvent BasicTargetingToggled()
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next


    End Sub
    ''' <summary>
    ''' The Save Report and Print Report actions' report, made as Foxtrot's Reports menu makes it:
    ''' printed, saved at strSavePath, or else opened.
    ''' </summary>
    Private Sub mobjTarget_DisplayReport(venmReportType As FOXEnum.genmReportType, blnPrintThenClose As Boolean, strSavePath As String) Handles mobjTarget.DisplayReport
        ' The report takes its project, theme, image list, language engine and diag from this
        ' session. Using disposes it as soon as CreateReport returns. This handler has no error
        ' block, so an exception from CreateReport propagates back to the target's RaiseEvent.
        Using objReport As New CReport With {.Project = mobjProject, .Theme = Theme, .ImageList = MainImageList, .LanguageEngine = LanguageEngine, .Diag = mobjDiag}
            objReport.CreateReport(venmReportType, blnPrintThenClose, strSavePath)
        End Using
    End Sub
    ''' <summary>
    ''' Re-raised under the session's HighlightVariable event with the same variable name.
    ''' </summary>
    Private Sub mobjVariables_HighlightVariableEvent(strVariableName As String) Handles mobjVariables.HighlightVariableEvent
        On Error GoTo ErrorHandler
        RaiseEvent HighlightVariable(strVariableName)
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Any variable change becomes a request to update the variables view.
    ''' </summary>
    Private Sub mobjVariables_VariableChange() Handles mobjVariables.VariableChange
        On Error GoTo ErrorHandler
        RaiseEvent UpdateViewEvent(FOXEnum.genmViewCenterView.viewVariables)
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Copies the engine's current bot record values onto mobjCurrentRecord and then persists that
    ''' record through UpdateRecord.
    ''' </summary>
    Private Sub mobjEngine_Database_RPABotRecordUpdated() Handles mobjEngine_Database.RPABotRecordUpdated
        On Error GoTo ErrorHandler


        ' The lock is taken on the engine's dictionary object itself and held through the database
        ' write. Other code locking the same object waits until the values are stored.
        SyncLock mobjEngine_Database.RPABotRecord
            mobjCurrentRecord.FieldValueDictionary = mobjEngine_Database.RPABotRecord
            UpdateRecord(mobjCurrentRecord)
        End SyncLock
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Saves objRecord in the manager database in two parts. BotUnresolvedRecords holds one header
    ''' row keyed by JobID, RecordNumber and ProjectID, and BotUnresolvedRecordFields holds one row
    ''' per field, linked by FieldValuesKey. A successful run replaces the stored fields, so they
    ''' match the dictionary exactly.
    ''' </summary>
    Public Sub UpdateRecord(objRecord As CRecord)
        Dim strUnresolvedRecordDatabasePath As String = String.Empty
        Dim objDatabase As DAO.Database = Nothing
        Dim objRecordSet As DAO.Recordset = Nothing
        Dim strSQL As String = String.Empty
        Dim objGenericAccessDatabase As CGeneric_AccessDatabase = Nothing
        On Error GoTo ErrorHandler
        Dim intErrNum As Integer
        Dim strErrDesc As String

        ' Without a manager config path there is no database to write to. The method goes straight
        ' to cleanup with nothing opened.
        If mstrManagerConfigPath = "" Then
            GoTo ErrorResume
        End If
        ' The database file is FTManager.mdb inside the manager config folder. PrepManagerFile is
        ' given that path before the file is opened.
        strUnresolvedRecordDatabasePath = mobjFTWin32.FinishPath(mstrManagerConfigPath, "FTManager.mdb")
        CMgrConfig.PrepManagerFile(strUnresolvedRecordDatabasePath)
        objGenericAccessDatabase = New FOXCore.CGeneric_AccessDatabase
        objDatabase = objGenericAccessDatabase.OpenAccessDatabase(strUnresolvedRecordDatabasePath, False, True, "<database-password>", True)
        ' Each text value is wrapped in double quotes with any embedded quote doubled. For
        ' example, JobID ab"c becomes "ab""c" and stays one literal. RecordNumber is written as a
        ' bare number.
        strSQL = "SELECT * FROM BotUnresolvedRecords WHERE JobID = """ & Replace(objRecord.JobID, """", """""") & """ AND RecordNumber = " & objRecord.RecordNumber & " AND ProjectID = """ & Replace(objRecord.ProjectID, """", """""") & """"
        ' A dynaset is opened so RecordCount and the matched row's FieldValuesKey can be read.
        objRecordSet = objDatabase.OpenRecordset(strSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)
        If objRecordSet Is Nothing Then
            GoTo ErrorResume
        End If
        Dim intValuesKey As Integer = -1
        ' A count above zero means the header row already exists and its key is reused. Otherwise
        ' a header row is created first.
        If objRecordSet.RecordCount > 0 Then
            intValuesKey = objRecordSet.Fields("FieldValuesKey").Value
        Else
            ' The new header row sets only the three lookup columns. FieldValuesKey is not
            ' supplied here; it is read back by the select that follows.
            strSQL = "INSERT INTO BotUnresolvedRecords(JobID, RecordNumber, ProjectID) VALUES (""" & Replace(objRecord.JobID, """", """""") & """, """ & objRecord.RecordNumber & """, """ & Replace(objRecord.ProjectID, """", """""") & """)"
            objDatabase.Execute(strSQL)
            strSQL = "SELECT * FROM BotUnresolvedRecords WHERE JobID = """ & Replace(objRecord.JobID, """", """""") & """ AND RecordNumber = " & objRecord.RecordNumber & " AND ProjectID = """ & Replace(objRecord.ProjectID, """", """""") & """"
            ' The first recordset is closed before the reopen, so only one is held at a time. The
            ' same select then finds the row just inserted.
            objRecordSet.Close()
            objRecordSet = Nothing
            objRecordSet = objDatabase.OpenRecordset(strSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)
            intValuesKey = objRecordSet.Fields("FieldValuesKey").Value
        End If
        ' The header recordset is no longer needed once the key is known. The field rows are
        ' changed through Execute alone.
        objRecordSet.Close()
        objRecordSet = Nothing
        ' Every existing field row under the key is removed before the inserts, so fields missing
        ' from the dictionary do not linger. Example: stored A and B, with dictionary A and C,
        ' ends as A and C.
        strSQL = "DELETE * FROM BotUnresolvedRecordFields WHERE FieldValuesKey = " & intValuesKey
        objDatabase.Execute(strSQL)
        ' One insert per dictionary entry. The name and the value's ToString are both
        ' quote-escaped like the lookup values.
        For Each rpaITem In objRecord.FieldValueDictionary
            strSQL = "INSERT INTO BotUnresolvedRecordFields(FieldValuesKey, FieldName, FieldValue) VALUES (" & intValuesKey & ", """ & Replace(rpaITem.Key, """", """""") & """, """ & Replace(rpaITem.Value.ToString, """", """""") & """)"
            objDatabase.Execute(strSQL)
        Next

' Shared cleanup, reached on success, on the early exit and from the handler. On Error Resume Next
' lets each close be tried even if another fails.
ErrorResume:
        On Error Resume Next
        If objRecordSet IsNot Nothing Then
            objRecordSet.Close()
            objRecordSet = Nothing
        End If

        If objDatabase IsNot Nothing Then
            objDatabase.Close()
            objDatabase = Nothing
        End If

        objGenericAccessDatabase = Nothing
        Exit Sub

ErrorHandler:
        intErrNum = Err.Number
        strErrDesc = Err.Description
        ' Codes 94, 3021 and 3420 resume at the next statement without logging. For example, a
        ' failed read of FieldValuesKey leaves intValuesKey at -1, which the delete and inserts
        ' then use. Codes 3024, 3044 and 3078 go to cleanup silently. Any other code is traced and
        ' printed before cleanup.
        Select Case intErrNum
            Case 94
                Resume Next
            Case 3021
                Resume Next
            Case 3024, 3044, 3078
                GoTo ErrorResume
            Case 3420
                Resume Next
            Case Else
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red, -1)
                End If
                FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
                GoTo ErrorResume
        End Select
    End Sub
    ''' <summary>
    ''' Fills one session status row in the caller's recordset. It only assigns fields, so the
    ''' caller must have the recordset in Edit or AddNew mode and must call Update afterwards, as
    ''' DAO requires.
    ''' </summary>
    Public Sub UpdateSessionRecord(objRecordSet As DAO.Recordset) Implements ISession.UpdateSessionRecord
        On Error GoTo ErrorHandler

        With objRecordSet
            ' Project and CurrentTask are blanked when there is no project or no project name.
            ' CurrentTask alone is blanked when there is no current task. A named project is
            ' stored with the .rpa suffix, so Invoices becomes Invoices.rpa.
            If Project IsNot Nothing Then
                If Project.ProjectName <> "" Then
                    .Fields("Project").Value = Project.ProjectName & ".rpa"
                    If Project.CurrentTask IsNot Nothing Then
                        .Fields("CurrentTask").Value = Project.CurrentTask.TaskName
                    Else
                        .Fields("CurrentTask").Value = ""
                    End If
                Else
                    .Fields("Project").Value = ""
                    .Fields("CurrentTask").Value = ""
                End If
            Else
                .Fields("Project").Value = ""
                .Fields("CurrentTask").Value = ""
            End If

            ' An empty database name is stored as an empty string, and that value decides below
            ' whether progress figures are written.
            If DataEng.DatabaseName <> "" Then
                .Fields("Database").Value = DataEng.DatabaseName
            Else
                .Fields("Database").Value = ""
            End If

            ' RunStatus holds the run state as text from Run.ConvertRunStateToStr.
            .Fields("RunStatus").Value = Run.ConvertRunStateToStr(Run.RunState)

            ' Reads back the Database value just written. Speed and remaining figures are filled
            ' only when a database is named; otherwise all three are blanked.
            If DirectCast(.Fields("Database").Value, String) <> "" Then
                Dim dblRPM As Double = RPM
                ' Records left equals the ending record minus the current RECORDNMBR value,
                ' floored at 0. Ending 100 with current 40 gives 60, and current 120 gives 0. Val
                ' returns 0 for a non-numeric field, so the full ending number is counted in that
                ' case.
                Dim lngRecTotal As Integer = CInt(Math.Max(0, Run.RepeatEndingDbaseRec - Val(DataEng.FieldVal("RECORDNMBR", False))))
                .Fields("SpeedPerMin").Value = dblRPM.ToString
                .Fields("RecsRemaining").Value = lngRecTotal.ToString
                ' TimeRemaining comes from CalcTimeRem, using the same speed and remaining count
                ' written beside it.
                .Fields("TimeRemaining").Value = mobjFTWin32.CalcTimeRem(dblRPM, lngRecTotal)
            Else
                .Fields("SpeedPerMin").Value = ""
                .Fields("RecsRemaining").Value = ""
                .Fields("TimeRemaining").Value = ""
            End If
        End With
        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        ' An error on one field assignment resumes at the next statement, so the later fields are
        ' still attempted.
        Resume Next
    End Sub
End Class
