Imports FOXSession
Imports DraroRa
Imports FOXSession.CGlobals
Imports FOXDiag.modDiag
Imports FOXImapAPI.Token_Helper_Functions
Imports Microsoft.VisualBasic.MsgBoxResult
Imports FOXEnum.genmFastStartButtonMode
Imports FOXEnum.genmFastStartButtonCategory
Imports FOXTechImages.CImageList
Imports FOXEnum.genmBotSearchFilter
Imports FOXEnum.genmGoToState
Imports FOXConstants.mdlFoxBot
Imports DraroRa.CBot
Imports DraroRa.CScanBotsThread
Imports DraroRa.CServiceClient
Imports GalvaTor.Email_Helper_Functions
Imports DraroRa.CBot.genmBotProcessState_Detail


Partial Public Class ucBotView_FTMgr
	Inherits UserControl


#Region "Add Bot Methods"

	''' <summary>
	''' Method to be called when the FoxBot has been manually entered by the user
	''' </summary>
	Public Sub DoCmd_AddBot(ByVal strBotComputerName As String,
													ByVal strNotes As String,
													ByVal strUsername As String,
													ByVal venmWindowsUser As FOXEnum.genmWindowsUser,
													ByVal intPortNumber As Integer,
													Optional ByVal intTRACE_INDENT As Integer = 0)

		Dim objBot As CBot = Nothing
		Dim intBotID As Integer = 0
		Dim blnBotComputerNameAlreadyExists As Boolean = False

		Dim blnAddingBotToRunningScanBot As Boolean = False
		Dim colAddedBotComputers As List(Of String) = New List(Of String)

#If Not Debug Then
	' Only non-Debug builds trap errors. In Debug, exceptions reach the caller and PROC_ERR does
	' not exist.
	On Error GoTo PROC_ERR
#End If

		For Each objBot In mobjBots.Values

			' And binds tighter than OrElse, so this matches two cases. One is the same computer
			' (trimmed, case-insensitive) where both the existing and the new bot are NONE. The
			' other is the same computer where both are SPECIFY_USER with the same trimmed,
			' case-insensitive username. The same computer with a different user, or with a
			' different WindowsUser mode, is not a duplicate.
			If objBot.BotComputerName.Trim().ToUpper = strBotComputerName.Trim().ToUpper AndAlso
							objBot.WindowsUser = FOXEnum.genmWindowsUser.NONE AndAlso
							venmWindowsUser = FOXEnum.genmWindowsUser.NONE OrElse
							objBot.BotComputerName.Trim().ToUpper = strBotComputerName.Trim().ToUpper AndAlso
							objBot.WindowsUser = FOXEnum.genmWindowsUser.SPECIFY_USER AndAlso
							venmWindowsUser = FOXEnum.genmWindowsUser.SPECIFY_USER AndAlso
							String.CompareOrdinal(objBot.WindowsUsername.ToLower().Trim(), strUsername.ToLower().Trim()) = 0 Then

				If Not mobjDiag Is Nothing AndAlso
					mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
												"Computer (" & strBotComputerName & ") already EXISTS in the current list of available Bots.",
												intTRACE_INDENT)

				UpdateGrid(False, -1)

				' On a duplicate nothing is saved and no scan is touched; only the grid is
				' refreshed.
				GoTo PROC_EXIT

			End If

		Next

		' intBotID and blnBotComputerNameAlreadyExists are read after this call, so the call is
		' what fills them. A failed save is only traced, with no message box, and ends the add.
		If Not mobjMgrConfig.SaveBotToBotsTableAndGetBotID(strBotComputerName,
																																			venmWindowsUser,
																																			strUsername,
																																			intBotID,
																																			blnBotComputerNameAlreadyExists) Then
			If Not mobjDiag Is Nothing AndAlso
				mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
												"Failed to Add FoxBot Computer (" & strBotComputerName & ") to tblBots Table in FTManager.mdb" & _
																										" -> Abort", intTRACE_INDENT, 0, True)

		ElseIf blnBotComputerNameAlreadyExists Then

			If Not mobjDiag Is Nothing AndAlso
					mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
												"FoxBot Computer (" & strBotComputerName & ") already exists in tblBots!" & _
																										" -> Abort", intTRACE_INDENT, 0, True)
			' This branch is the only one in the add path that tells the user about a failure.
			MsgBox("Bot failed to be added.", MsgBoxStyle.Exclamation, "Warning")
		Else
			'add BOT
			objBot = New CBot(strBotComputerName, intBotID)

			With objBot
				.Diag = mobjDiag
				.Notes = strNotes
				.FoxtrotUsername = String.Empty
				.FoxtrotPassword = String.Empty
				.WindowsUsername = strUsername
				.WindowsPassword = String.Empty
				.WindowsUser = venmWindowsUser
				.PortNumber = intPortNumber
			End With

			If Not mobjMgrConfig.UpdateBotNotes(objBot) Then
				If Not mobjDiag Is Nothing AndAlso
						mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
												"The notes field failed to be updated for BotComputerName -> " & objBot.BotComputerName,
																											intTRACE_INDENT)
			End If

			' Only SPECIFY_USER bots get a port row and an entry in mdicUserDefinedPorts. NONE
			' bots keep PortNumber on the object only.
			If objBot.WindowsUser = FOXEnum.genmWindowsUser.SPECIFY_USER Then

				'for now only userdefined bots use the new port data
				If Not mobjMgrConfig.AddBotPort(objBot) Then
					If Not mobjDiag Is Nothing AndAlso
							mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
												"The PortNumber field failed to be updated for BotComputerName -> " & objBot.BotComputerName,
																										intTRACE_INDENT)

				Else
					With objBot
						'Now To update the Machine Ports,update the mdicUserDefinedPorts dictionary.
						If mdicUserDefinedPorts.ContainsKey(.BotComputerName.ToUpper.Trim()) Then
							If mdicUserDefinedPorts(.BotComputerName.ToUpper.Trim()).ContainsKey(.BotID) Then
								'port already exists.
								If Not mobjDiag Is Nothing AndAlso
										mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
																														"Failed to add Port number " & .PortNumber.ToString & " The Bot -> " _
																														& objBot.BotID.ToString & " ALREADY EXISTS in mdicUserDefinedPorts.",
																														intTRACE_INDENT)
							Else
								'port is not in the  dic yet  so , safe to add this port to this machine.
								mdicUserDefinedPorts(.BotComputerName.ToUpper.Trim()).Add(objBot.BotID, .PortNumber)
								If Not mobjDiag Is Nothing AndAlso
										mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
																															"Successfully added PortNumber(" &
																															.PortNumber.ToString & ") BotID -> '" _
																																 & objBot.BotID.ToString & "' to mdicUserDefinedPorts.",
																														intTRACE_INDENT)
							End If
						Else
							'First entry for this machine, Create a new entry for this Machine and this Port to the mdicUserDefinedPorts Dictionary Object.
							Dim objInnerDic As New Dictionary(Of Integer, Integer)
							objInnerDic.Add(objBot.BotID, .PortNumber)

							mdicUserDefinedPorts.Add(.BotComputerName.ToUpper.Trim(), objInnerDic)
							If Not mobjDiag Is Nothing AndAlso
										mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
																															"Successfully added NEW Machine '" & .BotComputerName &
																															"' to mdicUserDefinedPorts with first Port -> PortNumber (" &
																															.PortNumber.ToString & ") BotID -> '" _
																																 & objBot.BotID.ToString & "' to mdicUserDefinedPorts.",
																														intTRACE_INDENT)
						End If
					End With
				End If
			End If

			' The bot is in mobjBots before Start or AddScan runs, and Start receives mobjBots.
			mobjBots.AddBot(objBot)
			UpdateGrid(False, -1)

			'Now we need to see if the Scan has already been started and if the FoxBot can immediatly
			'be added to the currently running scan, or whether were going to have to create a
			'collection of botcomputername to scan and launch a new scan

			colAddedBotComputers.Add(objBot.BotComputerName)


			' There are three cases here. With no thread, a new one is built. A thread whose Count
			' is below 1 is replaced by a new one. Otherwise the running thread is kept and the
			' computer is handed to it through AddScan. colAddedBotComputers is used only by a
			' newly built thread.
			If mobjScanBotsThread Is Nothing Then
				mobjScanBotsThread = New CScanBotsThread(colAddedBotComputers)
				If Not mobjDiag Is Nothing AndAlso
										mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
												"mobjScanBotThread is NOTHING, create a new mbojScanBotThread object.", intTRACE_INDENT)

			ElseIf mobjScanBotsThread.Count < 1 Then 'do quick test to see if any scans exist .. if the mobjscanbots is null there are obviously no 
				'scans going on so you can just kill the old one and make a complete new one for the NEW added Bot
				mobjScanBotsThread = Nothing
				mobjScanBotsThread = New CScanBotsThread(colAddedBotComputers)

				If Not mobjDiag Is Nothing AndAlso
										mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
												"mobjScanBotThread already exists with NO running scans destroy the old and recreate a new mobjScanthread object.",
												intTRACE_INDENT)

			Else 'if there are scans running add the computer to the existing running scan list, the 
				'running scanbot thread should scan and add the new machine
				blnAddingBotToRunningScanBot = True

				If Not mobjDiag Is Nothing AndAlso
									mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
												"mobjScanBotThread already exists with running scans",
												intTRACE_INDENT)
			End If

			'If there is no Scanning Started object, start scanning the Collection of Computer Name Strings

			If Not blnAddingBotToRunningScanBot Then

				If Not mobjDiag Is Nothing AndAlso
									mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
												"Start a new Scan.", intTRACE_INDENT)


				mobjScanBotsThread.Start(mobjDiag, mobjBots, mobjServiceClient)
			Else
				If Not mobjDiag Is Nothing AndAlso
									mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
												"Add to an existing Scan.", intTRACE_INDENT)

				' AddScan gets the name and BotID of this one bot, not colAddedBotComputers.
				mobjScanBotsThread.AddScan(objBot.BotComputerName, objBot.BotID)

			End If


			UpdateGrid(False, -1)

		End If

PROC_EXIT:
#If Not Debug Then
	' Errors raised during cleanup are ignored here, so they cannot jump back into PROC_ERR.
	On Error Resume Next
#End If

		colAddedBotComputers = Nothing

#If Not Debug Then
	Exit Sub

PROC_ERR:
	' Err.Number and Err.Description are copied first because the trace and print calls can reset
	' Err. Resume Next then continues at the statement after the one that failed, so the method
	' carries on rather than stopping.
	Dim intErrNumber As Integer = Err.Number
	Dim strErrDescription As String = Err.Description
	If Not mobjDiag Is Nothing AndAlso
				mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, _
																strErrDescription)

	MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
	Resume Next
#End If
	End Sub

	''' <summary>
	''' This method is called when the FoxBot is manually added, to pop up the dialog and
	''' </summary>
	Public Sub DoCmd_AddBotPrompt()

		Dim frmBot As frmBot = Nothing

#If Not Debug Then
	On Error GoTo PROC_ERR
#End If

		' Without a session there is nothing to give the form, so no dialog is shown.
		If mobjSession Is Nothing Then
			GoTo PROC_EXIT
		End If

		' The dialog receives mblnShowFutureFeatures.
		frmBot = New frmBot(mblnShowFutureFeatures)

		With frmBot
			.ControlCore = mobjSession
			.FormMode = FOXEnum.genmFormMode.ADD
			.FTWin32Helper = mobjSession.FTWin32Helper

			.ShowDialog()

			If .DialogResult <> DialogResult.OK Then
				GoTo PROC_EXIT
			End If

			' Trace indent 1 nests this call's trace under the prompt.
			DoCmd_AddBot(.BotComputerName, .Notes, .WindowsUsername, .WindowsUser,
										 .PortNumber, 1)

		End With

PROC_EXIT:
#If Not Debug Then
	On Error Resume Next
#End If

		' Reached on cancel and on success alike, so the form is always disposed after the dialog.
		If Not frmBot Is Nothing Then
			frmBot.Dispose()
			frmBot = Nothing
		End If

#If Not Debug Then
	Exit Sub

PROC_ERR:
	Dim intErrNumber As Integer = Err.Number
	Dim strErrDescription As String = Err.Description
	If Not mobjDiag Is Nothing AndAlso
				mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber,
																																				strErrDescription)
	MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
	Resume Next
#End If

	End Sub

#End Region

	Public Sub DoCmd_DeleteBot()

		Dim intRowToRemove As Integer = 0
		Dim intBotID As Integer = 0
		Dim strBotComputerName As String = String.Empty
		Dim objBot As CBot = Nothing

#If Not Debug Then
	On Error GoTo PROC_ERR
#End If

		' With no selection nothing happens. Only the first selected row is acted on.
		If UcGrid1.SelectedRows Is Nothing OrElse
					UcGrid1.SelectedRows.Count = 0 Then GoTo PROC_EXIT

		With UcGrid1

			intRowToRemove = .SelectedRows(0)
			objBot = .GetRowTag(intRowToRemove)

			With objBot
				intBotID = .BotID
				strBotComputerName = .BotComputerName
			End With

			'first test if bot has upcoming trigger work or actionwork
			'done here with a helper function so that the TRANSACTION used in the
			'subsequent delete actions are as quick and minimal as possible
			'because a transaction locks the db.
			If Not TestIfBotHasUpcomingWork(objBot) Then
				GoTo PROC_EXIT
			End If

			'Now To update the Machine Ports,update the mdicUserDefinedPorts dictionary.
			If mdicUserDefinedPorts.ContainsKey(objBot.BotComputerName.ToUpper.Trim()) AndAlso
				 mdicUserDefinedPorts(objBot.BotComputerName.ToUpper.Trim()).ContainsKey(objBot.BotID) Then

				If mobjMgrConfig.DeleteBotPort(objBot) Then
					mdicUserDefinedPorts(objBot.BotComputerName.ToUpper.Trim()).Remove(objBot.BotID)
					If mdicUserDefinedPorts(objBot.BotComputerName.ToUpper.Trim()).Count = 0 Then
						mdicUserDefinedPorts.Remove(objBot.BotComputerName.ToUpper.Trim())
					End If
				End If
			End If

			' The port row is removed before the bot row. If RemoveBot fails, the bot stays in
			' mobjBots and in the grid.
			If Not mobjMgrConfig.RemoveBot(objBot) Then
				'error making global error message for tryring to remove BOT
				If Not mobjDiag Is Nothing AndAlso
									mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
																		 "Bot with computer name " & strBotComputerName & _
																								 " failed to be removed from FTManager.mdb.",
																																			1, 0, True)
			Else
				' The ContainsKey check means a bot already missing from mobjBots is not an error.
				If mobjBots.ContainsKey(intBotID) Then
					mobjBots.RemoveByKey(intBotID)
				End If

				UpdateGrid(False, -1)
			End If

		End With

PROC_EXIT:
#If Not Debug Then
	On Error Resume Next
#End If

		If Not objBot Is Nothing AndAlso Not mobjBots.ContainsKey(intBotID) Then
			objBot.Dispose()
			objBot = Nothing
		End If

#If Not Debug Then
	Exit Sub


PROC_ERR:
	Dim intErrNumber As Integer = Err.Number
	Dim strErrDescription As String = Err.Description
	If Not mobjDiag Is Nothing AndAlso
				  mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod,
																																	 intErrNumber,
																					strErrDescription)
	MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
	Resume Next
#End If
	End Sub

#Region "Pause / Resume Bot Methods"
	Public Sub DoCmd_PauseBot()

		Dim intRowToPause As Integer = 0
		Dim intBotID As Integer = 0
		Dim strBotComputerName As String = String.Empty
		Dim objBot As CBot = Nothing

#If Not Debug Then
	On Error GoTo PROC_ERR
#End If

		If UcGrid1.SelectedRows Is Nothing OrElse
					UcGrid1.SelectedRows.Count = 0 Then GoTo PROC_EXIT

		With UcGrid1

			intRowToPause = .SelectedRows(0)
			objBot = .GetRowTag(intRowToPause)

			With objBot
				intBotID = .BotID
				strBotComputerName = .BotComputerName
			End With

			Dim Result = MsgBox("Are you sure you want to pause the """ & strBotComputerName & """ bot?",
													MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "Warning")
			If Result <> vbYes Then
				GoTo PROC_EXIT
			End If

			' This control does not pause the bot itself. A handler of PauseBot does, using the
			' BotID, and then only that bot's row is refreshed.
			RaiseEvent PauseBot(intBotID)

			UpdateGrid(False, intBotID)

		End With

PROC_EXIT:
#If Not Debug Then
	On Error Resume Next
#End If

		If Not objBot Is Nothing AndAlso Not mobjBots.ContainsKey(intBotID) Then
			objBot.Dispose()
			objBot = Nothing
		End If

#If Not Debug Then
	Exit Sub

PROC_ERR:
	Dim intErrNumber As Integer = Err.Number
	Dim strErrDescription As String = Err.Description
	If Not mobjDiag Is Nothing AndAlso
				mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber,
											strErrDescription)
	MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
	Resume Next
#End If

	End Sub

	Public Sub DoCmd_ResumeBot()

		Dim intRowToResume As Integer = 0
		Dim intBotID As Integer = 0
		Dim strBotComputerName As String = String.Empty
		Dim objBot As CBot = Nothing

#If Not Debug Then
	On Error GoTo PROC_ERR
#End If

		If UcGrid1.SelectedRows Is Nothing OrElse
					UcGrid1.SelectedRows.Count = 0 Then GoTo PROC_EXIT

		With UcGrid1

			intRowToResume = .SelectedRows(0)
			objBot = .GetRowTag(intRowToResume)

			With objBot
				intBotID = .BotID
				strBotComputerName = .BotComputerName
			End With

			Dim Result = MsgBox("Are you sure you want to resume the """ & strBotComputerName & """ bot?",
													MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "Warning")
			If Result <> vbYes Then
				GoTo PROC_EXIT
			End If

			' This control does not resume the bot itself. A handler of ResumeBot does, using the
			' BotID.
			RaiseEvent ResumeBot(intBotID)

			UpdateGrid(False, intBotID)

		End With

PROC_EXIT:
#If Not Debug Then
	On Error Resume Next
#End If

		If Not objBot Is Nothing AndAlso Not mobjBots.ContainsKey(intBotID) Then
			objBot.Dispose()
			objBot = Nothing
		End If

#If Not Debug Then
	Exit Sub

PROC_ERR:
	Dim intErrNumber As Integer = Err.Number
	Dim strErrDescription As String = Err.Description
	If Not mobjDiag Is Nothing AndAlso
				mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber,
											strErrDescription)
	MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
	Resume Next
#End If

	End Sub

#End Region

	Public Sub DoCmd_EditBot()

		Dim frmBot As frmBot = New frmBot(mblnShowFutureFeatures)
		Dim intBotID As Integer = 0
		Dim strBotComputerName As String = String.Empty
		Dim objBot As CBot = Nothing
		Dim strOriginalBotComputerName As String = String.Empty
		Dim strOriginalNotes As String = String.Empty
		' The -1 is a placeholder that is always overwritten from the selected row before it is
		' compared.
		Dim enmOriginalWindowsUser As FOXEnum.genmWindowsUser = FOXEnum.genmWindowsUser.enmWU_UNKNOWN

		Dim strOriginalWindowsUsername As String = String.Empty
		Dim intOriginalPort As Integer = -1


#If Not Debug Then
	On Error GoTo PROC_ERR
#End If

		With UcGrid1
			' Requires a selected row; the original name, mode, port and username are captured
			' before the form can change anything.
			objBot = .GetRowTag(.SelectedRows(0))
			intBotID = objBot.BotID
			strOriginalBotComputerName = objBot.BotComputerName
			enmOriginalWindowsUser = objBot.WindowsUser
			intOriginalPort = objBot.PortNumber
			strOriginalWindowsUsername = objBot.WindowsUsername
		End With

		With frmBot
			.ControlCore = mobjSession
			.BotIDToEdit = intBotID
			.FormMode = FOXEnum.genmFormMode.EDIT
			.FTWin32Helper = mobjSession.FTWin32Helper
			.EditingFindForm = False


			.ShowDialog()

			If .DialogResult = DialogResult.OK Then

				If mobjBots.ContainsKey(intBotID) Then

					'the BOT from the FORM
					'copy the information from the Form to the Bot in mobjBots Dictionary, and put
					'it back into the GRID with the

					mobjBots.Item(intBotID).BotComputerName = .BotComputerName
					' Form values go into the live bot in mobjBots before any save. Later
					' dictionary lookups therefore use the new computer name.
					mobjBots.Item(intBotID).Notes = .Notes
					mobjBots.Item(intBotID).WindowsUser = .WindowsUser
					mobjBots.Item(intBotID).WindowsUsername = .WindowsUsername
					mobjBots.Item(intBotID).PortNumber = .PortNumber

					'if the bot is USER DEFINED, then it cannot have changed its COMPUTERNAME!
					If Not strOriginalBotComputerName = .BotComputerName AndAlso
					 mobjBots.Item(intBotID).WindowsUser <> FOXEnum.genmWindowsUser.SPECIFY_USER Then

						mobjBots.Item(intBotID).BotRunState = FOXEnum.genmBotRunState.WAIT_3_FoxBotVerification
						mobjBots.Item(intBotID).BotRunState_Detail = FOXEnum.genmBotRunState_Detail.PC_offline

						'update the Bot status.
						UpdateBotStatusAfterEdit(mobjBots.Item(intBotID))

					End If


					'The VIP UPDATE code!!!
					'The only port that can change is when you have changed from Specify user to Any user or
					'The Port Number when the Windows User = Specify user.


					If enmOriginalWindowsUser <> .WindowsUser Then
						Select Case enmOriginalWindowsUser
							Case FOXEnum.genmWindowsUser.NONE
								'the Bot was any user that was changed to specifiy user. which means we need to add the portnumber
								'for that port number
								If mobjMgrConfig.AddBotPort(mobjBots.Item(intBotID)) Then

									If Not mobjDiag Is Nothing AndAlso
										mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
																														"Successuly Added the port for BotID(" & intBotID.ToString & ")", 1)

									'Now To update the Machine Ports,update the mdicUserDefinedPorts dictionary.
									If mdicUserDefinedPorts.ContainsKey(mobjBots(intBotID).BotComputerName.ToUpper.Trim()) Then
										' The key here uses the form's BotComputerName, which was
										' written into the bot above, so it matches the
										' ContainsKey check.
										If mdicUserDefinedPorts(.BotComputerName.ToUpper.Trim()).ContainsKey(mobjBots(intBotID).BotID) Then
											'port already exists.
											If Not mobjDiag Is Nothing AndAlso
												mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
														"Failed to add Port number " & .PortNumber.ToString & " The Bot -> " _
																						& mobjBots(intBotID).BotID.ToString & " ALREADY EXISTS in mdicUserDefinedPorts.")
										Else
											'port is not in the  dic yet  so , safe to add this port to this machine.
											mdicUserDefinedPorts(.BotComputerName.ToUpper.Trim()).Add(mobjBots(intBotID).BotID, .PortNumber)
											If Not mobjDiag Is Nothing AndAlso
												mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
											"Successfully added PortNumber(" & .PortNumber.ToString & ") BotID -> '" _
																				 & mobjBots(intBotID).BotID.ToString & "' to mdicUserDefinedPorts.")

										End If
									Else

										'First entry for this machine, Create a new entry for this Machine and this Port to the mdicUserDefinedPorts Dictionary Object.
										Dim objInnerDic As New Dictionary(Of Integer, Integer)
										objInnerDic.Add(mobjBots(intBotID).BotID, .PortNumber)
										mdicUserDefinedPorts.Add(mobjBots(intBotID).BotComputerName.ToUpper.Trim(), objInnerDic)
										If Not mobjDiag Is Nothing AndAlso
												mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
											"Successfully added NEW Machine '" & .BotComputerName & "' to mdicUserDefinedPorts with first Port -> PortNumber (" _
												 & .PortNumber.ToString & ") BotID -> '" & mobjBots(intBotID).BotID.ToString & "' to mdicUserDefinedPorts.")

									End If
								End If


							Case FOXEnum.genmWindowsUser.SPECIFY_USER
								'the Bot was SPECIFY_USER that was changed to ANY_USER. which means we need to remove from the DB
								'the port number assigned to this bot.
								If mobjMgrConfig.DeleteBotPort(mobjBots.Item(intBotID)) = True Then
									If Not mobjDiag Is Nothing AndAlso
										mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
																														"Successuly Deleted the port for BotID(" & intBotID.ToString & ")", 1)

									mdicUserDefinedPorts(strOriginalBotComputerName.ToUpper.Trim()).Remove(mobjBots(intBotID).BotID)

									' The machine key is removed when its last port goes, keeping
									' the rule that a present key has at least one port.
									If mdicUserDefinedPorts(strOriginalBotComputerName.ToUpper.Trim()).Count = 0 Then
										mdicUserDefinedPorts.Remove(strOriginalBotComputerName.ToUpper.Trim())
									End If
								End If
						End Select

					ElseIf enmOriginalWindowsUser = FOXEnum.genmWindowsUser.SPECIFY_USER Then
						'the Windows User were both Specify user and we check the port number
						If intOriginalPort <> .PortNumber Then
							'this Bots port number has been changed!
							If mobjMgrConfig.EditBotPort(mobjBots.Item(intBotID)) Then
								If Not mobjDiag Is Nothing AndAlso
									mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
													"Successuly Updated the port for BotID(" & intBotID.ToString & ")", 1)

								If mdicUserDefinedPorts.ContainsKey(strOriginalBotComputerName.ToUpper.Trim()) Then
									mdicUserDefinedPorts(strOriginalBotComputerName.ToUpper.Trim())(intBotID) = .PortNumber
								End If
							End If
						End If
					End If


					' The bot row is saved after any port change, whatever that change returned. A
					' failed save is only traced; the edited values stay in memory and in the
					' grid.
					If Not mobjMgrConfig.SaveEditedBotValues(mobjBots.Item(intBotID)) Then
						If Not mobjDiag Is Nothing AndAlso
							mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
																					"Failed to Save " & mobjBots.Item(intBotID).BotID.ToString &
																					"'s edited Values Computer name -> " &
																					mobjBots.Item(intBotID).BotComputerName &
																					" and Notes -> " & mobjBots.Item(intBotID).Notes,
																					1, 0, True)
					End If
				End If

			End If

		End With

		' The grid row is refreshed even when the dialog was cancelled.
		UpdateGrid(False, intBotID)

#If Not Debug Then
	On Error Resume Next
#End If

		' The edit form is disposed, as is the add prompt's form.
		If Not frmBot Is Nothing Then
			frmBot.Dispose()
			frmBot = Nothing
		End If

		objBot = Nothing

#If Not Debug Then
	Exit Sub

PROC_ERR:
	Dim intErrNumber As Integer = Err.Number
	Dim strErrDescription As String = Err.Description
	If Not mobjDiag Is Nothing AndAlso
			 mobjDiag.IsTraceOn() Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber,
																												strErrDescription)
	MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
	Resume Next
#End If

	End Sub

End Class
