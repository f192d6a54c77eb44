' Members of the session class that decide whether the open project's botflow is published on the
' license server, and that unpublish it. Both publishing methods read `mobjProject.Publish`,
' mainly `CurrentBotflowID`, `RequiresPublishing` and `Hash`, and the `Botflows` list and counts
' kept by `mobjLicActivationHelper`. Publishing goes through the `ShowDeclareForm` and
' `UpdatePublisheBotflow` events and the `mblnDeclarationAdded` flag, which is checked right after
' the event is raised. The same part also holds message-box and error-notification helpers, a
' refresh of running browsers, documents, Excel workbooks, emulators and PDFs, and an indexed
' lookup into the declared-website list. Every method uses an `On Error GoTo` handler that logs
' the error and uses `Resume Next`, so a failing statement is skipped rather than ending the call.
Imports FOXClientLicense
Imports FOXEnum
Imports FOXThemes
Imports System.ComponentModel
Imports System.Reflection
Imports FOXSendInput
Partial Public Class CSession
    Implements IControlCore
    Implements IDisposable
    Implements ISession

#Region "CLASS LEVEL VARIABLES and CONSTANTS"

#End Region

#Region "Events"

#Region "EVENTS: Friend raised Events"

#End Region

#End Region

#Region "BotflowPublishCode"

    ''' <summary>
    ''' Returns True when the project at `strProjectFullPath` counts as published. That is the case
    ''' when its botflow ID is on the license server's list and it does not require publishing, when
    ''' it holds no matched ID and does not require publishing, or when the declare form added a
    ''' declaration. `blnBotFlowJustPublished` is True only in the last case. With `blnRaiseEvents`
    ''' False it raises no events and only copies the ID reported by `BotflowExists` into the
    ''' project.
    ''' </summary>
    Public Function IsBotFlowPublished(strProjectFullPath As String, ByRef blnBotFlowJustPublished As Boolean, blnRaiseEvents As Boolean) As Boolean _
        Implements ISession.IsBotFlowPublished
        Dim intX As Integer = 0
        Dim intEnumBotflowPublishErrorCode As Integer = 0
        Dim aryPublishedBotflowInfos() As BotflowInfo = Nothing
        Dim objProductKeyInfo As FOXClientLicense.CProductKeyInfo = Nothing
        Dim strHashID As String = String.Empty
        Dim blnResult As Boolean = False
        Dim blnSignatureMatches As Boolean = False
        Dim intBotFlowPublishedInfoIndex As Integer = 0
        Dim intRegisteredBotflowID As Integer = 0
        Dim strScaledRegisteredBotFlowSignature As String = String.Empty
        Dim blnIsBotflowRegistered As Boolean = False
        Dim intErrorNumber As Integer
        Dim strMsg As String

        ' Errors jump to `L2`, which logs them and resumes at the statement after the one that
        ' failed, so the checks below keep running with whatever values were set before the error.
        On Error GoTo L2

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                Call mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, genmTraceProcessType.mePubliclyExposed,
                                            genmTraceLineColor.meGrayBackground)
                Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Inbound param -> " &
                                           "strProjectFullPath='" &
                                           strProjectFullPath & "'",
                                           genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                           blnIsProcessedItem:=False, objLineColor:=genmTraceLineColor.meGrayBackground)
            End If
        End If

        ' Both results are cleared first, so every early jump to `L1` returns False and reports
        ' that nothing was just published.
        blnResult = False
        blnBotFlowJustPublished = False

        ' A null, empty or whitespace-only path returns False before any license or project state
        ' is touched.
        If String.IsNullOrWhiteSpace(strProjectFullPath) Then
            GoTo L1
        End If

        ' This object is given the session's diagnostics and is released again at `L1`.
        objProductKeyInfo = New FOXClientLicense.CProductKeyInfo
        objProductKeyInfo.Diag = mobjDiag

        'SEE IF WE ARE A BOTFLOW LICENSE. IF NOT EXIT FUNC
        If mobjLicActivationHelper.Edition.Features.ItemByFeatureID(FOXEnum.genmFeatureID.meBotflows) _
            .Value <> FOXEnum.genmFeatureLicensingModel.meBotflow Then
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Product Edition ID -> " & _
                                               mobjLicActivationHelper.Edition.EditionID & " is not BotFlow ID.",
                                               genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                               blnIsProcessedItem:=False,
                                               objLineColor:=genmTraceLineColor.meGrayBackground)
                End If
            End If
            ' Under any licensing model other than the botflow model, the method returns False
            ' without looking at the project or raising any event.
            GoTo L1
        Else
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Product Edition ID -> " & _
                                               mobjLicActivationHelper.Edition.EditionID & " is BotFlow.",
                                               genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                               blnIsProcessedItem:=False,
                                               objLineColor:=genmTraceLineColor.meGrayBackground)
                End If
            End If
        End If

        ' Snapshot of the published botflows held by the license helper; the loop below only
        ' compares `BotflowID` values from it.
        aryPublishedBotflowInfos = mobjLicActivationHelper.Botflows

        'returns number of published botflows on the senior server
        With mobjProject.Publish

            ' Debug output of the flag that decides the outcome of both branches below.
            FOXDiag.modDiag.MyPrintMsg(MethodBase.GetCurrentMethod, "Requires Publishing -> " &
                                       .RequiresPublishing.ToString)

        End With

        ' A `CurrentBotflowID` of 0 means the project holds no botflow ID, so the list is not
        ' searched and only `RequiresPublishing` decides the result.
        If mobjLicActivationHelper.BotflowCount > 0 AndAlso mobjProject.Publish.CurrentBotflowID <> 0 Then

            For intX = 0 To UBound(aryPublishedBotflowInfos)

                ' The match is by botflow ID only; the stored `Signature` is written to the trace
                ' but is not compared here.
                If mobjProject.Publish.CurrentBotflowID = aryPublishedBotflowInfos(intX).BotflowID Then

                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then
                            Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "FOUND a matching Botflow ID for the Current project Botflow ID '" & _
                                                       aryPublishedBotflowInfos(intX).BotflowID.ToString & _
                                                       "'on the list of 'Published Projects' AND the Boflow Signature Saved '" & _
                                                       aryPublishedBotflowInfos(intX).Signature & "'",
                                                       genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                                       blnIsProcessedItem:=False,
                                                       objLineColor:=genmTraceLineColor.meGrayBackground)
                        End If
                    End If

                    ' A listed ID with no pending changes is published: the method returns True at
                    ' once, skipping `BotflowExists` and every event.
                    If mobjProject.Publish.RequiresPublishing = False Then

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn Then
                                Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "mobjProject.Publish.RequiresPublishing =  'FALSE'",
                                                           genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                                           blnIsProcessedItem:=False,
                                                           objLineColor:=genmTraceLineColor.meGrayBackground)
                            End If
                        End If
                        blnResult = True
                        GoTo L1
                    Else
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn Then
                                Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "mobjProject.Publish.RequiresPublishing =  'TRUE'",
                                                           genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                                           blnIsProcessedItem:=False,
                                                           objLineColor:=genmTraceLineColor.meGrayBackground)
                            End If
                        End If
                        ' The ID is registered but the project changed, so the index is kept for
                        ' tracing and the loop stops. `BotflowExists` below still runs and its
                        ' answer replaces `blnIsBotflowRegistered`.
                        intBotFlowPublishedInfoIndex = intX
                        blnIsBotflowRegistered = True
                        blnResult = False
                        Exit For
                    End If
                End If
            Next
        Else
            ' With no listed botflows or no project ID, an unchanged project is treated as
            ' published; a changed one falls through to the server check.
            If mobjProject.Publish.RequiresPublishing = False Then
                blnResult = True
                GoTo L1
            End If
        End If


        ' Every path that sets `blnResult` to True has already jumped to `L1`, so reaching here
        ' means the project was not confirmed as published.
        If blnResult = False Then
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    If blnIsBotflowRegistered = False Then
                        Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "FAILED to find the Project with the Botflow ID -> " & _
                                                   mobjProject.Publish.CurrentBotflowID & ".",
                                                   genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                                   blnIsProcessedItem:=False,
                                                   objLineColor:=genmTraceLineColor.meGrayBackground)
                    Else
                        Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "FAILED to find the Project with the a Matching Signature for Botflow ID -> " & _
                                                   mobjProject.Publish.CurrentBotflowID & ".",
                                                   genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                                   blnIsProcessedItem:=False,
                                                   objLineColor:=genmTraceLineColor.meGrayBackground)
                    End If
                    Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "BEFORE calling BotflowExists(" &
                                               mobjProject.Publish.CurrentBotflowID & ").",
                                               genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                               blnIsProcessedItem:=False,
                                               objLineColor:=genmTraceLineColor.meGrayBackground)
                End If
            End If

            ' Asks the server about this project path for this domain and computer. Through ByRef
            ' it returns the registered botflow ID, a second integer that is later passed to
            ' `UpdatePublisheBotflow`, the registered signature, and a signature-match flag that
            ' this method never reads.
            If BotflowExists(strProjectFullPath, mobjLicActivationHelper.GetDomainName(True, ""), mobjFTWin32.GetComputerName,
                                                  intRegisteredBotflowID, _
                                                  intEnumBotflowPublishErrorCode, strScaledRegisteredBotFlowSignature,
                                                  blnSignatureMatches) = False Then

                ' Not found on the server: the project is treated as unregistered, even if the
                ' loop above matched its ID in the local list.
                blnIsBotflowRegistered = False

                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then
                        Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "BEFORE re-checking the 'Published Projects' list.",
                                                   genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                                   blnIsProcessedItem:=False,
                                                   objLineColor:=genmTraceLineColor.meGrayBackground)
                    End If
                End If

                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then
                        Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Aft query BotflowExists(" &
                                                   mobjProject.Publish.CurrentBotflowID &
                                                   ") The Botflow was NOT found on the Server",
                                                   genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                                   blnIsProcessedItem:=False,
                                                   objLineColor:=genmTraceLineColor.meGrayBackground)
                    End If
                End If
            Else
                ' Found on the server, which drives the `UpdatePublisheBotflow` branch below.
                blnIsBotflowRegistered = True
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then
                        Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                                                   "Aft query BotflowExists(" &
                                                   mobjProject.Publish.CurrentBotflowID & ") The Botflow WAS found on the Server Signature '" & strScaledRegisteredBotFlowSignature &
                                                   "' does not match  to mobjProject.Publish.Hash -> " &
                                                   mobjProject.Publish.Hash,
                                                   genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                                   blnIsProcessedItem:=False,
                                                   objLineColor:=genmTraceLineColor.meGrayBackground)
                    End If
                End If

            End If
        End If

        ' Events are raised only when the caller asks for them; otherwise the `Else` at the end
        ' just copies the server's botflow ID into the project.
        If blnRaiseEvents = True Then
            With mobjLicActivationHelper
                If blnIsBotflowRegistered = False Then
                    ' A site license skips the seat-count check, so a new botflow can always be
                    ' declared.
                    If mobjLicActivationHelper.BotflowSiteLicense = True Then
                        'Do Nothing We Can Add This Project. Using a Web Site License
                    Else
                        ' Seat check, for example: 5 licenses with 5 botflows gives 5 <= 5, so the
                        ' limit message is raised; 6 licenses with 5 botflows passes on to the
                        ' declare form.
                        If .TotalBotflowLicenses <= .BotflowCount Then
                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn Then
                                    Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                                                               "BEFORE raising ShowDeclaredLimitReachedMsg() event.",
                                                               genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                                               blnIsProcessedItem:=False,
                                                               objLineColor:=genmTraceLineColor.meGrayBackground)
                                End If
                            End If

                            RaiseEvent ShowDeclaredLimitReachedMsg(True)

                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn Then
                                    Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                                                               "AFTER raising ShowDeclaredLimitReachedMsg() event.",
                                                               genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                                               blnIsProcessedItem:=False,
                                                               objLineColor:=genmTraceLineColor.meGrayBackground)
                                End If
                            End If
                            ' After the limit message the method returns False without showing the
                            ' declare form.
                            GoTo L1
                        End If
                    End If
                End If
            End With
            If blnIsBotflowRegistered = False Then
                ' Cleared before the event is raised, so only a change made while the
                ' `ShowDeclareForm` handlers run, synchronously inside `RaiseEvent`, can let the
                ' check below report success.
                mblnDeclarationAdded = False

                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then
                        Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "BEFORE raising ShowDeclareForm() " &
                                                   "event -> (strProjectFullPath='" & strProjectFullPath & "')",
                                                   genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                                   blnIsProcessedItem:=False,
                                                   objLineColor:=genmTraceLineColor.meGrayBackground)
                    End If
                End If
                ' A new hash is made before the event, so the form receives the fresh `Hash`
                ' value, not the one the project had before.
                mobjProject.Publish.CreateNewHashID()

                ' The form gets the project path and the new hash, not `strProjectFullPath`,
                ' followed by the fixed flags False and True.
                RaiseEvent ShowDeclareForm(mobjProject.Publish.ProjectPath, mobjProject.Publish.Hash, False, True)

                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then
                        Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "AFTER raising ShowDeclareForm() " &
                                                   "event -> (strProjectFullPath='" & strProjectFullPath & "')",
                                                   genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                                   blnIsProcessedItem:=False,
                                                   objLineColor:=genmTraceLineColor.meGrayBackground)
                    End If
                End If
            Else
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then
                        Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "BEFORE raising UpdatePublisheBotflow() " &
                                                   "event -> (intBotflowPublishedIndex='" & intBotFlowPublishedInfoIndex.ToString & "')",
                                                   genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                                   blnIsProcessedItem:=False,
                                                   objLineColor:=genmTraceLineColor.meGrayBackground)
                    End If
                End If

                ' The botflow ID and the product key ID are the ones BotflowExists returned (the
                ' product key ID in intEnumBotflowPublishErrorCode), since this branch is reached
                ' only after that call found the botflow.
                RaiseEvent UpdatePublisheBotflow(intRegisteredBotflowID, intEnumBotflowPublishErrorCode)

                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then
                        Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Aft raising UpdatePublisheBotflow() " &
                                                   "event -> (intBotflowPublishedIndex='" & intBotFlowPublishedInfoIndex.ToString & "')",
                                                   genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                                   blnIsProcessedItem:=False,
                                                   objLineColor:=genmTraceLineColor.meGrayBackground)
                    End If
                End If

            End If

            ' The declare-form result is read here. If it added a declaration, the method returns
            ' True and marks the botflow as just published; otherwise it returns False. An already
            ' registered botflow also returns False after its update event.
            If blnIsBotflowRegistered = False Then
                If mblnDeclarationAdded = True Then
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then
                            Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                                                       "SUCCESFULLY published project -> " & strProjectFullPath,
                                                       genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                                       blnIsProcessedItem:=False,
                                                       objLineColor:=genmTraceLineColor.meGrayBackground)
                        End If
                    End If
                    ' Success follows only from `mblnDeclarationAdded` being True after the event,
                    ' not from any check made by this method.
                    blnResult = True
                    blnBotFlowJustPublished = True

                    'Get the published botflow id for this project
                    Call Handle_GetCurrentBotflowID()

                    'OrignalBotflowID is used to help detect differences
                    mobjProject.OrignalBotflowID = mobjProject.Publish.CurrentBotflowID
                Else
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then
                            Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Project '" & strProjectFullPath &
                                                       "' was NOT Published.",
                                                       genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                                       blnIsProcessedItem:=False,
                                                       objLineColor:=genmTraceLineColor.meGrayBackground)
                        End If
                    End If
                    'Registration of botflow failed for some reason
                End If
            Else
                'This takes care of an issue when registration key file is deleted by accident
                mobjProject.Publish.CurrentBotflowID = intRegisteredBotflowID
                ' `OrignalBotflowID` is set to the same value as `CurrentBotflowID`, so the two
                ' IDs agree after this no-events call.
                mobjProject.OrignalBotflowID = intRegisteredBotflowID
            End If
        End If

L1:
        ' From here on, errors are ignored, so the cleanup and tracing cannot re-enter the handler
        ' at `L2`.
        On Error Resume Next

        objProductKeyInfo = Nothing

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Returning -> (blnResult=" &
                                           blnResult.ToString() & ")",
                                           genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                           blnIsProcessedItem:=False,
                                           objLineColor:=genmTraceLineColor.meGrayBackground)

                Call mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, genmTraceProcessType.mePubliclyExposed,
                                           genmTraceLineColor.meGrayBackground)
            End If
        End If

        ' The function result is assigned only here, so every path, early jumps included, returns
        ' the last value of `blnResult`.
        IsBotFlowPublished = blnResult
        Exit Function
L2:
        ' The error number and text are read first, before any other call can reset `Err`.
        intErrorNumber = Err.Number
        strMsg = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, intErrorNumber, strMsg,
                                          genmTraceProcessType.meDefault, genmTraceLineColor.meRed)
            End If
        End If
        Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod,
                                        intErrorNumber, strMsg)
        ' Goes back to the statement after the failing one inside the method body, not to `L1`.
        Resume Next
    End Function


    ''' <summary>
    ''' Removes the project's botflow from the license server after a cooldown check and a Yes/No
    ''' confirmation. The result is True when the botflow is gone, was not found, or has pending
    ''' changes. Whatever the result, it is written into `RequiresPublishing` before returning.
    ''' </summary>
    Public Function IsBotFlowUnpublished(strProjectFullPath As String, blnRaiseEvents As Boolean) As Boolean _
        Implements ISession.IsBotFlowUnpublished
        Dim intX As Integer = 0
        Dim aryPublishedBotflowInfos() As BotflowInfo = Nothing
        Dim blnFoundBotflow As Boolean = False
        Dim intBotFlowID As Integer = 0
        Dim strBotflowFileName As String = String.Empty
        Dim datDateLastChanged As Date = Nothing
        Dim typServerDateinfo As FOXClientLicense.modLicenseConstants.ServerTimeInfo = Nothing
        Dim datServerDateTime As Date = Nothing
        Dim intProtectionPeriodDays As Integer = 0
        Dim blnBotflowUnpublished As Boolean = False
        Dim intErrorNumber As Integer
        Dim strMsg As String

        On Error GoTo L2

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                Call mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, genmTraceProcessType.mePubliclyExposed,
                                            genmTraceLineColor.meGrayBackground)
                Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Inbound param -> " &
                                           "strProjectFullPath='" &
                                           strProjectFullPath & "'",
                                           genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                           blnIsProcessedItem:=False, objLineColor:=genmTraceLineColor.meGrayBackground)
            End If
        End If

        ' This flag records only that a matching, unchanged botflow was found; the method's result
        ' is `blnBotflowUnpublished`.
        blnFoundBotflow = False


        'SEE IF WE ARE A BOTFLOW LICENSE. IF NOT EXIT FUNC
        If mobjLicActivationHelper.Edition.Features.ItemByFeatureID(FOXEnum.genmFeatureID.meBotflows) _
            .Value <> FOXEnum.genmFeatureLicensingModel.meBotflow Then
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Product Edition ID -> " & _
                                               mobjLicActivationHelper.Edition.EditionID & " is not BotFlow ID.",
                                               genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                               blnIsProcessedItem:=False,
                                               objLineColor:=genmTraceLineColor.meGrayBackground)
                End If
            End If
            ' Under a non-botflow licensing model the result stays False, so `RequiresPublishing`
            ' is also set False at `L1`.
            GoTo L1
        Else

            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Product Edition ID -> " & _
                                               mobjLicActivationHelper.Edition.EditionID & " is BotFlow.",
                                               genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                               blnIsProcessedItem:=False,
                                               objLineColor:=genmTraceLineColor.meGrayBackground)
                End If
            End If

            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "BEFORE calling UpdateBotflowListInfo().",
                                               genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                               blnIsProcessedItem:=False,
                                               objLineColor:=genmTraceLineColor.meGrayBackground)
                End If
            End If

            ' The botflow list is refreshed before `Botflows` is read below, so the search works
            ' on the list this call produced.
            Call UpdateBotflowListInfo(True)

            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "AFTER calling UpdateWebsiteListInfo().",
                                               genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                               blnIsProcessedItem:=False,
                                               objLineColor:=genmTraceLineColor.meGrayBackground)
                End If
            End If

            ' Local copy of the list that the ID search walks through.
            aryPublishedBotflowInfos = mobjLicActivationHelper.Botflows


            'This avoids an abend when a flow is opened while no botflows are registered yet
            'on the license server for this account.
            'CurrentBotflowID <> 0 is checked because the botflow may already be registered while the
            'project still holds its ID; it would then not be found on the list of published projects
            'and a new botflow ID would be requested, which fails if the license server has no room left.

            If mobjLicActivationHelper.BotflowCount > 0 AndAlso mobjProject.Publish.CurrentBotflowID <> 0 Then

                ' The loop runs only when the guard above holds, so an empty list or a project ID
                ' of 0 is never searched.
                For intX = 0 To UBound(aryPublishedBotflowInfos)

                    If mobjProject.Publish.CurrentBotflowID = aryPublishedBotflowInfos(intX).BotflowID Then

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn Then
                                Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "FOUND a matching SIGNATURE for the Current project Botflow ID '" & _
                                                           aryPublishedBotflowInfos(intX).Signature & _
                                                           "'on the list of 'Published Projects' AND the Boflow Signature Saved '" & _
                                                           aryPublishedBotflowInfos(intX).Signature & "' Current file signature -> '" &
                                                           mobjProject.Publish.Hash & "' Requres Publishing flag -> '" &
                                                           mobjProject.Publish.RequiresPublishing.ToString & "'",
                                                           genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                                           blnIsProcessedItem:=False,
                                                           objLineColor:=genmTraceLineColor.meGrayBackground)
                            End If
                        End If

                        ' Only an unchanged project can be deleted. Its ID, file name and
                        ' last-change date are kept for the cooldown check, the prompt and the
                        ' server delete.
                        If mobjProject.Publish.RequiresPublishing = False Then
                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn Then
                                    Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "FOUND the Project full path '" &
                                                               aryPublishedBotflowInfos(intX).BotflowFileName &
                                                               "'on the list of 'Published Projects' AND the Boflow Signature Saved '" &
                                                               aryPublishedBotflowInfos(intX).Signature &
                                                               "' IS AN EXACT MATCH to the current file signature -> '" &
                                                               mobjProject.Publish.Hash & "'",
                                                               genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                                               blnIsProcessedItem:=False,
                                                               objLineColor:=genmTraceLineColor.meGrayBackground)
                                End If
                            End If

                            ' The stored ID is the one sent to `DeleteBotflow`; the file name is
                            ' used in the prompt and the history log.
                            intBotFlowID = aryPublishedBotflowInfos(intX).BotflowID
                            strBotflowFileName = aryPublishedBotflowInfos(intX).BotflowFileName
                            datDateLastChanged = aryPublishedBotflowInfos(intX).DateLastChanged
                            blnFoundBotflow = True

                            Exit For
                        End If
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn Then
                                Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "FOUND the Project full path '" &
                                                           aryPublishedBotflowInfos(intX).BotflowFileName &
                                                           "'on the list of 'Published Projects' BUT the Boflow Signature Saved '" &
                                                           aryPublishedBotflowInfos(intX).Signature & "' Current file signature -> '" &
                                                           mobjProject.Publish.Hash & "' Requres Publishing flag -> '" &
                                                           mobjProject.Publish.RequiresPublishing.ToString & "'",
                                                           genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                                           blnIsProcessedItem:=False,
                                                           objLineColor:=genmTraceLineColor.meGrayBackground)
                            End If
                        End If

                        ' A matched botflow with pending changes counts as unpublished without
                        ' contacting the server, and no prompt or delete follows.
                        blnBotflowUnpublished = True

                        GoTo L1
                    End If
                Next

            Else
                ' No listed botflows, or a project ID of 0, means there is nothing to delete, so
                ' the result is True.
                blnBotflowUnpublished = True
                GoTo L1
            End If

            ' Also reached when the loop ended without a match; in that case the result is True,
            ' as when nothing is registered.
            If blnFoundBotflow = True Then
                If blnRaiseEvents = True Then
                    With mobjLicActivationHelper
                        ' The cooldown is measured against the server's date, not the local clock.
                        .LicenseActivation.QueryLicenseServerDateTime(typServerDateinfo)

                        ' Only month, day and year are joined and parsed, so the resulting date
                        ' has no time of day, which means midnight of the server's date.
                        datServerDateTime = CDate(typServerDateinfo.Month & " " _
                                                  & typServerDateinfo.Day & " " & typServerDateinfo.Year)

                        ' Locked while last change plus the cooldown is later than the server
                        ' date. For example, with 7 days and a change 3 days before the server
                        ' date, the sum is 4 days ahead, so the botflow is locked; a change 8 days
                        ' earlier falls one day behind and may be deleted.
                        intProtectionPeriodDays = .BotflowCooldownDays

                        'BOTFLOW IS CURRENTLY LOCKED!!
                        If DateAdd("d", intProtectionPeriodDays, datDateLastChanged) > datServerDateTime Then
                            ' The message uses the singular day text only when the cooldown is
                            ' exactly 1; the method then returns False without deleting anything.
                            Call MsgBox(Lang("MAINFORM_PUBLISHBOTFLOW_DELETE_CURRENTLYLOCKED") & ControlChars.NewLine &
                                        ControlChars.NewLine &
                                        Lang("MAINFORM_PUBLISHBOTFLOW_DELETE_CANNOTBEDELETEDFOR") & " " & intProtectionPeriodDays & " " &
                                        CStr(IIf(intProtectionPeriodDays = 1, Lang("MAINFORM_PUBLISHBOTFLOW_DELETE_DAY"), Lang("MAINFORM_PUBLISHBOTFLOW_DELETE_DAYS"))) & ".",
                                        MsgBoxStyle.Information, Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                            GoTo L1 'Can't continue 
                        End If

                        ' The second button, No, is the default. Any answer except Yes returns
                        ' False and leaves the botflow on the server.
                        If MsgBox(Lang("MAINFORM_BOTFLOWS_REMOVE_UNPUBLISH").Replace("~#1", strBotflowFileName), MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING")) <> MsgBoxResult.Yes Then
                            GoTo L1
                        End If

                        ' The history entry and the True result depend on the server reporting the
                        ' delete as done; a failed delete leaves the result False.
                        If .LicenseActivation.DeleteBotflow(intBotFlowID) = True Then
                            'LOG HISTORY EVENT TO THE HISTORY DATABASE!!
                            Call mobjCore.HistoryLogger.LogHistory(FOXEnum.genmHistoryEventID.meBotflowRemoved,,,,
                                                                   UCase(Trim(strBotflowFileName)))
                            blnBotflowUnpublished = True
                        End If
                    End With
                Else
                    ' Without events no prompt can be shown, so a found botflow is left in place
                    ' and the method reports False.
                    blnBotflowUnpublished = False
                End If
            Else
                ' No unchanged botflow matched the project's ID, so the project counts as
                ' unpublished.
                blnBotflowUnpublished = True
            End If
        End If
L1:
        On Error Resume Next


        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Returning -> (blnResult=" & blnFoundBotflow.ToString() & _
                                           ")", genmTraceProcessType.mePubliclyExposed, genmTraceElapsedTime.meOff,
                                           blnIsProcessedItem:=False,
                                           objLineColor:=genmTraceLineColor.meGrayBackground)
                Call mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, genmTraceProcessType.mePubliclyExposed,
                                           genmTraceLineColor.meGrayBackground)
            End If
        End If

        ' The result also sets the publish flag. After a successful delete the project needs
        ' publishing again, while a locked, declined or failed delete clears the flag.
        mobjProject.Publish.RequiresPublishing = blnBotflowUnpublished
        IsBotFlowUnpublished = blnBotflowUnpublished
        Exit Function
L2:
        intErrorNumber = Err.Number
        strMsg = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, intErrorNumber, strMsg,
                                          genmTraceProcessType.meDefault, genmTraceLineColor.meRed)
            End If
        End If
        Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod,
                                        intErrorNumber, strMsg)
        Resume Next
    End Function
#End Region

    ''' <summary>
    ''' Takes a snapshot of the browsers, documents, Excel workbooks, emulators and PDFs that are
    ''' open now, so that later steps can tell which ones are new.
    ''' </summary>
    Public Sub DetectRunningAppsForSupportedTechnologies() Implements ISession.DetectRunningAppsForSupportedTechnologies

        On Error GoTo L0

        'INITIALIZE CONTROLS AND GLOBAL INFORMATION
        '
        'Since we need to know what PRIOR Apps and Docs were open before recording we must initialize the browser collection type BEFORE
        'we record.  This information IS USED TO DETERMINE WHICH Browser/Docs are NEW and which ones we should open in the PLAYBACK
        'Script.
        Call Target.Target_Browser.Browsers.RefreshBrowserCollection()
        Call Target.Target_Browser.Browsers.RefreshDocCollection()

        ' Workbooks are refreshed before the Excel references are synchronized.
        Call Target.Target_Excel.ExcelApps.RefreshExcelAppsAndWorkbooks()
        Call Target.Target_Excel.ExcelConnections.SynchExcelReferences()
        Call Target.Target_HLLAPI.RefreshEmulatorCollection()
        Call Target.Target_PDF.RefreshPdfDocs()
        ' Errors are ignored from here to the exit, so the handler runs only for the refresh calls
        ' above.
        On Error Resume Next

        Exit Sub
L0:
        Dim intErrorNumber As Integer = Err.Number
        Dim strMsg As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, intErrorNumber, strMsg,
                                          genmTraceProcessType.meDefault, genmTraceLineColor.meRed)

            End If
        End If
        Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod,
                                        intErrorNumber, strMsg)
        ' The handler resumes at the next refresh call, so one failing target does not stop the
        ' others from refreshing.
        Resume Next
    End Sub

    ''' <summary>
    ''' Shows a message through a helper form owned by the main window and returns the button the
    ''' user chose. If any step fails, the handler logs the error and the function returns its
    ''' default value.
    ''' </summary>
    Public Function DisplayMsgBox(strMessage As String, venmMessageStyle As MsgBoxStyle,
                                     strTitle As String) As MsgBoxResult Implements ISession.DisplayMsgBox

        Dim objMsgBoxDisplayer As frmMsgBoxDisplayer = Nothing

        On Error GoTo L0

        objMsgBoxDisplayer = New frmMsgBoxDisplayer
        ' The helper form is shown non-modally with the main form as owner before the message call
        ' that yields the result.
        objMsgBoxDisplayer.Show(mobjMainForm)
        DisplayMsgBox = objMsgBoxDisplayer.ShowMsgBox(strMessage, venmMessageStyle, strTitle)

        On Error Resume Next

        'CLEAR VARIABLES FROM MEMORY
        If objMsgBoxDisplayer IsNot Nothing Then
            ' Disposed once the result is known; errors are ignored here, so a failure while
            ' disposing does not change the returned value.
            objMsgBoxDisplayer.Dispose()
            objMsgBoxDisplayer = Nothing
        End If

        Exit Function
L0:
        Dim intErrorNumber As Integer = Err.Number
        Dim strMsg As String = Err.Description
        Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod,
                                        intErrorNumber, strMsg)
        Resume Next
    End Function

    ''' <summary>
    ''' Shows an error to the user unless `blnDDE` is True, or email notification is on while
    ''' `bShowMsg` is False. `strTitle` is ByRef and comes back trimmed, or as "Warning" when it was
    ''' blank.
    ''' </summary>
    Public Sub ErrNotify(ByRef strMsg As String, ByRef strTitle As String, Optional intErrNum As Integer = 0,
                        Optional intFlags As Integer = 0, Optional bShowMsg As Boolean = True, Optional blnDDE As Boolean = False, Optional bEmailNotify As Boolean = False, Optional bEventLog As Boolean = False, Optional bHLLAPILog As Boolean = False) Implements ISession.ErrNotify

        '-------------------------------------------------------------------------------' 
        '    PURPOSE:  Error Handler that logs the error to an Error Log, then 
        '              sends a warning to the user. 
        '-------------------------------------------------------------------------------' 
        On Error GoTo L0

        Dim blnHasIntErrNum As Boolean

        ' The number only selects a branch below; a negative number with text still shows the text
        ' without the "Error n:" prefix.
        If intErrNum = 0 Then
            blnHasIntErrNum = False

        Else
            blnHasIntErrNum = True
        End If

        strTitle = Trim(strTitle)
        ' A title that is empty or all spaces is replaced by "Warning", and the caller's variable
        ' gets the new value through ByRef.
        If Len(strTitle) < 1 Then strTitle = "Warning"
        If blnDDE = False Then
            '-----------------------------------------------
            ' DISPLAY ERROR IN THE STATUS BAR OR MSGBOX 
            '-----------------------------------------------
            If bEmailNotify = False OrElse (bEmailNotify = True AndAlso bShowMsg = True) Then
                ' With a nonzero number the text is formatted here or in `ErrMsgBox`; with no
                ' number the message is passed through unchanged.
                If blnHasIntErrNum Then
                    ' True for any non-empty text, since only the empty string, or Nothing, is not
                    ' greater than "".
                    If strMsg > "" Then
                        If intErrNum > 0 Then
                            ' The prefix is built here and no number is passed on, so `ErrMsgBox`
                            ' takes its no-number branch and does not add `Err.Description`. For
                            ' example, 53 with "File missing" is shown as "Error 53: File
                            ' missing".
                            ErrMsgBox(strTitle, "Error " & CStr(intErrNum) & ": " & strMsg, , intFlags)
                        Else
                            ErrMsgBox(strTitle, strMsg, , intFlags)
                        End If
                    Else
                        ' With a number but no text, `ErrMsgBox` builds the text from the number
                        ' and `Err.Description`.
                        ErrMsgBox(strTitle, , intErrNum, intFlags)
                    End If
                Else
                    ' With no number, the message is shown as given, even if it is empty.
                    ErrMsgBox(strTitle, strMsg, , intFlags)
                End If
            End If
        End If

        On Error Resume Next

        Exit Sub

L0:
        Dim intErrNumber As Integer = Err.Number
        Dim strMsg1 As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, intErrNumber, strMsg1,
                                          genmTraceProcessType.meDefault, genmTraceLineColor.meRed)
            End If
        End If
        Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod,
                                        intErrNumber, strMsg1)
        Resume Next
    End Sub

    ''' <summary>
    ''' Builds the message box text and shows it through `DisplayMsgBox`, passing `intFlags` as the
    ''' box style and returning the button the user chose.
    ''' </summary>
    Public Function ErrMsgBox(ByRef strTitle As String, Optional strMsg As String = "", Optional intErrNum As Integer = 0, Optional intFlags As Integer = 0) As Integer Implements ISession.ErrMsgBox
        '-------------------------------------------------------------------------------
        '    PURPOSE:  This function encapsulates the MsgBox function, used to notify
        '              the user. 
        '
        '-------------------------------------------------------------------------------
        Dim strErrMsg As String = String.Empty

        On Error GoTo L0

        If intErrNum <> 0 Then
            ' This first value is always replaced by one of the two branches below.
            strErrMsg = "Error " & CStr(intErrNum)
            If strMsg = "" Then
                ' When there is no caller text, the message is "Error n: " followed by whatever
                ' `Err.Description` holds at this point, not text derived from `intErrNum`.
                strErrMsg = "Error " & CStr(intErrNum) & ": " & Err.Description
            Else
                ' Caller text comes first, then a blank line and the "Error n: description" line.
                strErrMsg = strMsg & vbNewLine & vbNewLine & "Error " & CStr(intErrNum) & ": " & Err.Description
            End If
            ' The integer flags are converted to `MsgBoxStyle` when passed to `DisplayMsgBox`.
            ErrMsgBox = DisplayMsgBox(strErrMsg, intFlags, strTitle)
        Else
            ' Only the no-number branch resets the cursor to the default arrow before showing the
            ' box.
            Cursor.Current = Cursors.Default
            ErrMsgBox = DisplayMsgBox(strMsg, intFlags, strTitle)
        End If
        On Error Resume Next

        Exit Function
L0:
        Dim intErrorNumber As Integer = Err.Number
        Dim strMsg1 As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, intErrorNumber, strMsg1,
                                          genmTraceProcessType.meDefault, genmTraceLineColor.meRed)
            End If
        End If
        Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod,
                                        intErrorNumber, strMsg1)
        Resume Next
    End Function


    ''' <summary>
    ''' Fills the three ByRef outputs from one entry of the declared-website list and returns True
    ''' when that entry could be read. All three outputs are cleared first, so a False result leaves
    ''' 0, an empty name and the default date.
    ''' </summary>
    Public Function GetDeclaredWebsiteInfo(ByRef intWebsiteID As Integer, ByRef strWebsiteName As String,
                                           ByRef datDateDeclared As DateTime, intIndex As Integer) As Boolean _
        Implements ISession.GetDeclaredWebsiteInfo
        'Gets info from the information array containing the Websites currently declared

        Dim objDeclaredWebsites() As WebsiteInfo = Nothing

        On Error GoTo L0

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                Call mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, genmTraceProcessType.meDefault,
                                            genmTraceLineColor.meDefault)
            End If
        End If

        GetDeclaredWebsiteInfo = False
        intWebsiteID = 0
        strWebsiteName = ""
        datDateDeclared = Nothing

        With mobjLicActivationHelper
            ' An index at or beyond `WebsitesListCount` returns False. For example, with a count
            ' of 3, index 3 is rejected and indexes 0 to 2 go on to the read below.
            If .WebsitesListCount <= intIndex Then
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then
                        Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The query for index [" &
                                                   intIndex.ToString & "] is beyond the bounds of the aryDeclariedWebsites() = " &
                                                   .WebsitesListCount - 1 & ".", genmTraceProcessType.meDefault,
                                                   genmTraceElapsedTime.meOff, blnIsProcessedItem:=False,
                                                   objLineColor:=genmTraceLineColor.meDefault)
                    End If
                End If

            Else

                ' The array is taken from the helper only after the count check; if the array is
                ' Nothing despite a valid count, the method logs this and returns False.
                objDeclaredWebsites = .WebsitesList
                If objDeclaredWebsites Is Nothing Then
                    'If the website count is accurate there are always declared websites
                    'therefore something weird happened
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then
                            Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                                                       "FAILED to obtain a reference to the array of Websiteinfos.",
                                                       genmTraceProcessType.meDefault, genmTraceElapsedTime.meOff,
                                                       blnIsProcessedItem:=False,
                                                       objLineColor:=genmTraceLineColor.meDefault)
                        End If
                    End If

                Else
                    ' The ID and name are converted with `CInt` and `CStr`; the date is copied as
                    ' it is.
                    intWebsiteID = CInt(objDeclaredWebsites(intIndex).WebsiteID)
                    strWebsiteName = CStr(objDeclaredWebsites(intIndex).WebsiteName)
                    datDateDeclared = objDeclaredWebsites(intIndex).DateLastChanged
                    GetDeclaredWebsiteInfo = True

                End If
            End If
        End With

        On Error Resume Next


        'SET REFERENCE TO NOTHING!
        objDeclaredWebsites = Nothing

        ' The exit trace runs on every path, including after an error, because the handler resumes
        ' before this point.
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                Call mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, genmTraceProcessType.meDefault,
                                           genmTraceLineColor.meDefault)

            End If
        End If

        Exit Function
L0:
        Dim intErrorNumber As Integer = Err.Number
        Dim strMsg As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, intErrorNumber, strMsg,
                                          genmTraceProcessType.meDefault, genmTraceLineColor.meRed)
            End If
        End If
        Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod,
                                        intErrorNumber, strMsg)
        Resume Next
    End Function

End Class
