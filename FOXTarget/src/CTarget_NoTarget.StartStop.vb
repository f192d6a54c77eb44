Option Strict Off
Option Explicit On
Imports FOXWin32
Imports FOXEnum
Imports FOXConstants
Imports FOXDiag
Imports FOXCore
Imports FOXProject
Imports System.Runtime.InteropServices
Imports FOXTechUIA
Imports FOXTargetTech
Partial Public Class CTarget_NoTarget : Implements IDisposable

    ''' <summary>
    ''' Sorts an existing project lookup list in place on one column. A missing list is a specific
    ''' error, and a sort returning False is a failed action.
    ''' </summary>
    Public Sub Execute_SortList(ByRef objAction As CAction)
        On Error GoTo HandleErr

        Dim strListName As String
        Dim strSortColumn As String
        Dim enmDirection As genmSortListSortMode
        Dim enmType As genmSortListComparisonType
        Dim blnHeaderRow As Boolean

        With objAction.ExtProp
            strListName = .Value(mobjConst.GetConst(CConstants.genm.genmSortListListName))
            strSortColumn = .Value(mobjConst.GetConst(CConstants.genm.genmSortListColumn))
            ' With Option Strict Off these stored values are converted at run time. A value that
            ' cannot convert raises an error into HandleErr.
            enmDirection = .Value(mobjConst.GetConst(CConstants.genm.genmSortListOrder))
            enmType = .Value(mobjConst.GetConst(CConstants.genm.genmSortListDataType))
            blnHeaderRow = .Value(mobjConst.GetConst(CConstants.genm.genmSortListHasHeaderRow))
        End With

        ' Only the list name is token-translated and trimmed. Column, order, type and header flag
        ' are used exactly as stored.
        strListName = mobjEngine_Tokens.TranslateEntireString(strListName, False, False).Trim

        Dim objLookupList As CLookupList
        If mobjProject.LookupLists.LookupListExists(strListName) Then
            objLookupList = mobjProject.LookupLists.LookupList(strListName)
        Else
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFoxActionSpecificError, _
                                       System.Reflection.MethodBase.GetCurrentMethod, "The specified list """ & strListName & """ does not exist.", False)
            ' Jumping here skips the sort and the cursor change entirely.
            GoTo HandleErrResume
        End If

        With objLookupList
            Dim objCursor As Cursor
            'Store the previous cursor displayed
            objCursor = Cursor.Current
            'Set a waiting cursor
            Cursor.Current = Cursors.WaitCursor

            ' The previous cursor is restored on both outcomes, before any error is set, so a
            ' failed sort does not leave the wait cursor showing.
            If Not .SortRecordSet(strSortColumn, enmDirection, enmType, blnHeaderRow) Then
                'Restore the previous cursor
                Cursor.Current = objCursor
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFoxActionFailed, _
                                       System.Reflection.MethodBase.GetCurrentMethod, "Could not sort the specified column.", False)
                GoTo HandleErrResume
            Else
                'Restore the previous cursor
                Cursor.Current = objCursor
            End If
        End With

HandleErrResume:
        On Error Resume Next
        objLookupList = Nothing

        Exit Sub
HandleErr:
        Dim intErrNumber As Integer
        Dim strErrDescription As String

        intErrNumber = Err.Number
        strErrDescription = Err.Description

        'trace the error
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.genmTraceLineColorRed, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        ' Resume Next continues at the statement after the one that raised. The method therefore
        ' carries on after a traced error instead of stopping. The same pattern is used by every
        ' handler in this class.
        Resume Next
    End Sub
    ''' <summary>
    ''' Starts the file or command named by the action after token translation. Then it either waits
    ''' on the browser event's decision or pauses 2000 ms.
    ''' </summary>
    Public Sub Execute_StartProcess(ByRef objAction As CAction)
        On Error GoTo HandleErr
        '
        Dim strTargetFile As String
        Dim objHiPerfTimer As FOXTimer.CHighPerformanceTimer

        strTargetFile = objAction.ExtProp.Value(mobjConst.GetConst(CConstants.genm.genmStartProcessFilePathString))
        strTargetFile = mobjEngine_Tokens.TranslateEntireString(strTargetFile, False, False)

        ' On failure, no event is raised and no pause happens.
        If Not mobjWin32Helper.StartProcess(strTargetFile) Then
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFoxActionFailed, _
                               System.Reflection.MethodBase.GetCurrentMethod, "Unable to start the process.", False)
        Else
            Dim strTargetApp As String
            Dim blnDelayAfterStartProcess As Boolean

            'Determine if the target app is a browser. If not, use 2 second delay.
            'The value of Target app depends of the type of browser attached/launched in this RS.
            If InStr(1, Right(strTargetFile, 4), ".exe") = 0 Then
                ' Example: "notepad" becomes "\notepad.exe", and "C:\Apps\tool.exe" becomes
                ' "\C:\Apps\tool.exe". The match is case-sensitive, so ".EXE" does not count. The
                ' result always starts with "\" and ends with ".exe".
                strTargetApp = "\" & strTargetFile & ".exe"
            Else
                strTargetApp = "\" & strTargetFile
            End If

            '2218 - we want to wait until the launched browser has been attached to this RS before proceeding
            RaiseEvent WaitForBrowsersAfterLaunchEvent(strTargetApp, blnDelayAfterStartProcess)
            ' The flag starts False and is read back after the event. With no handler attached it
            ' stays False, so the fixed pause runs.
            If blnDelayAfterStartProcess = False Then
                objHiPerfTimer = New FOXTimer.CHighPerformanceTimer
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The target app is NOT iexplorer.exe", 1, 0, False, genmTraceLineColor.genmTraceLineColorBlack, True, False, -1)
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef -> Apply 2 second delay", 1, 0, False, genmTraceLineColor.genmTraceLineColorBlack, True, False, -1)
                    End If
                End If
                ' Pause blocks the calling thread for 2000 ms.
                objHiPerfTimer.Pause(2000, 0)
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "After -> Applying 2 second delay", 1, 0, False, genmTraceLineColor.genmTraceLineColorBlack, True, False, -1)
                End If
            End If
        End If

HandleErrResume:
        On Error Resume Next
        ' The timer exists only on the pause path. Setting Nothing here is harmless on the other
        ' paths.
        objHiPerfTimer = Nothing
        Exit Sub
HandleErr:
        Dim intErrNumber As Integer
        Dim strErrDescription As String
        '
        intErrNumber = Err.Number
        strErrDescription = Err.Description
        'trace the error
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.genmTraceLineColorRed, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next

    End Sub
    ''' <summary>
    ''' Asks the helper to bring the named service to Running, with an optional timeout in seconds.
    ''' </summary>
    Public Sub Execute_StartService(ByRef objAction As CAction)
        Dim strServiceName As String
        Dim blnEnforceTimeout As Boolean = False
        Dim strTimeout As String = String.Empty
        Dim intTimeoutSecs As Integer = 0
        Dim strServiceError As String = String.Empty
        On Error GoTo HandleErr

        mobjRunSettings.UpdateExecutionStatus("Starting service...")

        'get the name of the service to start
        strServiceName = objAction.ExtProp.Value("SERVICE")
        strServiceName = mobjEngine_Tokens.TranslateEntireString(strServiceName, False, False)

        'bug 877 get the timeout info
        blnEnforceTimeout = objAction.ExtProp.Value("ENFORCETIMEOUT")
        If blnEnforceTimeout = True Then
            strTimeout = objAction.ExtProp.Value("TIMEOUTSECS")
            strTimeout = mobjEngine_Tokens.TranslateEntireString(strTimeout, False, False)
            ' IsNumeric accepts values such as "2.5" or "1e3". CInt then rounds half to even, so
            ' "2.5" gives 2 and "3.5" gives 4, and "1e3" gives 1000. A value too large for Integer
            ' raises an overflow. After it is traced, execution resumes after the If block with
            ' intTimeoutSecs still 0 and enforcement still on.
            If IsNumeric(strTimeout) Then
                intTimeoutSecs = CInt(strTimeout)
            Else
                intTimeoutSecs = 0
                ' Text that is not numeric turns enforcement off rather than failing the action.
                blnEnforceTimeout = False
            End If
        End If

        'start the service
        If mobjWin32Helper.SetServiceState(strServiceName, ServiceProcess.ServiceControllerStatus.Running, strServiceError, blnEnforceTimeout, intTimeoutSecs) = False Then
            'if an error occurred, set the error
            If strServiceError = "The service could not be found." Then
                ' Only this exact message from SetServiceState is reported as a specific error.
                ' Any other text, including an empty one, counts as a failed action.
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFoxActionSpecificError, _
                                       System.Reflection.MethodBase.GetCurrentMethod, strServiceError, False)
            Else
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFoxActionFailed, _
                                       System.Reflection.MethodBase.GetCurrentMethod, strServiceError, False)
            End If
        End If

HandleErrResume:
        On Error Resume Next
        ' Every path in this method reaches this line, including a resumed error, so the status
        ' text set at the start is always cleared.
        mobjRunSettings.UpdateExecutionStatus(String.Empty)
        Exit Sub
HandleErr:
        Dim intErrNumber As Integer
        Dim strErrDescription As String
        '
        intErrNumber = Err.Number
        strErrDescription = Err.Description
        'trace the error
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.genmTraceLineColorRed, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub
    ''' <summary>
    ''' Kills the process named by the action after token translation. Failure is reported as a
    ''' failed action.
    ''' </summary>
    Public Sub Execute_StopProcess(ByRef objAction As CAction)
        On Error GoTo HandleErr

        Dim strTargetProcess As String = objAction.ExtProp.Value("STOPPROCESSPROCESS")
        strTargetProcess = mobjEngine_Tokens.TranslateEntireString(strTargetProcess, False, False)

        'attempt to kill the process
        If mobjWin32Helper.KillProcess(strTargetProcess) = False Then
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFoxActionFailed, _
                               System.Reflection.MethodBase.GetCurrentMethod, "Unable to kill the process.", False)
            ' This Exit Sub skips HandleErrResume, which holds nothing to release.
            Exit Sub
        End If

HandleErrResume:
        On Error Resume Next

        Exit Sub
HandleErr:
        Dim intErrNumber As Integer
        Dim strErrDescription As String
        '
        intErrNumber = Err.Number
        strErrDescription = Err.Description
        'trace the error
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.genmTraceLineColorRed, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub
    ''' <summary>
    ''' Asks the helper to bring the named service to Stopped, with an optional timeout in seconds.
    ''' </summary>
    Public Sub Execute_StopService(ByRef objAction As CAction)
        Dim strServiceName As String
        Dim blnEnforceTimeout As Boolean = False
        Dim strTimeout As String = String.Empty
        Dim intTimeoutSecs As Integer = 0
        Dim strServiceError As String = String.Empty
        On Error GoTo HandleErr

        mobjRunSettings.UpdateExecutionStatus("Stopping service...")

        'get the name of the service to stop
        strServiceName = objAction.ExtProp.Value("SERVICE")
        strServiceName = mobjEngine_Tokens.TranslateEntireString(strServiceName, False, False)

        'bug 877 get the timeout info
        blnEnforceTimeout = objAction.ExtProp.Value("ENFORCETIMEOUT")
        ' Same timeout rules as in Execute_StartService: non-numeric text disables enforcement,
        ' and CInt rounds half to even.
        If blnEnforceTimeout = True Then
            strTimeout = objAction.ExtProp.Value("TIMEOUTSECS")
            strTimeout = mobjEngine_Tokens.TranslateEntireString(strTimeout, False, False)
            If IsNumeric(strTimeout) Then
                intTimeoutSecs = CInt(strTimeout)
            Else
                intTimeoutSecs = 0
                blnEnforceTimeout = False
            End If
        End If

        'stop the service
        If mobjWin32Helper.SetServiceState(strServiceName, ServiceProcess.ServiceControllerStatus.Stopped, strServiceError, blnEnforceTimeout, intTimeoutSecs) = False Then
            'if an error occurred, set the error
            If strServiceError = "The service could not be found." Then
                ' Same message-based classification as in Execute_StartService.
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFoxActionSpecificError, _
                                       System.Reflection.MethodBase.GetCurrentMethod, strServiceError, False)
            Else
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFoxActionFailed, _
                                       System.Reflection.MethodBase.GetCurrentMethod, strServiceError, False)
            End If
        End If

HandleErrResume:
        On Error Resume Next
        mobjRunSettings.UpdateExecutionStatus(String.Empty)
        Exit Sub
HandleErr:
        Dim intErrNumber As Integer
        Dim strErrDescription As String
        '
        intErrNumber = Err.Number
        strErrDescription = Err.Description
        'trace the error
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.genmTraceLineColorRed, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub
    ''' <summary>
    ''' Builds a new list containing the rows of list 1 that do not appear in list 2. Rows are
    ''' matched either on all columns from 2 onward or on one named column. The result is saved
    ''' under strSaveToList and replaces an existing list only when Replace is on.
    ''' </summary>
    Public Sub Execute_SubtractList(ByRef objAction As CAction)
        Dim strList1 As String = String.Empty
        Dim strList2 As String = String.Empty
        Dim strSaveToList As String = String.Empty
        Dim blnReplace As Boolean = False
        Dim blnListExist As Boolean = False
        Dim lngRow As Integer = 0
        Dim lngColumn As Integer = 0
        Dim lngNewRow As Integer = 0
        Dim lngSkipRow As Integer = 0
        Dim enmColumn As genmSubtractListColumn = genmSubtractListColumn.genmSubtractListColumnAllPopulated
        Dim strColumnString As String = String.Empty
        Dim strSequence As String = "{SEPARATOR}"
        Dim alstSequence As New List(Of String)
        Dim objList1 As CLookupList = Nothing
        Dim objList2 As CLookupList = Nothing
        Dim objNewList As CLookupList = Nothing
        Dim objExistingList As CLookupList = Nothing
        Dim objListColumn As CLookupListCol = Nothing

        On Error GoTo HandleErr
        Select Case objAction.ActionType
            Case genmActionType.genmActionSubtractList
                With objAction.ExtProp
                    'Get the list 1 string
                    If .PropertyExists("SUBTRACTLIST_LIST1") Then
                        ' A property that is absent keeps its default: an empty name, Replace off,
                        ' or compare all populated columns. Names are trimmed after token
                        ' translation so that spaces around a token do not break the list lookup.
                        strList1 = .Value("SUBTRACTLIST_LIST1")
                        strList1 = mobjCore.TranslateEntireString(strList1).Trim
                    End If
                    'Get the list 2 string
                    If .PropertyExists("SUBTRACTLIST_LIST2") Then
                        strList2 = .Value("SUBTRACTLIST_LIST2")
                        strList2 = mobjCore.TranslateEntireString(strList2).Trim
                    End If
                    'Get the save-to-list string
                    If .PropertyExists("SUBTRACTLIST_SAVETOLIST") Then
                        strSaveToList = .Value("SUBTRACTLIST_SAVETOLIST")
                        strSaveToList = mobjCore.TranslateEntireString(strSaveToList).Trim
                    End If
                    'Get the replace checkbox
                    If .PropertyExists("SUBTRACTLIST_REPLACE") Then
                        blnReplace = .Value("SUBTRACTLIST_REPLACE")
                    End If
                    'Get the column dropdown
                    If .PropertyExists("SUBTRACTLIST_COLUMN") Then
                        ' DirectCast needs the stored value to be the enum type or its boxed
                        ' underlying integer. Any other type raises an error that goes to
                        ' HandleErr.
                        enmColumn = DirectCast(.Value("SUBTRACTLIST_COLUMN"), genmSubtractListColumn)
                    End If
                    'Get the column item string
                    If .PropertyExists("SUBTRACTLIST_COLUMNSTRING") Then
                        strColumnString = .Value("SUBTRACTLIST_COLUMNSTRING")
                        strColumnString = mobjCore.TranslateEntireString(strColumnString).Trim
                    End If
                End With

                'Make sure list1 exists
                If mobjProject.LookupLists.LookupListExists(strList1) Then
                    objList1 = mobjProject.LookupLists.LookupList(strList1)
                Else
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFoxActionSpecificError,
                                                          System.Reflection.MethodBase.GetCurrentMethod, "The specified list 1 """ & strList1 & """ does not exist.", False)
                    GoTo HandleErrResume
                End If
                'Make sure list2 exists
                If mobjProject.LookupLists.LookupListExists(strList2) Then
                    objList2 = mobjProject.LookupLists.LookupList(strList2)
                Else
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFoxActionSpecificError,
                                                          System.Reflection.MethodBase.GetCurrentMethod, "The specified list 2 """ & strList2 & """ does not exist.", False)
                    GoTo HandleErrResume
                End If

                '2 lists can't be the same
                If strList1 = strList2 Then
                    ' The names are already trimmed, and the comparison is case-sensitive under
                    ' the default Option Compare Binary. The existence checks run first, so a
                    ' missing list is reported before a name clash.
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFoxActionSpecificError,
                                                          System.Reflection.MethodBase.GetCurrentMethod, "The list 1 name and the list 2 name is the same.", False)
                    GoTo HandleErrResume
                End If

                'Check the save list
                If mobjProject.LookupLists.LookupListExists(strSaveToList) Then
                    'If yes, check if replace is checked, if not, throw error.
                    'If replace is checked, then set the boolean to true
                    If blnReplace = False Then
                        ' This refusal happens before any list is built, so nothing in the project
                        ' changes.
                        mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFoxActionFailed,
                                                          System.Reflection.MethodBase.GetCurrentMethod, "Unable to create the new list because a list named """ & strSaveToList & """ already exists.", False)
                        GoTo HandleErrResume
                    Else
                        blnListExist = True
                    End If
                End If

                'Check the list 1 column number and the list 2 column number
                '2 lists need to have the same number of columns
                If objList1.Columns.Count <> objList2.Columns.Count Then
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFoxActionFailed,
                                                          System.Reflection.MethodBase.GetCurrentMethod, "The lists have a different number of columns.", False)
                    GoTo HandleErrResume
                End If

                'Check the column name of list 1 and list 2
                'Column names of list 1 and list 2 has to be the same
                '2 1 lists might not have the same column name in the same column order, but as long as the header is matched, let them do it
                For lngColumn = 1 To objList1.Columns.Count
                    'If column doesn't match, throw error
                    If objList1.Columns(lngColumn).ColumnName <> objList2.Columns(lngColumn).ColumnName Then
                        ' Names are compared by position, so two lists with the same headers in a
                        ' different order fail here. The count check above guarantees that index
                        ' lngColumn exists in list 2.
                        mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFoxActionFailed,
                                                          System.Reflection.MethodBase.GetCurrentMethod, "The names of column number " & lngColumn & " do not match.", False)
                        GoTo HandleErrResume
                    End If
                Next

                ' lngColumn is reused as the loop counter in the key loops below.
                lngColumn = 0

                'If the column string dropdown is Custom Column
                If enmColumn = genmSubtractListColumn.genmSubtractListColumnCustomColumn Then
                    If strColumnString = "" Then
                        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod,
                                                                                 0, "The column field is empty", 0, genmTraceLineColor.genmTraceLineColorRed, -1)
                        mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFoxActionFailed,
                                                      System.Reflection.MethodBase.GetCurrentMethod, "The column field is empty.", False)
                        GoTo HandleErrResume
                    End If

                    'If the specified custom column does not exist in both lists (college and graduate), unable to subtract lists
                    '2271 - subtract column that doesn't exist in both list won't work
                    If objList1.Columns.LookupListColExists(strColumnString) = False Then
                        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod,
                                                                                     0, "The specified column does not exist in list 1", 0, genmTraceLineColor.genmTraceLineColorRed, -1)
                        mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFoxActionSpecificError,
                                                          System.Reflection.MethodBase.GetCurrentMethod, "The specified column does not exist in list 1.", False)
                        GoTo HandleErrResume
                    End If

                    If objList2.Columns.LookupListColExists(strColumnString) = False Then
                        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod,
                                                                                     0, "The specified column does not exist in list 2", 0, genmTraceLineColor.genmTraceLineColorRed, -1)
                        mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFoxActionSpecificError,
                                                          System.Reflection.MethodBase.GetCurrentMethod, "The specified column does not exist in list 2.", False)
                        GoTo HandleErrResume
                    End If

                    'If Item No is selected for College and Item No is selected for Graduate, since both "Item No" don't have
                    'the same raw value for the same item in different list, it won't be able to match.
                    'Hence the feature is not allowed
                    If strColumnString = "Item No" Then
                        ' Only the exact, case-sensitive text "Item No" is refused. Other
                        ' spellings pass through to the subtraction.
                        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod,
                                                                                               0, "You cannot subtract the lists based on the Item No column", 0, genmTraceLineColor.genmTraceLineColorRed, -1)
                        mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFoxActionSpecificError,
                                                      System.Reflection.MethodBase.GetCurrentMethod, "You cannot subtract the lists based on the Item No column.", False)
                        GoTo HandleErrResume
                    End If

                End If

                'Store the custom column into this variable
                objListColumn = objList1.Columns.LookupListCol(strColumnString)
                'Store the column order
                lngSkipRow = objListColumn.ColumnOrder
                'loop thru each item in the lookup list to remove
                With objList2
                    ' lngSkipRow is the column position taken from list 1 but used here to read
                    ' list 2. This works only because the column names were checked above to match
                    ' position by position. In all-columns mode the column lookup above still
                    ' runs, but lngSkipRow is never read.
                    For lngRow = 1 To .RowCount
                        Dim strSeq As String = String.Empty

                        'Depends on which radiobutton is selected, cehck for all columns if it is an entire row or just a specified column
                        If enmColumn = genmSubtractListColumn.genmSubtractListColumnAllPopulated Then 'If entire row

                            ' Column 1 is skipped because the result list fills it with its own
                            ' row number (see the StoreValue in the copy loop below). It is never
                            ' part of the key.
                            For lngColumn = 2 To .Columns.Count 'COLUMN = 2, you wanna skip the column number
                                Dim value As String = String.Empty
                                'Get the value of each column for the list 2 to compare
                                .GetLookupValueRowColumn(lngRow, lngColumn, value)
                                'concatenate all values in each row on list 2 and store them into string as the sequence
                                If strSeq = String.Empty Then 'Just in case, for the first run thru that strSeq is empty
                                    strSeq = value & strSequence
                                Else
                                    ' Key example with list 2 columns 2 to 4 holding A, B and C,
                                    ' where S is "{SEPARATOR}": after A the key is "A" & S, after
                                    ' B it is "A" & S & S & "B" & S, and after C it is "A" & S & S
                                    ' & "B" & S & S & "C" & S. List 1 keys are built with
                                    ' identical steps, so equal rows give equal keys.
                                    strSeq = strSeq & strSequence & value & strSequence 'Concatenate the future column data to the sequence. The value will always start and end with separator
                                End If
                                value = Nothing
                            Next
                        ElseIf enmColumn = genmSubtractListColumn.genmSubtractListColumnCustomColumn Then 'If a column is specific
                            'Get the value in the specified column
                            .GetLookupValueRowColumn(lngRow, lngSkipRow, strSeq) 'Save it in strSeq
                        End If

                        'when the loop is running and adding into the array, 1st run is the column number
                        'then run thru the values
                        alstSequence.Add(strSeq)

                    Next
                End With

                'Now want to start comparing and removing values
                'list1 object is the one i wanna perform this feature on
                'alstSequence stores the Item Nos as sequence

                'Want to create a new list to copy everything into, ok here we go

                'create new lookuplistobject
                'copy all columns (not row values) to the new list
                objNewList = New CLookupList '20080305 - When "Replace" is checked, at the end, the list will get deleted and then added so we'll lose the description.
                ' instantiate the object
                With objNewList
                    'set its name
                    .Name = strSaveToList
                    'copy all the columns into the list the user wants
                    .Columns.CopyFromLookupListCols(objList1.Columns)

                    'close the recordset if required
                    .InitializeRecordset()
                End With

                'Now remove all items from list 1 that exist in (and by key) list 2
                'Find every row (or sequence) in list 1 that exist in list 2 according to the item no or sequence
                For lngRow = 1 To objList1.RowCount 'Check every number up to the row number max
                    Dim str As String = String.Empty
                    'Get the same sequence in list 1 for a row
                    If enmColumn = genmSubtractListColumn.genmSubtractListColumnAllPopulated Then 'If entire row

                        For lngColumn = 2 To objList1.Columns.Count 'In list 2, same value for the other column [data, description, code, amount, currency]
                            Dim value As String = String.Empty
                            'Get the value of each column for the list 1 to compare
                            objList1.GetLookupValueRowColumn(lngRow, lngColumn, value)
                            'Concatenate both lists item nos to compare if they exist in the list 2
                            If str = String.Empty Then 'Just in case, for the first run thru that str is empty
                                str = value & strSequence
                            Else
                                str = str & strSequence & value & strSequence
                            End If
                            value = Nothing
                        Next

                    ElseIf enmColumn = genmSubtractListColumn.genmSubtractListColumnCustomColumn Then 'If a column is specific
                        'Get the value in the specified column
                        objList1.GetLookupValueRowColumn(lngRow, lngSkipRow, str) 'Save it in str
                    End If

                    'If the sequence gets found in list 2, don't copy the row into list 1
                    'If the sequence is not found in list 2, simply copy it into new list
                    If alstSequence.Contains(str) = False Then
                        With objNewList

                            For lngColumn = 1 To objList1.Columns.Count

                                If lngColumn = 1 Then
                                    'insert 1 into the first column with the row number increment
                                    .StoreValue(lngRow - lngNewRow, lngColumn, CStr((lngRow - lngNewRow)), False)
                                Else
                                    'Put the value that doesn't exist into the new list which has the header
                                    'retrieve column values from list 1 and store it in the new list
                                    Dim strValue As String = String.Empty
                                    objList1.GetLookupValueRowColumn(lngRow, lngColumn, strValue)
                                    'puts the list 1 that is not in list 2 into the new list
                                    .StoreValue(lngRow - lngNewRow, lngColumn, strValue, False)
                                    strValue = Nothing
                                End If

                            Next

                        End With

                    Else
                        ' lngNewRow counts the list 1 rows dropped so far, and kept rows are
                        ' written at lngRow - lngNewRow. Example: list 1 has 5 rows and rows 2
                        ' and 4 match list 2. Row 1 goes to 1, row 3 to 2 and row 5 to 3, so the
                        ' result has no gaps.
                        lngNewRow = lngNewRow + 1 'If the String exist on list 2, skip the row from list 1 into the new list
                    End If

                    str = Nothing
                Next

                'if replace is ticked - we want to delete the old list
                'Here we check if the SavedToList and the LookupList 1 is the same, meaning need to delete the list which exist
                If blnListExist Then
                    'bug check that saved to list and lookup list 1 is the same, makes sure that we didn't delete a list when we shouldn't have had
                    'if it isn't, it should stay.
                    If strList1 = strSaveToList OrElse strList2 = strSaveToList Then
                        ' Get the description of the list before deleting it and add it to the new objNewList object
                        objExistingList = mobjProject.LookupLists.LookupList(strSaveToList)
                        ' The description, GUID and list type carry over only when the result
                        ' overwrites list 1 or list 2. Any other replaced list loses them. They
                        ' are read here, before the delete below removes the old list.
                        objNewList.Description = objExistingList.Description
                        objNewList.GUID = objExistingList.GUID
                        objNewList.ListType = objExistingList.ListType

                    End If
                    'First delete the existing list
                    mobjProject.LookupLists.DeleteLookupList(strSaveToList, True)
                End If

                ' Add the new list to the list of lookup lists
                ' 20080228 No need for GUID preservation here since it's done immediately after this one
                With mobjProject.LookupLists
                    ' All reads from list 1 and list 2 are finished before the delete above, so
                    ' the result may safely take the name of either source list.
                    .AddLookupListByObject(objNewList, True)
                End With

            ' Any other action type falls through with no error set on the run.
            Case Else
                'error - should not occur
        End Select

HandleErrResume:
        On Error Resume Next
        objList1 = Nothing
        objList2 = Nothing
        objNewList = Nothing
        objExistingList = Nothing
        alstSequence = Nothing
        objListColumn = Nothing
        Exit Sub
HandleErr:
        Dim intErrNumber As Integer
        Dim strErrDescription As String
        '
        intErrNumber = Err.Number
        strErrDescription = Err.Description
        'trace the error
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.genmTraceLineColorRed, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        ' Execution leaves through HandleErrResume, which releases the list references, so a
        ' partly built list never replaces the old one.
        Resume HandleErrResume
    End Sub
End Class
