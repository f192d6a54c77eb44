Imports System.Drawing.Imaging
Imports System.IO.Ports
Imports System.Reflection
Imports System.Windows.Forms
Imports FOXBrowser
Imports FOXCore
Imports FOXDIAG.GeneralEvents
Imports FOXEncryption
Imports FOXEncryptionHelper
Imports FOXEnum
Imports FOXLanguage
Imports FOXMouseHook
Imports FOXProject
Imports FOXSendInput

#Region "  C T A R G E T   "

Partial Public Class CTarget_NoTarget

#Region "      D E C L A R A T I O N S   "

   Implements IDisposable

#End Region

   'CREATECREDENTIAL
   ''' <summary>
   ''' Executes a CREATECREDENTIAL action.
   ''' </summary>
   ''' <param name="objAction">A reference to the action object being run.</param>
   Public Sub Execute_CreateCredential(ByRef objAction As FOXProject.CAction)
      '---------------------------------------------------------------------
      'Created: 2015/01/22
      '---------------------------------------------------------------------

      Dim objCredential As CCredential = Nothing
      Dim sName As String = String.Empty
      Dim sValue As String = String.Empty
      Dim objCredentialField As CCredential_Field = Nothing
      Dim intErrNumber As Integer
      Dim sErrDesc As String

      'default on error
      On Error GoTo EH

      ' Any other action type leaves without adding a credential and without setting an error.
      If objAction.ActionType <> FOXEnum.genmActionType.CREATECREDENTIAL Then GoTo Function_Exit

      '----------------------------------------------------------------
      'Process
      'Create a new Credential object which will hold all of the data
      objCredential = mobjProject.Credentials.CreateNewCredentialObject("")

      '----------------------------------------------------------------
      'Get all the data
      With objAction.ExtProp

         '----------------------------------------------------------
         'Get the Credential Name
         If .PropertyExists("CREDENTIALNAME") Then
            ' Name and username are translated. The password is stored untranslated.
            objCredential.Name = mobjCore.TranslateEntireString(.Value("CREDENTIALNAME"))
         End If

         '----------------------------------------------------------
         'Get the username
         If .PropertyExists("CREDENTIALUSERNAME") Then
            objCredential.Username = mobjCore.TranslateEntireString(.Value("CREDENTIALUSERNAME"))
         End If

         '----------------------------------------------------------
         'Get the password
         If .PropertyExists("CREDENTIALPASSWORD") Then
            'DO NOT TRANSLATE
            objCredential.Password = .Value("CREDENTIALPASSWORD")
         End If

         '----------------------------------------------------------
         'Get the 'Don't save' field
         If .PropertyExists("CREDENTIALDONTSAVE") Then
            objCredential.DontSave = .Value("CREDENTIALDONTSAVE")
         End If

         '------------------------------------------------------------------------
         'Get all the Credential Field values. Keep going until all fields are exhausted
         Dim intCount As Integer = 1
         ' Fields are read as numbered pairs from 1 upward. The first index missing either its
         ' name or its value ends the loop, so with pairs 1, 2 and 4 only 1 and 2 are added.
         Do

            'See if there's an item.....Assume that the value may be legitimately null
            If .PropertyExists("CREDENTIALFIELDNAME" & intCount) AndAlso .PropertyExists("CREDENTIALFIELDVALUE" & intCount) Then
               ' Field names and values are stored as given. Unlike the credential name and
               ' username, they are not translated.
               sName = .Value("CREDENTIALFIELDNAME" & intCount)
               sValue = .Value("CREDENTIALFIELDVALUE" & intCount)

               '---------------------------------------------------------------
               'Create a new Credential Field
               objCredentialField = New CCredential_Field(sName, sValue, "")

               '---------------------------------------------------------------
               'Add the Credential Field to the Credential
               objCredential.Fields.Add(objCredentialField.GUID, objCredentialField)

               'increment the Credential Field number
               intCount += 1
            Else
               'If we arent finding a Credential Field then we're run out, bail
               Exit Do
            End If
         Loop

      End With

      '----------------------------------------------------------------
      'Do some basic error checking
      If mobjProject.Credentials.ExistsByName(objCredential.Name) Then
         'If this Credential already exists, throw an error
         If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Credential """ & objCredential.Name & """ Already Exists!", 0, 0, True, genmTraceLineColor.NORMAL, True, False, -1)
         ' The duplicate check runs after all properties are read. On a duplicate, the new
         ' credential is dropped and the stored one is left unchanged.
         mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ERROR_ACTION, MethodBase.GetCurrentMethod, mobjLanguage.Lang("TARGET_NONE_CREATECREDENTIAL_ERROR_ALREADYEXISTS", genmLanguage.ENGLISH).Replace("~#1", objCredential.Name), False)
      Else
         'The Credential does not yet exist, add it and everything is good
         mobjProject.Credentials.AddCredentialByObject(objCredential)
      End If

Function_Exit:
      '----------------------------------------------------------------
      'clean up
      On Error Resume Next
      objCredential = Nothing
      objCredentialField = Nothing

      Exit Sub

EH:
      ' Take the number and description before calling anything else, so the logged values belong
      ' to the statement that failed.
      intErrNumber = Err.Number
      sErrDesc = Err.Description
      If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, intErrNumber, sErrDesc, 0, genmTraceLineColor.FORCE_RED, -1)
      FOXDiag.modDiag.MyPrintErr(MethodBase.GetCurrentMethod, intErrNumber, sErrDesc)
      ' Execution continues at the statement after the one that failed, so a runtime error is
      ' logged and the remaining steps still run.
      Resume Next

   End Sub


   ''' <summary>
   ''' Returns True when the list is created. It returns False for a missing action, for an existing
   ''' list without overwrite, or when CreateAndAddLookupList reports failure.
   ''' </summary>
   Public Function Execute_CreateList(ByRef objAction As FOXProject.CAction) As Boolean
      '-------------------------------------------------------------------------------
      'Created: 2015/07/19
      '
      '-------------------------------------------------------------------------------
      Dim sListName As String = String.Empty
      Dim blnOverwrite As Boolean = False
      Dim sColumnName As String = String.Empty
      Dim sException As String = String.Empty
      Dim intColCount As Integer = 0
      Dim objDT As DataTable = Nothing
      Dim intErrNumber As Integer
      Dim sErrDesc As String

      'setting setError = False ensures that if an error occured in the called function rather than in this function cause the error

      'Set the default on error
      On Error GoTo EH

      'default return value
      Execute_CreateList = False

      '------------------------------------------------------------------------
      'Ensure that action is not missing
      If objAction Is Nothing Then
         mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ERROR_ACTION, MethodBase.GetCurrentMethod, "Function argument has a value of NOTHING.", False)
         Execute_CreateList = False
         GoTo Function_Exit
      End If

      With objAction.ExtProp

         'get the name
         If .PropertyExists("LISTNAME") Then
            sListName = .Value("LISTNAME")

            'translate String -- Must remove Unicode character
            sListName = mobjEngine_Tokens.TranslateEntireString(sListName, False, False).Trim
         End If

         'get the overwrite option
         If .PropertyExists("CREATELISTOVERWRITE") Then
            blnOverwrite = .Value("CREATELISTOVERWRITE")
         End If

      End With

      '------------------------------------------------------------------------
      'Delete the list if it already exists
      If mobjProject.LookupLists.LookupListExists(sListName) Then
         ' Without overwrite, an existing list is left intact and an error is set. With overwrite,
         ' it is deleted before the new table is built.
         If Not blnOverwrite Then
            'specified to not overwrite an existing lookup list
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ERROR_ACTION, MethodBase.GetCurrentMethod, "Unable to create the list because a list named """ & sListName & """ already exists.", False)
            GoTo Function_Exit
         Else
            mobjProject.LookupLists.DeleteLookupList(sListName, True)
         End If
      End If

      '------------------------------------------------------------------------
      'Add the list to the Lookup Lists declared in the config file
      objDT = New DataTable

      ' Columns are numbered from 1, and the first missing CREATELISTCOLUMNNAMEn ends the loop.
      ' With no columns the table is created empty.
      intColCount = 1

      With objAction.ExtProp

         '------------------------------------------------------------------------
         'loop through the column names/exception values
         Do While .PropertyExists("CREATELISTCOLUMNNAME" & intColCount)

            'add a column to the datatable
            Dim objCol As New DataColumn

            'get the column name and exception value
            sColumnName = .Value("CREATELISTCOLUMNNAME" & intColCount)

            'translate the column value
            sColumnName = mobjEngine_Tokens.TranslateEntireString(sColumnName, False, False)

            ' The exception value becomes the column caption, not part of its name.
            sException = .Value("CREATELISTEXCEPTIONVALUE" & intColCount)

            'Translate the exception value
            sException = mobjEngine_Tokens.TranslateEntireString(sException, False, False)

            ' The name is only trimmed for this test. A name of spaces gets the fallback name, and
            ' any other name keeps its spaces.
            If sColumnName.Trim <> "" Then
               'make sure that the column name does not already exist
               'first, see if the column name exists
               If objDT.Columns.Contains(sColumnName) = True Then
                  'column already exists...add a "_#" to the end of the column name
                  Dim intColIndex As Integer = 1

                  Dim intNumColumn As Integer = 1

                  'starting a 1-based loop, so subtract 1 from intColIndex
                  With objDT
                     ' The loop is 1-based and the Columns collection is 0-based, hence the minus
                     ' 1 below.
                     For intColIndex = 1 To .Columns.Count

                        ' Counts every existing column whose name starts with the name plus "_".
                        ' With "Qty" and "Qty_1" present, a new "Qty" finds one match and becomes
                        ' "Qty_2". With only "Qty" present it becomes "Qty_1".
                        If objDT.Columns(intColIndex - 1).ColumnName.StartsWith(sColumnName & "_") Then
                           'get the Trigger Name number
                           intNumColumn += 1
                        End If
                     Next
                  End With

                  'set the column name
                  objCol.ColumnName = sColumnName & "_" & intNumColumn
               Else
                  'column name has already been validated, and does not exist
                  objCol.ColumnName = sColumnName
               End If
            Else
               'create a temporary column name
               objCol.ColumnName = mobjLanguage.Lang("TARGET_WINDOWS_GENERAL_GETLIST_VALUE_COLUMN", genmLanguage.ENGLISH) & " " & intColCount
            End If

            'set the column caption (exception)
            objCol.Caption = sException

            'add the column to the datatable
            objDT.Columns.Add(objCol)

            'dispose the column object
            If Not objCol Is Nothing Then objCol = Nothing

            'increment the column count
            intColCount += 1

         Loop
      End With
      '------------------------------------------------------------------------
      'Create the Lookup List
      If Not mobjProject.LookupLists.CreateAndAddLookupList(objDT, sListName, blnOverwrite, FOXEnum.genmListType.VARIABLE) Then GoTo Function_Exit

      Execute_CreateList = True

Function_Exit:

      'clean up
      On Error Resume Next

      If Not objDT Is Nothing Then objDT = Nothing

      Exit Function

EH:
      intErrNumber = Err.Number
      sErrDesc = Err.Description
      If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, intErrNumber, sErrDesc, 0, genmTraceLineColor.FORCE_RED, -1)
      FOXDiag.modDiag.MyPrintErr(MethodBase.GetCurrentMethod, intErrNumber, sErrDesc)
      Resume Next

   End Function


   Public Sub Execute_CreateListColumn(ByRef objAction As FOXProject.CAction)
      '----------------------------------------------------------------------------------------------------------------------------------------
      'Created: 2015/07/20
      '
      '----------------------------------------------------------------------------------------------------------------------------------------
      Dim sList As String = String.Empty
      ' Both start at 0 when their properties are absent. intColumnPositionNumeric stays 0 if no
      ' case below matches.
      Dim enmColumnPosition As genmCreateListColumnColumnPosition = Nothing
      Dim sColumnPosition As String = String.Empty
      Dim intColumnPositionNumeric As Integer = Nothing
      Dim sColumnName As String = String.Empty

      Dim objList As CLookupList = Nothing
      Dim intErrNumber As Integer
      Dim sErrDesc As String

      'set the default on error
      On Error GoTo EH

      With objAction.ExtProp
         'get the list name
         If .PropertyExists("CREATELISTCOLUMNLIST") = True Then
            sList = .Value("CREATELISTCOLUMNLIST")

            'translate string -- must remove Unicode character 
            sList = mobjEngine_Tokens.TranslateEntireString(sList, False, False).Trim
         End If

         'Get the Column Position
         If .PropertyExists("CREATELISTCOLUMNCOLUMNPOSITION") = True Then
            enmColumnPosition = .Value("CREATELISTCOLUMNCOLUMNPOSITION")
         End If

         'Get the Column Position String
         If .PropertyExists("CREATELISTCOLUMNCOLUMNPOSITIONSTRING") = True Then
            sColumnPosition = .Value("CREATELISTCOLUMNCOLUMNPOSITIONSTRING")
            sColumnPosition = mobjEngine_Tokens.TranslateEntireString(sColumnPosition, False, False)
         End If

         'Get the column name
         If .PropertyExists("CREATELISTCOLUMNCOLUMNNAME") = True Then
            sColumnName = .Value("CREATELISTCOLUMNCOLUMNNAME")
            sColumnName = mobjEngine_Tokens.TranslateEntireString(sColumnName, False, False).Trim
         End If
      End With

      'does the List exist?
      If mobjProject.LookupLists.LookupListExists(sList) Then

         'reference the list
         objList = mobjProject.LookupLists.LookupList(sList)

      Else
         'If not, throw error
         mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ERROR_INVALID_VALUE, MethodBase.GetCurrentMethod, "The specified list """ + sList + """ does not exist.", False)
         GoTo Function_Exit
      End If

      'type checking on empty/non-numeric param for column position. If it's an empty parameter, do nothing
      'non-empty parameter must contain a numeric value
      If sColumnName = "" Then
         If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, 0, "The column field is empty", 0, genmTraceLineColor.FORCE_RED, -1)
         mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ERROR_ACTION, MethodBase.GetCurrentMethod, "The column field is empty.", False)
         GoTo Function_Exit
      End If

      ' Only position value 3 uses the typed position. It must be numeric and from 2 to the
      ' current column count, because column 1 holds the Item No column. With 4 columns, 2 to 4 is
      ' accepted and 5 is rejected.
      If enmColumnPosition = genmCreateListColumnColumnPosition.SpecificColumn Then
         If sColumnPosition = "" Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, 0, "The column position field is empty", 0, genmTraceLineColor.FORCE_RED, -1)
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ERROR_ACTION, MethodBase.GetCurrentMethod, "The column position field is empty.", False)
            GoTo Function_Exit
         ElseIf Not IsNumeric(sColumnPosition) Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, 0, "The column position field is not numeric", 0, genmTraceLineColor.FORCE_RED, -1)
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ERROR_ACTION, MethodBase.GetCurrentMethod, "The column position field is not numeric.", False)
            GoTo Function_Exit
         ElseIf CInt(sColumnPosition) = 1 Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, 0, "You cannot add a new column as the first column.", 0, genmTraceLineColor.FORCE_RED, -1)
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ERROR_ACTION, MethodBase.GetCurrentMethod, "You cannot add a new column as the first column as this position is reserved for the Item No column.", False)
            GoTo Function_Exit
         ElseIf CInt(sColumnPosition) <= objList.Columns.Count AndAlso CInt(sColumnPosition) >= 2 Then
            'do nothing
         Else
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ERROR_INVALID_VALUE, MethodBase.GetCurrentMethod, "The column row is not valid.", False)
            GoTo Function_Exit
         End If
      End If

      'check if new column name already exist
      With objList
         ' Unlike CreateList, a duplicate name is rejected instead of being given a "_n" suffix.
         If .Columns.LookupListColExists(sColumnName) Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, 0, "A column with the specified name """ & sColumnName & """ already exist.", 0, genmTraceLineColor.FORCE_RED, -1)
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ERROR_ACTION, MethodBase.GetCurrentMethod, "A column with the specified name """ & sColumnName & """ already exist.", False)
            GoTo Function_Exit
         End If
      End With

      Select Case enmColumnPosition
         Case genmCreateListColumnColumnPosition.Beginning
            ' Beginning means position 2, because column 1 is reserved.
            intColumnPositionNumeric = 2
         Case genmCreateListColumnColumnPosition.Ending
            ' Ending is one past the last column, so a list with 4 columns gets the new column at
            ' 5.
            intColumnPositionNumeric = objList.Columns.Count + 1
         Case genmCreateListColumnColumnPosition.Previous
            intColumnPositionNumeric = CInt(sColumnPosition)
      End Select

      'add new column
      If Not mobjProject.LookupLists.AddColumn(sList, sColumnName, intColumnPositionNumeric, "") Then
         If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, 0, "An error occurred while adding the column to the list.", 0, genmTraceLineColor.FORCE_RED, -1)
         mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ERROR_ACTION, MethodBase.GetCurrentMethod, "An error occurred while adding the column to the list.", False)
         GoTo Function_Exit
      End If

Function_Exit:
      'cleanup
      On Error Resume Next

      objList = Nothing

      Exit Sub

EH:
      intErrNumber = Err.Number
      sErrDesc = Err.Description
      If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, intErrNumber, sErrDesc, 0, genmTraceLineColor.FORCE_RED, -1)
      FOXDiag.modDiag.MyPrintErr(MethodBase.GetCurrentMethod, intErrNumber, sErrDesc)
      Resume Next

   End Sub


   ''' <summary>
   ''' Adds one or more empty rows to an existing list at the start, at a typed row, or at the end.
   ''' Progress is reported after each row, and the loop checks for cancellation and for the break
   ''' button.
   ''' </summary>
   Public Sub Execute_CreateListRow(ByRef objAction As FOXProject.CAction)
      '----------------------------------------------------------------------------------------------------------------------------------------
      'Created: 2015/07/21
      '
      '----------------------------------------------------------------------------------------------------------------------------------------
      Dim sList As String = String.Empty
      Dim enmRowPosition As genmCreateListRowRowPosition = Nothing
      Dim sRowPosition As String = String.Empty
      Dim intRowPositionNumeric As Integer = Nothing
      Dim sRowAmount As String = String.Empty
      Dim intLoopIncrement As Integer = 0
      Dim objList As CLookupList = Nothing
      Dim intErrNumber As Integer
      Dim sErrDesc As String


      'set the default on error
      On Error GoTo EH
      With objAction.ExtProp
         'Get the list name
         If .PropertyExists("CREATELISTROWLIST") = True Then
            sList = .Value("CREATELISTROWLIST")

            'translate string -- must remove Unicode character
            sList = mobjEngine_Tokens.TranslateEntireString(sList, False, False).Trim
         End If

         'get the Row Position
         If .PropertyExists("CREATELISTROWROWPOSITION") = True Then
            enmRowPosition = .Value("CREATELISTROWROWPOSITION")
         End If

         'Get the Row Position String
         If .PropertyExists("CREATELISTROWROWPOSITIONSTRING") = True Then
            sRowPosition = .Value("CREATELISTROWROWPOSITIONSTRING")
            sRowPosition = mobjEngine_Tokens.TranslateEntireString(sRowPosition, False, False)
         End If

         'get the Row Amount
         If .PropertyExists("CREATELISTROWROWAMOUNT") = True Then
            sRowAmount = .Value("CREATELISTROWROWAMOUNT")
            sRowAmount = mobjEngine_Tokens.TranslateEntireString(sRowAmount, False, False)

         Else
            ' When no amount is given, a single row is added.
            sRowAmount = 1
         End If
      End With

      'does the list exist?
      If mobjProject.LookupLists.LookupListExists(sList) Then

         'reference the list
         objList = mobjProject.LookupLists.LookupList(sList)

      Else
         'If not, throw error
         mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ERROR_INVALID_VALUE, MethodBase.GetCurrentMethod, "The specified list """ + sList + """ does not exist.", False)

         GoTo Function_Exit
      End If

      ' A typed row must be from 1 to the current row count. Row 1 is also accepted when the list
      ' is empty.
      If enmRowPosition = genmCreateListRowRowPosition.SpecificRow Then
         If sRowPosition = "" Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, 0, "The row position field is empty", 0, genmTraceLineColor.FORCE_RED, -1)
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ERROR_ACTION, MethodBase.GetCurrentMethod, "The row position field is empty.", False)

            GoTo Function_Exit
         ElseIf Not IsNumeric(sRowPosition) Then
            'type checking on params. Only throw an error for non-empty parameter that's non-numeric

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, 0, "The row position field """ & sRowPosition & """ is not numeric", 0, genmTraceLineColor.FORCE_RED, -1)
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ERROR_ACTION, MethodBase.GetCurrentMethod, "The row position field """ & sRowPosition & """ is not numeric.", False)

            GoTo Function_Exit
         ElseIf CInt(sRowPosition) = 1 AndAlso objList.RowCount = 0 Then
            'do nothing
         ElseIf CInt(sRowPosition) <= objList.RowCount AndAlso CInt(sRowPosition) >= 1 Then
            'selected row is valid
         Else
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ERROR_INVALID_VALUE, MethodBase.GetCurrentMethod, "The specified row """ & sRowPosition & """ is outside the range of rows: 1-" & objList.RowCount, False)
            GoTo Function_Exit
         End If
      End If
      ' Every row in the loop uses this same position. Any value other than Beginning or Current,
      ' including an absent position, appends after the last row. With 7 rows that is position 8.
      Select Case enmRowPosition
         Case genmCreateListRowRowPosition.Beginning
            intRowPositionNumeric = 1

         Case genmCreateListRowRowPosition.Current
            intRowPositionNumeric = CInt(sRowPosition)

         Case Else
            intRowPositionNumeric = objList.RowCount + 1

      End Select

      ' Position is resolved before the amount is checked, but no row is added until the amount
      ' passes both tests.
      If sRowAmount = "" Then
         If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, 0, "The amount field is empty", 0, genmTraceLineColor.FORCE_RED, -1)
         mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ERROR_ACTION, MethodBase.GetCurrentMethod, "The amount field is empty.", False)
         GoTo Function_Exit

      ElseIf Not IsNumeric(sRowAmount) Then
         If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, 0, "The count field """ & sRowAmount & """ is not numeric", 0, genmTraceLineColor.FORCE_RED, -1)
         mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ERROR_ACTION, MethodBase.GetCurrentMethod, "The count field """ & sRowAmount & """ is not numeric.", False)
         GoTo Function_Exit
      End If

      'add new row
      For intLoopIncrement = 1 To sRowAmount

         If Not mobjProject.LookupLists.AddRow(sList, intRowPositionNumeric, "") Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, 0, "An error occurred while adding the Row to the list.", 0, genmTraceLineColor.FORCE_RED, -1)
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ERROR_ACTION, MethodBase.GetCurrentMethod, "An error occurred while adding the Row to the list.", False)

            ' A failed add stops the loop. Rows added in earlier passes remain in the list.
            Exit For
         End If

         'Update the status bar with the row progress
         If mobjRunSettings IsNot Nothing Then
            ' Falls back to the language engine of the diagnostics object when none was set on
            ' this class.
            If mobjLanguage Is Nothing Then mobjLanguage = mobjDiag.LanguageEngine
            ' The status reads as the running count of the total, for example "…: 2 … 5".
            mobjRunSettings.UpdateExecutionStatus(mobjLanguage.Lang("CREATELISTROW_CREATINGROW", genmLanguage.ENGLISH) & ": " & intLoopIncrement.ToString & " " & mobjLanguage.Lang("CREATELISTROW_OF", genmLanguage.ENGLISH) & " " & CInt(sRowAmount))
         End If

         'raise an event
         RaiseEvent UpdateRecordsReady(sRowAmount, intLoopIncrement)
         'ensure we cancel
         If mblnCancelLoad Then
            objList = Nothing
            Exit For
         End If

         'Wait is must be wait'ed
         If mobjRunSettings IsNot Nothing Then
            ' Lets the form process pending clicks, so the break button and the cancel flag can
            ' change while rows are being added.
            Application.DoEvents()

            'Must still be allowed to run and the break button must not be clicked
            If mobjRunSettings.RunState = genmRunState.DESIGNMODE OrElse mobjRunSettings.RunState = genmRunState.IDLE OrElse mobjRunSettings.BreakButtonClicked Then
               If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "ABORT: Record Processing Halted by User", 1, 0, True, genmTraceLineColor.FORCE_RED, True, False, -1)
               Exit For
            End If
         End If
      Next intLoopIncrement

Function_Exit:
      'cleanup
      On Error Resume Next

      ' Runs on every exit path, including early validation failures and cancellation, so the
      ' status text never keeps the last progress message.
      mobjRunSettings.UpdateExecutionStatus("")
      objList = Nothing

      Exit Sub

EH:
      intErrNumber = Err.Number
      sErrDesc = Err.Description
      If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, intErrNumber, sErrDesc, 0, genmTraceLineColor.FORCE_RED, -1)
      FOXDiag.modDiag.MyPrintErr(MethodBase.GetCurrentMethod, intErrNumber, sErrDesc)
      Resume Next

   End Sub

End Class

#End Region
