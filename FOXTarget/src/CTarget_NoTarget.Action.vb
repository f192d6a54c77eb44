' Implements two actions of a target that needs no external target: building a filtered copy of a
' lookup list, and refreshing linked projects. Both actions read their settings from the action's
' ExtProp and work on the project through mobjProject. Problems are recorded through
' mobjRunSettings.Error_Action.SetError and, when tracing is on, through mobjDiag. The query
' action works in a fixed order: read settings, validate them, build the new list, and only then
' delete any old list with that name and add the new one. The refresh action opens each linked
' project, hands it to the project's edit command, then closes it.
Option Strict Off
Option Explicit On

Imports FOXEnum
Imports FOXCollection
Imports FOXCore
Imports FOXProject
Imports FOXDiag
Imports FOXLanguage
Imports System.IO
Imports FOXPDFEngine
Imports System.Reflection
Imports System.Drawing.Imaging
Imports FOXConstants

Partial Public Class CTarget_NoTarget
    Implements IDisposable

#Region "Declarations"
#End Region

#Region "Action Methods"


    ''' <summary>
    ''' Filters the rows of an existing lookup list by one or two rules and saves the matching rows
    ''' as a list named by QUERYLISTSAVETOLIST. Each validation failure records one error and jumps
    ''' to ExitSub, so the project's lists are untouched. The shown body only reads
    ''' objAction.ExtProp.
    ''' </summary>
    Public Sub Execute_QueryList(ByRef objAction As CAction)
        Dim strListName As String = String.Empty
        ' Assigning Nothing to these enum variables gives them the enum's zero value, so a missing
        ' property leaves that zero member in place.
        Dim enmColumn As genmQueryListColumn = Nothing
        Dim strColumnHeader As String = String.Empty
        Dim strNewList As String = String.Empty
        Dim blnReplace As Boolean = False
        ' Set True only when a list with the target name already exists and replacing is allowed;
        ' it then causes that list to be deleted before the new one is added.
        Dim blnCreateNewList As Boolean = False
        Dim enmRule1 As genmQueryListRule = Nothing
        Dim strRule1String As String = String.Empty
        Dim blnRule2 As Boolean = False
        Dim enmAndOr As genmQueryListAndOr = Nothing
        Dim enmRule2 As genmQueryListRule = Nothing
        Dim strRule2String As String = String.Empty
        ' Position of the queried column, taken from ColumnOrder; it is the column index passed to
        ' GetLookupValueRowColumn in single-column mode.
        Dim lngColNum As Integer = 0
        Dim lngRowNum As Integer = 0
        ' Count of source rows dropped so far; subtracting it from the source row number gives the
        ' row's compacted position in the new list.
        Dim lngRemovedRows As Integer = 0
        Dim lngCurrentCol As Integer = 0
        Dim lngColumnNumberStart As Integer = 0
        Dim lngColumnNumberEnd As Integer = 0
        Dim objOriginalList As CLookupList = Nothing
        Dim objNewList As CLookupList = Nothing
        Dim objExistingList As CLookupList = Nothing

        ' Errors jump to ErrorHandler, which logs them and leaves through ExitSub, so a runtime
        ' error stops the action before the list is replaced.
        On Error GoTo ErrorHandler

        ' Every setting is optional and keeps the default declared above when its property is
        ' missing. Text settings pass through TranslateEntireString, so the names and rule strings
        ' used below are the translated values.
        With objAction.ExtProp

            If .PropertyExists("QUERYLISTLIST") Then
                strListName = .Value("QUERYLISTLIST")
                ' Only the source list name is trimmed after translation; the column header,
                ' target name and rule strings are used as translated.
                strListName = mobjCore.TranslateEntireString(strListName).Trim
            End If

            If .PropertyExists("QUERYLISTCOLUMN") Then
                ' A property value that cannot be cast to the enum raises an error, which goes to
                ' ErrorHandler and ends the action.
                enmColumn = DirectCast(.Value("QUERYLISTCOLUMN"), genmQueryListColumn)
            End If

            If .PropertyExists("QUERYLISTCOLUMNSTRING") Then
                strColumnHeader = .Value("QUERYLISTCOLUMNSTRING")
                strColumnHeader = mobjCore.TranslateEntireString(strColumnHeader)
            End If

            If .PropertyExists("QUERYLISTSAVETOLIST") Then
                strNewList = .Value("QUERYLISTSAVETOLIST")
                strNewList = mobjCore.TranslateEntireString(strNewList)
            End If

            If .PropertyExists("QUERYLISTREPLACE") Then
                ' With Option Strict Off the value is converted to Boolean implicitly; a value
                ' that cannot convert raises an error handled by ErrorHandler.
                blnReplace = .Value("QUERYLISTREPLACE")
            End If

            If .PropertyExists("QUERYLISTRULE1") Then
                enmRule1 = DirectCast(.Value("QUERYLISTRULE1"), genmQueryListRule)
            End If

            If .PropertyExists("QUERYLISTRULE1STRING") Then
                strRule1String = .Value("QUERYLISTRULE1STRING")
                strRule1String = mobjCore.TranslateEntireString(strRule1String)
            End If

            If .PropertyExists("QUERYLISTANDORACTIVE") Then
                ' Turns the second rule on; when False, rule 2 and the AND/OR setting are neither
                ' validated nor used in matching.
                blnRule2 = .Value("QUERYLISTANDORACTIVE")
            End If

            If .PropertyExists("QUERYLISTANDOR") Then
                enmAndOr = DirectCast(.Value("QUERYLISTANDOR"), genmQueryListAndOr)
            End If

            If .PropertyExists("QUERYLISTRULE2") Then
                enmRule2 = DirectCast(.Value("QUERYLISTRULE2"), genmQueryListRule)
            End If

            If .PropertyExists("QUERYLISTRULE2STRING") Then
                strRule2String = .Value("QUERYLISTRULE2STRING")
                strRule2String = mobjCore.TranslateEntireString(strRule2String)
            End If

        End With

        ' Check to make sure the list exists 
        If mobjProject.LookupLists.LookupListExists(strListName) Then
            ' The source list must exist before anything else is checked. After this, validation
            ' continues in the order column, target name, rule 1, rule 2.
            objOriginalList = mobjProject.LookupLists.LookupList(strListName)
        Else
            ' Trace output is written only when a diagnostics object exists and tracing is on; the
            ' SetError call below records the error either way.
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The specified list """ & strListName & """ does not exist.", 0, genmTraceLineColor.Red, -1)
                End If
            End If
            ' A missing source list is recorded as a rule-defined error, while the empty-field,
            ' name-clash and number checks below use the target-value error type.
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.enmActionErrorTypeRuleDefinedError, MethodBase.GetCurrentMethod(), "The specified list """ & strListName & """ does not exist.", False)
            GoTo ExitSub
        End If

        ' Check the column field for errors
        If enmColumn = genmQueryListColumn.genmQueryListColumn_String Then
            ' Reached only in single-column mode; in all-columns mode no header is needed and this
            ' whole block is skipped.
            If strColumnHeader.ToString <> "" Then
                If objOriginalList.Columns.LookupListColExists(strColumnHeader) Then
                    ' The header is compared with the literal text "Item No", so only a header
                    ' spelled exactly that way is refused.
                    If strColumnHeader = "Item No" Then

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "You cannot query the the Item No column.", 0, genmTraceLineColor.Red, -1)
                            End If
                        End If
                        mobjRunSettings.Error_Action.SetError(genmActionErrorType.enmActionErrorTypeRuleDefinedError, MethodBase.GetCurrentMethod(), "You cannot query the the Item No column.", False)
                        GoTo ExitSub
                    End If
                    ' ColumnOrder of the named column later becomes both ends of the column range,
                    ' so only that column is tested for each row.
                    lngColNum = objOriginalList.Columns.GetColumnByName(strColumnHeader).ColumnOrder
                Else
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The specified column """ & strColumnHeader & """ does not exist.", 0, genmTraceLineColor.Red, -1)
                        End If
                    End If
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.enmActionErrorTypeRuleDefinedError, MethodBase.GetCurrentMethod(), "The specified column """ & strColumnHeader & """ does not exist.", False)
                    GoTo ExitSub
                End If

            Else
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The column field is empty", 0, genmTraceLineColor.Red, -1)
                    End If
                End If

                ' An empty header is reported as a target-value error and stops the action.
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.enmActionErrorTypeTargetValueError, MethodBase.GetCurrentMethod(), "The column field is empty.", False)
                GoTo ExitSub
            End If
        End If

        ' Check the to see if a list with the passed name already exists
        If mobjProject.LookupLists.LookupListExists(strNewList) Then
            ' A list that already has the target name is overwritten only when QUERYLISTREPLACE is
            ' set. If no list has that name, blnCreateNewList stays False and the new list is
            ' simply added.
            If blnReplace = False Then
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "Unable to create the new list because a list named """ & strNewList & """ already exists.", 0, genmTraceLineColor.Red, -1)
                    End If
                End If
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.enmActionErrorTypeTargetValueError, MethodBase.GetCurrentMethod(), "Unable to create the new list because a list named """ & strNewList & """ already exists.", False)
                GoTo ExitSub
            Else
                blnCreateNewList = True
            End If
        End If

        ' Check for errors in the Rule 1
        If enmRule1 <> genmQueryListRule.genmQueryListRule_NotBlank AndAlso enmRule1 <> genmQueryListRule.genmQueryListRule_Blank Then
            ' Blank and NotBlank need no comparison text, so this empty-text check applies to
            ' every other rule.
            If strRule1String = "" Then
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The first rule field is empty.", 0, genmTraceLineColor.Red, -1)
                    End If
                End If
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.enmActionErrorTypeTargetValueError, MethodBase.GetCurrentMethod(), "The first rule field is empty.", False)
                GoTo ExitSub
            End If
            ' For the four numeric rules, the comparison text must parse as a Decimal so that the
            ' matching loop can convert it with CDec. The parsed value is discarded; only success
            ' matters.
            If enmRule1 = genmQueryListRule.genmQueryListRule_GreaterThan OrElse enmRule1 = genmQueryListRule.genmQueryListRule_GreaterThanOrEqualTo OrElse enmRule1 = genmQueryListRule.genmQueryListRule_LessThan OrElse enmRule1 = genmQueryListRule.genmQueryListRule_LessThanOrEqualTo Then
                Dim decTemp As Decimal = New Decimal
                Dim strTemp As String = strRule1String.Trim
                ' The empty Then branch is the success path; only a failed parse reports an error.
                If Decimal.TryParse(strTemp, decTemp) Then
                Else
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The first rule field is not a valid number.", 0, genmTraceLineColor.Red, -1)
                        End If
                    End If
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.enmActionErrorTypeTargetValueError, MethodBase.GetCurrentMethod(), "The first rule field is not a valid number.", False)
                    GoTo ExitSub
                End If
                decTemp = Nothing
                strTemp = Nothing
            End If

        End If

        ' Check for errors in the Rule 2
        If blnRule2 Then
            ' Rule 2 goes through the same empty-text and number checks as rule 1, but only when
            ' it is active.
            If enmRule2 <> genmQueryListRule.genmQueryListRule_NotBlank AndAlso enmRule2 <> genmQueryListRule.genmQueryListRule_Blank Then
                If strRule2String = "" Then
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The second rule field is empty.", 0, genmTraceLineColor.Red, -1)
                        End If
                    End If
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.enmActionErrorTypeTargetValueError, MethodBase.GetCurrentMethod(), "The second rule field is empty.", False)
                    GoTo ExitSub
                End If
                If enmRule2 = genmQueryListRule.genmQueryListRule_GreaterThan OrElse enmRule2 = genmQueryListRule.genmQueryListRule_GreaterThanOrEqualTo OrElse enmRule2 = genmQueryListRule.genmQueryListRule_LessThan OrElse enmRule2 = genmQueryListRule.genmQueryListRule_LessThanOrEqualTo Then
                    Dim decTemp2 As Decimal = New Decimal
                    ' Commas are removed from the text only for this test parse; strRule2String
                    ' itself keeps them for the matching loop.
                    Dim strTemp2 As String = strRule2String.Replace(",", "").Trim
                    If Decimal.TryParse(strTemp2, decTemp2) Then
                    Else
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The second rule field is not a valid number.", 0, genmTraceLineColor.Red, -1)
                            End If
                        End If
                        mobjRunSettings.Error_Action.SetError(genmActionErrorType.enmActionErrorTypeTargetValueError, MethodBase.GetCurrentMethod(), "The second rule field is not a valid number.", False)
                        GoTo ExitSub
                    End If
                    decTemp2 = Nothing
                    strTemp2 = Nothing
                End If
            End If
        End If


        ' Create a new list
        '==================
        objNewList = New CLookupList
        ' The new list takes the target name and a copy of the source list's column definitions.
        ' It is initialized before any value is stored into it.
        With objNewList
            .Name = strNewList
            .Columns.CopyFromLookupListCols(objOriginalList.Columns)
        End With
        objNewList.InitializeRecordset()

        With objOriginalList
            ' Set the column start and finish variables
            If enmColumn = genmQueryListColumn.genmQueryListColumn_String Then
                ' Single-column mode: start and end are the same column, so the inner loop runs
                ' once per row.
                lngColumnNumberStart = lngColNum
                lngColumnNumberEnd = lngColNum
            ElseIf enmColumn = genmQueryListColumn.genmQueryListColumn_AllColumns Then
                ' All-columns mode tests columns 2 through Columns.Count. Column 1 is never
                ' tested, and it is the column overwritten with the new row number when a row is
                ' copied.
                lngColumnNumberStart = 2
                lngColumnNumberEnd = .Columns.Count
            End If

            'Loop through every row found and add it to the new list
            For lngRowNum = 1 To .RowCount
                ' Loop through every record on the row
                Dim strValue As String = String.Empty
                ' Both match flags are reset for each row but never cleared between columns. Once
                ' a rule matches any column, it stays matched for the rest of that row.
                Dim blnRule1Matched As Boolean = False
                Dim blnRule2Matched As Boolean = False
                ' blnSkipRow stays True when no column matched, and such a row is left out. It becomes
                ' False when the row matches, and only then is the row copied to the new list.
                Dim blnSkipRow As Boolean = True
                For lngCurrentCol = lngColumnNumberStart To lngColumnNumberEnd
                    Dim strFieldValue As String = String.Empty
                    ' The cell text is returned through the third argument.
                    .GetLookupValueRowColumn(lngRowNum, lngCurrentCol, strFieldValue)

                    ' Text rules compare against the untrimmed cell text. Negative rules
                    ' (DoesNotContain, DoesNotBeginWith, DoesNotEndWith, IsNot) match when the
                    ' text is absent, so in all-columns mode a single column lacking the text is
                    ' enough to keep the row.
                    Select Case enmRule1
                        Case genmQueryListRule.genmQueryListRule_BeginsWith
                            If strFieldValue.StartsWith(strRule1String) Then
                                blnRule1Matched = True
                            End If
                        Case genmQueryListRule.genmQueryListRule_Contains
                            If strFieldValue.Contains(strRule1String) Then
                                blnRule1Matched = True
                            End If
                        Case genmQueryListRule.genmQueryListRule_DoesNotContain
                            If Not strFieldValue.Contains(strRule1String) Then
                                blnRule1Matched = True
                            End If
                        Case genmQueryListRule.genmQueryListRule_EndsWith
                            If strFieldValue.EndsWith(strRule1String) Then
                                blnRule1Matched = True
                            End If
                        Case genmQueryListRule.genmQueryListRule_Is
                            If strFieldValue = strRule1String Then
                                blnRule1Matched = True
                            End If
                        ' The rule text and the cell are trimmed in place before comparing. A cell
                        ' that does not parse as a Decimal is simply not a match. For example,
                        ' with GreaterThan 10, "12" matches, " 9 " parses but fails, and "abc" is
                        ' skipped without an error.
                        Case genmQueryListRule.genmQueryListRule_GreaterThan
                            Dim decValue As Decimal = Nothing
                            strRule1String = strRule1String.Trim
                            ' Because strFieldValue is trimmed in place, rule 2 in the same column
                            ' sees the trimmed text.
                            strFieldValue = strFieldValue.Trim
                            If Decimal.TryParse(strFieldValue, decValue) Then
                                If decValue > CDec(strRule1String) Then
                                    blnRule1Matched = True
                                End If
                            End If
                            decValue = Nothing
                        Case genmQueryListRule.genmQueryListRule_GreaterThanOrEqualTo
                            Dim decValue As Decimal = Nothing
                            strRule1String = strRule1String.Trim
                            strFieldValue = strFieldValue.Trim
                            If Decimal.TryParse(strFieldValue, decValue) Then
                                If decValue >= CDec(strRule1String) Then
                                    blnRule1Matched = True
                                End If
                            End If
                            decValue = Nothing
                        ' Blank compares with the empty string only, so a rule 1 cell holding only
                        ' spaces is not blank.
                        Case genmQueryListRule.genmQueryListRule_Blank
                            If strFieldValue = "" Then
                                blnRule1Matched = True
                            End If
                        Case genmQueryListRule.genmQueryListRule_NotBlank
                            If strFieldValue <> "" Then
                                blnRule1Matched = True
                            End If
                        Case genmQueryListRule.genmQueryListRule_LessThan
                            Dim decValue As Decimal = Nothing
                            strRule1String = strRule1String.Trim
                            strFieldValue = strFieldValue.Trim
                            If Decimal.TryParse(strFieldValue, decValue) Then
                                If decValue < CDec(strRule1String) Then
                                    blnRule1Matched = True
                                End If
                            End If
                            decValue = Nothing
                        Case genmQueryListRule.genmQueryListRule_LessThanOrEqualTo
                            Dim decValue As Decimal = Nothing
                            strRule1String = strRule1String.Trim
                            strFieldValue = strFieldValue.Trim
                            If Decimal.TryParse(strFieldValue, decValue) Then
                                If decValue <= CDec(strRule1String) Then
                                    blnRule1Matched = True
                                End If
                            End If
                            decValue = Nothing
                        Case genmQueryListRule.genmQueryListRule_DoesNotBeginWith
                            If Not strFieldValue.StartsWith(strRule1String) Then
                                blnRule1Matched = True
                            End If
                        Case genmQueryListRule.genmQueryListRule_DoesNotEndWith
                            If Not strFieldValue.EndsWith(strRule1String) Then
                                blnRule1Matched = True
                            End If

                        Case genmQueryListRule.genmQueryListRule_IsNot
                            If strFieldValue <> strRule1String Then
                                blnRule1Matched = True
                            End If
                    End Select

                    ' Rule 2 is evaluated only when the AND/OR option is active. Otherwise
                    ' blnRule2Matched stays False.
                    If blnRule2 Then
                        ' Uses the same cases as rule 1, but tests the rule 2 text and sets
                        ' blnRule2Matched.
                        Select Case enmRule2
                            Case genmQueryListRule.genmQueryListRule_BeginsWith
                                If strFieldValue.StartsWith(strRule2String) Then
                                    blnRule2Matched = True
                                End If
                            Case genmQueryListRule.genmQueryListRule_Contains
                                If strFieldValue.Contains(strRule2String) Then
                                    blnRule2Matched = True
                                End If
                            Case genmQueryListRule.genmQueryListRule_DoesNotContain
                                If Not strFieldValue.Contains(strRule2String) Then
                                    blnRule2Matched = True
                                End If
                            Case genmQueryListRule.genmQueryListRule_EndsWith
                                If strFieldValue.EndsWith(strRule2String) Then
                                    blnRule2Matched = True
                                End If
                            Case genmQueryListRule.genmQueryListRule_Is
                                If strFieldValue = strRule2String Then
                                    blnRule2Matched = True
                                End If
                            Case genmQueryListRule.genmQueryListRule_GreaterThan
                                Dim decValue As Decimal = Nothing
                                ' strRule2String is trimmed in place, just as the rule 1 text is
                                ' in the first Select.
                                strRule2String = strRule2String.Trim
                                strFieldValue = strFieldValue.Trim
                                If Decimal.TryParse(strFieldValue, decValue) Then
                                    If decValue > CDec(strRule2String) Then
                                        blnRule2Matched = True
                                    End If
                                End If
                                decValue = Nothing
                            Case genmQueryListRule.genmQueryListRule_GreaterThanOrEqualTo
                                Dim decValue As Decimal = Nothing
                                strRule2String = strRule2String.Trim
                                strFieldValue = strFieldValue.Trim
                                If Decimal.TryParse(strFieldValue, decValue) Then
                                    If decValue >= CDec(strRule2String) Then
                                        blnRule2Matched = True
                                    End If
                                End If
                                decValue = Nothing
                            Case genmQueryListRule.genmQueryListRule_Blank
                                If strFieldValue = "" Then
                                    blnRule2Matched = True
                                End If
                            Case genmQueryListRule.genmQueryListRule_NotBlank
                                If strFieldValue <> "" Then
                                    blnRule2Matched = True
                                End If
                            Case genmQueryListRule.genmQueryListRule_LessThan
                                Dim decValue As Decimal = Nothing
                                strRule2String = strRule2String.Trim
                                strFieldValue = strFieldValue.Trim
                                If Decimal.TryParse(strFieldValue, decValue) Then
                                    If decValue < CDec(strRule2String) Then
                                        blnRule2Matched = True
                                    End If
                                End If
                                decValue = Nothing
                            Case genmQueryListRule.genmQueryListRule_LessThanOrEqualTo
                                Dim decValue As Decimal = Nothing
                                strRule2String = strRule2String.Trim
                                strFieldValue = strFieldValue.Trim
                                If Decimal.TryParse(strFieldValue, decValue) Then
                                    If decValue <= CDec(strRule2String) Then
                                        blnRule2Matched = True
                                    End If
                                End If
                                decValue = Nothing
                            Case genmQueryListRule.genmQueryListRule_DoesNotBeginWith
                                If Not strFieldValue.StartsWith(strRule2String) Then
                                    blnRule2Matched = True
                                End If
                            Case genmQueryListRule.genmQueryListRule_DoesNotEndWith
                                If Not strFieldValue.EndsWith(strRule2String) Then
                                    blnRule2Matched = True
                                End If

                            Case genmQueryListRule.genmQueryListRule_IsNot
                                If strFieldValue <> strRule2String Then
                                    blnRule2Matched = True
                                End If
                        End Select
                    End If

                    ' AND applies only when rule 2 is active and the setting is AND; in every
                    ' other case either flag keeps the row. Because the flags accumulate across
                    ' columns, AND holds once each rule has matched some column of the row, not
                    ' necessarily the same one. For example, if rule 1 Contains "x" matches column
                    ' 2 and rule 2 Is "y" matches column 3, the row is kept when column 3 is
                    ' checked.
                    If blnRule2 AndAlso enmAndOr = genmQueryListAndOr.genmQueryListAndOr_AND Then
                        If blnRule1Matched Then
                            If blnRule2Matched Then
                                blnSkipRow = False
                            End If
                        End If
                    Else
                        ' With rule 2 inactive, blnRule2Matched is always False, so this reduces
                        ' to rule 1 alone.
                        If blnRule1Matched Then
                            blnSkipRow = False
                        ElseIf blnRule2Matched Then
                            blnSkipRow = False
                        End If
                    End If

                    ' Once the row matches stop checking it
                    If Not blnSkipRow Then
                        Exit For
                    End If

                Next

                ' A kept row is written at its compacted position. For example, if rows 2 and 4 of
                ' 5 are dropped, rows 1, 3 and 5 land at 1, 2 and 3, because lngRemovedRows is 0,
                ' 1 and 2 when each is copied.
                If blnSkipRow = False Then
                    Dim intRowDest As Integer = lngRowNum - lngRemovedRows
                    Dim intColCount As Integer = .Columns.Count
                    For lngCurrentCol = 1 To intColCount
                        If lngCurrentCol = 1 Then
                            ' Column 1 receives the new row number as text instead of the source
                            ' value, so the new list is numbered 1, 2, 3 without gaps.
                            objNewList.StoreValue(intRowDest, lngCurrentCol, CStr(intRowDest), False)
                        Else
                            Dim strFieldValue As String = String.Empty
                            .GetLookupValueRowColumn(lngRowNum, lngCurrentCol, strFieldValue)
                            ' Every other column is copied unchanged, including columns that were
                            ' not tested.
                            objNewList.StoreValue(intRowDest, lngCurrentCol, strFieldValue, False)
                            strFieldValue = Nothing
                        End If
                    Next
                    intRowDest = 0
                Else
                    ' A dropped row only raises the counter that shifts later kept rows up.
                    lngRemovedRows = lngRemovedRows + 1
                End If

            Next
        End With

        ' If the list is a new list then delete the old one first
        If blnCreateNewList Then
            ' Check to see if this is the same list. If it is then we set the Existing List's properties
            ' before we delete it
            If strListName = strNewList Then
                ' When the source list is being replaced, its Description, GUID and ListType are
                ' copied onto the new list before deletion. When a different list is replaced,
                ' none of its properties are carried over.
                objExistingList = mobjProject.LookupLists.LookupList(strNewList)
                objNewList.Description = objExistingList.Description
                objNewList.GUID = objExistingList.GUID
                objNewList.ListType = objExistingList.ListType
            End If
            ' Deletion happens after every row has been copied and directly before the add, so the
            ' name is free when AddLookupListByObject runs.
            mobjProject.LookupLists.DeleteLookupList(strNewList, True)
        End If

        ' Add the new list
        With mobjProject.LookupLists
            ' When no list had the target name, this add is the only change made to the project's
            ' lists.
            .AddLookupListByObject(objNewList, True)
        End With

ExitSub:
        ' On Error Resume Next keeps the cleanup steps from raising into ErrorHandler again.
        On Error Resume Next
        objOriginalList = Nothing
        objNewList = Nothing
        objExistingList = Nothing
        Exit Sub
ErrorHandler:
        ' Err.Number and Err.Description are copied first, so the values reported are those of the
        ' error that was raised.
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        ' MyPrintErr is called whether or not tracing is on.
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        ' Execution leaves through ExitSub, so a partly built list never replaces the old one.
        Resume ExitSub
    End Sub

    ''' <summary>
    ''' Reopens one named linked project, or every linked project, and passes each opened object to
    ''' Command_LinkedProject_Edit under its own name. Returns True after all queued links are
    ''' processed. Returns False under hub control in bot mode, or when it stops at the first name
    ''' that does not exist or cannot be opened; links already refreshed stay refreshed.
    ''' </summary>
    Public Function Execute_RefreshLink(ByRef objAction As CAction) As Boolean
        Dim blnContinue As Boolean = True
        Dim strName As String = String.Empty
        Dim blnAll As Boolean = False
        Dim objLinked As CLinkedProject = Nothing
        Dim blnOpenResult As Boolean = False

        On Error GoTo ErrorHandler

        With objAction.ExtProp

            ' Under hub control in bot mode the action returns False without recording an error;
            ' the properties are still read.
            If mobjSessionSettings.ControlledByHub AndAlso mobjSessionSettings.BotMode Then
                blnContinue = False
            End If

            If .PropertyExists("REFRESHLINKSNAME") Then
                strName = .Value("REFRESHLINKSNAME")
                strName = mobjCore.TranslateEntireString(strName)
            End If

            ' When REFRESHLINKSALL is True, the REFRESHLINKSNAME value read above is not used.
            If .PropertyExists("REFRESHLINKSALL") Then
                blnAll = .Value("REFRESHLINKSALL")
            End If

        End With

        If blnContinue Then
            ' If refresh all is true we add every name to the queue
            Dim tmpList As New List(Of String)
            ' Names are copied into tmpList first, so the loop below walks this copy rather than
            ' mobjProject.LinkedProjects itself.
            If blnAll Then
                For Each objLinked In mobjProject.LinkedProjects
                    tmpList.Add(objLinked.Name)
                Next
            Else
                ' The single name is queued as given, even when empty; the existence check below
                ' decides whether it can be refreshed.
                tmpList.Add(strName)
            End If

            ' Loop through each name in the queue and try to refresh it
            For Each strName In tmpList
                ' The status text comes from the language resource with ~#1 replaced by the
                ' current name. ExitFunction clears it again.
                mobjRunSettings.UpdateExecutionStatus(mobjLanguage.Lang("TARGET_NONE_REFRESHLINKS_EXECUTIONSTATUS_REFRESHING", genmLanguage.enmLanguageDefault).Replace("~#1", strName))

                ' Check to see if it exists
                If Not mobjProject.LinkedProjects.LinkedProjectExists(strName) Then
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.enmActionErrorTypeTargetValueError, MethodBase.GetCurrentMethod(), mobjLanguage.Lang("TARGET_NONE_REFRESHLINKS_WARNING_DOESNOTEXIST", genmLanguage.enmLanguageDefault), False)
                    GoTo ExitFunction
                End If

                ' Refresh the link
                objLinked = mobjProject.LinkedProjects.LinkedProject(strName)
                ' Only a project that opened is passed to Command_LinkedProject_Edit. CloseProject
                ' is called in both branches.
                blnOpenResult = objLinked.OpenProject()
                If blnOpenResult Then
                    mobjProject.Command_LinkedProject_Edit(objLinked.Name, objLinked)
                    objLinked.CloseProject()
                Else
                    ' The error text names the link's Path rather than its name.
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.enmActionErrorTypeTargetValueError, MethodBase.GetCurrentMethod(), mobjLanguage.Lang("TARGET_NONE_REFRESHLINKS_ERROR_COULDNOTREFRESH", genmLanguage.enmLanguageDefault).Replace("~#1", objLinked.Path), False)
                    objLinked.CloseProject()
                    GoTo ExitFunction
                End If
            Next

            ' Reached when the loop finishes without a GoTo ExitFunction; the earlier exits skip
            ' it and keep the default False.
            Execute_RefreshLink = True
        End If

ExitFunction:
        On Error Resume Next
        ' The status line is cleared on every path that reaches ExitFunction.
        mobjRunSettings.UpdateExecutionStatus("")
        Exit Function
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        ' Resume Next continues with the statement after the one that raised, not at ExitFunction.
        ' After a logged error the loop carries on, and the function can still return True.
        Resume Next
    End Function

#End Region

End Class
