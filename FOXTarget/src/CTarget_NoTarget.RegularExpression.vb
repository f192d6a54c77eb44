' Runs three lookup-list and text actions: a regular-expression match or replace whose result goes
' to a variable or a new lookup list, removal of duplicate rows from a lookup list, and renaming a
' lookup list. Each method reads its parameters from the action's ExtProp, translates tokens in
' most of them, and validates them before doing any work. Failures are reported through
' mobjRunSettings.Error_Action and, when tracing is on, through mobjDiag. Control always leaves
' through an Exit_Sub label for cleanup, with Err_Handler handling runtime errors. Lists are never
' edited in place: a new CLookupList is built, then the old one is deleted and the new one added
' through mobjProject.LookupLists.
#Region "Imports"
Imports FOXCollection.modCollection
Imports FOXConstants.modConstants
Imports FOXCore
Imports FOXCore.modCore
Imports FOXDiag.modDiag
Imports FOXEncryption.modEncryption
Imports FOXEncryptionHelper.modEncryptionHelper
Imports FOXEncrypt.modEncrypt
Imports FOXEnum
Imports FOXEnum.modEnum
Imports FOXLanguage
Imports FOXLanguage.modLanguage
Imports FOXProject
Imports FOXProject.modProject
Imports FOXTimer.modTimer
Imports FOXTokens
Imports FOXTokens.modTokens
Imports FOXWin32.modWin32
Imports System.Data
Imports System.Net.Mail
Imports FOXTargetTech.modTech
Imports FOXBrowser.modBrowser
Imports FOXTechUIA
Imports System.Windows.Forms
Imports FOXTechSAP.modSAP
Imports FOXTechPDF
Imports FOXTechImages
Imports FOXSendInput.modMouseAndKeyboardHook
Imports System.Threading
Imports MibeVik.modExcel
Imports System.Math
Imports System.Text
Imports Newtonsoft.Json
Imports System.Text.RegularExpressions
Imports LandeZa
Imports Newtonsoft.Json.Linq
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.ComponentModel
Imports FOXTechSlack.modSlack
Imports IxsaZo.modNWC
Imports GalvaTor.modEmail
Imports FOXTechSlackAPI.modSlackAPI
Imports PdfSharp
Imports PdfSharp.Pdf
Imports PdfSharp.Drawing

#End Region

Partial Public Class CTarget_NoTarget
    Implements IDisposable

#Region "Hidden Declarations"

#Region "Subs and Functions"

    'Locally scoped variables
    'an event that fires when there is an update that can be communicated to an external source

#Region "Files"

#Region "Regular Expression"
    ''' <summary>
    ''' Runs Regex.Matches once on the translated value and expression, then picks, counts or joins
    ''' those matches, or runs Regex.Replace, and stores the text in a variable or builds a table of
    ''' every match for a lookup list. Only the match-all sub-method can fill a list.
    ''' </summary>
    Public Sub Execute_RegularExpression(ByRef objAction As CAction)
        'INPUT:         ByRef objAction As Action object
        'OUTPUT:        None
        'PURPOSE:       Loads properties from action record and executes function


        'Performance Optimizations
        With objAction


            'DECLARATIONS-------------------------------
            Dim strRegularExpressionValue As String
            Dim strRegularExpressionExpression As String
            Dim enmRegularExpressionMethod As genmRegularExpressionMethod
            Dim enmRegularExpressionMethodSub As genmRegularExpressionMethodSub
            Dim strRegularExpressionMethodSubSpecific As String
            Dim strRegularExpressionReplaceWith As String
            Dim enmRegularExpressionSaveTo As genmRegularExpressionSaveTo
            Dim strRegularExpressionSaveTo As String
            Dim blnRegularExpressionListOverwrite As Boolean
            Dim strResult As String 'result
            Dim objMatches As System.Text.RegularExpressions.MatchCollection
            Dim strMatch As String
            Dim lngMatchNbr As Integer
            'BEGIN ROUTINE------------------------------
            strRegularExpressionValue = String.Empty
            strRegularExpressionExpression = String.Empty
            ' New on an enum type yields its zero member, so a missing method, sub-method or
            ' save-to property falls back to whatever member has the value zero.
            enmRegularExpressionMethod = New genmRegularExpressionMethod
            enmRegularExpressionMethodSub = New genmRegularExpressionMethodSub
            strRegularExpressionMethodSubSpecific = String.Empty
            strRegularExpressionReplaceWith = String.Empty
            enmRegularExpressionSaveTo = New genmRegularExpressionSaveTo
            strRegularExpressionSaveTo = String.Empty
            blnRegularExpressionListOverwrite = False
            strResult = String.Empty 'result
            objMatches = Nothing
            strMatch = String.Empty
            lngMatchNbr = 0

            'Error check
On Error GoTo Err_Handler

            'Set mouse icon to busy
            Cursor.Current = Cursors.WaitCursor
            ' DoEvents lets the message loop run so the wait cursor shows before the regex work
            ' starts.
            Application.DoEvents()

            ' Load the parameters into local variables
            With .ExtProp

                ' The value, sub-specific number, expression and replace-with text are
                ' token-translated here, before any check or regex call. The save-to name is
                ' translated later, and by a different engine depending on the destination.
                If .PropertyExists("REGULAREXPRESSIONVALUE") Then
                    strRegularExpressionValue = CStr(.Value("REGULAREXPRESSIONVALUE"))
                    'Translate
                    strRegularExpressionValue = mobjEngine_Tokens.TranslateEntireString(strRegularExpressionValue)
                End If

                If .PropertyExists("REGULAREXPRESSIONMETHOD") Then
                    enmRegularExpressionMethod = DirectCast(.Value("REGULAREXPRESSIONMETHOD"), genmRegularExpressionMethod)
                End If


                If .PropertyExists("REGULAREXPRESSIONMETHODSUB") Then
                    enmRegularExpressionMethodSub = DirectCast(.Value("REGULAREXPRESSIONMETHODSUB"), genmRegularExpressionMethodSub)
                End If

                If .PropertyExists("REGULAREXPRESSIONMETHODSUBSPECIFIC") Then
                    strRegularExpressionMethodSubSpecific = CStr(.Value("REGULAREXPRESSIONMETHODSUBSPECIFIC"))
                    'Translate
                    strRegularExpressionMethodSubSpecific = mobjEngine_Tokens.TranslateEntireString(strRegularExpressionMethodSubSpecific)
                End If

                If .PropertyExists("REGULAREXPRESSIONEXPRESSION") Then
                    strRegularExpressionExpression = CStr(.Value("REGULAREXPRESSIONEXPRESSION"))
                    'Translate
                    strRegularExpressionExpression = mobjEngine_Tokens.TranslateEntireString(strRegularExpressionExpression)
                End If

                If .PropertyExists("REGULAREXPRESSIONREPLACEWITH") Then
                    strRegularExpressionReplaceWith = CStr(.Value("REGULAREXPRESSIONREPLACEWITH"))
                    'Translate
                    strRegularExpressionReplaceWith = mobjEngine_Tokens.TranslateEntireString(strRegularExpressionReplaceWith)
                End If

                If .PropertyExists("REGULAREXPRESSIONSAVETO") Then
                    enmRegularExpressionSaveTo = DirectCast(.Value("REGULAREXPRESSIONSAVETO"), genmRegularExpressionSaveTo)
                End If

                If .PropertyExists("REGULAREXPRESSIONSAVETOSTRING") Then
                    strRegularExpressionSaveTo = CStr(.Value("REGULAREXPRESSIONSAVETOSTRING"))
                End If

                If .PropertyExists("REGULAREXPRESSIONLISTOVERWRITE") Then
                    blnRegularExpressionListOverwrite = CBool(.Value("REGULAREXPRESSIONLISTOVERWRITE"))
                End If

            End With

            'validations start
            If strRegularExpressionValue.ToString = "" Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                    'Set the error message
                    mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), , "The value field is empty.")
                End If

                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod, mobjLanguage.Lang("ERRMSG_ACTION_REGULAREXPRESSION_VALUE"))
                GoTo Exit_Sub
            ElseIf strRegularExpressionExpression.ToString = "" Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                    'Set the error message
                    mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), , "The expression field is empty.")
                End If

                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod, mobjLanguage.Lang("ERRMSG_ACTION_REGULAREXPRESSION_EXPRESSION"))
                GoTo Exit_Sub
            ElseIf strRegularExpressionSaveTo.ToString = "" Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                    'Set the error message
                    mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), , "The save to field is empty.")
                End If

                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod, mobjLanguage.Lang("ERRMSG_ACTION_REGULAREXPRESSION_SAVETO"))
                GoTo Exit_Sub
            End If

            ' A match number is needed only for the Match method with the value-number sub-method.
            ' It must parse as an Integer and be at least 1: "abc" fails the parse, "0" fails the
            ' range check, "2" passes. The upper bound is left to the match step, once the match
            ' count is known.
            If enmRegularExpressionMethod = genmRegularExpressionMethod.genmRegularExpressionMethodMatch Then
                'Arrived here means an element is selected
                If enmRegularExpressionMethodSub = genmRegularExpressionMethodSub.genmRegularExpressionMethodSubValueNumber Then
                    If strRegularExpressionMethodSubSpecific.ToString <> "" Then
                        If Not Integer.TryParse(strRegularExpressionMethodSubSpecific, lngMatchNbr) Then
                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                                'Set the error message
                                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), , "The match number field is invalid.")
                            End If

                            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod, mobjLanguage.Lang("ERRMSG_ACTION_REGULAREXPRESSION_MATCHNBRNOTNUMERIC"))
                            GoTo Exit_Sub
                        ElseIf lngMatchNbr < 1 Then
                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                                'Set the error message
                                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), , "The match number field is invalid.")
                            End If

                            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod, mobjLanguage.Lang("ERRMSG_ACTION_REGULAREXPRESSION_MATCHNBRNOTNUMERIC"))
                            GoTo Exit_Sub
                        End If
                    Else
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                            'Set the error message
                            mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), , "The match number field is empty.")
                        End If
                        'number selected but no number set
                        mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod, mobjLanguage.Lang("ERRMSG_ACTION_REGULAREXPRESSION_MATCHNBREMPTY"))
                        GoTo Exit_Sub
                    End If
                End If
            End If
            'validations end

            'actions start
            objMatches = Regex.Matches(strRegularExpressionValue, strRegularExpressionExpression)

            'methods
            Select Case enmRegularExpressionMethod
                Case genmRegularExpressionMethod.genmRegularExpressionMethodMatch
                    Select Case enmRegularExpressionMethodSub
                        ' Match-all builds text only when the destination is a variable. It joins
                        ' each match's whole-match capture with ", ": value "a1b22" with pattern
                        ' "\d+" gives "1, 22". For list destinations the table is built later from
                        ' objMatches.
                        Case genmRegularExpressionMethodSub.genmRegularExpressionMethodSubListAll
                            If objMatches.Count > 0 Then
                                If enmRegularExpressionSaveTo = genmRegularExpressionSaveTo.genmRegularExpressionSaveToVariable Then
                                    For Each objMatch As System.Text.RegularExpressions.Match In objMatches
                                        For Each objCapture As System.Text.RegularExpressions.Capture In objMatch.Captures
                                            If strResult = "" Then
                                                strResult = objCapture.Value
                                            Else
                                                strResult = strResult & ", " & objCapture.Value
                                            End If
                                        Next
                                    Next
                                End If
                            End If
                        ' With no matches, First and Last leave the result empty, and the empty
                        ' text is still saved.
                        Case genmRegularExpressionMethodSub.genmRegularExpressionMethodSubFirst
                            If objMatches.Count > 0 Then
                                strResult = objMatches(0).Value
                            End If
                        Case genmRegularExpressionMethodSub.genmRegularExpressionMethodSubLast
                            If objMatches.Count > 0 Then
                                strResult = objMatches(objMatches.Count - 1).Value
                            End If
                        ' Count is saved as text, "0" when nothing matches.
                        Case genmRegularExpressionMethodSub.genmRegularExpressionMethodSubCount
                            strResult = objMatches.Count.ToString
                        Case genmRegularExpressionMethodSub.genmRegularExpressionMethodSubValueNumber
                            ' The number is one-based: "3" with five matches reads objMatches(2),
                            ' the third match. A number above the match count leaves the result
                            ' empty and raises no error.
                            If CInt(strRegularExpressionMethodSubSpecific) <= objMatches.Count AndAlso CInt(strRegularExpressionMethodSubSpecific) > 0 Then
                                strResult = objMatches(CInt(strRegularExpressionMethodSubSpecific) - 1).Value
                            End If
                        ' Reached for a sub-method value outside the five handled. It stops before
                        ' anything is saved.
                        Case Else 'if no method chosen
                            'Set the error message
                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                                'Set the error message
                                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), , "Unknown match method.")
                            End If

                            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod, mobjLanguage.Lang("ERRMSG_ACTION_REGULAREXPRESSION_UNKNOWNMATCHMETHOD"))
                            GoTo Exit_Sub
                    End Select
                Case genmRegularExpressionMethod.genmRegularExpressionMethodReplace
                    ' The replacement text follows .NET substitution syntax: value "ab12", pattern
                    ' "(\d)" and replace-with "[$1]" give "ab[1][2]". The earlier match collection
                    ' is not used here.
                    strResult = Regex.Replace(strRegularExpressionValue, strRegularExpressionExpression, strRegularExpressionReplaceWith)
            End Select


            'save result
            If enmRegularExpressionSaveTo = genmRegularExpressionSaveTo.genmRegularExpressionSaveToVariable Then
                Dim strList As String = String.Empty
                strList = strRegularExpressionSaveTo
                'Translate
                strList = mobjCore.TranslateEntireString(strList).Trim

                If Not mobjVariables.VariableExists(strList) Then
                    '"The specified variable does not exist."
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeVariableNotFound, MethodBase.GetCurrentMethod, strList)
                Else
                    mobjVariables.SetVariableValue(strList, strResult, True)
                End If

            ElseIf enmRegularExpressionSaveTo = genmRegularExpressionSaveTo.genmRegularExpressionSaveToList OrElse enmRegularExpressionSaveTo = genmRegularExpressionSaveTo.genmRegularExpressionSaveToListColumn OrElse enmRegularExpressionSaveTo = genmRegularExpressionSaveTo.genmRegularExpressionSaveToListRow Then

                If enmRegularExpressionMethodSub = genmRegularExpressionMethodSub.genmRegularExpressionMethodSubListAll Then
                    'Translate
                    strRegularExpressionSaveTo = mobjEngine_Tokens.TranslateEntireString(strRegularExpressionSaveTo, False)
                    ' The list name is checked again after translation, because translation can
                    ' turn a non-empty setting into an empty name.
                    If strRegularExpressionSaveTo = String.Empty Then
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                            'Set the error message
                            mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), , "Invalid list.")
                        End If

                        mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod, mobjLanguage.Lang("ERRMSG_ACTION_REGULAREXPRESSION_INVALIDLIST"))
                        GoTo Exit_Sub
                    End If

                    'create data table object
                    Dim objDataTable As New DataTable
                    Dim lngLoopCol As Integer
                    Dim lngLoopRow As Integer
                    Dim lngLoopGroup As Integer
                    Dim lngTotalNbrOfInfoColumns As Integer = 4
                    Dim objColumn As DataColumn
                    Dim objRow As DataRow

                    'create the table
                    'create data columns


                    'add the group columns
                    For lngLoopCol = 1 To (lngTotalNbrOfInfoColumns + (New Regex(strRegularExpressionExpression).GetGroupNumbers().Length - 1))
                        objColumn = New DataColumn
                        If lngLoopCol = 1 Then
                            'this is column 1, we always have item name value
                            objColumn.ColumnName = mobjLanguage.Lang("EXECUTE_REGULAREXPRESSION_LIST_VALUE")
                        ElseIf lngLoopCol = 2 Then
                            objColumn.ColumnName = mobjLanguage.Lang("EXECUTE_REGULAREXPRESSION_LIST_STARTAT")
                        ElseIf lngLoopCol = 3 Then
                            objColumn.ColumnName = mobjLanguage.Lang("EXECUTE_REGULAREXPRESSION_LIST_LENGTH")
                        ElseIf lngLoopCol = 4 Then
                            objColumn.ColumnName = mobjLanguage.Lang("EXECUTE_REGULAREXPRESSION_LIST_ENDAT")
                        Else
                            ' Group columns take the localized group label plus their group
                            ' number, starting at 1 for the fifth column.
                            objColumn.ColumnName = mobjLanguage.Lang("EXECUTE_REGULAREXPRESSION_LIST_GROUP") & " " & lngLoopCol - lngTotalNbrOfInfoColumns
                        End If
                        objDataTable.Columns.Add(objColumn)
                    Next

                    ' The total match count is kept for progress messages and for the
                    ' records-ready event, as the "of" figure.
                    Dim lngLowRecord As Integer = objMatches.Count
                    lngLoopRow = 1
                    For lngLoopRow = 1 To objMatches.Count
                        'Functional loop to combine values
                        'add new row and assign values
                        objRow = objDataTable.NewRow

                        'assign values
                        For lngLoopCol = 1 To lngTotalNbrOfInfoColumns + (objMatches(lngLoopRow - 1).Groups.Count - 1)

                            'get the values
                            If lngLoopCol = 1 Then
                                strMatch = objMatches(lngLoopRow - 1).Value
                            ElseIf lngLoopCol = 2 Then
                                ' Index and Length are Integers stored into the String strMatch,
                                ' so they reach the row as text.
                                strMatch = objMatches(lngLoopRow - 1).Index
                            ElseIf lngLoopCol = 3 Then
                                strMatch = objMatches(lngLoopRow - 1).Length
                            ElseIf lngLoopCol = 4 Then
                                ' The end is exclusive and zero-based: match "12-x" found at index
                                ' 3 with length 4 gives 7.
                                strMatch = objMatches(lngLoopRow - 1).Index + objMatches(lngLoopRow - 1).Length
                            Else
                                ' If a match reports more groups than the table has columns, the
                                ' missing group column is added before writing, so the row index
                                ' below exists.
                                If lngLoopCol > objDataTable.Columns.Count Then
                                    'this doesn't exist, the first row processed has the most groups
                                    objColumn = New DataColumn
                                    objColumn.ColumnName = mobjLanguage.Lang("EXECUTE_REGULAREXPRESSION_LIST_GROUP") & " " & lngLoopCol - lngTotalNbrOfInfoColumns
                                    objDataTable.Columns.Add(objColumn)
                                    objColumn = Nothing
                                End If

                                ' Column 5 maps to group 1, column 6 to group 2, and so on. An
                                ' optional group that took no part in the match gives empty text.
                                strMatch = objMatches(lngLoopRow - 1).Groups(lngLoopCol - lngTotalNbrOfInfoColumns).Value
                            End If

                            'assign to row
                            objRow(lngLoopCol - 1) = strMatch
                        Next

                        'add row
                        objDataTable.Rows.Add(objRow)
                        objRow = Nothing

                        'update the execution status
                        If mobjRunSettings IsNot Nothing Then
                            ' If mobjLanguage is Nothing, the language engine held by mobjDiag is
                            ' used for the progress message.
                            If mobjLanguage Is Nothing Then
                                mobjLanguage = mobjDiag.LanguageEngine
                            End If
                            mobjRunSettings.UpdateExecutionStatus(mobjLanguage.Lang("IMPORTTEMPLATE_PREPARINGRECORD") & ": " & lngLoopRow.ToString & " " & mobjLanguage.Lang("IMPORTTEMPLATE_OF") & " " & lngLowRecord)
                        End If

                        'update record count via messaging in order to keep track of progress
                        RaiseEvent UpdateRecordsReady(lngLowRecord, lngLoopRow)

                        ' A cancel request drops the partly built table and leaves before any list
                        ' is created.
                        If mblnCancelLoad Then
                            objDataTable.Clear()
                            objDataTable = Nothing
                            GoTo Exit_Sub
                        End If

                        'Allow monitor to be hidden
                        'Allow for events
                        If mobjRunSettings IsNot Nothing Then
                            'let the CPU run
                            Application.DoEvents()

                            ' Any run state other than running or paused, or a click on the break
                            ' button, ends the loop. Leaving here goes to Exit_Sub, so no list is
                            ' saved.
                            If (mobjRunSettings.RunState <> genmRunState.genmRunStateRunning AndAlso mobjRunSettings.RunState <> genmRunState.genmRunStatePaused) OrElse mobjRunSettings.BreakButtonClicked Then
                                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "ABORT: Record Processing Halted by User")
                                End If
                                GoTo Exit_Sub
                            End If
                        End If
                    Next

                    'save list
                    If Not mobjProject.LookupLists.CreateAndAddLookupList(objDataTable, strRegularExpressionSaveTo, blnRegularExpressionListOverwrite) Then
                        'Set the error message
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                            'Set the error message
                            mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), , "Failed to import the data to the list")
                        End If

                        mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod, mobjLanguage.Lang("ERRMSG_ACTION_REGULAREXPRESSION_FAILEDLISTIMPORT"))
                    Else
                        objDataTable = Nothing
                    End If
                End If
            End If

' Every path ends here, including validation failures, cancels and aborts.
Exit_Sub:
            'Cleanup
On Error Resume Next
            ' Resume Next error handling during cleanup keeps a failing cleanup step from
            ' re-entering Err_Handler.
            objMatches = Nothing

            'cleanup
            mobjRunSettings.UpdateExecutionStatus("")
            'set mouse icon to default
            Cursor.Current = Cursors.Default

            Exit Sub

Err_Handler:
            'Set the error message
            Dim ERR_NUMBER As Integer = Err.Number
            Dim ERR_DESC As String = Err.Description
            'Set the error message
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                'Set the error message
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), ERR_NUMBER, ERR_DESC)
            End If

            MyPrintErr(MethodBase.GetCurrentMethod(), ERR_NUMBER, ERR_DESC)
            ' Resume Next continues at the statement after the one that failed, so later steps
            ' still run with whatever values were set.
            Resume Next

        End With
    End Sub


#End Region

#Region "Remove List Duplicates"

    ''' <summary>
    ''' Rebuilds a lookup list keeping only the first row for each distinct key. The key is built
    ''' from every column except the first, or from one named column, and the kept rows are
    ''' renumbered in the first column.
    ''' </summary>
    Public Sub Execute_RemoveListDuplicates(ByRef objAction As CAction)

        'PURPOSE:    Removes duplicates from a specified list based on a specific column or across all columns

        'DECLARATIONS------------------------
        Dim strList As String
        Dim lngLoopRow As Integer
        Dim lngLoopCol As Integer
        Dim enmColumnOption As genmRemoveListDuplicatesColumn
        Dim strCheckColumn As String
        Dim strCompositeSeparatorGuid As String
        Dim strCompositeString As String
        Dim objOriginalLookupList As CLookupList
        Dim objNewLookupList As CLookupList
        Dim lstStrings As List(Of String)

        'Cache values for optimal performance
        With objAction
            'BEGIN ROUTINE--------------

            'Set method level variables
            strList = String.Empty
            ' By default all columns form the key, so only rows that match in every compared
            ' column count as duplicates.
            enmColumnOption = genmRemoveListDuplicatesColumn.genmRemoveListDuplicatesColumnsAll
            strCheckColumn = String.Empty
            ' This marker goes around each value in the key so that different splits of the same
            ' text produce different keys.
            strCompositeSeparatorGuid = "{SEPARATOR}"
            objOriginalLookupList = Nothing
            objNewLookupList = Nothing
            lstStrings = New List(Of String)

            'Error check
On Error GoTo Err_Handler

            'Load the parameters into local variables
            With .ExtProp

                'Load the parameters into local variables
                'The list to check
                If .PropertyExists("REMOVELISTDUPLICATES_LIST") Then
                    ' The list name is translated by mobjCore and trimmed. The column name below
                    ' is handled the same way.
                    strList = CStr(.Value("REMOVELISTDUPLICATES_LIST"))
                    'Translate
                    strList = mobjCore.TranslateEntireString(strList).Trim
                End If

                'Load the column option
                If .PropertyExists("REMOVELISTDUPLICATES_COLUMN") Then
                    enmColumnOption = DirectCast(.Value("REMOVELISTDUPLICATES_COLUMN"), genmRemoveListDuplicatesColumn)
                End If

                'The column to check if the column option is chosen
                If .PropertyExists("REMOVELISTDUPLICATES_COLUMNSTRING") Then
                    strCheckColumn = CStr(.Value("REMOVELISTDUPLICATES_COLUMNSTRING"))
                    'Translate
                    strCheckColumn = mobjCore.TranslateEntireString(strCheckColumn).Trim
                End If

            End With

            'Check if list exists
            If mobjProject.LookupLists.LookupListExists(strList) Then
                objOriginalLookupList = mobjProject.LookupLists.LookupList(strList)
            Else
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeListNotFound, MethodBase.GetCurrentMethod, "The specified list """ & strList & """ does not exist.")
                GoTo Exit_Sub
            End If

            'Check if column exists if applicable
            If enmColumnOption = genmRemoveListDuplicatesColumn.genmRemoveListDuplicatesColumnsColumn Then
                If strCheckColumn = "" Then
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                        'Set the error message
                        mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), , "The column field is empty")
                    End If

                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeInvalidParameter, MethodBase.GetCurrentMethod, "The column field is empty.")
                    GoTo Exit_Sub
                Else
                    If objOriginalLookupList.Columns.LookupListColExists(strCheckColumn) Then
                        If strCheckColumn = "Item No" Then
                            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeListNotFound, MethodBase.GetCurrentMethod, "You cannot remove duplicates based on the Item No column.")
                            GoTo Exit_Sub
                        End If
                    Else
                        mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeListNotFound, MethodBase.GetCurrentMethod, "The specified column does not exist.")
                        GoTo Exit_Sub
                    End If
                End If
            End If

            'Define our new lookup list
            objNewLookupList = New CLookupList
            With objNewLookupList
                .Name = objOriginalLookupList.Name
                .Description = objOriginalLookupList.Description
                .GUID = objOriginalLookupList.GUID
                .ListType = objOriginalLookupList.ListType
                'Copy columns
                .Columns.CopyFromLookupListCols(objOriginalLookupList.Columns)
            End With

            'Initialize our recordset
            objNewLookupList.InitializeRecordset()

            With objOriginalLookupList
                ' Rows and columns are one-based. Column 1 is never part of the key, because the
                ' key loop starts at column 2.
                For lngLoopRow = 1 To .RowCount
                    Dim strCompositeSearchString As String = String.Empty
                    For lngLoopCol = 2 To .Columns.Count
                        ' OrElse short-circuits, so GetColumnByName runs only in single-column
                        ' mode. There it runs once for each cell visited.
                        If enmColumnOption = genmRemoveListDuplicatesColumn.genmRemoveListDuplicatesColumnsAll OrElse lngLoopCol = .Columns.GetColumnByName(strCheckColumn).ColumnOrder Then
                            Dim strTempValue As String = String.Empty
                            .GetLookupValueRowColumn(lngLoopRow, lngLoopCol, strTempValue)
                            ' Values "A" and "B" build "A{SEPARATOR}" and then
                            ' "A{SEPARATOR}{SEPARATOR}B{SEPARATOR}". A single-column key is just
                            ' the value plus one marker.
                            If strCompositeSearchString = String.Empty Then
                                strCompositeSearchString = strTempValue & strCompositeSeparatorGuid
                            Else
                                strCompositeSearchString &= strCompositeSeparatorGuid & strTempValue & strCompositeSeparatorGuid
                            End If
                            strTempValue = Nothing
                        End If
                    Next
                    ' Keys are compared in row order, so the first row with a key is kept and
                    ' later rows with that key are dropped. Rows with keys X, Y, X become rows 1
                    ' and 2 of the new list.
                    If Not lstStrings.Contains(strCompositeSearchString) Then
                        lstStrings.Add(strCompositeSearchString)
                        ' The number of kept rows so far becomes both the new row index and the
                        ' new value in column 1, so item numbers run 1 to n with no gaps.
                        Dim lngNewItemNo As Integer = lstStrings.Count
                        For lngLoopCol = 1 To .Columns.Count
                            If lngLoopCol = 1 Then
                                objNewLookupList.StoreValue(lstStrings.Count, lngLoopCol, lngNewItemNo, False)
                            Else
                                Dim strOldValue As String = String.Empty
                                .GetLookupValueRowColumn(lngLoopRow, lngLoopCol, strOldValue)
                                ' Columns 2 onward are copied unchanged from the kept source row.
                                objNewLookupList.StoreValue(lstStrings.Count, lngLoopCol, strOldValue, False)
                                strOldValue = Nothing
                            End If
                        Next
                        lngNewItemNo = 0
                    End If
                    strCompositeSearchString = Nothing
                Next
            End With

            'Delete old list
            mobjProject.LookupLists.DeleteLookupList(strList, True)

            'Add the list
            With mobjProject.LookupLists
                .AddLookupListByObject(objNewLookupList, True)
            End With

Exit_Sub:
            'Cleanup
On Error Resume Next
            objOriginalLookupList = Nothing
            objNewLookupList = Nothing
            lstStrings = Nothing

            Exit Sub

Err_Handler:
            'Set the error message
            Dim ERR_NUMBER As Integer = Err.Number
            Dim ERR_DESC As String = Err.Description
            'Set the error message
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                'Set the error message
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), ERR_NUMBER, ERR_DESC)
            End If

            MyPrintErr(MethodBase.GetCurrentMethod(), ERR_NUMBER, ERR_DESC)
            ' Execution leaves through Exit_Sub, so a partly built list never replaces the old one.
            Resume Exit_Sub

        End With
    End Sub

    ''' <summary>
    ''' Copies an existing lookup list under a new name, deletes the original, and adds the copy. An
    ''' existing list with the new name is either an error or deleted first, depending on the
    ''' replace flag.
    ''' </summary>
    Public Sub Execute_RenameList(ByRef objAction As CAction)
        'PURPOSE:    Renames a lookup list

        'DECLARATIONS------------------------
        Dim strList As String
        Dim strNewName As String
        Dim objOldLookupList As CLookupList
        Dim objNewLookupList As CLookupList
        Dim blnReplace As Boolean

        'Cache values for optimal performance
        With objAction
            'BEGIN ROUTINE--------------
            'Set method level variables
            strList = String.Empty
            strNewName = String.Empty
            objOldLookupList = Nothing
            objNewLookupList = Nothing
            blnReplace = False

            'Error check
On Error GoTo Err_Handler

            'Load properties
            If .ActionType <> genmActionType.genmActionTypeRenameList Then
                GoTo Exit_Sub
            End If

            'Load the parameters into local variables
            With .ExtProp

                'Load the parameters into local variables
                'The list to rename
                If .PropertyExists("RENAMELISTLIST") Then
                    strList = CStr(.Value("RENAMELISTLIST"))
                    'Translate
                    strList = mobjCore.TranslateEntireString(strList).Trim
                End If

                'Load the new name
                If .PropertyExists("RENAMELISTNEWNAME") Then
                    ' The new name is translated but not trimmed, while the source name is both
                    ' translated and trimmed.
                    strNewName = CStr(.Value("RENAMELISTNEWNAME"))
                    'Translate
                    strNewName = mobjCore.TranslateEntireString(strNewName)
                End If

                'Replace if the list name already exists?
                If .PropertyExists("RENAMELISTREPLACE") Then
                    blnReplace = CBool(.Value("RENAMELISTREPLACE"))
                End If

            End With

            'Check if list exists
            If mobjProject.LookupLists.LookupListExists(strList) Then
                objOldLookupList = mobjProject.LookupLists.LookupList(strList)
            Else
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeListNotFound, MethodBase.GetCurrentMethod, "The specified list """ & strList & """ does not exist.")
                GoTo Exit_Sub
            End If

            'Check if new name exists
            If strList = strNewName Then
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeListNotFound, MethodBase.GetCurrentMethod, "The new name """ & strNewName & """ is the same as the current list name.")
                GoTo Exit_Sub
            End If

            ' With the replace flag set, a list already using the new name is deleted before the
            ' copy is added.
            If mobjProject.LookupLists.LookupListExists(strNewName) Then
                'New name already exists
                If Not blnReplace Then
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeListNotFound, MethodBase.GetCurrentMethod, "A list with the name """ & strNewName & """ already exists.")
                    GoTo Exit_Sub
                Else
                    'Delete existing list
                    mobjProject.LookupLists.DeleteLookupList(strNewName, True)
                End If
            ElseIf strNewName = "" Then
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeListNotFound, MethodBase.GetCurrentMethod, "The new name is blank.")
                GoTo Exit_Sub
            End If

            'Define the new lookup list
            objNewLookupList = New CLookupList
            ' The copy is made before the old list is deleted. The new name is set on the copy
            ' only, so the lookup still removes the list under the old name.
            objNewLookupList.CopyFromLookupList(objOldLookupList)
            objNewLookupList.Name = strNewName

            'Add to lookup lists
            With mobjProject.LookupLists
                'Delete the current list
                .DeleteLookupList(strList, True)
                'Add the list
                .AddLookupListByObject(objNewLookupList, True)
            End With

Exit_Sub:
            'Cleanup
On Error Resume Next
            objOldLookupList = Nothing
            objNewLookupList = Nothing

            Exit Sub

Err_Handler:
            'Set the error message
            Dim ERR_NUMBER As Integer = Err.Number
            Dim ERR_DESC As String = Err.Description
            'Set the error message
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                'Set the error message
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), ERR_NUMBER, ERR_DESC)
            End If

            MyPrintErr(MethodBase.GetCurrentMethod(), ERR_NUMBER, ERR_DESC)
            ' Execution leaves through Exit_Sub, so a partly built list never replaces the old one.
            Resume Exit_Sub

        End With
    End Sub

#End Region

#End Region

#End Region

#End Region


End Class
