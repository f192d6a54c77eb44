' Checks the running suite version against product information fetched through the shared
' license-activation object, resolves a domain name, lists the local network shares and loads the
' licensed edition. Each method works on shared class members: mobjLicenseActivation, the Win32
' helpers, mobjDiag for tracing, the running version fields and the license paths. Version results
' reach the UI only through the DisplayReleaseUpdateNotificationBar and
' HideReleaseUpdateNotificationBar events, and edition results through AftObtainingEditionInfo.
' PopulateEditionInfo can switch mblnIsLfFileInVirtualStore and mstrLfFileVirtualPath, so later
' license reads use the virtual-store copy. Errors are traced, printed through MyPrintErr and then
' execution resumes, so callers receive a return value instead of an exception.
Option Explicit On

Imports System.IO
Imports FOXClientLicense.modLicense
Imports FOXClientLicense.modLicenseConstants
Imports FOXDiag.modDiag
Imports FOXEnum.modEnum
Imports FOXWin32API.CWin32APIHelper

Partial Public Class CLicenseActivationHelper
    Implements IDisposable


    ' ===============================
    ' === Class Global Properties ===
    ' ===============================
    '== for the OS level Program files folder


    ' -------------------------------------
    ' -- ReleaseUpdateNotificationucala  --
    ' -------------------------------------
    Public Function CheckProductVersionUpdate(ByVal blnUpdateNotificationBar As Boolean, ByRef objProductInfo As ProductInfo, ByVal blnShowNoUpdateNotification As Boolean) As FOXEnum.genmProductVersionUpdate

        ' Classifies the running version, checking in this order: failed query or maintenance,
        ' older than the oldest supported version, at or past the current release, behind by a
        ' major number, and otherwise behind by a minor or revision number. The first match wins,
        ' so an unsupported version is reported as unsupported even when a major update also
        ' exists. objProductInfo is passed ByRef to the query below, so the caller sees what was
        ' fetched.
        Dim lngErrNum As Integer = 0
        Dim strErrMsg As String = String.Empty
        On Error GoTo ErrorHandler

        If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn Then
            Me.mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, 0)
        End If

        ' Default result. It is returned unchanged when gblnAlviTroContentverseBuild is set, and
        ' when an error occurs before any other result is assigned.
        CheckProductVersionUpdate = FOXEnum.genmProductVersionUpdate.enmProductVersionUpdate_None
        If gblnAlviTroContentverseBuild Then
            GoTo ExitProc
        End If
        'Exit done with no errors => means the Current version is not obsolete
        '=== Checks for obsolete version of software and returns result

        Me.mobjLicenseActivation.Timeout = 5000
        ' A failed query yields ProductVersionMaintenance with no event raised, so the return
        ' value alone does not separate a failed lookup from a maintenance notice.
        If Not Me.mobjLicenseActivation.QueryProductInfo(2, objProductInfo, lngErrNum, strErrMsg) Then

            CheckProductVersionUpdate = FOXEnum.genmProductVersionUpdate.enmProductVersionUpdate_ProductVersionMaintenance
        ElseIf (Not mblnOverrideProductVersionMaintenanceFlag) AndAlso objProductInfo.Maintenance Then

            '== Is a product version maintenence
            CheckProductVersionUpdate = FOXEnum.genmProductVersionUpdate.enmProductVersionUpdate_ProductVersionMaintenance
            ' This bar depends on blnShowNoUpdateNotification, not blnUpdateNotificationBar. When
            ' mblnOverrideProductVersionMaintenanceFlag is set, this branch is skipped and the
            ' version comparisons run even if Maintenance is True.
            If blnShowNoUpdateNotification Then
                RaiseEvent DisplayReleaseUpdateNotificationBar(FOXEnum.genmProductVersionUpdate.enmProductVersionUpdate_ProductVersionMaintenance, "WARNING_LIGHT", "Unable to check for updates right now.", "Check Website")
            End If

        ElseIf Me.mobjFTWin32Helper.CompareVersion(mintFTSuiteVersionMajor, mintFTSuiteVersionMinor, mintFTSuiteVersionRevision, FOXEnum.genmVersionComparison.enmVersionLess, objProductInfo.UnsupportedVerMajor, objProductInfo.UnsupportedVerMinor, objProductInfo.UnsupportedVerRevision) Then
            '== Obsolete Version
            If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Running UNSUPPORTED Version (v" & mintFTSuiteVersionMajor & "." & mintFTSuiteVersionMinor & "." & mintFTSuiteVersionRevision & ") -> OLDEST Supported Version is currently v" & objProductInfo.UnsupportedVerMajor & "." & objProductInfo.UnsupportedVerMinor & "." & objProductInfo.UnsupportedVerRevision, 0, 0, , , 1)
                Me.mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Call -> RaiseEvent DisplayReleaseUpdateNotificationBar(enmProductVersionUpdate_UnsupportedVersion) -> Displays ORANGE Notification Bar on frmMain", 0, 0, , , 1)
            End If
            ' Reached when CompareVersion reports the running version as less than the Unsupported
            ' triple. This test comes before the current-release test, so it takes priority.
            CheckProductVersionUpdate = FOXEnum.genmProductVersionUpdate.enmProductVersionUpdate_UnsupportedVersion
            ' The revision is appended only when it is non-zero. A current release of 4.1.0 gives
            ' "Please upgrade to v4.1." and 4.1.2 gives "v4.1.2.". IIf returns Object, hence the
            ' ToString.
            If blnUpdateNotificationBar Then
                RaiseEvent DisplayReleaseUpdateNotificationBar(FOXEnum.genmProductVersionUpdate.enmProductVersionUpdate_UnsupportedVersion, "WARNING_LIGHT", "This version is no longer supported.  Please upgrade to v" & objProductInfo.CurVerMajor & "." & objProductInfo.CurVerMinor & IIf(objProductInfo.CurVerRevision > 0, "." & objProductInfo.CurVerRevision, "").ToString & ".", "Get it!")
            End If
        ElseIf Me.mobjFTWin32Helper.CompareVersion(mintFTSuiteVersionMajor, mintFTSuiteVersionMinor, mintFTSuiteVersionRevision, FOXEnum.genmVersionComparison.enmVersionNewer_EqualTo, objProductInfo.CurVerMajor, objProductInfo.CurVerMinor, objProductInfo.CurVerRevision) Then
            '== Running current released version
            If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Running Version (v" & mintFTSuiteVersionMajor & "." & mintFTSuiteVersionMinor & "." & mintFTSuiteVersionRevision & ") Is running a CURRENT Version -> Current Release Version (v" & objProductInfo.CurVerMajor & "." & objProductInfo.CurVerMinor & "." & objProductInfo.CurVerRevision & ")", 0, 0, , , 1)
            End If
            ' The running version is at or above the current release. Without the confirmation
            ' flag, the bar is hidden only when bar updates are enabled. With the flag, the
            ' confirmation is shown even when blnUpdateNotificationBar is False.
            CheckProductVersionUpdate = FOXEnum.genmProductVersionUpdate.enmProductVersionUpdate_NoUpdate
            If Not blnShowNoUpdateNotification Then
                If blnUpdateNotificationBar Then
                    RaiseEvent HideReleaseUpdateNotificationBar()
                End If
            Else
                RaiseEvent DisplayReleaseUpdateNotificationBar(FOXEnum.genmProductVersionUpdate.enmProductVersionUpdate_NoUpdate, "STAR_LIGHT", "You're good!  You have the latest version.", "")
            End If
        ElseIf mintFTSuiteVersionMajor < objProductInfo.CurVerMajor Then
            '== Running a Major Version update is available

            If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Running Version (v" & mintFTSuiteVersionMajor & "." & mintFTSuiteVersionMinor & "." & mintFTSuiteVersionRevision & ") Is a MAJOR Version out of date from Current Release Version (v" & objProductInfo.CurVerMajor & "." & objProductInfo.CurVerMinor & "." & objProductInfo.CurVerRevision & ")", 0, 0, , , 1)
                Me.mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Call -> RaiseEvent DisplayReleaseUpdateNotificationBar(enmProductVersionUpdate_MajorUpdateAvailable) -> Displays YELLOW Notification Bar on frmMain", 0, 0, , , 1)
            End If
            ' Only the major numbers are compared here, after the earlier checks have failed. For
            ' example, running 3.9.9 against a current 4.0.0 lands here.
            CheckProductVersionUpdate = FOXEnum.genmProductVersionUpdate.enmProductVersionUpdate_MajorUpdateAvailable
            If blnUpdateNotificationBar Then
                RaiseEvent DisplayReleaseUpdateNotificationBar(FOXEnum.genmProductVersionUpdate.enmProductVersionUpdate_MajorUpdateAvailable, "STAR_LIGHT", "Good news!  Version " & objProductInfo.CurVerMajor & "." & objProductInfo.CurVerMinor & IIf(objProductInfo.CurVerRevision > 0, "." & objProductInfo.CurVerRevision, "").ToString & " is now available.", "Get it!")
            End If

        Else
            '== Running a minor version update is available
            If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Running Version (v" & mintFTSuiteVersionMajor & "." & mintFTSuiteVersionMinor & "." & mintFTSuiteVersionRevision & ") Is a MINOR Version out of date from Current Release Version (v" & objProductInfo.CurVerMajor & "." & objProductInfo.CurVerMinor & "." & objProductInfo.CurVerRevision & ")", 0, 0, , , 1)
                Me.mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Call -> RaiseEvent DisplayReleaseUpdateNotificationBar(enmNotificationBar_MinorUpdateAvailable) -> Displays BLUE Notification Bar on frmMain", 0, 0, , , 1)
            End If
            ' Reached when the major numbers do not show a gap but the version is still below the
            ' current release. A revision-only gap such as 4.1.0 against 4.1.2 is therefore also
            ' reported as a minor update.
            CheckProductVersionUpdate = FOXEnum.genmProductVersionUpdate.enmProductVersionUpdate_MinorUpdateAvailable
            If blnUpdateNotificationBar Then
                RaiseEvent DisplayReleaseUpdateNotificationBar(FOXEnum.genmProductVersionUpdate.enmProductVersionUpdate_MinorUpdateAvailable, "STAR_LIGHT", "Good news!  Version " & objProductInfo.CurVerMajor & "." & objProductInfo.CurVerMinor & IIf(objProductInfo.CurVerRevision > 0, "." & objProductInfo.CurVerRevision, "").ToString & " is now available.", "Get it!")
            End If
        End If

ExitProc:
        ' Errors while writing the exit trace are ignored, so the handler is not re-entered from
        ' here.
        On Error Resume Next
        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceExit(Reflection.MethodBase.GetCurrentMethod, 0, 0)
            End If
        End If
        Exit Function
ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrMessage As String = Err.Description
        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrMessage, 0, 1)
            End If
        End If
        ' MyPrintErr reports the error whether or not tracing is on, unlike the trace call above.
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrMessage)
        ' Execution continues at ExitProc instead of aborting. The caller gets
        ' whatever result was last assigned before the error.
        Resume ExitProc
    End Function


    ''' <summary>
    ''' Returns the domain the Win32 helper reports for the local PC or a named machine. If the
    ''' helper returns nothing but blanks, it returns the literal "NO_DOMAIN_NAME" instead.
    ''' strMachineName is ignored when blnTargetLocalPC is True.
    ''' </summary>
    Public Function GetDomainName(blnTargetLocalPC As Boolean, strMachineName As String) As String

        Dim strTempMachineName As String = String.Empty, strDomainName As String = String.Empty
        On Error GoTo ErrorHandler

        If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn Then
            Me.mobjDiag.AddTraceEnter(Reflection.MethodBase.GetCurrentMethod, 0, 0)
        End If

        ' Preset so that an error before any later assignment still returns the marker.
        GetDomainName = "NO_DOMAIN_NAME"
        If blnTargetLocalPC Then
            ' The local PC is requested by passing an empty machine name to the helper.
            strTempMachineName = ""
        Else
            strTempMachineName = strMachineName
        End If

        If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn Then
            If blnTargetLocalPC Then
                Me.mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef call to mobjFTWin32APIHelper.GetDomainName() -> Get DomainName for LOCAL PC.", 0, 0, , , 1)
            Else
                Me.mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef call to mobjFTWin32APIHelper.GetDomainName() -> Get DomainName for PC ('" & strTempMachineName & "').", 0, 0, , , 1)
            End If
        End If
        strDomainName = Me.mobjFTWin32APIHelper.GetDomainName(strTempMachineName, 101)
        ' Trim makes a whitespace-only result count as no domain.
        If Trim(strDomainName) = "" Then
            GetDomainName = "NO_DOMAIN_NAME"
            If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "NO DomainName -> Return DomainName => 'NO_DOMAIN_NAME'", 0, 0, , , 1)
            End If
        Else
            GetDomainName = strDomainName
        End If

ExitProc:
        On Error Resume Next
        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceExit(Reflection.MethodBase.GetCurrentMethod, 0, 0)
            End If
        End If
        Exit Function
ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrMessage As String = Err.Description
        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrMessage, 0, 1)
            End If
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrMessage)
        ' Resume Next continues with the statement after the one that failed. If the helper call
        ' itself fails, strDomainName stays empty and the method returns "NO_DOMAIN_NAME".
        Resume Next
    End Function

    ''' <summary>
    ''' Fills aryNetworkShares, passed ByRef, with the open network shares of the local computer
    ''' through the Win32 helper. Returns True once that call returns.
    ''' </summary>
    Public Function GetLocalShares(ByRef aryNetworkShares() As udtNetworkShares) As Boolean

        GetLocalShares = False

        '=== Get all opened network SHARES for local computer
        ReDim aryNetworkShares(0)
        ' The array is reset to a single element first, so the helper does not receive whatever
        ' contents the caller passed in.
        mobjFTWin32APIHelper.GetComputersNetworkShares(aryNetworkShares)
        GetLocalShares = True

        On Error Resume Next
        Exit Function
ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrMessage As String = Err.Description
        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrMessage, 0, 1)
            End If
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrMessage)
        Resume Next

    End Function

    ''' <summary>
    ''' Reads the license file, looks up the product key it holds and loads the resulting edition
    ''' data into the class members. Returns True only when the file read and the key lookup both
    ''' succeed.
    ''' </summary>
    Public Function PopulateEditionInfo() As Boolean

        Dim blnSuccessful As Boolean = False

        Dim objProductKeyInfo As CProductKeyInfo = Nothing
        Dim objProtPlusLicenseHelper As CProtPlusLicenseHelper = Nothing

        Dim lngErrNumber As Integer = 0
        Dim lngErrDesc As String = String.Empty
        On Error GoTo ErrorHandler


        blnSuccessful = False
        If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn Then
            Me.mobjDiag.AddTraceEnter(Reflection.MethodBase.GetCurrentMethod, 0, FOXEnum.genmTraceLineColor.enmTraceBlack)
        End If

        ' The license helper is given the activation, tracing and Win32 objects this class already
        ' holds, rather than creating its own.
        objProtPlusLicenseHelper = New CProtPlusLicenseHelper
        objProtPlusLicenseHelper.LicenseActivation = Me.mobjLicenseActivation
        objProtPlusLicenseHelper.Diag = Me.mobjDiag
        objProtPlusLicenseHelper.FTWin32Helper = Me.mobjFTWin32Helper

        '=== Build ProductKeyInfo object to determine product edition in use
        objProductKeyInfo = New CProductKeyInfo
        objProductKeyInfo.Diag = Me.mobjDiag

        ' The flag decides which path is read. Once it is set further down, every later call reads
        ' the virtual-store copy.
        If mblnIsLfFileInVirtualStore Then
            ' If the virtual-store copy cannot be read, the method stops and returns False.
            If Not objProtPlusLicenseHelper.QueryLicenseFile(mstrLfFileVirtualPath, "FTSuite.lf") Then
                GoTo ExitProc
            End If
        Else
            If Not objProtPlusLicenseHelper.QueryLicenseFile(mstrLicensePath, "FTSuite.lf") Then
                GoTo ExitProc
            Else
                ' A file that reads successfully but holds no product key is tested as a
                ' placeholder. It qualifies only if it sits in a Windows restricted folder, is a
                ' trial, and reports no activation, no manual activation, no enabled key, empty
                ' domain and machine names, no enterprise mode, and zero suite and FTX license
                ' counts. Only such a file triggers the virtual-store search.
                If String.IsNullOrWhiteSpace(objProtPlusLicenseHelper.ProductKey) Then
                    If Me.mobjFTWin32Helper.IsInWindowsRestrictedFolder(mstrLicensePath) AndAlso Not objProtPlusLicenseHelper.LicFileActivated _
                         AndAlso Not objProtPlusLicenseHelper.ManualActivation AndAlso Not objProtPlusLicenseHelper.ProductKeyEnabled AndAlso objProtPlusLicenseHelper.DomainName = "" _
                    AndAlso objProtPlusLicenseHelper.MachineName = "" AndAlso Not objProtPlusLicenseHelper.EnterpriseLicenseMode _
                       AndAlso objProtPlusLicenseHelper.SuiteLicenseCount = 0 AndAlso objProtPlusLicenseHelper.FTXLicenseCount = 0 AndAlso objProtPlusLicenseHelper.TrialLicense Then
                        If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn Then
                            Me.mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "The license file in C:\Program Files (x86)\Foxtrot Suite is a unactivated Temp virgin file", 0, 0, , FOXEnum.genmTraceLineColor.enmTraceYellow, 1)
                            Me.mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef -> the call to CheckVirtualStoreForelicenseFile >>>>>", 0, 0, , , 1)
                        End If
                        Dim strCreatedVirtualStoreLfFileVirtualPath As String = String.Empty
                        ' On success, the helper returns the virtual-store path ByRef. The
                        ' class-level flag and path are updated, and the file is read again from
                        ' there. If no copy is found, the first reading is kept and its empty
                        ' product key goes to the lookup below.
                        If Me.mobjFTWin32Helper.CheckVirtualStoreForelicenseFile(strCreatedVirtualStoreLfFileVirtualPath) = True Then

                            'virtual store operation did what is needed and active Lf file is the Virtual Store's version so update GLOBAL data
                            mblnIsLfFileInVirtualStore = True
                            mstrLfFileVirtualPath = strCreatedVirtualStoreLfFileVirtualPath
                            ' A failed re-read returns False, even though the flag and path have
                            ' already been switched.
                            If Not objProtPlusLicenseHelper.QueryLicenseFile(mstrLfFileVirtualPath, "FTSuite.lf") Then
                                GoTo ExitProc
                            End If
                        End If

                        If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn Then
                            Me.mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Aft -> the call to CheckVirtualStoreForelicenseFile <<<<<", 0, 0, , , 1)
                        End If
                    End If
                End If

            End If
        End If


        With Me.mobjLicenseActivation
            ' The lookup fills objProductKeyInfo. A False result leaves the stored key, edition
            ' info and edition unchanged, and the method returns False.
            If .QueryProductKeyInfo(objProtPlusLicenseHelper.ProductKey, objProductKeyInfo, lngErrNumber, lngErrDesc) Then
                '=== Got product key => get edition info that's stored in the key

                '=== Populate info based on key => save product key, get latest edition info and save edition
                mobjProductKeyInfo = objProductKeyInfo
                ' mobjProductKeyInfo takes the new object itself, while the edition info and the
                ' edition are loaded through Copy calls on the existing members.
                mobjEditionInfo.Copy(objProductKeyInfo.EditionInfo)
                mobjEdition.Copy(objProductKeyInfo.Edition)

                ' Subscribers receive mobjEdition only after both Copy calls have run.
                RaiseEvent AftObtainingEditionInfo(mobjEdition)

                blnSuccessful = True

            End If

        End With

ExitProc:
        On Error Resume Next
        ' Locals are released on every exit path. The result is assigned here, so each early GoTo
        ' ExitProc returns False.
        objProductKeyInfo = Nothing
        objProtPlusLicenseHelper = Nothing

        PopulateEditionInfo = blnSuccessful

        Exit Function
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn Then
            Me.mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDescription, 0, FOXEnum.genmTraceLineColor.enmTraceRed)
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDescription)
        ' Resume Next carries on after the failing statement. The return value is whatever
        ' blnSuccessful holds when ExitProc is reached.
        Resume Next
    End Function
    ''' <summary>
    ''' Sets fixed values on mobjEdition and enables every feature, without consulting any license
    ''' file or key. Unlike PopulateEditionInfo, it raises no AftObtainingEditionInfo event and
    ''' leaves mobjEditionInfo and mobjProductKeyInfo as they were.
    ''' </summary>
    Public Sub PopulateEnterpriseEditionInfo()

        On Error GoTo ErrorHandler
        If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn Then
            Me.mobjDiag.AddTraceEnter(Reflection.MethodBase.GetCurrentMethod, 0, FOXEnum.genmTraceLineColor.enmTraceBlack)
        End If

        '=== Used for Enterprise PoE operations => no valid key => still contruct some valid PP edition info

        With mobjEdition
            .ProductID = 2
            .EditionID = 34
            .PublicName = "Concurrent Edition (Offline)"
            ' The internal name and description mirror the public name.
            .InternalName = .PublicName
            .InternalDescription = .PublicName
            .Enabled = True
            .Features.InitializeFeatures_AllowAllFeatures()
        End With

ExitProc:
        On Error Resume Next
        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceExit(Reflection.MethodBase.GetCurrentMethod, 0, 0)
            End If
        End If
        Exit Sub
ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrMessage As String = Err.Description
        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrMessage, 0, 1)
            End If
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrMessage)
        ' Resume Next lets the remaining field assignments run even if one of them fails.
        Resume Next
    End Sub

End Class
