Option Strict Off
Option Explicit On

Imports System.ServiceProcess               'for service
Imports System.Text.RegularExpressions
Imports FOXDiag

Partial Public Class CTarget_NoTarget
    Implements IDisposable

#Region "Declarations"
    'project level objects

    'internationalization support objects

#End Region

#Region "Execute_*"
    Public Sub Execute_ResumeService(ByRef objAction As FOXProject.CAction)

        Dim strServiceName As String

        Dim bEnforceTimeout As Boolean = False
        Dim sTimeoutSecs As String = String.Empty
        Dim lTimeoutSecs As Integer = 0
        Dim strErrText As String = String.Empty

        On Error GoTo ErrorHandler

        mobjRunSettings.UpdateExecutionStatus("Resuming service...")


        'get the service name
        strServiceName = objAction.ExtProp("SERVICE")
        strServiceName = mobjEngine_Tokens.TranslateEntireString(strServiceName, False, False)

        'get whether user wants to enforce a timeout
        bEnforceTimeout = objAction.ExtProp("ENFORCETIMEOUT")

        'get the timeout secs
        If bEnforceTimeout = True Then
            sTimeoutSecs = objAction.ExtProp("TIMEOUTSECS")
            sTimeoutSecs = mobjEngine_Tokens.TranslateEntireString(sTimeoutSecs, False, False)
            If IsNumeric(sTimeoutSecs) = True Then
                ' CInt rounds a fractional value to the nearest even integer, so "2.5" gives 2 and
                ' "3.5" gives 4. Negative values are passed through unchanged.
                lTimeoutSecs = CInt(sTimeoutSecs)
            Else
                'no timeout specified, so 0 timeout is the same as no timeouts
                lTimeoutSecs = 0
                ' A blank or non-numeric timeout turns enforcement off, so the service is resumed
                ' without a time limit.
                bEnforceTimeout = False
            End If
        End If

        'set the state
        If Not mobjWin32Helper.SetServiceState(strServiceName, ServiceControllerStatus.Running, strErrText, bEnforceTimeout, lTimeoutSecs) Then
            ' The exact message text decides which error type is reported. Any other text,
            ' including an empty one, is reported as a start error.
            If strErrText = "The service could not be found." Then
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.iGRPSvcNotFound, System.Reflection.MethodBase.GetCurrentMethod, strErrText)
            Else
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.iGRPSvcStartErrors, System.Reflection.MethodBase.GetCurrentMethod, strErrText)
            End If
        End If

        ' From here on, a failure while clearing the status is ignored rather than sent back into
        ' the handler.
        On Error Resume Next

        'clear the execution status
        mobjRunSettings.UpdateExecutionStatus("")

        Exit Sub

ErrorHandler:
        ' Err is copied before any trace call, because later calls can reset it.
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        ' Execution continues with the statement after the one that failed, so the remaining steps
        ' still run with whatever values were set.
        Resume Next
    End Sub

    Public Sub Execute_ReverseList(ByRef objAction As FOXProject.CAction)

        Dim strListName As String = String.Empty
        Dim lColIndex As Integer = 0
        Dim lRowIndex As Integer = 0
        Dim lToRowIndex As Integer

        Dim oLookupList As FOXCore.CLookupList = Nothing            'holds the list being reversed
        Dim oLookupListNew As FOXCore.CLookupList = Nothing         'holds the new reversed list

        On Error GoTo ErrorHandler

#Region " Check For Existence Of The List "

        With objAction.ExtProp
            'get the source list name
            If .PropertyExists("REVERSELIST_LIST") = True Then
                ' If the property is absent, the name stays empty and the existence check below
                ' reports the list as missing.
                strListName = .Value("REVERSELIST_LIST")
                strListName = mobjCore.TranslateEntireString(strListName).Trim()
            End If
        End With

        If mobjProject.LookupLists.LookupListExists(strListName) = True Then
            oLookupList = mobjProject.LookupLists.LookupList(strListName)
        Else
            ' A missing list is reported with the service-not-found error type, and nothing is
            ' changed.
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.iGRPSvcNotFound, System.Reflection.MethodBase.GetCurrentMethod, "The specified list """ & strListName & """ does not exist.")
            GoTo ExitSub
        End If

#End Region

#Region " Ready New Lookup List "

        'ready the new lookup object
        oLookupListNew = New FOXCore.CLookupList

        With oLookupListNew
            ' Name and GUID are copied so the replacement takes the place of the original under
            ' the same identity.
            .Name = oLookupList.Name
            .Description = oLookupList.Description
            .GUID = oLookupList.GUID
            .ListType = oLookupList.ListType
            .Columns.CopyFromLookupListCols(oLookupList.Columns)
        End With
        oLookupListNew.InitializeRecordset()


#End Region

#Region " Loop Through Each Row And Store In New List Reversed "

        ' Row r of the new list is filled from row RowCount - r + 1 of the old one. With 5 rows,
        ' new row 1 reads old row 5 and new row 2 reads old row 4. With 0 rows the loop never
        ' runs, and an empty list with the same columns still replaces the original.
        With oLookupList

            'step through each row....
            For lRowIndex = 1 To .RowCount
                'get current item to the lookuplist reversed rowindex
                lToRowIndex = .RowCount - (lRowIndex - 1)

                'step through each column.....
                For lColIndex = 1 To .Columns.Count
                    'store value in the new list, just save the rowindex as a number in column 1
                    If lColIndex = 1 Then
                        ' Column 1 is not copied. It is renumbered with the new row index, so it
                        ' stays ascending after the other columns are reversed.
                        oLookupListNew.StoreValue(lRowIndex, lColIndex, CStr(lRowIndex), False)
                    Else
                        Dim strcolumnValue As String = String.Empty       'holds each value as retrieved
                        'get the current column value
                        .GetLookupValueRowColumn(lToRowIndex, lColIndex, strcolumnValue)
                        'store value in the new list
                        oLookupListNew.StoreValue(lRowIndex, lColIndex, strcolumnValue, False)
                        strcolumnValue = Nothing
                    End If
                Next
                'now reset the to row counter
                lToRowIndex = 0
            Next

        End With

#End Region

#Region " Remove Old List And Add New Reversed List "
        ' The old list is deleted before the new one is added because both share the same name.
        ' A failure during the copy above jumps to ExitSub and skips this replacement.
        mobjProject.LookupLists.DeleteLookupList(strListName, True)


        With mobjProject.LookupLists
            .AddLookupListByObject(oLookupListNew, True)
        End With

#End Region

ExitSub:
        On Error Resume Next

        'clear objects
        oLookupList = Nothing
        oLookupListNew = Nothing

        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        ' Execution jumps to ExitSub rather than continuing after the failing statement.
        Resume ExitSub

    End Sub

    Public Function Execute_RunWorkflow(ByRef objAction As FOXProject.CAction) As Boolean

        Dim strNWCLetter As String
        Dim sResults As String = String.Empty
        Dim strAccessToken As String = String.Empty
        Dim strWorkflowID As String = String.Empty
        Dim bSaveTo As Boolean = False
        Dim strSaveToLoc As String = String.Empty

        Dim objStartDataJsonSchema As Newtonsoft.Json.Linq.JObject = Nothing
        Dim objStartDataJsonObject As Newtonsoft.Json.Linq.JObject = Nothing
        Dim objOptionsJsonObject As Newtonsoft.Json.Linq.JObject = Nothing
        Dim strFileName As String = String.Empty
        Dim strCallBackURL As String = String.Empty


        Dim cursor_status As Cursor = Cursor.Current

        On Error GoTo ErrorHandler
        ' The wait cursor is restored only at ExitPoint, so every early exit jumps there instead
        ' of leaving the function directly.
        Cursor.Current = Cursors.WaitCursor

        ' With no connections, this is only traced. No action error is set and the function
        ' returns False.
        If mobjProject.NWCConnections Is Nothing OrElse mobjProject.NWCConnections.Count < 1 Then
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "There are no Workflow Connections!")
                End If
            End If
            GoTo ExitPoint
        End If

        'get the letter of the saved connection to use
        With objAction.ExtProp
            ' If NWC_LETTER is absent, the access token stays empty and the API calls below are
            ' made without one.
            If .PropertyExists("NWC_LETTER") Then
                strNWCLetter = .Value("NWC_LETTER")
                'verify it exists, then get token
                If mobjProject.NWCConnections.ItemExistsByKey(strNWCLetter) Then
                    strAccessToken = mobjProject.NWCConnections.NWCConnection(strNWCLetter).AccessToken
                Else
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn = True Then
                            Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The Workflow Connection """ & strNWCLetter & """ does not exist!")
                        End If
                    End If
                    GoTo ExitPoint
                End If
            End If
            If .PropertyExists("RUNWORKFLOWWORKFLOWID") Then                'get the workflow to run
                strWorkflowID = .Value("RUNWORKFLOWWORKFLOWID")
            End If
            If .PropertyExists("RUNWORKFLOWSAVETO") Then                'get if to save response to a variable
                bSaveTo = .Value("RUNWORKFLOWSAVETO")
            End If
            If .PropertyExists("RUNWORKFLOWSAVETOLOC") Then             'get the variable to save the response to
                strSaveToLoc = .Value("RUNWORKFLOWSAVETOLOC")
            End If
        End With


        ' On failure, sResults holds the text reported as the action error.
        If mobjNWCAPI.GetWorkflowDesign(strWorkflowID, strAccessToken, sResults) Then
            objStartDataJsonSchema = Newtonsoft.Json.Linq.JObject.Parse(sResults)
            objStartDataJsonObject = New Newtonsoft.Json.Linq.JObject()
            ' Each schema field is matched to an action property by label, not by position,
            ' because the two orders can differ.
            For Index As Integer = 0 To objStartDataJsonSchema("workflow")("startData").Children().Count - 1
                Dim strFieldName As String = objStartDataJsonSchema("workflow")("startData")(Index)("name").ToString()          'holds the JSon schema name of the field
                Dim sFieldType As String = objStartDataJsonSchema("workflow")("startData")(Index)("type").ToString()            'holds the JSon schema type of the field
                Dim strFieldLabel As String = objStartDataJsonSchema("workflow")("startData")(Index)("label").ToString()        'holds the field label, use label for tokenizing values
                ' This is declared as Object because a collection field replaces the string with a
                ' JArray.
                Dim objFieldValue As Object = String.Empty
                Dim iFieldPosition As Integer = 0
                Dim bFoundMatchingField As Boolean = False
                ' This stays at the enum's default value when no collection-type property is
                ' stored for the matched field.
                Dim eFieldCollectionType As FOXEnum.genmRunWorkflowFieldCollectionType = Nothing

                'find field value for the UI field name (label)
                While objAction.ExtProp.PropertyExists("RUNWORKFLOWSTARTDATAFIELDVALUE" & iFieldPosition)
                    If CStr(objAction.ExtProp.Value("RUNWORKFLOWSTARTDATAFIELDLABEL" & iFieldPosition)) = strFieldLabel Then
                        objFieldValue = CStr(objAction.ExtProp.Value("RUNWORKFLOWSTARTDATAFIELDVALUE" & iFieldPosition))
                        objFieldValue = mobjEngine_Tokens.TranslateEntireString(CStr(objFieldValue), False, False)
                        bFoundMatchingField = True

                        'get the start data as collection type 
                        If objAction.ExtProp.PropertyExists("RUNWORKFLOWSTARTDATAFIELDCOLLECTIONTYPE" & iFieldPosition) Then
                            eFieldCollectionType = objAction.ExtProp.Value("RUNWORKFLOWSTARTDATAFIELDCOLLECTIONTYPE" & iFieldPosition)
                            ' The first field with a matching label wins. Later duplicates are
                            ' never read.
                            Exit While
                        Else
                            Exit While
                        End If
                    End If
                    iFieldPosition += 1
                End While
                'confirm that we matched JSon schema against inputs, order of field in Json schema list can be diff from order of UI RPA on the Action UI
                If Not bFoundMatchingField Then
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn = True Then
                            Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "There was no field matching """ & strFieldLabel & """ found in the action properties")
                        End If
                    End If
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.iGRPSvcStartErrors, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("TARGET_NONE_RUNWORKFLOW_ERROR_NOFIELD").Replace("~#1", strFieldLabel))
                    ' One unmatched schema field stops the whole workflow start.
                    GoTo ExitPoint
                End If
                'confirm that the value can be cast to the data type as specified in the JSon schema
                Select Case sFieldType.ToUpper
                    Case "TEXT"
                        'standard text not validated for data type 

                    Case "DATETIME"
                        'must be a date
                        If Not IsDate(objFieldValue) Then
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The """ & strFieldName & """ field is not a Date")
                                End If
                            End If
                            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.iGRPSvcStartErrors, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("TARGET_NONE_RUNWORKFLOW_ERROR_FIELDDATE").Replace("~#1", strFieldLabel))
                            GoTo ExitPoint
                        End If
                        'cast to universal datetime format
                        Dim dtGoodDate As Date = Date.Parse(objFieldValue)
                        ' The "s" format is the sortable yyyy-MM-ddTHH:mm:ss form, with no
                        ' time-zone offset. Parsing uses the current culture.
                        objFieldValue = dtGoodDate.ToString("s")

                    ' Boolean.TryParse accepts only "true" or "false" in any letter case, with
                    ' surrounding spaces allowed. The value is still sent as a string.
                    Case "BOOLEAN"
                        'must be a Boolean
                        If Not Boolean.TryParse(objFieldValue, False) Then
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The """ & strFieldName & """ field is not a Boolean")
                                End If
                            End If
                            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.iGRPSvcStartErrors, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("TARGET_NONE_RUNWORKFLOW_ERROR_FIELDBOOLEAN").Replace("~#1", strFieldLabel))
                            GoTo ExitPoint
                        End If

                    Case "INTEGER"
                        'must be int32 
                        If Not IsNumeric(objFieldValue) OrElse CStr(objFieldValue).Contains(".") Then
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The """ & strFieldName & """ field is not an integer")
                                End If
                            End If
                            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.iGRPSvcStartErrors, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("TARGET_NONE_RUNWORKFLOW_ERROR_FIELDINTEGER").Replace("~#1", strFieldLabel))
                            GoTo ExitPoint
                        End If

                    ' The value is validated only, and is sent as text.
                    Case "DECIMAL"
                        'must be decimal 
                        If Not IsNumeric(objFieldValue) Then
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The """ & strFieldName & """ field is not an decimal")
                                End If
                            End If
                            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.iGRPSvcStartErrors, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("TARGET_NONE_RUNWORKFLOW_ERROR_FIELDDECIMAL").Replace("~#1", strFieldLabel))
                            GoTo ExitPoint
                        End If

                    Case "FILE"
                        'must be full path on disk
                        If Not mobjWin32Helper.IsValidFullPath(objFieldValue) Then
                            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.iGRPSvcStartErrors, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("TARGET_NONE_RUNWORKFLOW_ERROR_INVALIDFILEPATH").Replace("~#1", CStr(objFieldValue)))
                            GoTo ExitPoint
                        Else
                            'validated file is on disk, upload the file to the workflow cloud
                            If mobjNWCAPI.UploadFile(strWorkflowID, strAccessToken, strFileName, objFieldValue, sResults) Then
                                objFieldValue = sResults
                            Else 'file failed to upload
                                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.iGRPSvcStartErrors, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("TARGET_NONE_RUNWORKFLOW_ERROR_FILEUPLOADFAIL"))
                                GoTo ExitPoint
                            End If
                        End If

                    Case "COLLECTION"

                        'must be the field value and the value should contain one or more delimited string value, formatted {false,true,false,false}
                        Dim jsonArray As New Newtonsoft.Json.Linq.JArray 'single array 
                        ' The split is on commas that are outside double quotes. For example,
                        ' a,"b,c",d gives a | "b,c" | d, and the quotes stay in the parts.
                        Dim sCollection() As String = Regex.Split(CStr(objFieldValue), ",(?=(?:[^""]*""[^""]*"")*(?![^""]*""))")     ' Split collection string

                        'if a file type, then each value is a full path local to on disk file, upload it and put the file urls into the json array

                        If eFieldCollectionType = FOXEnum.genmRunWorkflowFieldCollectionType.iGRPRWC_FILES Then
                            For Each strLocalFileName As String In sCollection
                                'test if the value is a full path on disk
                                If Not mobjWin32Helper.IsValidFullPath(strLocalFileName) Then
                                    ' The message shows the whole collection text, not just the
                                    ' entry that failed.
                                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.iGRPSvcStartErrors, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("TARGET_NONE_RUNWORKFLOW_ERROR_INVALIDFILEPATH").Replace("~#1", CStr(objFieldValue)))
                                    GoTo ExitPoint
                                Else
                                    'validated file is on disk, upload the file to the workflow cloud
                                    If mobjNWCAPI.UploadFile(strWorkflowID, strAccessToken, strFileName, strLocalFileName, sResults) Then
                                        ' Each uploaded file adds one response string to the
                                        ' array, in the order the entries appear in the collection
                                        ' text.
                                        jsonArray.Add(sResults)
                                    Else 'file failed to upload
                                        mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.iGRPSvcStartErrors, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("TARGET_NONE_RUNWORKFLOW_ERROR_FILEUPLOADFAIL"))
                                        GoTo ExitPoint
                                    End If
                                End If
                            Next

                            'otherwise if the type is choice, then the value is a choice name
                        Else
                            For Each strChoiceName As String In sCollection
                                ' Choice entries are trimmed and added as strings.
                                jsonArray.Add(strChoiceName.Trim)
                            Next
                        End If
                        'put the list into the value
                        objFieldValue = jsonArray
                End Select
                'add the JToken for the startData 
                objStartDataJsonObject.Add(New Newtonsoft.Json.Linq.JProperty(strFieldName, objFieldValue))
            Next

        Else
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.iGRPSvcStartErrors, System.Reflection.MethodBase.GetCurrentMethod, sResults)
            ' No workflow is started if its design cannot be read.
            GoTo ExitPoint
        End If

        'we start with creating the start data request 
        'create json array to represent the start data
        objOptionsJsonObject = New Newtonsoft.Json.Linq.JObject()

        'add the JToken for the options
        With objOptionsJsonObject
            .Add(New Newtonsoft.Json.Linq.JProperty("callbackUrl", strCallBackURL))
        End With

        'add both startdata and options to the JObject
        Dim jsonStartObject As New Newtonsoft.Json.Linq.JObject()
        jsonStartObject.Add("startData", objStartDataJsonObject)
        jsonStartObject.Add("options", objOptionsJsonObject)

        'at this point we have verified the inputs so we can start the workflow
        If mobjNWCAPI.StartWorkflow(strWorkflowID, strAccessToken, strFileName, jsonStartObject.ToString, sResults) Then
            If bSaveTo Then 'save response
                ' The response is saved only to a variable that already exists. An unknown name
                ' discards the response without an error.
                If mobjVariables.VariableExists(strSaveToLoc) Then
                    mobjVariables.VariableByName(strSaveToLoc).SetValue(sResults)
                End If
            End If
            ' Every path that jumps to ExitPoint before this point leaves the result at its
            ' default of False.
            Execute_RunWorkflow = True
        Else
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.iGRPSvcStartErrors, System.Reflection.MethodBase.GetCurrentMethod, sResults)
            Execute_RunWorkflow = False
        End If

ExitPoint:

        On Error Resume Next
        ' The cursor that was captured on entry is restored on every exit path, including after
        ' errors.
        Cursor.Current = cursor_status
        Exit Function

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        ' Execution leaves the function through ExitPoint, so later steps, including the start
        ' call, do not run.
        Resume ExitPoint

    End Function
#End Region

End Class
