' Opens the license-server semaphore that lets this session run as a bot, and records the
' semaphore number parsed from the file name. On success it sets gblnLicensed,
' mblnBotLicenseOverRide and mintSemNum. On failure it reports back through the ByRef arguments.
' The first failure frees licenses and asks the caller to retry. A later failure either writes a
' splash-screen message and ends startup, or creates the server's System folder and asks for
' another retry.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Threading
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports FOXClientLicense.modLicense
Imports FOXClientLicense.modppAPI
Imports FOXConstants.modConstants
Imports FOXConstants.modConstants_FOXTech
Imports FOXConstants.modConstants_Registry
Imports FOXConstants.modConstants_ProductInfo
Imports FOXConstants.modConstants_FileConstants

Imports FOXLanguage.modLanguageInfo
Imports FOXDiag.modDiag
Imports FOXCore.modCoreUtilities
Imports FOXCore.modWin32Api
Imports FOXCore.modFileSystem
Imports FOXWin32API.modWin32


Partial Public Class CSession
	Implements IDisposable
	Implements IControlCore
	Implements ISession

#Region "Declarations"

	''''''''''''''''''''''''''''''''''''''''''''
	'FoxV11 Declarations

#End Region

#Region "Methods"

	''' <summary>
	''' Returns True only when execution reaches the end without jumping to FunctionExit.
	''' blnFreeLicenses must arrive False on the first attempt, so that licenses are freed once
	''' before any other recovery is tried.
	''' </summary>
	Private Function GetLFSemaphoreFileForBot(ByRef strSemaphoreFileName As String, _
													  ByRef blnFreeLicenses As Boolean, _
													  ByRef blnGoToRetry As Boolean, _
													  ByRef strSplashScreenMessage As String, _
													  ByRef venmStartupStep As FOXEnum.menmStartupStep) _
													  As Boolean

		Dim lngSemStart As Integer
		Dim strSemName As String
		Dim blnCreateSystemFolder As Boolean
		Dim lngErrNumber As Integer
		Dim strErrDescription As String

		On Error GoTo UnexpectedErrorHandler

		If Not (mobjDiag Is Nothing) Then
			If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod())
		End If

		' The default is False, so every early GoTo FunctionExit reports failure unless a later
		' line changes it.
		GetLFSemaphoreFileForBot = False

		' The semaphore is looked up under the "System" subfolder of the license server path,
		' using the "FTES" prefix. Only a PP_SUCCESS result counts as licensed.
		If (pp_semopen(gptrPPLicFileHandle, 0, _
		  mobjFTWin32.FinishPath(mobjWorkstation.LicenseSvrPath, "System\"), "FTES", gptrSemaphoreFileHandle) = PP_SUCCESS) Then
			If Not (mobjDiag Is Nothing) Then
				If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "pp_semopen returned PP_SUCCESS -> Set gblnLicensed = True")
			End If
			gblnLicensed = True
			' If the name can't be read, this is only traced; parsing below still runs on whatever
			' strSemaphoreFileName holds.
			If Not (mobjFTWin32.GetSemaphoreFileName(gptrSemaphoreFileHandle, strSemaphoreFileName)) Then
				If Not (mobjDiag Is Nothing) Then
					If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Failed to get the name of the semaphore file.")
				End If
			Else
				If Not (mobjDiag Is Nothing) Then
					If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Semaphore filename = '" & strSemaphoreFileName & "'")
				End If

			End If
			mblnBotLicenseOverRide = True
			' Extract the semaphore number from the semaphore file name (e.g. FTES3785.001 -> 3785)
			'
			lngSemStart = InStr(1, strSemaphoreFileName, "FTES")
			' Mid from four characters past the prefix drops "FTES", leaving for example
			' "3785.001". If the prefix is missing, InStr gives 0 and the text starts at its
			' fourth character.
			strSemName = Trim(Mid(strSemaphoreFileName, lngSemStart + 4))
			' The length kept is the full length minus the length of the dot and everything after
			' it. For "3785.001", that is 8 − (8 − 5 + 1) = 4, giving "3785". With no dot, the
			' length becomes −1 and Mid raises an error, which goes to UnexpectedErrorHandler.
			strSemName = Mid(strSemName, 1, Len(strSemName) - (Len(strSemName) - InStr(1, strSemName, ".") + 1))
			mintSemNum = CInt(strSemName)
			If Not (mobjDiag Is Nothing) Then
				If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "mintSemNum = " & CStr(mintSemNum))
			End If
		Else
			If Not (mobjDiag Is Nothing) Then
				If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Call to pp_semopen FAILED!")
			End If
			' The first failure frees licenses, marks that done, and asks the caller to retry.
			' Only a repeated failure reaches the branches below.
			If Not (blnFreeLicenses) Then
				FreeLicenses()
				blnFreeLicenses = True
				blnGoToRetry = True
				GoTo FunctionExit
			Else
				' Network installs report both bot and suite license totals. Single-seat installs
				' report that another suite application is running.
				If Not (gblnSingleSeat) Then
					If IsControllerPC(mobjWorkstation.LicenseSvrPath) Then
						mobjCore.HistoryLogger.LogHistory(FOXEnum.genmHistoryEventID.WACLicenseRequestFailedBotLicensesExhaustedControllerPC, , , , mobjWorkstation.LicenseSvrPath, , , mobjLicActivationHelper.TotalSuiteLicenses)
						mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, _
							 "For the current licensing server '" & mobjWorkstation.LicenseSvrPath & "'.  All Bot licenses are in use (authorized for " & mobjLicActivationHelper.TotalFoxBotLicenses & _
							 IIf(mobjLicActivationHelper.TotalFoxBotLicenses = 1, " license", " licenses") & ") and all Foxtrot RPA licenses are in use' (authorized for " & _
							 mobjLicActivationHelper.TotalSuiteLicenses & IIf(mobjLicActivationHelper.TotalSuiteLicenses = 1, " license", " licenses") & _
							").  A license can be released and made available for this PC by closing any Foxtrot or FoxBot client currently running on your network.  Otherwise, please contact your Foxtrot Administrator to check your network permissions for the licensing server.")
						venmStartupStep = FOXEnum.menmStartupStep.ssNone
						GoTo FunctionExit
					Else
						' Redirects errors so that a failing MkDir lands in
						' CreateSystemFolderErrorHandler instead of the generic handler.
						On Error GoTo CreateSystemFolderErrorHandler
						blnCreateSystemFolder = True
						' A backslash is added only when the path lacks one, so "\\srv\lic" and
						' "\\srv\lic\" both become "\\srv\lic\System".
						MkDir(mobjWorkstation.LicenseSvrPath & IIf(VB.Right(mobjWorkstation.LicenseSvrPath, 1) = "\", "", "\") & "System")
						' The handler clears this flag when MkDir fails, so a retry is requested
						' only if the folder was actually created.
						If blnCreateSystemFolder Then
							'Retry now that the System folder has been added
							blnGoToRetry = True
							GoTo FunctionExit
						End If
					End If
				Else
					If IsControllerPC(mobjWorkstation.LicenseSvrPath) Then
						mobjCore.HistoryLogger.LogHistory(FOXEnum.genmHistoryEventID.WACLicenseRequestFailedBotLicensesExhaustedControllerPC, , , , mobjWorkstation.LicenseSvrPath, , , "1")
						mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, _
							 "Unable to start " & gstrPRODUCT_NAME_FOXTROT & ".  Another myFoxtrot Suite application is already running.  " & vbNewLine & vbNewLine & _
							 "Note: Only one application in the myFoxtrot Suite can be running at a time.")
						venmStartupStep = FOXEnum.menmStartupStep.ssNone
					Else
						On Error GoTo CreateSystemFolderErrorHandler
						blnCreateSystemFolder = True
						MkDir(mobjWorkstation.LicenseSvrPath & IIf(VB.Right(mobjWorkstation.LicenseSvrPath, 1) = "\", "", "\") & "System")
						If blnCreateSystemFolder Then
							'Retry now that the System folder has been added
							blnGoToRetry = True
							GoTo FunctionExit
						End If
					End If

				End If
			End If
		End If

		GetLFSemaphoreFileForBot = True

FunctionExit:

		' Tracing the exit must not raise, since no handler should run after FunctionExit.
		On Error Resume Next
		If mobjDiag Is Nothing Then Exit Function
		If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod())
		Exit Function

CreateSystemFolderErrorHandler:
		' Single-seat installs show one of two fixed support messages, selected by
		' gblnAlviTroContentverseBuild. Network installs name the license server path instead.
		If gblnSingleSeat Then
			If Not (gblnAlviTroContentverseBuild) Then _
			MsgBox("Unable to start " & gstrPRODUCT_NAME_FOXTROT & ".  There may be a problem with your product licensing.  For technical support, please contact Contoso at support@contoso.example or (555) 010-0100." & vbNewLine & vbNewLine & _
			"Error No:  ES100", MsgBoxStyle.Critical, gstrPRODUCT_NAME_FOXTROT) _
			Else MsgBox("Unable to start " & gstrPRODUCT_NAME_FOXTROT & ".  There may be a problem with your product licensing.  For technical support, please contact Fabrikam at support@fabrikam.example or 1-800-555-0199." & vbNewLine & vbNewLine & _
			"Error No:  ES100", MsgBoxStyle.Critical, gstrPRODUCT_NAME_FOXTROT)
		Else
			MsgBox("Unable to start " & gstrPRODUCT_NAME_FOXTROT & ".  There may be a problem with your licensing server ('" & mobjWorkstation.LicenseSvrPath & "').  For technical support, please contact your Foxtrot Administrator and report the following error code:" & vbNewLine & vbNewLine & _
			"Error No:  ES100", MsgBoxStyle.Critical, gstrPRODUCT_NAME_FOXTROT)
		End If
		' Clearing the flag makes the If after MkDir skip the retry once Resume Next returns
		' there.
		blnCreateSystemFolder = False
		Resume Next

UnexpectedErrorHandler:
		'Unexpected Error Handler Code
		lngErrNumber = Err.Number
		strErrDescription = Err.Description
		If Not (mobjDiag Is Nothing) Then
			If mobjDiag.IsTraceOn Then _
			mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
		End If
		MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
		Resume Next

	End Function

#End Region

End Class
