' Claims a site license for the running session from a DAO license table, and clears license
' marker files on the license server. GetFoxBotSiteLicense scans session rows for the first free
' slot and appends a new row when none is free. GetFTXLicense looks for a row naming this machine
' and domain. Both write the slot number into a session field, set the shared gblnLicensed flag
' and log a session-start event on success. FreeLicenses deletes numbered marker files,
' IsControllerPC tests a folder for controller markers, and ReInitSessionRecord picks a reinit
' routine by license type. Every method handles errors the same way: trace, report, then Resume
' Next, so execution carries on after the failing statement.
Option Strict Off
Option Explicit On

Imports FOXTechHllapi.modHllapi_Constants
Imports FOXLanguage.modLanguage_Helpers
Imports FOXBrowser.modBrowser_Constants
Imports FOXClientLicense.modLicense
Imports FOXWin32.CWin32Helper
Imports FOXConstants.modConstants_FTP
Imports FOXConstants.modConstants_ProductInfo
Imports FOXConstants.modConstants_Server
Imports FOXWin32.Win32APIHelpers
Imports FOXBrowser.ModBrowser_Helpers
Imports FOXConstants.ModConstants_DBPaths
Imports FOXCore.modCore_Constants
Imports FOXWin32.modWin32_Constants
Imports FOXImages.modImages_Helpers
Imports FOXWin32
Imports FOXProject.modProject_Constants
Imports FOXDiag.modDiag_Constants
Imports FOXConstants.mod_GlobalConstants
Imports FOXCore.modCore_Helpers
Imports System.ComponentModel
Imports FOXDiag.modDiag
Imports FOXEnum
Imports FOXEnum.modEnum_Core
Imports FOXEnum.modEnum_Diag
Imports FOXWin32API.modWin32_Helpers
Imports FOXCollection.modCollection_Constants
Imports FOXThemes.modThemes_Constants
Imports FOXProject.modProject_Helpers
Imports FOXLanguage.modLanguage_Constants
Imports FOXConstants
Imports FOXCore
Imports FOXDiag

Partial Public Class CSession
	Implements IControlCore, ISession
	
    ''' <summary>
    ''' Finds or creates a free bot session slot in objRecordSet and stores its zero-based position
    ''' in mintBotLicNum. It returns True only when a slot was claimed. A row counts as free when
    ''' its SessionID is null or parses to zero. The recordset must be updatable, because the method
    ''' may append a row and edit it.
    ''' </summary>
    Private Function GetFoxBotSiteLicense(ByRef objRecordSet As DAO.Recordset) As Boolean
        Dim blnFoundEmptySession As Boolean
        Dim strLastSessionID As String
        Dim lngLastSessionID As Integer
        Dim lngRecCount As Integer
        Dim strTestSessionID As String
        On Error GoTo ErrHandler

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod)
        End If

        ' Defaults are set before the search, so a failed search leaves the result False,
        ' mintBotLicNum 0 and gblnLicensed False.
        GetFoxBotSiteLicense = False
        ' Starting at -1 makes the first row index 0. After a full pass with no free row, iCounter
        ' equals the row count minus one.
        Dim iCounter As Integer = -1

        mintBotLicNum = 0
        gblnLicensed = False

        If Not objRecordSet Is Nothing Then

            With objRecordSet

                ' MoveLast then MoveFirst makes DAO populate the whole recordset, so RecordCount
                ' is the full row count. That count is compared again after the append below.
                .MoveLast()
                .MoveFirst()
                lngRecCount = .RecordCount

                Do Until .EOF

                    iCounter += 1

                    ' A null SessionID falls to the Else branch and becomes "0", so a null row is
                    ' treated as a free slot.
                    If Not IsDBNull(.Fields("SessionID").Value) Then
                        strLastSessionID = .Fields("SessionID").Value
                        strLastSessionID = UCase(Trim(strLastSessionID))
                        If Not (mobjDiag Is Nothing) Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "strLastSessionID -> [" & strLastSessionID & "]")
                        End If
                    Else
                        strLastSessionID = "0"
                    End If

                    ' Int truncates before CInt, so "3.7" gives 3 rather than rounding to 4.
                    If IsNumeric(strLastSessionID) Then lngLastSessionID = CInt(Int(CDbl(strLastSessionID)))

                    If lngLastSessionID = 0 Then
                        If Not (mobjDiag Is Nothing) Then
                            If mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Found the first empty record!")
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "strLastSessionID -> [" & strLastSessionID & "]")
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "intAbsolutePosition -> [" & iCounter.ToString & "]")
                            End If
                        End If

                        blnFoundEmptySession = True
                        ' This is the zero-based index of the free row; a free third row gives 2.
                        mintBotLicNum = iCounter
                        Exit Do
                    Else
                        If .EOF Then Exit Do
                    End If
                    .MoveNext()

                Loop

                ' Reusing an existing free row needs no write to the table, only the log entry and
                ' the flag.
                If blnFoundEmptySession Then
                    mobjCore.HistoryLogger.LogHistory(genmHistoryEventID.GENM_HISTORYEVENTID_SESSIONSTART)
                    gblnLicensed = True
                Else
                    ' No free row was found, so an empty row is appended and saved. The cursor is
                    ' then moved to the last row and put into edit mode so that the row's ID can
                    ' be filled in.
                    .AddNew()
                    If Not (mobjDiag Is Nothing) Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "After call to mobjRecordset.AddNew")
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Before call to mobjRecordset.Update")
                        End If
                    End If
                    .Update()

                    If Not (mobjDiag Is Nothing) Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "After call to mobjRecordset.Update")
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Before call to mobjRecordset.MoveFirst")
                        End If
                    End If
                    .MoveFirst()
                    If Not (mobjDiag Is Nothing) Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "After call to mobjRecordset.MoveFirst")
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Before call to mobjRecordset.MoveLast")
                        End If
                    End If
                    .MoveLast()
                    If Not (mobjDiag Is Nothing) Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "After call to mobjRecordset.MoveLast")
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Before call to mobjRecordset.Edit")
                        End If
                    End If
                    .Edit()

                    If Not (mobjDiag Is Nothing) Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "After call to mobjRecordset.Edit")
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Before call to mobjRecordset..Fields(gstrFIELD_SESSIONS_SESSIONID).Value = Right(000000." & .AbsolutePosition.ToString & ", 8)")
                        End If
                    End If

                    ' The ID is "000000." followed by the zero-based AbsolutePosition, cut to its
                    ' last 8 characters. Position 5 gives "000000.5" and position 12 gives
                    ' "00000.12".
                    .Fields("SessionID").Value = Right("000000." & .AbsolutePosition, 8)
                    ' The same string is kept so it can be compared with the stored field after
                    ' the save.
                    strTestSessionID = Right("000000." & .AbsolutePosition, 8)

                    If Not (mobjDiag Is Nothing) Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "After call to mobjRecordset..Fields(gstrFIELD_SESSIONS_SESSIONID).Value = Right(000000." & .AbsolutePosition.ToString & ", 8)")
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Before call to mobjRecordset.Update")
                        End If
                    End If
                    .Update()

                    If Not (mobjDiag Is Nothing) Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "After call to mobjRecordset.Update")
                        End If
                    End If

                    'Need to verify if our updated record is actually the last active record.
                    If (lngRecCount + 1) = .RecordCount Then
                        ' The claim counts only when the table grew by exactly one row and the
                        ' current row still holds the ID just written. Otherwise the method
                        ' returns False and gblnLicensed stays False.
                        If CStr(.Fields("SessionID").Value) = strTestSessionID Then
                            blnFoundEmptySession = True
                            ' After a full scan iCounter is the original row count minus one, so
                            ' this gives the appended row's index. With 5 rows scanned, iCounter
                            ' is 4 and the slot is 5.
                            mintBotLicNum = iCounter + 1
                            mobjCore.HistoryLogger.LogHistory(genmHistoryEventID.GENM_HISTORYEVENTID_SESSIONSTART)
                            gblnLicensed = True
                        End If
                    End If

                End If
            End With

            If blnFoundEmptySession Then
                GetFoxBotSiteLicense = True

                If Not (mobjDiag Is Nothing) Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Available session FOUND (blnFoundEmptySession = True) -> mintBotLicNum = " & mintBotLicNum)
                End If
            Else

                If Not (mobjDiag Is Nothing) Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "NO Available session found (blnFoundEmptySession = False)!")
                End If
            End If

        End If

        ' Errors after this point, such as one in the exit trace, are ignored.
        On Error Resume Next

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod)
        End If

        Exit Function

' The error is traced and reported, then Resume Next continues with the statement after the one
' that failed. Flags and the result keep whatever values they had at that moment.
ErrHandler:
        Dim lngError As Integer = Err.Number
        Dim strError As String = Err.Description

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngError, strError)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngError, strError)

        Resume Next

    End Function

    ''' <summary>
    ''' Looks up this computer's license row by machine name and domain name. On a match it sets
    ''' mintFTXLicNum to the one-based row number, logs a session start and sets gblnLicensed True.
    ''' Otherwise it shows a warning box with a message that depends on the build flags.
    ''' </summary>
    Private Sub GetFTXLicense(ByRef objRecordSet As DAO.Recordset)
        Dim strMachineName As String
        Dim strDomainName As String
        Dim lngRecCount As Integer
        Dim strRecEntry As String
        Dim blnFoundMatch As Boolean
        Dim strMessage As String
        On Error GoTo ErrHandler

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod)
        End If

        ' Resetting first means every path without a match leaves the license number 0 and the
        ' flag False.
        mintFTXLicNum = 0
        gblnLicensed = False

        ' When gblnFoxtrotX is False no lookup happens, so blnFoundMatch stays False and the
        ' not-permitted message is always shown.
        If gblnFoxtrotX = False Then

            strMessage = gstrPRODUCT_NAME_FOXTROT & " could not be started because you are not permitted to run this application" & vbNewLine & vbNewLine & "If you need access to this application, please contact your Administrator."

        Else

            ' The product name in the message comes from gblnAlviTroContentverseBuild; the rest of
            ' the text is the same for both builds.
            strMessage = IIf(gblnAlviTroContentverseBuild = True, "Contentverse Enabler", "Foxtrot Extender") & " could not be started because a license has not been assigned to this computer." & vbNewLine & vbNewLine & "A license can be assigned in the Foxtrot Administrator."

            ' Names from the activation helper and from the table are both upper-cased and
            ' trimmed, so the match ignores case and surrounding spaces.
            strMachineName = UCase(Trim(mobjLicActivationHelper.MachineName))
            strDomainName = UCase(Trim(mobjLicActivationHelper.DomainName))

            If Not objRecordSet Is Nothing Then

                With objRecordSet

                    .MoveLast()
                    .MoveFirst()
                    ' Here lngRecCount is a one-based row counter, not RecordCount; a match on the
                    ' first row gives license number 1.
                    lngRecCount = 0

                    Do
                        lngRecCount += 1
                        If Not IsDBNull(.Fields("Workstation").Value) Then
                            strRecEntry = .Fields("Workstation").Value
                            strRecEntry = UCase(Trim(strRecEntry))
                        Else
                            ' A null Workstation becomes an empty string, which matches only an
                            ' empty machine name.
                            strRecEntry = ""
                        End If

                        ' The Domain field is read only after the workstation matches, so both
                        ' values must agree on the same row.
                        If strMachineName = strRecEntry Then
                            If Not IsDBNull(.Fields("Domain").Value) Then
                                strRecEntry = .Fields("Domain").Value
                                strRecEntry = UCase(Trim(strRecEntry))
                            Else
                                strRecEntry = ""
                            End If

                            If strDomainName = strRecEntry Then
                                blnFoundMatch = True
                                mintFTXLicNum = lngRecCount
                                Exit Do
                            End If
                        End If

                        If Not .EOF Then .MoveNext() Else Exit Do
                    Loop

                    If Not (mobjDiag Is Nothing) Then
                        If mobjDiag.IsTraceOn Then
                            If blnFoundMatch Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "FTX License FOUND (blnFoundMatch=True) -> mlngFTXLicNum = " & mintFTXLicNum)
                            Else
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "FTX License NOT found (blnFoundMatch=False)!")
                            End If
                        End If
                    End If
                End With
            End If
        End If

        On Error Resume Next

        ' This block also runs when objRecordSet is Nothing, and in that case the warning box is
        ' shown.
        If blnFoundMatch Then
            mobjCore.HistoryLogger.LogHistory(genmHistoryEventID.GENM_HISTORYEVENTID_SESSIONSTART)
            gblnLicensed = True
        Else
            Interaction.MsgBox(strMessage, MsgBoxStyle.Exclamation, "Warning")
        End If

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod)
        End If

        Exit Sub

ErrHandler:
        Dim lngError As Integer = Err.Number
        Dim strError As String = Err.Description

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngError, strError)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngError, strError)

        Resume Next
    End Sub
	
	''' <summary>
	''' Deletes numbered license marker files in the System folder under LicenseSvrPath and returns
	''' how many were removed. It makes two passes over indexes 0 to TotalSuiteLicenses - 1, first
	''' for the FTES prefix and then for RPA2. With 3 licenses, up to 6 files are checked.
	''' </summary>
	Public Function FreeLicenses() As Integer
		Dim lngIdx As Integer
		
		Dim strTestFile As String
		
		Dim lngFreeLicCount As Integer
		
		Dim blnFileExists As Boolean
		
		On Error GoTo ErrHandler
		
		If Not (mobjDiag Is Nothing) Then
			If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 1)
		End If
		
		With mobjLicActivationHelper
			For lngIdx = 0 To .TotalSuiteLicenses - 1
				
				' ToString("D3") pads the index to three digits, so index 7 gives "FTES007.net".
				strTestFile = mobjFTWin32.FinishPath((mobjWorkstation.LicenseSvrPath), "System\FTES" & lngIdx.ToString("D3") & ".net")
				
				If mobjFTWin32.FileExists(strTestFile) Then
					blnFileExists = True
				Else
					blnFileExists = False
				End If
				
				If blnFileExists = True Then
					Kill(strTestFile)
					
					' A file is counted only if it is gone after Kill. A delete that failed, and
					' that the handler resumed past, adds nothing.
					If Not mobjFTWin32.FileExists(strTestFile) Then lngFreeLicCount = lngFreeLicCount + 1
				End If
				
			Next lngIdx
			
			For lngIdx = 0 To .TotalSuiteLicenses - 1
				
				' This pass uses the same numbering as the first, with the RPA2 prefix, and adds
				' to the same running total.
				strTestFile = mobjFTWin32.FinishPath((mobjWorkstation.LicenseSvrPath), "System\RPA2" & lngIdx.ToString("D3") & ".net")
				
				If mobjFTWin32.FileExists(strTestFile) Then
					blnFileExists = True
				Else
					blnFileExists = False
				End If
				
				If blnFileExists = True Then
					Kill(strTestFile)
					
					If Not mobjFTWin32.FileExists(strTestFile) Then lngFreeLicCount = lngFreeLicCount + 1
				End If
				
			Next lngIdx
		End With
		
		FreeLicenses = lngFreeLicCount
		
		On Error Resume Next
		
		If Not (mobjDiag Is Nothing) Then
			If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 1)
		End If
		
		Exit Function
ErrHandler: 
		Dim lngError As Integer = Err.Number
		Dim strError As String = Err.Description
		
		' Errors 70 and 55 are only traced and not passed to MyPrintErr. After Resume Next, the
		' existence check decides whether the file counts.
		If lngError = 70 OrElse lngError = 55 Then
			If Not (mobjDiag Is Nothing) Then
				If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Code " & lngError & ": " & strError, 1)
			End If
		Else
			If Not (mobjDiag Is Nothing) Then
				If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngError, strError, 1)
			End If
			MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngError, strError)
		End If
		
		Resume Next
	End Function
	
	''' <summary>
	''' Returns True only when strAdminCtrExePath has a System subfolder and also holds an
	''' FTSuite.lf file directly in it.
	''' </summary>
	Public Function IsControllerPC(ByVal strAdminCtrExePath As String) As Boolean
		Dim strAdminCtrSystemPath As String
		
		Dim blnPathExists As Boolean
		
		On Error GoTo ErrHandler
		
		If Not (mobjDiag Is Nothing) Then
			If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod)
		End If
		
		IsControllerPC = False
		
		' The check looks at the last character so the separator is not doubled: both "Admin\" and
		' "Admin" become "Admin\System".
		If Mid(strAdminCtrExePath, Len(strAdminCtrExePath), 1) = "\" Then
			strAdminCtrSystemPath = strAdminCtrExePath & "System"
		Else
			strAdminCtrSystemPath = strAdminCtrExePath & "\System"
		End If
		
		If mobjFTWin32.DirectoryExists(strAdminCtrSystemPath) Then
			blnPathExists = True
		Else
			blnPathExists = False
		End If
		
		' When the System folder is missing, the result stays at the False set earlier.
		If blnPathExists Then
			If mobjFTWin32.FileExists(strAdminCtrExePath & "\FTSuite.lf") Then
				IsControllerPC = True
			Else
				IsControllerPC = False
			End If
		End If
		
		On Error Resume Next
		
		If Not (mobjDiag Is Nothing) Then
			If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod)
		End If
		
		Exit Function
ErrHandler: 
		Dim lngError As Integer = Err.Number
		Dim strError As String = Err.Description
		
		If Not (mobjDiag Is Nothing) Then
			If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngError, strError)
		End If
		MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngError, strError)
		
		Resume Next
	End Function
	
    ''' <summary>
    ''' Routes the record reinit by workstation license type. FOXTROT goes to the FTX routine.
    ''' RPABOT and TARGET_ALL go to the FoxBot routine unless mblnBotLicenseOverRide is set, which
    ''' sends them to the suite routine. Every other type goes to the suite routine. Unlike the
    ''' other methods, only errors are traced here, with no enter or exit entries.
    ''' </summary>
    Private Sub ISession_ReInitSessionRecord(ByRef objRecordSet As DAO.Recordset) Implements ISession.ReInitSessionRecord
        On Error GoTo ErrHandler

        If mobjWorkstation.LicenseType = genmLicenseType.GENM_LICENSETYPE_FOXTROT Then
            Call ReInitFTXSessionRecord(objRecordSet)
        ElseIf mobjWorkstation.LicenseType = genmLicenseType.GENM_LICENSETYPE_RPABOT OrElse mobjWorkstation.LicenseType = genmLicenseType.GENM_LICENSETYPE_TARGET_ALL Then
            If mblnBotLicenseOverRide Then
                Call ReInitSuiteSessionRecord(objRecordSet)
            Else
                Call ReInitFoxBotSessionRecord(objRecordSet)
            End If
        Else
            Call ReInitSuiteSessionRecord(objRecordSet)
        End If

        On Error Resume Next

        Exit Sub

ErrHandler:
        Dim lngError As Integer = Err.Number
        Dim strError As String = Err.Description

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngError, strError)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngError, strError)
        Resume Next
    End Sub

End Class
