' Relays events raised by the session's project, run and session-settings objects (wired through
' Handles on mobjProject, mobjRun and mobjSessionSettings) to the session's own listeners and
' collaborators. Most handlers simply re-raise the event under the same name for the UI. A few
' route the data elsewhere: messages go to SessionNotify and SessionError, history entries go to
' the core history logger, stack changes are copied into the project, and per-minute statistics
' are filtered before RPMChange is raised. GetTargetInfoText builds the target description for an
' action from its extended properties and returns it through a ByRef argument. Every method uses
' the same error pattern: log to the diagnostic trace when tracing is on, print the error, then
' Resume Next, so no error reaches the object that raised the event.
Imports FOXConstants
Imports FOXEncryptionHelper
Imports FOXEnum
Imports FOXNameSpace
Imports FOXProject
Imports GalvaTor
Imports MibeVik
Imports FOXTechFTP
Imports FOXTechHllapi
Imports FOXTechImages
Imports IxsaZo
Imports FOXTechPDF
Imports DraroRa
Imports LandeZa
Imports FOXTechSlack
Imports LandeZa.modSQL

Partial Public Class CSession
    Implements IDisposable, IControlCore, ISession

#Region "Events"

#End Region

#Region "Declarations"

    ''' <summary>
    ''' Build the text that describes the target of an action
    ''' </summary>
    ''' <param name="objActionToDisplay">The action whose target is described</param>
    ''' <param name="strTargetInfoText">Output: the target description</param>
    Public Sub GetTargetInfoText(ByRef objActionToDisplay As FOXProject.CAction, ByRef strTargetInfoText As String) Handles mobjProject.GetTargetInfoTextEvent
        ' Any failure below, such as a missing extended property or a value that cannot be cast,
        ' jumps to ErrorHandler. That handler logs the error and resumes at the following
        ' statement, so the project that raised GetTargetInfoTextEvent never receives an
        ' exception.
        On Error GoTo ErrorHandler

        ' Clearing the ByRef output first means every path that assigns nothing returns empty text
        ' to the caller. Such paths include a null action, a comment action, a workbook target, an
        ' add-sheet action, and an address type with no branch below.
        strTargetInfoText = ""
        ' The empty If and ElseIf bodies are deliberate: a missing action and a comment action
        ' both keep the empty text set above.
        If objActionToDisplay Is Nothing Then
        ElseIf objActionToDisplay.ActionType = genmAction.ceActionComment Then
        Else
            With objActionToDisplay
                ' Only HLLAPI and Excel targets produce text; any other TargetTechnology falls
                ' through with the empty string.
                If .TargetTechnology = genmTechnology.ceTechHLLAPI Then
                    ' The stored HLLAPI_ADDRESS_TYPE value is cast to the emulator address enum. A
                    ' whole-screen address gives no text, and any address type not listed here
                    ' also leaves the text empty.
                    Select Case DirectCast(.ExtProp.Value("HLLAPI_ADDRESS_TYPE"), genmEmulatorAddressType)
                        Case genmEmulatorAddressType.ceEmulatorAddressScreen
                            strTargetInfoText = ""
                        Case genmEmulatorAddressType.ceEmulatorAddressCursorPosition
                            strTargetInfoText = Lang("TARGET_HLLAPI_CURSORPOSITION", genmLanguage.ceEnglish)
                        Case genmEmulatorAddressType.ceEmulatorAddressRowCol
                            ' The row and column properties replace the ~#1 and ~#2 placeholders
                            ' in the template. For example, with HLLAPI_ROW 5 and HLLAPI_COL 10,
                            ' every ~#1 becomes 5 and every ~#2 becomes 10.
                            strTargetInfoText = Lang("TARGET_HLLAPI_ROWCOL", genmLanguage.ceEnglish).Replace("~#1", CStr(.ExtProp.Value("HLLAPI_ROW"))).Replace("~#2", CStr(.ExtProp.Value("HLLAPI_COL")))
                    End Select
                ElseIf .TargetTechnology = genmTechnology.ceTechExcel Then
                    ' Both enums start at their None values. If a property read below fails and
                    ' the handler resumes past it, the branch tests then see None rather than a
                    ' stale value.
                    Dim venmTargetType As genmControlType = genmControlType.ceControlNone
                    Dim venmAddressType As genmExcelAddressType = genmExcelAddressType.ceExcelAddressNone
                    Dim strColumn As String = String.Empty
                    Dim strLastColumn As String = String.Empty

                    ' EXCELTARGETTYPE is read without an existence check, but EXCELADDRESS_TYPE is
                    ' optional. When it is absent, the address type stays None, and the cell,
                    ' column, row and table branches then assign nothing.
                    venmTargetType = DirectCast(.ExtProp.Value("EXCELTARGETTYPE"), genmControlType)
                    If .ExtProp.PropertyExists("EXCELADDRESS_TYPE") Then
                        venmAddressType = DirectCast(.ExtProp.Value("EXCELADDRESS_TYPE"), genmExcelAddressType)
                    Else
                        venmAddressType = genmExcelAddressType.ceExcelAddressNone
                    End If

                    ' The workbook and sheets target types are tested before any address type, so
                    ' they ignore whatever address properties the action carries.
                    If venmTargetType = genmControlType.ceExcelWorkbook Then
                        strTargetInfoText = ""
                    ElseIf venmTargetType = genmControlType.ceExcelSheets Then
                        ' For a sheets target, the add-sheet action keeps the empty text through
                        ' the empty Case. Every other action type gets the generic sheets text.
                        Select Case objActionToDisplay.ActionType
                            Case genmAction.ceActionExcelAddSheet
                            Case Else
                                strTargetInfoText = Lang("TARGET_EXCEL_SHEETS", genmLanguage.ceEnglish)
                        End Select
                    ElseIf venmAddressType = genmExcelAddressType.ceExcelAddressNamedRange Then
                        strTargetInfoText = Lang("TARGET_EXCEL_RANGE", genmLanguage.ceEnglish) & ": " & CStr(.ExtProp.Value("EXCELADDRESS_NAMEDRANGE_NAME"))
                    ElseIf venmTargetType = genmControlType.ceExcelCell Then
                        ' For cell targets, the text comes from one of three address forms: a
                        ' single cell, the current cell, or a range. Other address types leave the
                        ' text empty.
                        If venmAddressType = genmExcelAddressType.ceExcelAddressCell Then
                            ' A stored whole address such as "b4" is preferred and upper-cased to
                            ' "B4". Otherwise the address is rebuilt from the split column and row
                            ' properties.
                            If .ExtProp.PropertyExists("EXCELADDRESS_ADDRESS_WHOLEADDRESS") Then
                                strTargetInfoText = Lang("TARGET_EXCEL_CELL", genmLanguage.ceEnglish) & " " & UCase(CStr(.ExtProp.Value("EXCELADDRESS_ADDRESS_WHOLEADDRESS")))
                            Else
                                ' The split form stores the column as a value that must go through
                                ' the Excel target's column converter before it is joined to the
                                ' row. If the converter maps 3 to C and the row is 7, the text
                                ' ends with "C7".
                                strColumn = CStr(.ExtProp.Value("EXCELADDRESS_SPLITADDRESS_COLUMN"))
                                strColumn = mobjTarget.Target_Excel.ConvertColumnNumberToLetter(strColumn)
                                strTargetInfoText = Lang("TARGET_EXCEL_CELL", genmLanguage.ceEnglish) & " " & strColumn & CStr(.ExtProp.Value("EXCELADDRESS_SPLITADDRESS_ROW"))
                            End If
                        ElseIf venmAddressType = genmExcelAddressType.ceExcelAddressCurrent Then
                            strTargetInfoText = Lang("TARGET_EXCEL_CURRENTCELL", genmLanguage.ceEnglish)
                        ElseIf venmAddressType = genmExcelAddressType.ceExcelAddressRange Then
                            ' For a range, the first and last whole addresses are joined with a
                            ' colon when the first whole address exists. The last whole address is
                            ' read without a check, on the assumption that it is stored together
                            ' with the first.
                            If .ExtProp.PropertyExists("EXCELADDRESS_RANGE_FIRST_WHOLEADDRESS") Then
                                strTargetInfoText = Lang("TARGET_EXCEL_RANGE", genmLanguage.ceEnglish) & " " & CStr(.ExtProp.Value("EXCELADDRESS_RANGE_FIRST_WHOLEADDRESS")) & ":" & CStr(.ExtProp.Value("EXCELADDRESS_RANGE_LAST_WHOLEADDRESS"))
                            Else
                                ' The split range form converts both column values to letters and
                                ' upper-cases them, then appends each row. If the converter maps 2
                                ' to B and 4 to D, first row 3 and last row 9 give "B3:D9".
                                strColumn = CStr(.ExtProp.Value("EXCELADDRESS_SPLITRANGE_FIRSTCOLUMN"))
                                strColumn = UCase(mobjTarget.Target_Excel.ConvertColumnNumberToLetter(strColumn))
                                strLastColumn = CStr(.ExtProp.Value("EXCELADDRESS_SPLITRANGE_LASTCOLUMN"))
                                strLastColumn = UCase(mobjTarget.Target_Excel.ConvertColumnNumberToLetter(strLastColumn))
                                strTargetInfoText = Lang("TARGET_EXCEL_RANGE", genmLanguage.ceEnglish) & " " & strColumn & CStr(.ExtProp.Value("EXCELADDRESS_SPLITRANGE_FIRSTROW")) & ":" & strLastColumn & CStr(.ExtProp.Value("EXCELADDRESS_SPLITRANGE_LASTROW"))
                            End If
                        End If
                    ElseIf venmTargetType = genmControlType.ceExcelColumn Then
                        ' For column targets, the whole-address property is passed through the
                        ' column converter. It is therefore treated as a column value, not a cell
                        ' address, and the result is a column letter only.
                        If venmAddressType = genmExcelAddressType.ceExcelAddressCell Then
                            strColumn = CStr(.ExtProp.Value("EXCELADDRESS_ADDRESS_WHOLEADDRESS"))
                            strColumn = UCase(mobjTarget.Target_Excel.ConvertColumnNumberToLetter(strColumn))
                            strTargetInfoText = Lang("TARGET_EXCEL_COLUMN", genmLanguage.ceEnglish) & " " & strColumn
                        ElseIf venmAddressType = genmExcelAddressType.ceExcelAddressCurrent Then
                            strTargetInfoText = Lang("TARGET_EXCEL_CURRENTCOLUMN", genmLanguage.ceEnglish)
                        ElseIf venmAddressType = genmExcelAddressType.ceExcelAddressRange Then
                            ' A column range converts both ends to letters and joins them without
                            ' rows. If the converter maps 2 to B and 4 to D, the text ends with
                            ' "B:D".
                            strColumn = CStr(.ExtProp.Value("EXCELADDRESS_RANGE_FIRST_WHOLEADDRESS"))
                            strColumn = UCase(mobjTarget.Target_Excel.ConvertColumnNumberToLetter(strColumn))
                            strLastColumn = CStr(.ExtProp.Value("EXCELADDRESS_RANGE_LAST_WHOLEADDRESS"))
                            strLastColumn = UCase(mobjTarget.Target_Excel.ConvertColumnNumberToLetter(strLastColumn))
                            strTargetInfoText = Lang("TARGET_EXCEL_RANGE", genmLanguage.ceEnglish) & " " & strColumn & ":" & strLastColumn
                        End If
                    ElseIf venmTargetType = genmControlType.ceExcelRow Then
                        ' For row targets, the whole address is shown as stored, upper-cased, with
                        ' no column conversion.
                        If venmAddressType = genmExcelAddressType.ceExcelAddressCell Then
                            strTargetInfoText = Lang("TARGET_EXCEL_ROW", genmLanguage.ceEnglish) & " " & UCase(CStr(.ExtProp.Value("EXCELADDRESS_ADDRESS_WHOLEADDRESS")))
                        ElseIf venmAddressType = genmExcelAddressType.ceExcelAddressCurrent Then
                            strTargetInfoText = Lang("TARGET_EXCEL_CURRENTROW", genmLanguage.ceEnglish)
                        ElseIf venmAddressType = genmExcelAddressType.ceExcelAddressRange Then
                            ' A row range uses only the whole-address pair; this branch has no
                            ' split-range form.
                            strTargetInfoText = Lang("TARGET_EXCEL_RANGE", genmLanguage.ceEnglish) & " " & CStr(.ExtProp.Value("EXCELADDRESS_RANGE_FIRST_WHOLEADDRESS")) & ":" & CStr(.ExtProp.Value("EXCELADDRESS_RANGE_LAST_WHOLEADDRESS"))
                        End If
                    ElseIf venmTargetType = genmControlType.ceExcelTable Then
                        ' Table targets reuse the cell logic. A single-cell address names the cell
                        ' the table starts from, either whole or rebuilt from split column and
                        ' row.
                        If venmAddressType = genmExcelAddressType.ceExcelAddressCell Then
                            If .ExtProp.PropertyExists("EXCELADDRESS_ADDRESS_WHOLEADDRESS") Then
                                strTargetInfoText = Lang("TARGET_EXCEL_TABLEFROMCELL", genmLanguage.ceEnglish) & " " & UCase(CStr(.ExtProp.Value("EXCELADDRESS_ADDRESS_WHOLEADDRESS")))
                            Else
                                strColumn = CStr(.ExtProp.Value("EXCELADDRESS_SPLITADDRESS_COLUMN"))
                                strColumn = mobjTarget.Target_Excel.ConvertColumnNumberToLetter(strColumn)
                                strTargetInfoText = Lang("TARGET_EXCEL_TABLEFROMCELL", genmLanguage.ceEnglish) & " " & strColumn & CStr(.ExtProp.Value("EXCELADDRESS_SPLITADDRESS_ROW"))
                            End If
                        ElseIf venmAddressType = genmExcelAddressType.ceExcelAddressCurrent Then
                            strTargetInfoText = Lang("TARGET_EXCEL_CURRENTTABLE", genmLanguage.ceEnglish)
                        ElseIf venmAddressType = genmExcelAddressType.ceExcelAddressRange Then
                            ' A table range follows the same whole-address-first,
                            ' split-form-second rule as a cell range, and produces the same
                            ' "first:last" text.
                            If .ExtProp.PropertyExists("EXCELADDRESS_RANGE_FIRST_WHOLEADDRESS") Then
                                strTargetInfoText = Lang("TARGET_EXCEL_RANGE", genmLanguage.ceEnglish) & " " & CStr(.ExtProp.Value("EXCELADDRESS_RANGE_FIRST_WHOLEADDRESS")) & ":" & CStr(.ExtProp.Value("EXCELADDRESS_RANGE_LAST_WHOLEADDRESS"))
                            Else
                                strColumn = CStr(.ExtProp.Value("EXCELADDRESS_SPLITRANGE_FIRSTCOLUMN"))
                                strColumn = UCase(mobjTarget.Target_Excel.ConvertColumnNumberToLetter(strColumn))
                                strLastColumn = CStr(.ExtProp.Value("EXCELADDRESS_SPLITRANGE_LASTCOLUMN"))
                                strLastColumn = UCase(mobjTarget.Target_Excel.ConvertColumnNumberToLetter(strLastColumn))
                                strTargetInfoText = Lang("TARGET_EXCEL_RANGE", genmLanguage.ceEnglish) & " " & strColumn & CStr(.ExtProp.Value("EXCELADDRESS_SPLITRANGE_FIRSTROW")) & ":" & strLastColumn & CStr(.ExtProp.Value("EXCELADDRESS_SPLITRANGE_LASTROW"))
                            End If
                        End If
                    End If
                End If
            End With
        End If

        ' Turning on Resume Next before Exit Sub stops any later error from re-entering
        ' ErrorHandler.
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ' The error number and text are copied out of Err first, so the trace entry and the
        ' printed message report the same error.
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        ' The trace entry is written only when a diagnostic object exists and tracing is on.
        ' MyPrintErr below runs in every case.
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription, 0, FOXEnum.genmTraceLineColor.ceTraceRed, -1)
            End If
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription)
        ' Execution continues after the failing statement. For example, if a Lang call fails, the
        ' branch simply ends without assigning that text, and the caller receives whatever was
        ' assigned before the failure, often the initial empty string.
        Resume Next
    End Sub

    ''' <summary>
    ''' Pass the project's modified views on to the UI
    ''' </summary>
    Private Sub mobjProject_ItemsViewModified(ByVal venmModifiedView As genmViewCenterView, ByVal lstViewIndexesModified As List(Of String)) Handles mobjProject.ItemsViewModified
        ' Each relay handler below uses the same guard: an exception thrown by a listener of the
        ' re-raised event is caught here, logged and skipped.
        On Error GoTo ErrorHandler

        ' The view identifier and the list of modified view indexes are passed through unchanged;
        ' the list is the same reference the project supplied.
        RaiseEvent ItemsViewModified(venmModifiedView, lstViewIndexesModified)

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                ' Unlike most handlers in this file, this one traces the failure as an ordinary
                ' black trace item holding the description text, not as a red error entry.
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error = '" & strErrDescription & "'", 0, 0, False, FOXEnum.genmTraceLineColor.ceTraceBlack, True, False, -1)
            End If
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Pass the project's panel change on to the UI
    ''' </summary>
    Private Sub mobjProject_ProjectPanelModified(ByVal strResult As String) Handles mobjProject.ProjectPanelModified
        On Error GoTo ErrorHandler

        ' The result string from the project goes to listeners exactly as received.
        RaiseEvent ProjectPanelModified(strResult)

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                ' Like the view handler, this one logs the failure as a black trace item rather
                ' than a red error entry.
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error = '" & strErrDescription & "'", 0, 0, False, FOXEnum.genmTraceLineColor.ceTraceBlack, True, False, -1)
            End If
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Write a history entry requested by the project
    ''' </summary>
    Private Sub mobjProject_LogHistory(ByVal venmHistoryEventID As genmHistoryEventID, ByVal strDescriptionParam1 As String, ByVal strDescriptionParam2 As String, ByVal strDescriptionParam3 As String, ByVal strDetail1Param1 As String, ByVal strDetail1Param2 As String, ByVal strDetail1Param3 As String, ByVal strDetail2Param1 As String, ByVal strDetail2Param2 As String, ByVal strDetail2Param3 As String, ByVal blnVerifyFile As Boolean, ByVal strAlternatePath As String) Handles mobjProject.LogHistory
        On Error GoTo ErrorHandler

        ' The project's twelve arguments are forwarded in the same order. The logger's last three
        ' parameters are always filled with False, an empty string and 0 from this path.
        mobjCore.HistoryLogger.LogHistory(venmHistoryEventID, strDescriptionParam1, strDescriptionParam2, strDescriptionParam3, strDetail1Param1, strDetail1Param2, strDetail1Param3, strDetail2Param1, strDetail2Param2, strDetail2Param3, blnVerifyFile, strAlternatePath, False, "", 0)

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription, 0, FOXEnum.genmTraceLineColor.ceTraceRed, -1)
            End If
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Pass the deleted lookup list on to the UI
    ''' </summary>
    Private Sub mobjProject_LookupListDeleted(ByVal strLookupListName As String) Handles mobjProject.LookupListDeleted
        On Error GoTo ErrorHandler

        ' Only the name of the deleted lookup list is relayed; nothing else is updated here.
        RaiseEvent LookupListDeleted(strLookupListName)

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription, 0, FOXEnum.genmTraceLineColor.ceTraceRed, -1)
            End If
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Tell the UI that reading the project failed
    ''' </summary>
    Private Sub mobjProject_ReadProjectFailed() Handles mobjProject.ReadProjectFailed
        On Error GoTo ErrorHandler

        ' The event carries no data. Listeners learn only that the read failed; any error detail
        ' stays with the project.
        RaiseEvent ReadProjectFailed()

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription, 0, FOXEnum.genmTraceLineColor.ceTraceRed, -1)
            End If
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Pass the project's action selection on to the UI
    ''' </summary>
    Private Sub mobjProject_SetActionSelection(ByVal blnClearAllSelectedActions As Boolean, ByVal intMoveToActionPtr As Integer, ByVal blnDeselectPrevCurrentAction As Boolean) Handles mobjProject.SetActionSelectionEvent
        On Error GoTo ErrorHandler
        ' Enter and exit trace entries bracket the relay, so a trace shows when the project asked
        ' the UI to change the action selection.
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, FOXEnum.genmTraceLineColor.ceTraceBlack, -1)
        End If

        ' The project and run handlers both raise this same SetActionSelection event, so listeners
        ' cannot tell which of the two made the request.
        RaiseEvent SetActionSelection(blnClearAllSelectedActions, intMoveToActionPtr, blnDeselectPrevCurrentAction)

        ' If RaiseEvent fails, the handler resumes here. The exit trace is therefore still written
        ' after the error trace.
        On Error Resume Next
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, FOXEnum.genmTraceLineColor.ceTraceBlack, -1)
        End If
        Exit Sub

ErrorHandler:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription, 0, FOXEnum.genmTraceLineColor.ceTraceRed, -1)
            End If
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Ask the UI whether an already converted project is converted again
    ''' </summary>
    Private Sub mobjProject_ShowConvertProjectAgainNotice(ByRef venmProjectAlreadyConvertedResponse As genmProjectAlreadyConvertedNoticeResponse) Handles mobjProject.ShowConvertProjectAgainNotice
        On Error GoTo ErrorHandler

        ' The response parameter is ByRef on both this handler and the raised event, so a choice a
        ' listener writes into it flows back to the project. With no listener attached, the value
        ' the project passed in is returned unchanged.
        RaiseEvent ShowConvertProjectAgainNotice(venmProjectAlreadyConvertedResponse)

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        ' This handler and the next skip the diagnostic trace and only print the error.
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Ask the UI whether the project is converted
    ''' </summary>
    Private Sub mobjProject_ShowConvertProjectNotice(ByRef blnOkayToProceed As Boolean, ByVal venmProjectType As genmProjectReadType) Handles mobjProject.ShowConvertProjectNotice
        On Error GoTo ErrorHandler

        ' blnOkayToProceed is ByRef, so the listener's decision is returned to the project. The
        ' project type is passed only as information for the listener.
        RaiseEvent ShowConvertProjectNotice(blnOkayToProceed, venmProjectType)

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Implements IControlCore interface
    ''' </summary>
    ''' <param name="strMsg">The message displayed in the prompt</param>
    ''' <param name="intResponse">Input: The default response if the button clicked from the UI
    ''' that has a caption of vbCancel; Output: Set to the appropriate response based on the button clicked, intDefault if the button clicked
    ''' doesn't have a caption of vbCancel.</param>
    ''' <param name="strMsgTitle">The title of the query form</param>
    ''' <param name="btnDefault">1 = Yes, 2 = No, 3 = Cancel</param>
    Private Sub mobjRun_FTQuery(ByRef strMsg As String, ByRef strMsgTitle As String, ByRef btnResponse As genmMsgBoxResult, ByVal btnDefault As genmMsgBoxResult) Handles mobjRun.FTQuery
        On Error GoTo ErrorHandler

        ' btnResponse is ByRef, so the button the UI reports flows back to the run. If no listener
        ' is attached, btnResponse keeps whatever value the run passed in.
        RaiseEvent FTQuery(strMsg, strMsgTitle, btnResponse, btnDefault)

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription, 0, FOXEnum.genmTraceLineColor.ceTraceRed, -1)
            End If
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Implements IControlCore interface
    ''' The strMsg is a message to be echoed to the interactive UI.
    ''' </summary>
    ''' <param name="strMsg">The message to be echoed to the interactive UI</param>
    ''' <remarks></remarks>
    Private Sub mobjRun_FTNotify(ByRef strMsg As String) Handles mobjRun.FTNotify
        On Error GoTo ErrorHandler

        ' The message goes through SessionNotify rather than a direct RaiseEvent, so any
        ' session-level handling in that method also applies to run messages.
        SessionNotify(strMsg)

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription, 0, FOXEnum.genmTraceLineColor.ceTraceRed, -1)
            End If
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Implements IControlCore interface
    ''' </summary>
    ''' <param name="strMsg">The error message, normally would be the err.description strMsg which comes from FOXCore.CCore</param>
    ''' <param name="strMsgTitle">The title of the message box displaying the error message</param>
    ''' <param name="intErrNum">The error number of related error</param>
    ''' <param name="intFlags">MessageBoxButtons and MessageBoxIcon values defined in the Windows.Forms namespace OR'ed together to designate the
    ''' message box's buttons and icon</param>
    Private Sub mobjRun_FTError(ByRef strMsg As String, ByRef strMsgTitle As String, intErrNum As Integer, intFlags As Integer) Handles mobjRun.FTError
        On Error GoTo ErrorHandler

        ' The run's error details, including the OR'ed button and icon flags, are handed unchanged
        ' to SessionError for display.
        SessionError(strMsg, strMsgTitle, intErrNum, intFlags)

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription, 0, FOXEnum.genmTraceLineColor.ceTraceRed, -1)
            End If
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Pass the run state on to the UI and signal a record update
    ''' </summary>
    Private Sub mobjRun_RunStateChanged(ByVal enmRunState As genmRunState) Handles mobjRun.RunStateChanged
        On Error GoTo ErrorHandler

        ' The new run state is announced before BeginSessionRecordUpdate, so listeners see the
        ' state change before they are asked to update the session record.
        RaiseEvent RunStateChanged(enmRunState)
        ' A record update is signalled on every run-state change, even when a listener of the
        ' first event fails and the handler resumes here.
        RaiseEvent BeginSessionRecordUpdate()

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription, 0, FOXEnum.genmTraceLineColor.ceTraceRed, -1)
            End If
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Pass the run's action selection on to the UI
    ''' </summary>
    Private Sub mobjRun_SetActionSelection(ByVal blnClearAllSelectedActions As Boolean, ByVal intMoveToActionPtr As Integer, ByVal blnDeselectPrevCurrentAction As Boolean) Handles mobjRun.SetActionSelection
        On Error GoTo ErrorHandler
        ' As with the project's selection handler, enter and exit trace lines surround the relay.
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, FOXEnum.genmTraceLineColor.ceTraceBlack, -1)
        End If

        ' The same SetActionSelection event as the project handler is raised, with the run's three
        ' arguments passed through unchanged.
        RaiseEvent SetActionSelection(blnClearAllSelectedActions, intMoveToActionPtr, blnDeselectPrevCurrentAction)

        On Error Resume Next
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, FOXEnum.genmTraceLineColor.ceTraceBlack, -1)
        End If
        Exit Sub

ErrorHandler:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription, 0, FOXEnum.genmTraceLineColor.ceTraceRed, -1)
            End If
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Pass the run mode on to the UI
    ''' </summary>
    Private Sub mobjRun_ModeChanged(ByVal venmMode As genmMode) Handles mobjRun.ModeChanged
        On Error GoTo ErrorHandler

        ' The mode is relayed unchanged; this handler keeps no copy of it.
        RaiseEvent ModeChanged(venmMode)

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription, 0, FOXEnum.genmTraceLineColor.ceTraceRed, -1)
            End If
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Keep the project's stack in step with the run's stack
    ''' </summary>
    Private Sub mobjRun_StackTypeChanged(ByVal venmNewStackType As genmStackType) Handles mobjRun.StackTypeChanged
        On Error GoTo ErrorHandler

        ' The project's stack is replaced only when its type differs from the new type the run
        ' reports. In that case the project is given the run's Stack object, and matching types
        ' leave the project untouched.
        If mobjProject.Stack.StackType <> venmNewStackType Then
            mobjProject.Stack = mobjRun.Stack
        End If

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription, 0, FOXEnum.genmTraceLineColor.ceTraceRed, -1)
            End If
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Implements IControlCore interface
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub mobjRun_UpdateStatPerMinute(ByVal strPerMinute As String) Handles mobjRun.UpdateStatPerMinute
        On Error GoTo ErrorHandler

        ' RPMChange is raised only for a numeric value that differs from the last one stored in
        ' mdblRPM. This keeps repeated identical updates from reaching the UI.
        Dim blnRaiseEvent As Boolean = False
        ' Text that is not numeric is ignored entirely: mdblRPM is not changed and no event is
        ' raised.
        If IsNumeric(strPerMinute) Then
            ' mdblRPM holds the last accepted rate across calls. If it is 12.5, an incoming "12.5"
            ' raises nothing, while "13" stores 13 and raises RPMChange(13).
            If mdblRPM <> CDbl(strPerMinute) Then
                mdblRPM = CDbl(strPerMinute)
                blnRaiseEvent = True
            End If
        End If

        If blnRaiseEvent Then
            ' The event carries the stored Double rather than the original text, so listeners
            ' always receive the converted number.
            RaiseEvent RPMChange(mdblRPM)
        End If

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErr As Integer = Err.Number
        Dim strErr As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr, 0, FOXEnum.genmTraceLineColor.ceTraceRed, -1)
            End If
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
        Resume Next
    End Sub

    ''' <summary>
    ''' Implements IControlCore interface
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub mobjRun_UpdateExecutionPointer() Handles mobjRun.UpdateExecutionPointer
        On Error GoTo ErrorHandler
        ' Enter and exit trace entries mark each execution-pointer update, and the exit entry is
        ' written even when a listener fails.
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, FOXEnum.genmTraceLineColor.ceTraceBlack, -1)
        End If

        ' This event carries no data. Listeners must read the current execution position from the
        ' session or the run themselves.
        RaiseEvent UpdateExecutionPointer()

        ' After a failing RaiseEvent, the handler resumes here, so the exit trace still follows
        ' the error trace.
        On Error Resume Next
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, FOXEnum.genmTraceLineColor.ceTraceBlack, -1)
        End If
        Exit Sub

ErrorHandler:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription, 0, FOXEnum.genmTraceLineColor.ceTraceRed, -1)
            End If
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Pass the busy OLE server handling setting on to the UI
    ''' </summary>
    Private Sub mobjSessionSettings_HandleBusyOleServerEvent(ByVal blnHandle As Boolean, ByVal intRetryTimeMilliseconds As Integer) Handles mobjSessionSettings.HandleBusyOleServerEvent
        On Error GoTo ErrorHandler

        ' The flag and the retry interval in milliseconds are passed through exactly as the
        ' settings object raised them.
        RaiseEvent HandleBusyOleServerEvent(blnHandle, intRetryTimeMilliseconds)

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription, 0, FOXEnum.genmTraceLineColor.ceTraceRed, -1)
            End If
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNbr, strErrDescription)
        ' As elsewhere in this file, the failure is logged and skipped, so the settings object
        ' never receives the error.
        Resume Next
    End Sub

#End Region
End Class
