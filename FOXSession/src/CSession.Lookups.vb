Option Strict Off
Option Explicit On

Imports FOXClientLicense
Imports FOXCore
Imports FOXDiag
Imports FOXEncryption
Imports FOXEnum
Imports FOXHubAlerts
Imports FOXLanguage
Imports FOXProject
Imports FOXTargetTech
Imports FOXWin32
Imports FOXWin32API

Partial Public Class CSession
	Implements IControlCore, ISession, IDisposable

	'local variable to hold the CWin32Helper object reference

	'local variable to hold the CLicenseActivationHelper object reference

	'local variable to hold the CGlobals object reference

	'local variable used to signal whether or not the engine is declaring
	'a website or has just declared a website.

#Region "Class Events"


	' ==============================================================================
	' Global Events for Accessing Properties of the Control
	' ==============================================================================

	'Global Events for the Engine

	'This event allows the control container to handle a BUSY OLE
	'Server.  This is done by having the control container
	'sleep for the specified amount of time and then for DDE to
	'continue on processing.

#End Region

	''' <summary>
	'''  This method orchestrates the decision-making process for allowing/disallowing
	'''  a method on a Browser window.  This decision is made based on the member
	'''  variables in this class.
	''' </summary>
	''' <param name="strURL"></param>
	Public Function IsDomainAllowed(ByVal strURL As String, Optional ByRef blnWebsiteJustDeclared As Boolean = False, Optional ByRef blnIsEmbeddedBrowser As Boolean = False) As Boolean
		Dim intIndex As Integer = 0
		Dim strKeyword As String = String.Empty
		Dim astrWebsitesInfo() As modLicenseConstants.WebsiteInfo = Nothing
		Dim objProductKeyInfo As CProductKeyInfo = Nothing
		Dim objBlacklistedWebsites As CBlacklistedWebsiteInfos = Nothing
		Dim blnResult As Boolean = False
		Dim strNetworkAddress As String = String.Empty
		Dim blnTried As Boolean
		Dim blnAreAllInfinite As Boolean
		Dim blnLocalFileKeywordFalse As Boolean
		Dim blnLocalFileKeywordTrue As Boolean
		On Error GoTo PROC_ERR

		If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, modDiag.TracingOptions.genmTraceAllItems, genmTraceLineColor.generic, -1)
		If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Inbound param -> strURL='" & strURL & "'", modDiag.TracingOptions.genmTraceAllItems, 0, False, genmTraceLineColor.generic, True, False, -1)

		' The result stays False unless one path sets it: a GetBrowserHandle permission of No, the
		' combined feature or edition 300 shortcut, a finite limit after the blacklist, a
		' declared-list match, or a completed declaration.
		blnResult = False
		' The output starts False, so a True passed in by the caller never survives a path that
		' does not set it.
		blnWebsiteJustDeclared = False

		objProductKeyInfo = New CProductKeyInfo
		objProductKeyInfo.Diag = mobjDiag

		'assume that the operation is NOT allowed
		If CType(mobjLicActivationHelper.Edition.Features.ItemByFeatureID(genmFeatureID.GetBrowserHandle).Value, genmFeaturePermissionType3) = genmFeaturePermissionType3.genmFeaturePermissionType3No Then
			If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Product Edition does NOT allow Browser Targeting.", modDiag.TracingOptions.genmTraceAllItems, 0, False, genmTraceLineColor.generic, True, False, -1)
			' When the edition's GetBrowserHandle permission is No, none of the URL checks below
			' run and the call returns True.
			blnResult = True
		Else
			If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Product Edition ALLOWS Browser Targeting.", modDiag.TracingOptions.genmTraceAllItems, 0, False, genmTraceLineColor.generic, True, False, -1)

			'Determine if the product chameleon is has been activated for an infinite(unlimited number) number of websites
			'AND the web site targeting feature IS turned OFF
			With mobjLicActivationHelper.Edition
				' blnAreAllInfinite stays False unless the limit type is Infinite.
				If CType(.Features.ItemByFeatureID(genmFeatureID.BrowserDeclaredWebsiteLimitType).Value, genmFeatureLimit) = genmFeatureLimit.genmFeatureLimitInfinite Then blnAreAllInfinite = True

				blnLocalFileKeywordFalse = CBool(.Features.ItemByFeatureID(genmFeatureID.BrowserWebsiteTargeting).Value)
				' The test after this block groups as (limit type not infinite AndAlso
				' BrowserWebsiteTargeting on AndAlso BrowserLocalFileHandling Yes) OrElse edition
				' 300, because AndAlso binds tighter than OrElse. When it holds, the URL is
				' allowed with no further checks.
				blnLocalFileKeywordTrue = If(CType(.Features.ItemByFeatureID(genmFeatureID.BrowserLocalFileHandling).Value, genmFeaturePermissionType1) = genmFeaturePermissionType1.Yes, True, False)
			End With

			'will always hit the Local File Approval code
			'even if there are no sites listed on the declared list,
			If (Not blnAreAllInfinite) AndAlso (blnLocalFileKeywordFalse) AndAlso (blnLocalFileKeywordTrue) OrElse mobjLicActivationHelper.Edition.EditionID = 300 Then
				'The ACCESS product has to be allowed to run
				'We don't process this code as it contains a lot of confusion with:
				'AWS product it isn't supposed to be and throws off the license activation
				blnResult = True
			Else

				'Per the Manager UI these values are incorrect - FT-1122 mentions this as well as the values that are ok it mentions:
				'BrowserDeclaredWebsiteLimit.AllowedOption = genmFeatureLimitType2.genmFeatureLimitValue
				'BrowserWebsiteTargeting.AllowedOption = genmFeaturePermissionType1.genmFeaturePermissionType1No
				'So I'll ignore this verification on allowed options
				'Determine if the web page's Keyword is on the LicWebsiteList
				'(i.e. if it is listed in the declared website list of the [Licensing] table)
				If blnAreAllInfinite Then
					' Under the infinite limit type, an FTP URL ends the call here with False,
					' before the intranet and keyword checks run.
					If mobjFTWin32.IsFTP(strURL) Then

						If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "URL is an FTP site.", modDiag.TracingOptions.genmTraceAllItems, 0, False, genmTraceLineColor.generic, True, False, -1)
						GoTo PROC_EXIT

					Else

						If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "URL is NOT an FTP site.", modDiag.TracingOptions.genmTraceAllItems, 0, False, genmTraceLineColor.generic, True, False, -1)

					End If

				End If

				'See if the Local File Handling is set to ON - If not, we can't do any Intranet or Local File browsing (file://C:/Temp/SampleSite/index.htm)
				If CType(mobjLicActivationHelper.Edition.Features.ItemByFeatureID(genmFeatureID.BrowserLocalFileHandling).Value, genmFeaturePermissionType1) = genmFeaturePermissionType1.No Then

					'Determine if the site being browsed to is an Interanet Site also
					If mobjFTWin32.IsIntranet(strURL, strNetworkAddress) Then

						'Cannot browse Intranet / Local Files if Local File Handling is turned off
						mobjLicActivationHelper.Edition.ShowBlockedFeatureMsg(genmBlockableFeatures.Browser_BrowseIntranet, strNetworkAddress)
						' With local file handling off, an intranet or local-file URL is refused
						' after the blocked-feature message, and the call returns False.
						GoTo PROC_EXIT

					End If

				End If

				' When no keyword can be extracted, the full URL is used as the keyword for the
				' locked-site message, and the call returns False.
				If Not mobjFTWin32.GetDomainKeywordFromURL(strURL, strKeyword) Then

					If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "UNABLE to extract the Website Keyword from the URL.", modDiag.TracingOptions.genmTraceAllItems, 0, False, genmTraceLineColor.generic, True, False, -1)

					strKeyword = strURL
					If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Determined website is NOT a Local File -> (strKeyword='" & strKeyword & "')", modDiag.TracingOptions.genmTraceAllItems, 0, False, genmTraceLineColor.generic, True, False, -1)

					If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE raising ShowLockedWebsiteMsg() event.", modDiag.TracingOptions.genmTraceAllItems, 0, False, genmTraceLineColor.generic, True, False, -1)
					RaiseEvent ShowLockedWebsiteMsg(strKeyword)
					If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER raising ShowLockedWebsiteMsg() event.", modDiag.TracingOptions.genmTraceAllItems, 0, False, genmTraceLineColor.generic, True, False, -1)

				Else
					' The keyword is upper-cased and trimmed once here, and both the blacklist and
					' the declared-list comparisons below depend on it.
					strKeyword = UCase(Trim(strKeyword))
					If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "SUCCESSFULLY extracted the Website Keyword -> (strKeyword='" & strKeyword & "')", modDiag.TracingOptions.genmTraceAllItems, 0, False, genmTraceLineColor.generic, True, False, -1)

					'if the website targeting feature is turned off
					If Not CBool(mobjLicActivationHelper.Edition.Features.ItemByFeatureID(genmFeatureID.BrowserWebsiteTargeting).Value) Then
						'if there are sites on the blacklist
						objBlacklistedWebsites = mobjLicActivationHelper.WebsitesBlackList
						If objBlacklistedWebsites.Count > 0 Then
							For intIndex = 1 To objBlacklistedWebsites.Count
								'if the keyword is on the list.
								If InStr(UCase(strKeyword), UCase(objBlacklistedWebsites(intIndex).WebsiteName)) Then
									'then return False
									RaiseEvent ShowLockedWebsiteMsg(strKeyword)
									GoTo PROC_EXIT
								End If
							Next
						End If
					End If

					' With a finite limit type, passing the blacklist is enough. The declared list
					' and its limit are consulted only when the limit type is infinite.
					If Not blnAreAllInfinite Then
						blnResult = True
					Else

						'get the webistes info
						astrWebsitesInfo = mobjLicActivationHelper.WebsitesList

						'attempt two times.
						Do

							'if there are websites on the list
							If mobjLicActivationHelper.WebsitesListCount > 0 Then
								'cycle through each item on the Websites list
								For intIndex = 0 To UBound(astrWebsitesInfo)
									If InStr(1, strKeyword, UCase(Trim(astrWebsitesInfo(intIndex).WebsiteName)), CompareMethod.Binary) > 0 Then
										If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "FOUND the website name on the list of 'Declared Websites'.", modDiag.TracingOptions.genmTraceAllItems, 0, False, genmTraceLineColor.generic, True, False, -1)
										blnResult = True
										GoTo PROC_EXIT
									End If
								Next
							End If


							'The WebsitesList may have missing details if it is being populated for the first time e.g. by License Manager
							If (Not blnResult) AndAlso (Not blnTried) Then
								If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then
									mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "FAILED to find the website name on the list of 'Declared Websites'.", modDiag.TracingOptions.genmTraceAllItems, 0, False, genmTraceLineColor.generic, True, False, -1)

									mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE calling UpdateWebsiteListInfo().", modDiag.TracingOptions.genmTraceAllItems, 0, False, genmTraceLineColor.generic, True, False, -1)
								End If
								UpdateWebsiteListInfo(True)
								If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER calling UpdateWebsiteListInfo().", modDiag.TracingOptions.genmTraceAllItems, 0, False, genmTraceLineColor.generic, True, False, -1)

								' The list is re-read after the refresh. blnTried ends the loop
								' after this second pass, so the loop runs at most twice and
								' UpdateWebsiteListInfo is called at most once per call.
								blnTried = True
								astrWebsitesInfo = mobjLicActivationHelper.WebsitesList
								If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then
									If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE re-checking the 'Declared Websites' list.", modDiag.TracingOptions.genmTraceAllItems, 0, False, genmTraceLineColor.generic, True, False, -1)
								End If
							Else
								Exit Do
							End If
						Loop

						'if the number of websites on the list has reached its limit
						With mobjLicActivationHelper

							' The limit counts as reached at equality. With a limit of 5 and 5
							' declared sites, the message is raised and the call returns False.
							' With 4 declared sites, the declare form is offered instead.
							If CInt(.Edition.Features.ItemByFeatureID(genmFeatureID.BrowserDeclaredWebsiteLimit).Value) <= .WebsitesListCount Then
								'display the warning message
								If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE raising ShowDeclaredWebsiteLimitReachedMsg() event.", modDiag.TracingOptions.genmTraceAllItems, 0, False, genmTraceLineColor.generic, True, False, -1)
								' The argument is always False from this caller, and the call then
								' returns False.
								RaiseEvent ShowDeclaredLimitReachedMsg(False)
								If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER raising ShowDeclaredWebsiteLimitReachedMsg() event.", modDiag.TracingOptions.genmTraceAllItems, 0, False, genmTraceLineColor.generic, True, False, -1)

							Else
								' Cleared before the event so a value left over from an earlier
								' call cannot count. RaiseEvent runs the handlers synchronously,
								' so the flag is read after they return, and the site counts as
								' declared only if the flag was set True while they ran.
								mblnDeclarationAdded = False
								If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE raising ShowDeclareWebsiteForm() event -> (strKeyword='" & strKeyword & "')", modDiag.TracingOptions.genmTraceAllItems, 0, False, genmTraceLineColor.generic, True, False, -1)
								'raise an event to display the FTDeclareWebSiteForm
								RaiseEvent ShowDeclareForm(strKeyword, "", blnIsEmbeddedBrowser, False)
								If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER raising ShowDeclareWebsiteForm() event -> (strKeyword='" & strKeyword & "')", modDiag.TracingOptions.genmTraceAllItems, 0, False, genmTraceLineColor.generic, True, False, -1)

								If mblnDeclarationAdded Then
									If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "SUCCESFULLY declared website.", modDiag.TracingOptions.genmTraceAllItems, 0, False, genmTraceLineColor.generic, True, False, -1)
									blnResult = True
									blnWebsiteJustDeclared = True
								Else
									If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Website was NOT declared.", modDiag.TracingOptions.genmTraceAllItems, 0, False, genmTraceLineColor.generic, True, False, -1)
								End If

							End If

						End With

					End If

				End If

			End If

		End If

PROC_EXIT:
		' Errors are ignored from here on, so a failure while tracing cannot send control back
		' into PROC_ERR.
		On Error Resume Next
		objProductKeyInfo = Nothing

		If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Returning -> (blnResult=" & blnResult & ")", modDiag.TracingOptions.genmTraceAllItems, 0, False, genmTraceLineColor.generic, True, False, -1)
		If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, modDiag.TracingOptions.genmTraceAllItems, genmTraceLineColor.generic, -1)
		IsDomainAllowed = blnResult

		Exit Function

PROC_ERR:
		Dim intErrNumber As Integer = Err.Number
		Dim strErrDescription As String = Err.Description
		If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.red, -1)
		Call modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
		' Resume Next carries on at the statement after the one that failed, so an error does not
		' stop the remaining steps. The method still returns whatever blnResult holds at
		' PROC_EXIT.
		Resume Next

	End Function 'IsDomainAllowed

	Public Sub HandleBusyOleServer(ByVal blnHandle As Boolean, Optional ByVal intRetryTimeMilliseconds As Integer = 0) Implements ISession.HandleBusyOleServer
		On Error GoTo PROC_ERR

		' With no handler attached, RaiseEvent does nothing, so no busy-server handling takes
		' place and no error is raised.
		RaiseEvent HandleBusyOleServerEvent(blnHandle, intRetryTimeMilliseconds)

PROC_EXIT:
		On Error Resume Next
		Exit Sub

PROC_ERR:
		Dim intErrNumber As Integer = Err.Number
		Dim strErrDescription As String = Err.Description
		If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.red, -1)
		Call modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
		Resume Next

	End Sub

	Public Sub PauseRecording() Implements ISession.PauseRecording

		On Error GoTo PROC_ERR

		RaiseEvent PauseRecordingEvent()

PROC_EXIT:
		On Error Resume Next
		Exit Sub

PROC_ERR:
		Dim intErrNumber As Integer = Err.Number
		Dim strErrDescription As String = Err.Description
		If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.red, -1)
		Call modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
		Resume Next

	End Sub

	Public Function Icons() As Object
		Dim objIcons As Object = Nothing
		On Error GoTo PROC_ERR

		' The icons come back through the event argument, and objIcons stays Nothing when no
		' handler assigns it.
		RaiseEvent IconsEvent(objIcons)
		Icons = objIcons

PROC_EXIT:
		On Error Resume Next
		Exit Function

PROC_ERR:
		Dim intErrNumber As Integer = Err.Number
		Dim strErrDescription As String = Err.Description
		If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.red, -1)
		Call modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
		Resume Next

	End Function

	Public Function GetIcon(ByVal strIconKey As String) As stdole.StdPicture
		On Error GoTo PROC_ERR

		Dim objIcon As stdole.StdPicture = Nothing
		' The picture comes back through the event argument and stays Nothing when no handler
		' assigns it.
		RaiseEvent GetIconEvent(strIconKey, objIcon)
		GetIcon = objIcon

PROC_EXIT:
		On Error Resume Next
		Exit Function

PROC_ERR:
		Dim intErrNumber As Integer = Err.Number
		Dim strErrDescription As String = Err.Description
		If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.red, -1)
		Call modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
		Resume Next

	End Function

	Public Function GetLanguageName(Optional ByVal venmLanguage As genmLanguage = Nothing) As String
		On Error GoTo PROC_ERR

		If Not mobjLanguage Is Nothing Then
			' When mobjLanguage is Nothing, the function is never assigned and returns Nothing. An
			' omitted venmLanguage arrives as the enum's zero value.
			GetLanguageName = mobjLanguage.GetLanguageName(venmLanguage)
		End If

PROC_EXIT:
		On Error Resume Next
		Exit Function

PROC_ERR:
		Dim intErrNumber As Integer = Err.Number
		Dim strErrDescription As String = Err.Description
		If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.red, -1)
		Call modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
		Resume Next

	End Function

	Public Function GetServerTimeInfo(ByRef intMonth As Integer, ByRef intDay As Integer, ByRef intYear As Integer) As Boolean

		Dim objServerTimeInfo As FOXClientLicense.modLicenseConstants.ServerTimeInfo

		On Error GoTo PROC_ERR

		' The outputs are zeroed first, so a failed server query leaves month, day and year at 0
		' with a False result.
		intDay = Nothing
		intMonth = Nothing
		intYear = Nothing
		GetServerTimeInfo = False

		If Not mobjLicActivationHelper.LicenseActivation.QueryLicenseServerDateTime(objServerTimeInfo) Then GoTo PROC_EXIT

		intMonth = objServerTimeInfo.Month
		intDay = objServerTimeInfo.Day
		intYear = objServerTimeInfo.Year

		GetServerTimeInfo = True

PROC_EXIT:
		On Error Resume Next
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.black, -1)
		End If
		Exit Function

PROC_ERR:
		Dim intErrNumber As Integer = Err.Number
		Dim strErrDescription As String = Err.Description
		If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.red, -1)
		Call modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
		Resume Next

	End Function

	''' <summary>
	''' If a result is successfully executed from ExcSQLRs, you can return
	''' a field using GetValue.  GetValue returns a field value with the
	''' correct VB type.  The first optional parameter is OutType, which
	''' can either be C for "Characters" or "" for native types (default if
	''' you omit the second parameter).
	''' </summary>
	Public Function GetValue(ByVal strFieldOrVarName As String, Optional ByVal outType As String = "") As Object

		Dim objValue As Object
		Dim strTempField As String

		On Error GoTo PROC_ERR

		GetValue = Nothing

		'Remove brackets around any columns that were brought in.
		strTempField = UCase(Trim(strFieldOrVarName))

		' Brackets are stripped only when both ends have them, after trimming and upper-casing. "
		' [Name] " becomes NAME, and "[]" becomes an empty name.
		If Left(strTempField, 1) = "[" And Right(strTempField, 1) = "]" Then
			strTempField = Mid(strTempField, 2, Len(strTempField) - 2)
		End If


		'Get the value (returned as variant containing
		'raw data from the database)
		objValue = mobjEngine_Database.FieldVal(strTempField, False)
		GetValue = objValue

		'If an outtype was specified
		If Not outType = "" Then
			' Only the first character of outType matters, in any case, so "c" and "Chars" both
			' ask for text. Any other value returns the raw field.
			Select Case UCase(Left(outType, 1))
				'If the outtype was C
				Case "C"
					Select Case VarType(objValue)
						' Empty and Null fields come back as an empty string rather than Nothing.
						Case VariantType.Empty, VariantType.Null
							GetValue = ""
						Case VariantType.Short, VariantType.Integer, VariantType.Single, VariantType.Double, VariantType.Currency, VariantType.Date, VariantType.Decimal
							GetValue = CStr(objValue)
						Case VariantType.String
							GetValue = objValue
						' Long, Byte, Boolean and any other type not listed above come back
						' unconverted.
						Case Else
							'don't change values
							GoTo PROC_EXIT
					End Select

					'If any other outtype character was specified or none was specified
					'send back in the native variant type.
				Case Else
			End Select
		End If


PROC_EXIT:
		On Error Resume Next
		Exit Function

PROC_ERR:
		Dim intErrNumber As Integer = Err.Number
		Dim strErrDescription As String = Err.Description
		If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.red, -1)
		Call modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
		Resume Next

	End Function

	Public Function GetFieldType(ByVal strFieldName As String) As Integer
		On Error GoTo PROC_ERR

		' The name goes to FieldType as given, without the trimming, upper-casing and bracket
		' removal that GetValue applies.
		GetFieldType = mobjEngine_Database.FieldType(strFieldName, False)

PROC_EXIT:
		On Error Resume Next
		Exit Function

PROC_ERR:
		Dim intErrNumber As Integer = Err.Number
		Dim strErrDescription As String = Err.Description
		If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.red, -1)
		Call modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
		Resume Next

	End Function

	''' <summary>Returns whether or not we are allowed to run the Unlock Workstation FTFunc.UnlockWorkstation method.</summary>
	''' <remarks>The new Application Manager now has the functionality to allow us to implement the LockApp target from any window.
	''' However, since it is not the LockWorkstation method, but the actual aWS application it is really not
	''' protecting your workstation.  In order to prevent users from running the vendor's aWS unlock program
	''' and executing the unlock function, immediately on recording startup, the messages in the Verify thread
	''' is checked for the Lock aWS window's handle.  If found then we turn on the ability to run the app-specific
	''' unlock function for targeting.</remarks>
	Public Function IsUnlockWorkstationRunnable() As Boolean

		'IsUnlockWorkstationRunnable nomenclature refers to a Lock_END action on a Lock_START LockApplication record, as opposed to 
		'the LockWorkstation legacy target.  But since this function is only used when unlocking a LockWorkstation window, at
		'runtime we simply check the legacy unlock window to determine whether unlocking is allowed or not.

		On Error GoTo PROC_ERR

		IsUnlockWorkstationRunnable = False

		' A blocked unlock action refuses the unlock even when the window check would allow it, so
		' both checks must pass.
		If Not mobjGlobals.BlockedFeatures.UnlockAction Then
			If mobjFTWin32.IsUnlockWorkstationRunnable Then IsUnlockWorkstationRunnable = True
		End If

PROC_EXIT:
		On Error Resume Next
		Exit Function

PROC_ERR:
		Dim intErrNumber As Integer = Err.Number
		Dim strErrDescription As String = Err.Description
		If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.red, -1)
		Call modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
		Resume Next

	End Function

	Public Function Lang(ByVal strKey As String, Optional ByVal enmLanguage As genmLanguage = genmLanguage.genmNoLanguage) As String Implements IControlCore.Lang

		Dim strResult As String

		' Returns String.Empty when no language object is set, whereas GetLanguageName returns
		' Nothing in that case.
		strResult = String.Empty
		If Not (mobjLanguage Is Nothing) Then strResult = mobjLanguage.Lang(strKey, enmLanguage)

PROC_EXIT:
		On Error Resume Next
		'if the call is being made as a result of a target, which has a properly
		'setup iCache, it will have an Lang(strKey) domain in the [Language] section.
		Lang = strResult
		Exit Function

PROC_ERR:
		Dim intErrNumber As Integer = Err.Number
		Dim strErrDescription As String = Err.Description
		If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.red, -1)
		Call modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
		Resume Next

	End Function

End Class
