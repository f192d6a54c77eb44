' Carries out the actions that need no on-screen target: sending text messages through an email
' account, switching the project's Before and After tasks, toggling data buffer records and
' flipping True/False variables. Each public method reads its settings from the action's extended
' properties and translates tokens and variables through the token engine. It then acts on shared
' state: the project, the data engine or the variables. Failures that the code anticipates are
' reported through the run settings' action error object and end the method quietly. Unexpected
' errors either set an unexpected error or are traced and printed, after which execution resumes
' at the next statement.
Imports System.Reflection

Imports FOXConstants
Imports FOXConstants.CConstants
Imports FOXCore
Imports FOXDiag.modDiag
Imports FOXEnum
Imports FOXEnum.genmActionErrorType
Imports FOXEnum.genmEmailActionFormat
Imports FOXEnum.genmEmailActionPriority
Imports FOXEnum.genmTargetRecord
Imports FOXLanguage
Imports FOXProject
Imports GalvaTor
Imports FOXTokens

Partial Public Class CTarget_NoTarget

#Region "      Properties"

#End Region

#Region "      Text Message Action"

    ''' <summary>
    ''' Sends one text message for each configured phone by emailing the carrier's gateway address
    ''' through one of the project's email accounts. Returns True only when every recipient's
    ''' message was both initialized and sent.
    ''' </summary>
    Public Function Execute_TextMessage(ByRef objAction As FOXProject.CAction) As Boolean

        Dim objEmailAccount As CEmailAccount
        Dim objPhoneCarrierDefs As CPhoneCarrierDefs
        Dim objPhoneCarrierDef As CPhoneCarrierDef
        Dim objTextMessage As FOXCore.CEmailMessage

        Dim strTranslatedSMTPServer As String = ""
        Dim strTranslatedEmail As String = ""
        Dim strTranslatedPassword As String = ""
        Dim strTranslatedDisplayName As String = ""
        Dim strTranslatedLetter As String = ""
        Dim intTranslatedSMTPPort As Integer
        Dim blnTranslatedSMTPSSL As Boolean
        Dim strMessageTranslatedText As String = ""
        Dim strTranslatedTo As String = ""
        Dim strErrDesc As String = ""

        On Error GoTo EH

        ' The result starts as False, so the blocked-feature exit, every validation exit and the
        ' error handler all report failure unless the send loop later assigns a result.
        Execute_TextMessage = False

        'This action has been blocked
        If mobjGlobals.BlockedFeatures.TextMessageAction Then
            Dim strLang As String = "The """ & mobjActionDefs.RetrieveActionNameFromActionType(genmAction.TEXTMESSAGE) &
                                    """ Action has been blocked by the Administrator." & vbCrLf & vbCrLf &
                                    "This feature can be unblocked by the Administrator in the Foxtrot Administrator application."
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), strLang)
            End If

            ' The blocked case is reported as an action error rather than raised, so the caller
            ' sees an ordinary False result.
            mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET, MethodInfo.GetCurrentMethod(), strLang, False)

            GoTo EX
        End If

        'To send a text message we need to have the username and password
        'of an email account stored in the project so that every time we have
        'a text message to send we can send an email to the host of the phone carrier
        Dim strLetter As String

        'Find the letter of the email account to use
        strLetter = ""
        ' An explicit EMAIL_LETTER property takes precedence. Otherwise the loop does not exit on
        ' a match, so when several accounts are marked FromProjectProperties the last one in the
        ' collection wins.
        If objAction.ExtProp.PropertyExists("EMAIL_LETTER") Then
            strLetter = CStr(objAction.ExtProp.Value("EMAIL_LETTER"))
        Else
            For Each objEmailAccount In mobjProject.EmailAccounts
                If objEmailAccount.FromProjectProperties Then
                    strLetter = objEmailAccount.Letter
                End If
            Next
        End If

        ' Only the account whose letter matches is read. If none matches, the server, port, email
        ' and password keep their empty or zero defaults and the send loop below still runs with
        ' them.
        For Each objEmailAccount In mobjProject.EmailAccounts
            If objEmailAccount.Letter = strLetter Then
                With objEmailAccount
                    'Get the information from the email account
                    strTranslatedSMTPServer = mobjEngine_Tokens.TranslateEntireString(.SMTPServer, False, False)
                    ' The translated value is trimmed before the check, so a server that
                    ' translates to spaces counts as missing.
                    If Trim(strTranslatedSMTPServer) = "" Then
                        strErrDesc = "Please provide the 'SMTP Server' For Email Account '" & .Letter & "'"
                        mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET, MethodInfo.GetCurrentMethod(), strErrDesc, False)
                        GoTo EX
                    End If
                    ' The port may contain tokens, so it is translated first and must then be
                    ' numeric. For example, "587" becomes 587, while an empty or non-numeric
                    ' result stops the action with an error.
                    Dim strTempSMTPPort As String = mobjEngine_Tokens.TranslateEntireString(.SMTPPort, False, False)
                    If IsNumeric(strTempSMTPPort) Then
                        intTranslatedSMTPPort = CInt(strTempSMTPPort)
                    Else
                        strErrDesc = "Please provide the 'SMTP Port' For Email Account '" & .Letter & "'"
                        mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET, MethodInfo.GetCurrentMethod(), strErrDesc, False)
                        GoTo EX
                    End If
                    ' The SSL flag is used as stored. Unlike the text fields, it is not passed
                    ' through the token engine.
                    blnTranslatedSMTPSSL = .SMTPSSL

                    strTranslatedDisplayName = .DisplayName

                    strTranslatedDisplayName = mobjEngine_Tokens.TranslateEntireString(strTranslatedDisplayName, False, False)

                    strTranslatedEmail = mobjEngine_Tokens.TranslateEntireString(.Email, False, False)
                    ' The password is decrypted but not token-translated, so a blank decrypted
                    ' value is rejected below.
                    strTranslatedPassword = mobjCore.Encryption.Decrypt(.Password)

                    If Trim(strTranslatedEmail) = "" Then
                        strErrDesc = "Please provide the 'Email' Address For Email Account '" & .Letter & "'"
                        mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET, MethodInfo.GetCurrentMethod(), strErrDesc, False)
                        GoTo EX
                    End If
                    If Trim(strTranslatedPassword) = "" Then
                        strErrDesc = "Please provide the 'Password' For Email Account '" & .Letter & "'"
                        mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET, MethodInfo.GetCurrentMethod(), strErrDesc, False)
                        GoTo EX
                    End If
                    ' This value is also translated from the account's Email property and is
                    ' passed to InitializeEmail in the argument position after the SSL flag.
                    strTranslatedLetter = mobjEngine_Tokens.TranslateEntireString(.Email, False, False)
                    If Trim(strTranslatedLetter) = "" Then
                        strErrDesc = "Please provide the 'Email' Address For Email Account '" & .Letter & "'"
                        mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET, MethodInfo.GetCurrentMethod(), strErrDesc, False)
                        GoTo EX
                    End If
                End With
                ' Stops at the first account with the matching letter, so duplicate letters never
                ' override the first one found.
                Exit For
            End If
        Next

        'Now build the address of each phone from the format of its phone carrier definition
        'and send the text message to it

        objPhoneCarrierDefs = New CPhoneCarrierDefs

        With objAction.ExtProp
            ' Starts as True and is cleared by any failed recipient. A single failure therefore
            ' marks the whole action as failed without stopping the remaining sends.
            Dim booAllAccountsFoundAndLoggedIn As Boolean = True
            ' The four pipe-separated lists are treated as parallel arrays indexed by the same
            ' position. The loop count comes from the carrier index list, so each of the other
            ' lists must have at least that many entries, or the out-of-range access goes to the
            ' error handler.
            Dim arrPhoneCarriersdefIndexes() As String = Split(Trim(.Value(mobjConst.GetConst(genm.ACTION_TEXT_PHONEDEFINDEXES))), "|")
            Dim arrPhoneNumbers() As String = Split(.Value(mobjConst.GetConst(genm.ACTION_TEXT_PHONENUMBERS)), "|")
            Dim arrPhoneExts() As String = Split(Trim(.Value(mobjConst.GetConst(genm.ACTION_TEXT_PHONEEXTENSIONS))), "|")
            Dim arrPhoneFormats() As String = Split(Trim(.Value(mobjConst.GetConst(genm.ACTION_TEXT_ENTIREPHONEFORMATS))), "|")
            Dim intCnt As Integer
            Dim strFormat As String
            Dim strPhoneNumberAccount As String
            For intCnt = 0 To UBound(arrPhoneCarriersdefIndexes)
                ' The carrier definition is looked up by string key, and its Format holds a
                ' placeholder that is replaced with the phone value to form the recipient address.
                objPhoneCarrierDef = objPhoneCarrierDefs.ItemByStrKey(arrPhoneNumbers(intCnt))
                strFormat = objPhoneCarrierDef.Format
                strPhoneNumberAccount = arrPhoneExts(intCnt)
                strPhoneNumberAccount = mobjEngine_Tokens.TranslateEntireString(strPhoneNumberAccount, False, False)

                ' The placeholder token in the carrier format is replaced with the translated
                ' phone value taken from the extensions list for the same position.
                strPhoneNumberAccount = Replace(strFormat, objPhoneCarrierDefs.PHONE_NUMBER_TOKEN, strPhoneNumberAccount)
                ' An address that is empty after substitution counts as a failure, and the fixed
                ' message stored in strTranslatedTo becomes the error text reported after the
                ' loop.
                If Trim(strPhoneNumberAccount) = "" Then
                    strTranslatedTo = "At least one email address must be entered in the 'To' field."
                    booAllAccountsFoundAndLoggedIn = False
                Else
                    'Get the message text
                    strMessageTranslatedText = .Value(mobjConst.GetConst(genm.ACTION_TEXT_TEXTMESSAGE_GENERALESSAGE))
                    ' The message text is read and translated again for each recipient, so tokens
                    ' are evaluated once per phone rather than once per action.
                    strMessageTranslatedText = mobjEngine_Tokens.TranslateEntireString(strMessageTranslatedText, False, False)

                    objTextMessage = New FOXCore.CEmailMessage
                    objTextMessage.Diag = mobjDiag
                    With objTextMessage
                        ' The message is sent as plain text with no priority, using the account
                        ' credentials gathered above and the built gateway address as the
                        ' recipient. strTranslatedTo is passed to both InitializeEmail and
                        ' SendEmail, and its final contents become the error text.
                        If .InitializeEmail(strTranslatedSMTPServer, strTranslatedEmail, strTranslatedPassword,
                                            intTranslatedSMTPPort, blnTranslatedSMTPSSL, strTranslatedLetter,
                                            strTranslatedDisplayName, "", strPhoneNumberAccount, "", "",
                                            EMAILPRIORITY_NOPRIORITY, "", strMessageTranslatedText, EMAILFORMAT_TEXT, strTranslatedTo) = False Then
                            booAllAccountsFoundAndLoggedIn = False
                        Else
                            mobjRunSettings.UpdateExecutionStatus("Sending text message... please wait.")
                            ' The status bar shows progress only while a send is attempted. It is
                            ' cleared at EX.
                            If Not .SendEmail(strTranslatedTo) = True Then booAllAccountsFoundAndLoggedIn = False
                        End If
                    End With
                End If
            Next

            ' If any recipient failed, a single error is set after the loop, carrying whatever
            ' text strTranslatedTo holds at that point.
            Execute_TextMessage = booAllAccountsFoundAndLoggedIn
            If booAllAccountsFoundAndLoggedIn = False Then
                mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET, MethodInfo.GetCurrentMethod(), strTranslatedTo, False)
            End If
        End With

' Every exit through EX clears the local references and resets the status bar. Resume Next keeps
' this cleanup from raising a further error.
EX:
        On Error Resume Next
        objPhoneCarrierDefs = Nothing
        objPhoneCarrierDef = Nothing
        objTextMessage = Nothing
        objEmailAccount = Nothing

        'Reset status bar
        mobjRunSettings.UpdateExecutionStatus("")
        Exit Function
EH:
        ' Unexpected errors are recorded as an unexpected action error, with the error number and
        ' description. The function then ends with the result assigned so far.
        mobjRunSettings.Error_Action.SetUnexpectedError(Err.Number, Err.Description, MethodInfo.GetCurrentMethod())

    End Function

#End Region

#Region "      Before and After Tasks"

    ''' <summary>
    ''' Flips AfterTaskTurnedOn when an After task exists. Otherwise it sets a no-target action
    ''' error and leaves the flag unchanged.
    ''' </summary>
    Public Sub Execute_ToggleAfterTask()

        On Error GoTo EH

        ' The Nothing check comes first, so the flag is only touched when there is a task to
        ' enable or disable.
        If mobjProject.AfterTask Is Nothing Then
            mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET, MethodInfo.GetCurrentMethod(), "No 'After' Task found.", False)
        Else
            'Toggle the value of this property
            mobjProject.AfterTaskTurnedOn = Not mobjProject.AfterTaskTurnedOn
            Exit Sub
        End If

        ' Only the no-task branch reaches this line, because the successful toggle exits inside
        ' the Else.
        On Error Resume Next
        Exit Sub
' Errors are traced when diagnostics tracing is on and are always printed. Resume Next then
' continues with the statement after the one that failed.
EH:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription)
        Resume Next

    End Sub

    ''' <summary>
    ''' Mirrors Execute_ToggleAfterTask for the Before task. It flips BeforeTaskTurnedOn, or reports
    ''' that no Before task exists.
    ''' </summary>
    Public Sub Execute_ToggleBeforeTask()

        On Error GoTo EH

        If mobjProject.BeforeTask Is Nothing Then
            mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET, MethodInfo.GetCurrentMethod(), "No 'Before' Task found.", False)
        Else
            'Toggle the value of this property
            mobjProject.BeforeTaskTurnedOn = Not mobjProject.BeforeTaskTurnedOn
            Exit Sub
        End If

        On Error Resume Next
        Exit Sub
EH:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        Resume Next

    End Sub

#End Region

#Region "      Toggle Data Buffer Record"

    ''' <summary>
    ''' Toggles one or more records in the data engine, chosen by the TOGGLERECORD_TARGETRECORD
    ''' context: current, previous, next, all, a specific record or a marked range. Records are
    ''' numbered from 1 to RecordCount.
    ''' </summary>
    Public Function Execute_ToggleRecord(ByRef objAction As FOXProject.CAction) As Short

        Dim blnReady As Boolean = False
        ' The extended property value is converted implicitly to the record context enumeration.
        ' Values outside the known cases fall through to Case Else.
        Dim enmRecordContext As genmTargetRecord = 0
        Dim strTranslatedSpecificRecord As String = String.Empty
        Dim lngSpecificRecord As Integer = 0
        Dim strError As String = String.Empty
        Dim strTranslatedMarkRecordStartRecord As String = String.Empty
        Dim strTranslatedMarkRecordEndRecord As String = String.Empty
        Dim lngMarkRecordStartRecord As Integer = 0
        Dim lngMarkRecordEndRecord As Integer = 0

        On Error GoTo EH

        'Retrieve the data from the ext properties of the action
        enmRecordContext = objAction.ExtProp.Value("TOGGLERECORD_TARGETRECORD")

        'See if there is a database to work with

        blnReady = True
        ' OrElse keeps DatabaseName from being read when there is no data engine. An empty
        ' database name is treated the same as having no data engine.
        If mobjDataEng Is Nothing OrElse mobjDataEng.DatabaseName = "" Then blnReady = False

        If blnReady = False Then

            ' Each context gets its own language message for the missing database. If the value
            ' matches no case, strError stays empty and the error is still set.
            Select Case enmRecordContext
                Case TARGETRECORD_DBCURRENT
                    strError = mobjLanguage.Lang("TARGET_NONE_TOGGLERECORD_NODBCURRREC")
                Case TARGETRECORD_DBPREVIOUS
                    strError = mobjLanguage.Lang("TARGET_NONE_TOGGLERECORD_NODBPREVREC")
                Case TARGETRECORD_DBNEXT
                    strError = mobjLanguage.Lang("TARGET_NONE_TOGGLERECORD_NODBNEXTREC")
                Case TARGETRECORD_DBALL
                    strError = mobjLanguage.Lang("TARGET_NONE_TOGGLERECORD_NODBALLRECS")
                Case TARGETRECORD_DBSPECIFIC
                    strError = mobjLanguage.Lang("TARGET_NONE_TOGGLERECORD_NODBEXACTREC")
                Case TARGETRECORD_DBMARK
                    strError = mobjLanguage.Lang("TARGET_NONE_TOGGLERECORD_NODBRECRANGE")
            End Select

            mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET,
                                                  MethodInfo.GetCurrentMethod(),
                                                  strError, False)
            Exit Function
        End If

        'We know that the target dataset exists.

        Select Case enmRecordContext
            ' The current record is passed as both the start and the end of the range, so exactly
            ' one record is toggled.
            Case TARGETRECORD_DBCURRENT
                'Toggle the current record
                With mobjDataEng
                    .ToggleRecords(.CurRecPtr, .CurRecPtr, True)
                End With
            Case TARGETRECORD_DBPREVIOUS
                ' Because records start at 1, a pointer of 1 has no previous record. For example,
                ' with the pointer at 4, record 3 is toggled through the field range call on the
                ' "ADDED" field.
                If mobjDataEng.CurRecPtr > 1 Then
                    With mobjDataEng
                        .ToggleFieldValRange("ADDED", .CurRecPtr - 1, .CurRecPtr - 1, False, True, False)
                    End With
                Else
                    mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET,
                                                          MethodInfo.GetCurrentMethod(),
                                                          mobjLanguage.Lang("TARGET_NONE_TOGGLERECORD_NOPREVREC"), False)
                    GoTo EX
                End If
            Case TARGETRECORD_DBNEXT
                ' A pointer equal to RecordCount has no next record. For example, with 10 records
                ' and the pointer at 10, the action reports an error; with the pointer at 9,
                ' record 10 is toggled.
                If mobjDataEng.CurRecPtr < mobjDataEng.RecordCount Then
                    With mobjDataEng
                        .ToggleFieldValRange("ADDED", .CurRecPtr + 1, .CurRecPtr + 1, False, True, False)
                    End With
                Else
                    mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET,
                                                          MethodInfo.GetCurrentMethod(),
                                                          mobjLanguage.Lang("TARGET_NONE_TOGGLERECORD_NONEXTREC"), False)

                    GoTo EX
                End If
            Case TARGETRECORD_DBALL
                'Toggle the values of all the records FOR ALL THE FIELDS
                With mobjDataEng
                    ' Covers the full range from 1 to RecordCount in a single call.
                    .ToggleRecords(1, .RecordCount, True)
                End With
            Case TARGETRECORD_DBSPECIFIC
                'Get the specific record number from the ext property of the action
                strTranslatedSpecificRecord = objAction.ExtProp.Value("TOGGLERECORD_SPECIFICRECORD")

                'Translate variables and tokens
                strTranslatedSpecificRecord = mobjEngine_Tokens.TranslateEntireString(strTranslatedSpecificRecord, False, False)

                ' The record number is translated first, so it may come from a variable, and it
                ' must be numeric before any conversion takes place.
                If Not IsNumeric(strTranslatedSpecificRecord) Then
                    mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET,
                                                          MethodInfo.GetCurrentMethod(),
                                                          mobjLanguage.Lang("TARGET_NONE_TOGGLERECORD_RECNBRINVALID").Replace(
                                                              "~#1", strTranslatedSpecificRecord), False)

                    GoTo EX
                Else
                    ' Implicit conversion from the translated string to Integer, which relies on
                    ' the IsNumeric check above.
                    lngSpecificRecord = strTranslatedSpecificRecord

                    ' Only records from 1 to RecordCount are accepted. With 10 records, 0 and 11
                    ' are both rejected with the same invalid-record message, while 7 toggles
                    ' record 7 alone.
                    If lngSpecificRecord < 1 OrElse lngSpecificRecord > mobjDataEng.RecordCount Then
                        mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET,
                                                              MethodInfo.GetCurrentMethod(),
                                                              mobjLanguage.Lang("TARGET_NONE_TOGGLERECORD_RECNBRINVALID").Replace(
                                                                  "~#1", lngSpecificRecord), False)

                        GoTo EX
                    Else
                        'Set data engine values
                        mobjDataEng.ToggleRecords(lngSpecificRecord, lngSpecificRecord, True)
                    End If
                End If

            Case TARGETRECORD_DBMARK
                ' Both range ends are read and translated before either one is validated, so the
                ' start and the end may each come from variables.
                strTranslatedMarkRecordStartRecord = objAction.ExtProp.Value("TOGGLERECORD_MARKRECORDSTARTRECORD")

                'Translate variables and tokens
                strTranslatedMarkRecordStartRecord = mobjEngine_Tokens.TranslateEntireString(strTranslatedMarkRecordStartRecord, False, False)
                strTranslatedMarkRecordEndRecord = objAction.ExtProp.Value("TOGGLERECORD_MARKRECORDENDRECORD")

                'Translate variables and tokens
                strTranslatedMarkRecordEndRecord = mobjEngine_Tokens.TranslateEntireString(strTranslatedMarkRecordEndRecord, False, False)

                ' The checks run in a fixed order: start numeric, end numeric, start not after
                ' end, start at least 1, end within RecordCount. Only the first failing check is
                ' reported.
                If Not IsNumeric(strTranslatedMarkRecordStartRecord) Then
                    mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET,
                                                          MethodInfo.GetCurrentMethod(),
                                                          mobjLanguage.Lang("TARGET_NONE_TOGGLERECORD_STARTRECINVALID").Replace(
                                                              "~#1", strTranslatedMarkRecordStartRecord), False)
                    GoTo EX
                Else
                    lngMarkRecordStartRecord = strTranslatedMarkRecordStartRecord

                    If Not IsNumeric(strTranslatedMarkRecordEndRecord) Then
                        mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET,
                                                              MethodInfo.GetCurrentMethod(),
                                                              mobjLanguage.Lang("TARGET_NONE_TOGGLERECORD_ENDRECINVALID").Replace(
                                                                  "~#1", strTranslatedMarkRecordEndRecord), False)
                        GoTo EX
                    Else
                        lngMarkRecordEndRecord = strTranslatedMarkRecordEndRecord

                        ' For example, with 10 records: a start of 3 and an end of 2 fails here; 0
                        ' to 4 fails the start check; 2 to 12 fails the end check; and 2 to 5
                        ' toggles records 2 through 5.
                        If lngMarkRecordStartRecord > lngMarkRecordEndRecord Then
                            'Invalid record numbers
                            mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET,
                                                                  MethodInfo.GetCurrentMethod(),
                                                                  mobjLanguage.Lang("TARGET_NONE_TOGGLERECORD_STARTGREATERTHANEND").Replace(
                                                                      "~#1", lngMarkRecordStartRecord).Replace(
                                                                      "~#2", lngMarkRecordEndRecord), False)
                            GoTo EX
                        ElseIf lngMarkRecordStartRecord < 1 Then
                            ' This check is reached only when start is not greater than end, so a
                            ' start below 1 is the only remaining problem on this side of the
                            ' range.
                            mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET,
                                                                  MethodInfo.GetCurrentMethod(),
                                                                  mobjLanguage.Lang("TARGET_NONE_TOGGLERECORD_STARTRECINVALID").Replace(
                                                                      "~#1", lngMarkRecordStartRecord), False)
                            GoTo EX
                        ElseIf lngMarkRecordEndRecord > mobjDataEng.RecordCount Then
                            mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET,
                                                                  MethodInfo.GetCurrentMethod(),
                                                                  mobjLanguage.Lang("TARGET_NONE_TOGGLERECORD_ENDRECINVALID").Replace(
                                                                      "~#1", lngMarkRecordEndRecord), False)
                            GoTo EX
                        Else
                            'lngMarkRecordStartRecord and lngMarkRecordEndRecord are OK
                            mobjDataEng.ToggleRecords(lngMarkRecordStartRecord, lngMarkRecordEndRecord, True)
                        End If
                    End If
                End If

            ' Context values that are not among the known cases produce an unexpected-value error,
            ' and no record is toggled.
            Case Else
                mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET,
                                                      MethodInfo.GetCurrentMethod(),
                                                      mobjLanguage.Lang("TARGET_NONE_TOGGLERECORD_UNEXPECTEDVAL"), False)
                GoTo EX
        End Select

' Every validation failure jumps here before any toggle call, so a failed check leaves the data
' engine untouched.
EX:
        ' If an error occurs then no data record pointers are moved
        'and no data is added to any dataset
        On Error Resume Next
        Exit Function

' Traces and prints the error, then resumes at the statement after the failing one rather than
' leaving the function.
EH:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        Resume Next
    End Function

#End Region

#Region "      Toggle Variables"

    ''' <summary>
    ''' Flips a True/False variable named in the action's TOGGLEVARIABLE_VARIABLE property. The name
    ''' may contain tokens and is trimmed after translation.
    ''' </summary>
    Public Sub Execute_ToggleVariable(ByRef objAction As FOXProject.CAction)

        Dim objVar As FOXCore.CVariable = Nothing

        Dim strVariableSel As String = String.Empty

        On Error GoTo SubDescriptions
        With objAction
            ' Any action that is not a toggle-variable action is ignored silently.
            If Not .ActionType = genmAction.TOGGLEVARIABLE Then GoTo EX
            With .ExtProp
                If .PropertyExists("TOGGLEVARIABLE_VARIABLE") Then strVariableSel = CStr(.Value("TOGGLEVARIABLE_VARIABLE"))
            End With
        End With

        ' A missing property leaves the name empty, which then fails the existence check below.
        strVariableSel = mobjCore.TranslateEntireString(strVariableSel).Trim()

        ' Existence is checked against mobjVariables, while the variable object and the new value
        ' go through mobjProject.Variables.
        If mobjVariables.VariableExists(strVariableSel) = False Then
            mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTDEFINED, MethodInfo.GetCurrentMethod(), strVariableSel, False)
            GoTo EX
        Else
            objVar = mobjProject.Variables.VariableByName(strVariableSel)
            ' Only Boolean variables are toggled. The current value is compared as the string
            ' "True", so any other value, including "False" or an empty value, is set to "True".
            If Not objVar.DataType = genmVariableDataType.BOOLEAN Then
                mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET, MethodInfo.GetCurrentMethod(), "The selected variable must be a ""True/False"" variable type.", False)
                GoTo EX
            Else
                'Check the value of the variable and change to its reverse value
                If objVar.Value(False).ToString() = "True" Then
                    mobjProject.Variables.SetVariableValue(strVariableSel, "False", True)
                Else
                    mobjProject.Variables.SetVariableValue(strVariableSel, "True", True)
                End If

            End If
        End If

' Both the normal path and the validation exits clear the variable reference here.
EX:
        On Error Resume Next
        objVar = Nothing
        Exit Sub
SubDescriptions:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        ' Errors are traced when tracing is on and always printed. Execution then resumes at the
        ' statement after the failing one.
        Resume Next
    End Sub

#End Region

#Region "      Turn Off Before and After Tasks"

    ''' <summary>
    ''' Unlike the toggle, this always sets the flag to False. Repeated calls therefore leave the
    ''' After task off, and a missing task is reported as an error.
    ''' </summary>
    Public Sub Execute_TurnOffAfterTask()

        On Error GoTo EH

        If mobjProject.AfterTask Is Nothing Then
            mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET, MethodInfo.GetCurrentMethod(), "No 'After' Task found.", False)
        Else
            'Turn off this task
            mobjProject.AfterTaskTurnedOn = False
            ' The successful path leaves here. Only the no-task path reaches the Resume Next and
            ' Exit Sub below.
            Exit Sub
        End If

        On Error Resume Next
        Exit Sub
EH:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        Resume Next

    End Sub

    ''' <summary>
    ''' Same behaviour as Execute_TurnOffAfterTask, applied to the Before task flag.
    ''' </summary>
    Public Sub Execute_TurnOffBeforeTask()

        On Error GoTo EH

        If mobjProject.BeforeTask Is Nothing
            mobjRunSettings.Error_Action.SetError(ACTIONERROR_NOTARGET, MethodInfo.GetCurrentMethod(), "No 'Before' Task found.", False)
        Else
            'Turn off this task
            mobjProject.BeforeTaskTurnedOn = False
            Exit Sub
        End If

        On Error Resume Next
        Exit Sub
EH:
        ' The local types are inferred from Err.Number and Err.Description, giving the same types
        ' that the other handlers declare explicitly.
        Dim lngErrNumber = Err.Number
        Dim strErrDescription = Err.Description
        if mobjDiag IsNot Nothing
            if mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        Resume Next

    End Sub

#End Region

End Class
