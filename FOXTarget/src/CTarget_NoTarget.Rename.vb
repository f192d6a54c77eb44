' Two action handlers of a partial target class rename items in the running project: a lookup list
' column and a variable. Each reads its parameters from the action's extended properties and
' translates tokens in them. Each then checks that the item exists and that the new name is
' usable, and reports any failure through the run settings' action error object before leaving. A
' column rename changes the column object and then rebuilds the list. A variable rename replaces
' the variable with a renamed copy. Unexpected runtime errors are traced, printed and recorded,
' then control resumes at a cleanup label.
Option Strict Off
Option Explicit On

Imports System.Reflection
Imports FOXCore.modGlobal
Imports FOXDiag.modDiag
Imports FOXEnum
Imports FOXEnum.modEnumeration
Imports FOXTokens.modGlobal

Partial Public Class CTarget_NoTarget : Implements IDisposable
    'The variables collection contains references to variable objects

#Region "CTarget - Actions"
#Region "Lookup Lists"
    ''' <summary>
    ''' Checks run in a fixed order: the list exists, a column is given, the column exists, it is
    ''' not "Item No", a new name is given, and that name is not already taken. For example, list
    ''' "Colors" with column "Shade" and new name "Tone" passes every check, so the column is
    ''' renamed and the list is rebuilt.
    ''' </summary>
    Public Sub Execute_RenameListColumn(ByRef objAction As FOXProject.CAction)

        ' Each value stays empty when its property is absent, so a missing column or new name is
        ' caught by the emptiness checks below.
        Dim strName As String = String.Empty
        Dim strColumnName As String = String.Empty
        Dim strNewColName As String = String.Empty
        Dim objLookupList As FOXCore.CLookupList = Nothing


        'Attempt to execute the current action
        On Error GoTo ErrorHandler


        ' All three values are trimmed after token translation, so surrounding spaces never reach
        ' the list or column lookups.
        With objAction.ExtProp

            If .PropertyExists("RENAMELISTCOLUMNLIST") Then
                strName = CStr(.Value("RENAMELISTCOLUMNLIST"))
                'Translate tokens in the entire string
                strName = mobjEngine_Tokens.TranslateEntireString(strName).Trim
            End If

            If .PropertyExists("RENAMELISTCOLUMNCOLUMN") Then
                strColumnName = CStr(.Value("RENAMELISTCOLUMNCOLUMN"))
                'Translate tokens in the entire string
                strColumnName = mobjEngine_Tokens.TranslateEntireString(strColumnName).Trim
            End If

            If .PropertyExists("RENAMELISTCOLUMNNEWNAME") Then
                strNewColName = CStr(.Value("RENAMELISTCOLUMNNEWNAME"))
                'Translate tokens in the entire string
                strNewColName = mobjEngine_Tokens.TranslateEntireString(strNewColName).Trim
            End If
        End With

        'Make sure the named list exists
        If mobjProject.LookupLists.LookupListExists(strName) Then
            objLookupList = mobjProject.LookupLists.LookupList(strName)
        Else
            ' A missing list is recorded as an action error, and the method leaves before any
            ' column is looked at.
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionError, MethodBase.GetCurrentMethod(), "The specified list """ & strName & """ does not exist.")
            Exit Sub
        End If

        With objLookupList
            ' The column is checked before the new name, so an empty column is reported first even
            ' when the new name is also empty.
            If strColumnName.ToString <> "" Then

                If .Columns.LookupListColExists(strColumnName) Then

                    ' The "Item No" column is refused; only a name exactly equal to that text
                    ' triggers this guard.
                    If strColumnName = "Item No" Then
                        mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionError,
                                                         MethodBase.GetCurrentMethod(),
                                                         "You cannot change the values in the Item No column.")
                        Exit Sub
                    End If
                Else
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionError,
                                                     MethodBase.GetCurrentMethod(),
                                                     "The specified column does not exist.")
                    Exit Sub
                End If

            Else
                ' Empty input fields are recorded as coding errors, whereas a missing list or
                ' column is recorded as an action error; the trace entry is written only when
                ' diagnostics exist and tracing is on.
                If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), , "The column field is empty")
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmCodingError,
                                                        MethodBase.GetCurrentMethod(),
                                                        "The column field is empty.")
                Exit Sub
            End If


            If strNewColName = "" Then
                If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), , "The new name field is empty")
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmCodingError,
                                                        MethodBase.GetCurrentMethod(),
                                                        "The new name field is empty.")
                Exit Sub
            Else
                ' Any existing column with the new name is refused, which also refuses renaming a
                ' column to its own current name.
                If .Columns.LookupListColExists(strNewColName) Then
                    If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), , "A column with the specified name already exist.")
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmCodingError,
                                                        MethodBase.GetCurrentMethod(),
                                                        "A column with the specified name already exist.")
                    Exit Sub
                End If
            End If

            'Get list column to rename
            Dim objColumn As FOXCore.CLookupListCol = .Columns.GetColumnByName(strColumnName)

            'Set the new name of the column
            objColumn.ColumnName = strNewColName

            'Rebuild the list with the renamed column
            If Not mobjProject.LookupLists.RebuildLookupList(strName) Then
                ' The column object already carries the new name when the rebuild is attempted, so
                ' this error is raised after that assignment has been made.
                If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), , "Failed to Rebuild the Lookup List after Renaming the Column")
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmCodingError,
                                                        MethodBase.GetCurrentMethod(),
                                                        "Failed to save changes to list.")
                Exit Sub
            End If
        End With

' Reached by falling through after a successful rename or through Resume from the handler; the
' early Exit Sub paths above leave without passing here.
ExitSub:
        ' Errors are suppressed here so that cleanup cannot jump back into the handler.
        On Error Resume Next
        objLookupList = Nothing

        Exit Sub
' The error number and description are captured first, before the trace and print calls run.
ErrorHandler:
        'An unexpected error occurred. Fill in error event arguments
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        ' Unexpected failures are recorded as action errors carrying the runtime description.
        mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionError,
                                                MethodBase.GetCurrentMethod(),
                                                strErrDesc)

        ' Resume ExitSub leaves the action through cleanup, so no later validation or rename
        ' step runs after an unexpected error.
        Resume ExitSub
    End Sub
#End Region
#Region "Variables"
    ''' <summary>
    ''' Renames a variable by copying it under the new name, deleting the source and adding the
    ''' copy. Work happens only when the action type is the rename-variable type; any other type
    ''' falls straight through to cleanup and does nothing.
    ''' </summary>
    Public Sub Execute_RenameVariable(ByRef objAction As FOXProject.CAction)

        ' With no replace property, the flag stays False, so a clash with an existing name is
        ' reported as an error.
        Dim strSrcVar As String = String.Empty
        Dim strTgtVar As String = String.Empty
        Dim objVariable As FOXCore.CVariable = Nothing
        Dim objVariable_Copy As FOXCore.CVariable = Nothing
        Dim boolReplaceIfNameExists As Boolean = False


        'Attempt to execute the current action
        On Error GoTo ErrorHandler


        Select Case objAction.ActionType

            Case genmActionTypes.gintACTION_RENAMEVARIABLE

                With objAction.ExtProp

                    If .PropertyExists("RENAMEVARIABLEVARIABLE") Then
                        ' Names are translated through the core object and are not trimmed, so
                        ' leading or trailing spaces remain part of the variable name.
                        strSrcVar = CStr(.Value("RENAMEVARIABLEVARIABLE"))
                        'Translate tokens in the entire string
                        strSrcVar = mobjCore.TranslateEntireString(strSrcVar)
                    End If

                    If .PropertyExists("RENAMEVARIABLENEWNAME") Then
                        strTgtVar = CStr(.Value("RENAMEVARIABLENEWNAME"))
                        'Translate tokens in the entire string
                        strTgtVar = mobjCore.TranslateEntireString(strTgtVar)
                    End If

                    If .PropertyExists("RENAMEVARIABLEREPLACE") Then
                        ' The stored value is converted with CBool; a value that cannot be
                        ' converted raises an error that the handler records.
                        boolReplaceIfNameExists = CBool(.Value("RENAMEVARIABLEREPLACE"))
                    End If
                End With

                'Make sure the source variable does exist
                If mobjVariables.VariableExists(strSrcVar) Then
                    'Get reference to the source variable
                    objVariable = mobjProject.Variables.VariableByName(strSrcVar)
                Else
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionError,
                                                       MethodBase.GetCurrentMethod(),
                                                       "The specified variable """ & strSrcVar & """ does not exist.")
                    Exit Sub
                End If

                'Make sure we are not trying to rename a variable to itself
                If strSrcVar = strTgtVar Then
                    ' The same-name check runs only after the source has been found; the
                    ' comparison is exact, so "Total" to "Total" is refused.
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionError,
                                                      MethodBase.GetCurrentMethod(),
                                                      "The new name """ & strTgtVar &
                                                      """ is the same as the current variable name.")
                    Exit Sub
                End If

                'If the variable name already exists then either raise an error
                'or over-write the other variable
                If mobjVariables.VariableExists(strTgtVar) Then
                    ' When the target exists and replace is False, the action fails; when replace
                    ' is True, the target is deleted before the copy is made.
                    If boolReplaceIfNameExists = False Then
                        mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionError,
                                                      MethodBase.GetCurrentMethod(),
                                                      "A variable with the name """ & strTgtVar &
                                                      """ already exists.")
                        Exit Sub
                    Else
                        'Delete the existing variable
                        Call mobjVariables.DeleteVariable(strTgtVar, True)
                    End If
                Else
                    'Check we trying to rename to a valid name
                    If strTgtVar = "" Then
                        ' A blank new name is checked only in this branch, that is, when no
                        ' variable already has that name.
                        mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionError,
                                                      MethodBase.GetCurrentMethod(),
                                                      "The new name is blank.")
                        Exit Sub
                    End If
                End If

                'Create our new variable 
                objVariable_Copy = New FOXCore.CVariable
                'Copy the variables properties
                objVariable_Copy.Copy(objVariable)
                'Change the name of the variable
                objVariable_Copy.Name = strTgtVar
                ' The copy already holds the source's properties, so the source can be deleted
                ' before the copy is added. For example, renaming "A" to "B" with replace on and
                ' "B" present deletes "B", copies "A" as "B", deletes "A", then adds the new "B".
                With mobjVariables
                    'Delete the source variable
                    .DeleteVariable(strSrcVar, True)
                    'Add in our new variable
                    .AddVariableByObject(objVariable_Copy, True)
                End With
        End Select



' Reached after a completed rename, after a non-rename action type, or through Resume from the
' handler.
ExitSub:
        ' Errors are suppressed so that clearing the references cannot re-enter the handler.
        On Error Resume Next
        objVariable = Nothing
        objVariable_Copy = Nothing

        Exit Sub
' The error number and description are read first, before the trace and print calls that follow.
ErrorHandler:
        'An unexpected error occurred. Fill in error event arguments
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        ' Any unexpected failure during lookup, delete, copy or add is recorded as an action error
        ' with the runtime description.
        mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionError,
                                                MethodBase.GetCurrentMethod(),
                                                strErrDesc)

        ' Resume ExitSub leaves the action through cleanup, so a failed delete or copy stops the
        ' remaining rename steps.
        Resume ExitSub
    End Sub
#End Region
#End Region
End Class
