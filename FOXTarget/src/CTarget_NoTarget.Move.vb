Option Strict Off
Option Explicit On

Imports FOXDiag.modDiag
Imports System.IO
Imports FOXCore
Imports FOXEnum

Partial Public Class CTarget_NoTarget
    Implements IDisposable

    'local variable(s) to hold property value(s)
    ''' <summary>
    ''' Move column action
    ''' </summary>
    ''' <param name="objAction"></param>
    ''' <remarks></remarks>
    Public Sub Execute_MoveListColumn(ByRef objAction As FOXProject.CAction)

        ' Rebuilds the list as a new copy with the column moved, then puts the copy in the project
        ' in place of the original. A property that is absent leaves its variable at the default:
        ' an empty string, or the enum's default value.
        Dim strListName As String = String.Empty
        Dim strColName As String = String.Empty
        Dim enmDirection As FOXEnum.genmMoveListColumnDirection
        Dim strPosition As String = String.Empty
        Dim intPosition As Integer = 0
        Dim intCurrentPos As Integer = 0
        Dim blnGreater As Boolean = False
        Dim intListRowCount As Integer = 0
        Dim intListColCount As Integer = 0
        Dim intCurrentCol As Integer = 0
        Dim strListContent As String = String.Empty
        Dim objList As FOXCore.CLookupList = Nothing
        Dim objNewList As FOXCore.CLookupList = Nothing
        Dim objNewListCol As FOXCore.CLookupListCol = Nothing
        Dim objSourceListCol As FOXCore.CLookupListCol = Nothing

        On Error GoTo trap
        Dim objProperties As FOXCore.CProperties
        With objAction
            objProperties = .ExtProp
            If objProperties.PropertyExists("MOVELISTCOLUMN_LIST") Then
                strListName = CStr(objProperties.Value("MOVELISTCOLUMN_LIST"))
                strListName = mobjCore.TranslateEntireString(strListName).Trim
            End If
            If objProperties.PropertyExists("MOVELISTCOLUMN_COLUMN") Then
                strColName = CStr(objProperties.Value("MOVELISTCOLUMN_COLUMN"))
                strColName = mobjCore.TranslateEntireString(strColName).Trim
            End If
            If objProperties.PropertyExists("MOVELISTCOLUMN_DIRECTION") Then
                enmDirection = DirectCast(objProperties.Value("MOVELISTCOLUMN_DIRECTION"),
                    genmMoveListColumnDirection)
            End If
            If objProperties.PropertyExists("MOVELISTCOLUMN_POSITION") Then
                strPosition = CStr(objProperties.Value("MOVELISTCOLUMN_POSITION"))
                strPosition = mobjCore.TranslateEntireString(strPosition).Trim
            End If
        End With
        ''Find lookup list
        If mobjProject.LookupLists.LookupListExists(strListName) Then
            objList = mobjProject.LookupLists.LookupList(strListName)
        Else
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The specified list """ & strListName & """ does not exist.", 0, genmTraceLineColor.genmTraceLineColorRed, genmTraceLineType.genmTraceLineAlways)
            End If
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorDataError, System.Reflection.MethodBase.GetCurrentMethod, "The specified list """ & strListName & """ does not exist.", False)
            GoTo trap_exit
        End If
        ''Make sure that there is a column name to move
        ''if a column name does not exist - error out
        If strColName.ToString <> "" Then
            ''Make sure that the column name exists
            ''and get the column number
            If objList.Columns.LookupListColExists(strColName) Then
                If strColName = "Item No" Then
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "You cannot change the values in the Item No column.", 0, genmTraceLineColor.genmTraceLineColorRed, genmTraceLineType.genmTraceLineAlways)
                    End If
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorDataError,
                        System.Reflection.MethodBase.GetCurrentMethod, "You cannot change the values in the Item No column.", False)
                    GoTo trap_exit
                Else
                    intCurrentCol = objList.Columns.GetColumnByName(strColName).ColumnOrder
                End If
            Else
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The specified column """ & strColName & """ does not exist.", 0, genmTraceLineColor.genmTraceLineColorRed, genmTraceLineType.genmTraceLineAlways)
                End If
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorDataError,
                    System.Reflection.MethodBase.GetCurrentMethod, "The specified column """ & strColName & """ does not exist.", False)
                GoTo trap_exit
            End If
        Else
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The column field is empty", 0, genmTraceLineColor.genmTraceLineColorRed, genmTraceLineType.genmTraceLineAlways)
            End If
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFormattingError, System.Reflection.MethodBase.GetCurrentMethod, "The column field is empty.", False)
            GoTo trap_exit
        End If
        ''Check if the position is a number
        If enmDirection <> genmMoveListColumnDirection.genmMoveListColumnDirectionLeadingEdge AndAlso
                enmDirection <> genmMoveListColumnDirection.genmMoveListColumnDirectionTrailingEdge Then
            ' Only the leading and trailing edge ignore the position value. Every other direction,
            ' including an unknown one, must pass this numeric check before it reaches the Select
            ' below.
            If Not IsNumeric(strPosition) Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The column position [" & strPosition & "] is not a number.", 0, genmTraceLineColor.genmTraceLineColorRed, genmTraceLineType.genmTraceLineAlways)
                End If
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFormattingError,
                    System.Reflection.MethodBase.GetCurrentMethod, "The column position [" & strPosition & "] is not a number.", False)
                GoTo trap_exit
            End If
        End If
        ''Look at the direction and get the new column number
        Select Case enmDirection
            Case genmMoveListColumnDirection.genmMoveListColumnDirectionLeadingEdge
                ' Column 1 is always Item No, so the first movable slot is 2.
                intPosition = 2
            Case genmMoveListColumnDirection.genmMoveListColumnDirectionTrailingEdge
                intPosition = objList.Columns.Count
            Case genmMoveListColumnDirection.genmMoveListColumnDirectionLeft
                ' CInt rounds a fractional position to the nearest even integer, so "2.5" moves by
                ' 2 and "3.5" by 4. A number beyond Integer range passes IsNumeric but makes CInt
                ' raise an overflow, which goes to trap.
                intPosition = intCurrentCol - CInt(strPosition)
            Case genmMoveListColumnDirection.genmMoveListColumnDirectionRight
                intPosition = intCurrentCol + CInt(strPosition)
            Case genmMoveListColumnDirection.genmMoveListColumnDirectionCustom
                intPosition = CInt(strPosition)
            Case Else
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "Invalid direction selection", 0, genmTraceLineColor.genmTraceLineColorRed, genmTraceLineType.genmTraceLineAlways)
                End If
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorDataError,
                    System.Reflection.MethodBase.GetCurrentMethod, "Invalid direction selection.", False)
                GoTo trap_exit
        End Select
        ''new column number falls within the range of columns in this list
        ''if it doesn not - error out
        If intPosition > objList.Columns.Count OrElse intPosition < 2 Then
            If intPosition = 1 Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The specified position is the Item No column.", 0, genmTraceLineColor.genmTraceLineColorRed, genmTraceLineType.genmTraceLineAlways)
                End If
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorDataError,
                    System.Reflection.MethodBase.GetCurrentMethod, "The specified position is the Item No column.", False)
                GoTo trap_exit
            Else
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The specified position is outside the range of columns.", 0, genmTraceLineColor.genmTraceLineColorRed, genmTraceLineType.genmTraceLineAlways)
                End If
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorDataError,
                    System.Reflection.MethodBase.GetCurrentMethod, "The specified position is outside the range of columns.", False)
                GoTo trap_exit
            End If
        End If
        ''This adjusts the loop index in case the move should be to the left
        ''of the current position
        If intPosition < intCurrentCol Then
            blnGreater = True
        End If
        objNewList = New FOXCore.CLookupList
        ''Copy the properties of the source list to the first temp list
        With objNewList
            .Name = objList.Name
            .Description = objList.Description
            ' The GUID is copied so the replacement list carries the same identity as the list it
            ' replaces.
            .GUID = objList.GUID
            .ListType = objList.ListType
        End With
        ''Copy the source list columns to the first temp list
        objNewListCol = New FOXCore.CLookupListCol
        ' The Item No column is built fresh rather than copied from the source, and it always
        ' takes order 1.
        With objNewListCol
            .ColumnName = "Item No"
            .ColumnWidthInTwips = mobjWin32Helper.ConvertPixelsXToTwips(50)
            .ColumnOrder = 1
        End With
        objNewList.Columns.AddLookupListColByObject(objNewListCol)
        If objNewListCol IsNot Nothing Then objNewListCol = Nothing
        ''Loop through all the columns
        intListColCount = objList.Columns.Count
        For intColCount = 2 To intListColCount
            ''Copy the columns from the source list's to the first temp list
            ''except for the column that is to be moved to the new position
            objNewListCol = New FOXCore.CLookupListCol
            ' AndAlso binds tighter than OrElse, so this means intColCount lies between
            ' intPosition and intCurrentCol, inclusive, whichever of the two is larger. Columns
            ' outside that span keep their place. Inside it, the target slot takes the moved
            ' column and the others shift one step toward the vacated slot. Example with columns
            ' 2..5, moving 2 to 4: new 2 takes old 3, new 3 takes old 4, new 4 takes old 2, and
            ' new 5 keeps old 5.
            If intColCount <= intPosition AndAlso intColCount >= intCurrentCol OrElse
                    intColCount >= intPosition AndAlso intColCount <= intCurrentCol Then
                If intColCount = intPosition Then
                    objSourceListCol = objList.Columns(intCurrentCol)
                Else
                    ' blnGreater is True when the move goes toward column 2, so the span shifts
                    ' the other way. Example, moving 4 to 2: new 2 takes old 4, new 3 takes old 2,
                    ' new 4 takes old 3.
                    If blnGreater Then
                        objSourceListCol = objList.Columns(intColCount - 1)
                    Else
                        objSourceListCol = objList.Columns(intColCount + 1)
                    End If
                End If
            Else
                objSourceListCol = objList.Columns(intColCount)
            End If
            ''Copy the list column into the first list's column
            objNewListCol.ColumnName = objSourceListCol.ColumnName
            objNewListCol.ExceptionValue = objSourceListCol.ExceptionValue
            ' Every copied column gets the fixed 50-pixel width converted to twips; the source
            ' column widths are not carried over.
            objNewListCol.ColumnWidthInTwips =
                mobjWin32Helper.ConvertPixelsXToTwips(50)
            objNewListCol.ColumnOrder = intColCount
            ''Add the new column to the first temp list
            objNewList.Columns.AddLookupListColByObject(objNewListCol)
            If objNewListCol IsNot Nothing Then objNewListCol = Nothing
        Next
        ''Initialize the first temp list's recordset
        objNewList.InitializeRecordset()
        With objNewList
            ''Loop through all the records in the rows of the lists
            intListRowCount = objList.RowCount
            ' Rows keep their order in a column move. Item No is refilled with 1..RowCount.
            For intRowCount = 1 To intListRowCount
                ''Store the value of the row number back in the item no column
                .StoreValue(intRowCount, 1, intRowCount.ToString, False)
                ''Copy the values from the source list to the first temp list
                ''except for the column values that need to be moved to the new position
                intListColCount = objList.Columns.Count
                For intColCount = 2 To intListColCount
                    ' This is the same mapping as the column loop above. It must stay identical to
                    ' it, or values land under the wrong column headers.
                    If intColCount <= intPosition AndAlso intColCount >= intCurrentCol OrElse
                            intColCount >= intPosition AndAlso intColCount <= intCurrentCol Then
                        If intColCount = intPosition Then
                            intCurrentPos = intCurrentCol
                        Else
                            If blnGreater Then
                                intCurrentPos = intColCount - 1
                            Else
                                intCurrentPos = intColCount + 1
                            End If
                        End If
                    Else
                        intCurrentPos = intColCount
                    End If
                    ' Reads source column intCurrentPos and writes new column intColCount, in the
                    ' same row.
                    objList.GetLookupValueRowColumn(intRowCount, intCurrentPos, strListContent)
                    .StoreValue(intRowCount, intColCount, strListContent, False)
                Next
            Next
        End With
        ''The source list is deleted from the project
        mobjProject.LookupLists.DeleteLookupList(strListName, True)
        ''The first temp list is now put back in the source list's place
        ''in the project with the moved column
        With mobjProject.LookupLists
            ' The source list is deleted before this add because the new list carries the same
            ' Name and GUID.
            .AddLookupListByObject(objNewList, True)
        End With
trap_exit:
        ' Errors from here on are ignored, so releasing the references cannot jump back into trap.
        On Error Resume Next
        objList = Nothing
        objNewList = Nothing
        objNewListCol = Nothing
        objSourceListCol = Nothing
        Exit Sub
trap:
        Dim intError As Integer
        Dim strError As String
        intError = Err.Number
        strError = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intError, strError, 0, genmTraceLineColor.genmTraceLineColorRed, genmTraceLineType.genmTraceLineAlways)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intError, strError)
        ' Once the error is logged, execution goes to trap_exit, so the steps that follow do not
        ' run.
        Resume trap_exit
    End Sub
    ''' <summary>
    ''' Move row action
    ''' </summary>
    ''' <param name="objAction"></param>
    ''' <remarks></remarks>
    Public Sub Execute_MoveListRow(ByRef objAction As FOXProject.CAction)

        ' Rebuilds the list as a new copy with one row moved, then puts the copy in the project in
        ' place of the original.
        Dim strListName As String = String.Empty
        Dim strRowNum As String = String.Empty
        Dim intRowNum As Integer = 0
        Dim enmDirection As FOXEnum.genmMoveListRowDirection
        Dim strPosition As String = String.Empty
        Dim intPosition As Integer = 0
        Dim intCurrentPos As Integer = 0
        Dim blnGreater As Boolean = False
        Dim intListRowCount As Integer = 0
        Dim intListColCount As Integer = 0
        Dim intCurrentRow As Integer = 0
        Dim strListContent As String = String.Empty
        Dim objList As FOXCore.CLookupList = Nothing
        Dim objNewList As FOXCore.CLookupList = Nothing
        On Error GoTo trap
        Dim objProperties As FOXCore.CProperties
        With objAction
            ''Get properties
            objProperties = .ExtProp
            If objProperties.PropertyExists("MOVELISTROW_LIST") Then
                strListName = CStr(objProperties.Value("MOVELISTROW_LIST"))
                strListName = mobjCore.TranslateEntireString(strListName).Trim
            End If
            If objProperties.PropertyExists("MOVELISTROW_ROW") Then
                strRowNum = CStr(objProperties.Value("MOVELISTROW_ROW"))
                strRowNum = mobjCore.TranslateEntireString(strRowNum).Trim
            End If
            If objProperties.PropertyExists("MOVELISTROW_DIRECTION") Then
                enmDirection = DirectCast(objProperties.Value("MOVELISTROW_DIRECTION"),
                    genmMoveListRowDirection)
            End If
            If objProperties.PropertyExists("MOVELISTROW_POSITION") Then
                strPosition = CStr(objProperties.Value("MOVELISTROW_POSITION"))
                strPosition = mobjCore.TranslateEntireString(strPosition).Trim
            End If
        End With
        ''Find list
        If mobjProject.LookupLists.LookupListExists(strListName) Then
            objList = mobjProject.LookupLists.LookupList(strListName)
        Else
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorDataError,
                System.Reflection.MethodBase.GetCurrentMethod, "The specified list """ & strListName & """ does not exist.", False)
            GoTo trap_exit
        End If
        ''If row number is empty or not numeric - error out
        If strRowNum = "" Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The row field is empty", 0, genmTraceLineColor.genmTraceLineColorRed, genmTraceLineType.genmTraceLineAlways)
            End If
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFormattingError, System.Reflection.MethodBase.GetCurrentMethod, "The row field is empty.", False)
        ElseIf Not IsNumeric(strRowNum) Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The row field """ & strRowNum & """ is not numeric", 0, genmTraceLineColor.genmTraceLineColorRed, genmTraceLineType.genmTraceLineAlways)
            End If
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFormattingError,
                System.Reflection.MethodBase.GetCurrentMethod, "The row field """ & strRowNum & """ is not numeric.", False)
        Else
            intRowNum = CInt(strRowNum)
            ''Make sure specified row number falls correctly within the list
            If intRowNum > objList.RowCount OrElse intRowNum < 1 Then
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorDataError,
                    System.Reflection.MethodBase.GetCurrentMethod, "The specified row """ & intRowNum & """ is outside the range of rows: 1-" & objList.RowCount, False)
                GoTo trap_exit
            End If
            If enmDirection <> genmMoveListRowDirection.genmMoveListRowDirectionLeadingEdge AndAlso enmDirection <> genmMoveListRowDirection.genmMoveListRowDirectionTrailingEdge Then
                If Not IsNumeric(strPosition) Then
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFormattingError,
                        System.Reflection.MethodBase.GetCurrentMethod, "The row position """ & strPosition & """ is not a number.", False)
                    GoTo trap_exit
                End If
            End If
            Select Case enmDirection
                Case genmMoveListRowDirection.genmMoveListRowDirectionLeadingEdge
                    ' Rows have no reserved slot, so the leading edge is row 1, unlike the column
                    ' move, which starts at 2.
                    intPosition = 1
                Case genmMoveListRowDirection.genmMoveListRowDirectionTrailingEdge
                    intPosition = objList.RowCount
                Case genmMoveListRowDirection.genmMoveListRowDirectionUp
                    intPosition = intRowNum - CInt(strPosition)
                Case genmMoveListRowDirection.genmMoveListRowDirectionDown
                    intPosition = intRowNum + CInt(strPosition)
                Case genmMoveListRowDirection.genmMoveListRowDirectionCustom
                    intPosition = CInt(strPosition)
                Case Else
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "Invalid direction selection", 0, genmTraceLineColor.genmTraceLineColorRed, genmTraceLineType.genmTraceLineAlways)
                    End If
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorDataError,
                        System.Reflection.MethodBase.GetCurrentMethod, "Invalid direction selection.", False)
                    GoTo trap_exit
            End Select
            ''New position MUST be within the range of the list
            ''if not - error out
            If intPosition > objList.RowCount OrElse intPosition < 1 Then
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorDataError,
                    System.Reflection.MethodBase.GetCurrentMethod, "The specified row """ & intPosition & """ is outside the range of rows: 1-" & objList.RowCount, False)
                GoTo trap_exit
            End If
            ''This adjusts the loop index in case the move should be to the left
            ''of the current position
            If intPosition < intRowNum Then
                blnGreater = True
            End If
            ''We store the old position of the list for comparison
            intCurrentRow = intRowNum
            objNewList = New FOXCore.CLookupList
            ''Copy the properties of the source list to the first temp list
            With objNewList
                .Name = objList.Name
                .Description = objList.Description
                .GUID = objList.GUID
                .ListType = objList.ListType
            End With
            ''Copy the source list's columns to the first temp list
            objNewList.Columns.CopyFromLookupListCols(objList.Columns)
            ''Initialize the first temp list's recordset
            objNewList.InitializeRecordset()
            ''Loop through all the records in the rows of the lists
            With objNewList
                intListRowCount = objList.RowCount
                For intRowCount = 1 To intListRowCount
                    ''Store the value of the row number back in the item no column
                    .StoreValue(intRowCount, 1, intRowCount.ToString, False)
                    intListColCount = objList.Columns.Count
                    ' Starting at 2 leaves the Item No column out of the move. It was just
                    ' rewritten with the new row number, so item numbers stay 1..RowCount in order
                    ' rather than following the moved row.
                    For intColCount = 2 To intListColCount
                        ''Copy the values from the source list to the first temp list
                        ''except for the one row value that should be moved to the new position
                        ''by using intCurrentPos to specify the number of the row
                        ''that must be moved to the new position
                        If intRowCount <= intPosition AndAlso intRowCount >= intCurrentRow OrElse
                                intRowCount >= intPosition AndAlso intRowCount <= intCurrentRow Then
                            If intRowCount = intPosition Then
                                intCurrentPos = intCurrentRow
                            Else
                                If blnGreater Then
                                    intCurrentPos = intRowCount - 1
                                Else
                                    intCurrentPos = intRowCount + 1
                                End If
                            End If
                        Else
                            intCurrentPos = intRowCount
                        End If
                        ' Reads source row intCurrentPos and writes new row intRowCount, in the
                        ' same column.
                        objList.GetLookupValueRowColumn(intCurrentPos, intColCount,
                            strListContent)
                        .StoreValue(intRowCount, intColCount, strListContent, False)
                    Next
                Next
            End With
            ''The source list is deleted from the project
            mobjProject.LookupLists.DeleteLookupList(strListName, True)
            ''The first temp list is now put back in the source list's place
            ''in the project with the moved row
            With mobjProject.LookupLists
                .AddLookupListByObject(objNewList, True)
            End With
        End If           ''IsNumeric(strRowNum)

trap_exit:
        ''Release objects
        On Error Resume Next
        objList = Nothing
        objNewList = Nothing
        Exit Sub
trap:
        Dim lngError As Integer
        Dim strError As String
        lngError = Err.Number
        strError = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngError, strError, 0, genmTraceLineColor.genmTraceLineColorRed, genmTraceLineType.genmTraceLineAlways)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngError, strError)
        Resume trap_exit
    End Sub
    ''' <summary>
    ''' Mute Unmute action - to control the muting and unmuting of the sound card
    ''' </summary>
    ''' <param name="objAction">The mute/unmute action</param>
    ''' <returns>Boolean value indicating success or failure</returns>
    Public Function Execute_MuteUnmute(ByRef objAction As FOXProject.CAction) As Boolean

        ' Maps the action type to a mute mode and hands it to the sound card.
        On Error GoTo trap
        Dim enmMuteType As FOXEnum.genmMuteUnmuteType
        ''Check the action enumeration to determine the type of the action and give it a value
        With objAction
            Select Case .ActionType
                ''Mute sound card
                Case FOXEnum.genmAction.genmActionMute
                    enmMuteType = genmMuteUnmuteType.genmMute
                ''Unmute sound card
                Case FOXEnum.genmAction.genmActionUnmute
                    enmMuteType = genmMuteUnmuteType.genmUnmute
                ''Toggle sound card
                Case FOXEnum.genmAction.genmActionToggleMuteUnmute
                    enmMuteType = genmMuteUnmuteType.genmToggleMuteUnmute
                ' Any other action type is treated as a toggle.
                Case Else
                    enmMuteType = genmMuteUnmuteType.genmToggleMuteUnmute
            End Select
        End With
        ''Call the change mute state function from FOXWin32.CSound
        With mobjSound
            Select Case enmMuteType
                Case genmMuteUnmuteType.genmMute
                    .ChangeMuteState(genmMuteUnmuteType.genmMute, False, "")
                Case genmMuteUnmuteType.genmUnmute
                    .ChangeMuteState(genmMuteUnmuteType.genmUnmute, False, "")
                Case genmMuteUnmuteType.genmToggleMuteUnmute
                    .ChangeMuteState(genmMuteUnmuteType.genmToggleMuteUnmute, False, "")
            End Select
        End With
        Execute_MuteUnmute = True
trap_exit:
        On Error Resume Next
        Exit Function
trap:
        Dim ErrorNumber As Integer
        Dim ErrorDescription As String
        ErrorNumber = Err.Number
        ErrorDescription = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, ErrorNumber, ErrorDescription, 0, genmTraceLineColor.genmTraceLineColorRed, genmTraceLineType.genmTraceLineAlways)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, ErrorNumber, ErrorDescription)
        Resume trap_exit
    End Function
    ''' <summary>
    ''' Open the CD tray if there is a CD player
    ''' </summary>
    ''' <returns>Boolean value indicating success or failure</returns>
    ''' <remarks>The function is called in order to open a CD tray</remarks>
    Public Function Execute_OpenCDTray() As Boolean ' Open the CD tray if there is a CD player

        Dim blnResult As Boolean = False
        On Error GoTo trap
        ' The status is set before the tray call and cleared after it, whatever the result.
        mobjRunSettings.UpdateExecutionStatus("Opening CD tray...")
        If mobjWin32Helper.Win32APIHelper.OpenCloseCDTray(True) = False Then
            blnResult = False
        Else
            blnResult = True
        End If
        ' From here on errors are skipped, so the status line is cleared and the result returned
        ' even if clearing or SetError fails.
        On Error Resume Next                                                ''This must be in a separate On Error Resume Next block to avoid problems
        mobjRunSettings.UpdateExecutionStatus("")
        ''Raise any formatting error
        If Not blnResult Then
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFormattingError,
                System.Reflection.MethodBase.GetCurrentMethod, "Unable to open the CD tray.", False)
        End If
        Execute_OpenCDTray = blnResult
        Exit Function
trap:
        Dim lngError As Integer
        Dim strError As String
        lngError = Err.Number
        strError = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngError, strError)
        Resume Next
    End Function
    ''' <summary>
    ''' Opens a data file
    ''' </summary>
    ''' <param name="objAction">Open data action</param>
    ''' <returns>Boolean value indicating success or failure</returns>
    Public Function Execute_OpenData(ByRef objAction As FOXProject.CAction) As Boolean
        ' Spreadsheet, fixed-width, CSV and active database sources are converted first, and the
        ' converted file is opened. Query and other types are opened directly.
        Dim blnRefreshData As Boolean = False
        On Error GoTo trap
        ' Set to False up front so that every GoTo trap_exit returns failure. Only reaching the
        ' end of the method sets True.
        Execute_OpenData = False
        Dim enmSourceType As FOXEnum.genmDataSourceType
        Dim strSourceFile As String
        Dim lngError As Integer
        Dim strError As String

        'Validate parameters
        If objAction Is Nothing Then
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFormattingError,
                System.Reflection.MethodBase.GetCurrentMethod, "Function argument has a value of NOTHING.", False)
            Execute_OpenData = False
            GoTo trap_exit
        End If

        With objAction.ExtProp
            ''Get type
            enmSourceType = CType(.Value(mobjConst.GetConst(FOXConstants.CConstants.genm.DIModeProp)),
                FOXEnum.genmDataSourceType)
            strSourceFile = mobjEngine_Tokens.TranslateEntireString(CStr(.Value(mobjConst.GetConst(FOXConstants.CConstants.genm.SOURCEFILEPROP))), False, False)
            ''Check to see if the data file exists
            If mobjWin32Helper.FileExists(strSourceFile, True, False) = False AndAlso enmSourceType <> genmDataSourceType.genmDataSourceActiveDatabase Then
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFormattingError,
                    System.Reflection.MethodBase.GetCurrentMethod, "The source file does not exist:" & vbNewLine & vbNewLine & strSourceFile, False)
                GoTo trap_exit
            End If
            Select Case enmSourceType
                ' All five types go through conversion, not only CSV; afterwards the output file
                ' is opened instead of the source.
                Case genmDataSourceType.genmDataSourceXLS,
                        genmDataSourceType.genmDataSourceXLS12,
                        genmDataSourceType.genmDataSourceFixed,
                        genmDataSourceType.genmDataSourceActiveDatabase,
                        genmDataSourceType.genmDataSourceCSV
                    ''Need to convert CSV to a database
                    blnRefreshData = True
                Case genmDataSourceType.genmDataSourceQuery
                    blnRefreshData = False
                    ' A query source is addressed as file!table, e.g. sales.mdb!Orders. The table
                    ' name comes from TABLENAME after token translation.
                    strSourceFile = strSourceFile & "!" & mobjEngine_Tokens.TranslateEntireString(CStr(.Value("TABLENAME")), False, False)
                Case Else
                    blnRefreshData = False
            End Select
        End With
        If blnRefreshData Then
            Dim objImportTemplate As New FOXCore.CImportTemplate
            Dim blnOverwriteOutFile As Boolean = False
            Dim strVersionNum As String = String.Empty
            With mobjProject.TaskGroups.CurrentTaskGroup.Tasks.CurrentTask.CurrentAction
                ' The version comes from the current action of the current task, not from
                ' objAction. For example, Version 2, minor 0 and build 15 give "2.0.15".
                strVersionNum = .Version & "." & .VersionMinor & "." & .VersionBuild
            End With
            objImportTemplate = mobjProject.CreateImportTemplateFromAction(objAction, True, True, True, strVersionNum)
            blnOverwriteOutFile = CBool(objAction.ExtProp.Value("OVERWRITEDESTFILE"))
            objImportTemplate.LanguageEngine = mobjLanguage
            ''F0758 - properly closing database - begin
            ''If we are doing a database there are times when the database will
            ''already be open which causes FTG REV to fail due to the data file
            ''not being closeable.  KEEP IN MIND we may need to turn off the
            ''redirection if we are not in the reviewer.
            mobjDataEng.CloseDatabase(False)
            ''F0758 - properly closing database - end
            If mobjDataImport.Convert(objImportTemplate, blnOverwriteOutFile) <> genmConvertErrorCode.genmConvertSuccessful Then
                ' Any result other than genmConvertSuccessful counts as failure.
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFormattingError, System.Reflection.MethodBase.GetCurrentMethod, "Unable to open the data file:" &
                    vbNewLine & vbNewLine & strSourceFile, False)
                GoTo trap_exit
            End If
            ' The output path replaces the source path and goes through the same token
            ' translation.
            strSourceFile = mobjEngine_Tokens.TranslateEntireString(objImportTemplate.DatabaseOutfile, False, False)
            ''Handle a crashed conversion to an closed Access or Excel file
            If File.Exists(strSourceFile) = False Then
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorFormattingError, System.Reflection.MethodBase.GetCurrentMethod, "The source file does not exist:" & vbNewLine & vbNewLine & strSourceFile, False)
                GoTo trap_exit
            End If
            ''We will want to open the outfile type not our original type ...... right?
            Select Case objImportTemplate.OutputDatabaseType
                Case genmOutputDatabaseType.genmFixed
                    ' Fixed output is opened as a plain database.
                    enmSourceType = genmDataSourceType.genmDataSourceDatabase
                Case genmOutputDatabaseType.genmAccess, genmOutputDatabaseType.genmSQLServerADO
                    ' Access and SQL Server output are opened as a query on a table named after
                    ' the output file. For example, orders.mdb becomes orders.mdb! followed by
                    ' LegalizeTableName("orders"). Any other output type keeps the original source
                    ' type.
                    enmSourceType = genmDataSourceType.genmDataSourceQuery
                    ''Fix the filename with the table name ... cute!
                    strSourceFile = strSourceFile & "!" & mobjDataImport.LegalizeTableName(System.IO.Path.GetFileNameWithoutExtension(strSourceFile))
            End Select
        End If
        '(Getting a database will store change history if enabled. We need to pass in parameters that will store change history so
        'that importing this file will not store change history on the imported values)
        mobjDataEng.GetDatabase(strSourceFile, enmSourceType, True, False, False)
        Execute_OpenData = True
trap_exit:
        On Error Resume Next
        Exit Function
trap:
        lngError = Err.Number
        strError = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngError, strError, 0, genmTraceLineColor.genmTraceLineColorRed, genmTraceLineType.genmTraceLineAlways)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngError, strError)
        Resume trap_exit
    End Function
End Class
