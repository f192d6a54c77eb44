' Holds the licensing state of a client session: the product key, edition objects, trial, bot,
' botflow and FoxtrotX licence counts, website lists and licence paths, mostly as plain get/set
' properties over private fields. A few setters do more. The Diag setter passes the diagnostics
' object on to the edition objects that New creates. The FTWin32Helper setter also fills the API
' helper from it, and the LicensePath setter calls AcquireDomainAndMachineName with each new path.
' Dispose releases the held references only once, tracing entry and exit while tracing is on, and
' AppendMsg joins message text with a blank line between parts.
Imports FOXCollection.CCollection
Imports FOXEnum.modEnum
Imports FOXTimer.modTimer
Imports FOXWin32.modWin32
Imports FOXClientLicense.CLicenseActivationHelperConstants
Imports FOXDiag.modDiag
Imports FOXConstants.modConstants


Partial Public Class CLicenseActivationHelper
    Implements IDisposable

#Region "ByRef Events"
    Public Event FTNotify As FTNotifyEventHandler
    Public Event FTQuery As FTQueryEventHandler
    Public Event DisplayReleaseUpdateNotificationBar As DisplayReleaseUpdateNotificationBarEventHandler
    Public Event HideReleaseUpdateNotificationBar As HideReleaseUpdateNotificationBarEventHandler
    Public Event AftObtainingEditionInfo As AftObtainingEditionInfoEventHandler
    ''' <summary>The licence server cannot be reached; the licence is checked offline.</summary>
    Public Event ShowOfflineMsg()
    ''' <summary>This version was released after the key's software updates ended.</summary>
    Public Event ShowUnauthorizedVersionMsg(ByRef objCurrentVersionInfo As CVersionInfo, ByRef objLastAllowedOfficialVersionInfo As CVersionInfo)
#End Region

#Region "Public Module level variables"
    'Variables
    Private mobjDiag As FOXDiag.CDiag    'Diag class object
    Private mobjLicenseActivation As CLicense    'modLicense class object
    ''' <summary>
    ''' Kept apart from mintWebsitesListCount; the WebsitesList and WebsitesListCount setters are
    ''' independent, so nothing here keeps the array length and the count in step.
    ''' </summary>
    Private mobjWebsites() As modLicenseConstants.WebsiteInfo    'Array of websites
    Private mobjBotflows() As modLicenseConstants.BotflowInfo    'Array of botflows
    Private mobjWebsitesBlackList As CBlacklistedWebsiteInfos 'Array of blacklisted websites
    Private mobjEditionInfo As CEditionInfo_Legacy 'Edition Info
    Private mobjFTWin32Helper As FOXWin32.CWin32Helper    'Win32 Helper object
    Private mobjFTWin32APIHelper As FOXWin32API.CWin32APIHelper    'Win32API Helper Object
    Private mobjEdition As CEdition
    Private mvenmCurrentProduct As FOXEnum.genmProduct
    Private mblnTrialMode As Boolean    'Trial month license
    ''' <summary>
    ''' Never negative once set through TrialDaysRemaining, because that setter clamps values below
    ''' zero to 0.
    ''' </summary>
    Private mintTrialDaysRemaining As Integer    'Total number of trial days remaining
    Private mintTotalSuiteLicenses As Integer
    Private mblnFoxtrotX As Boolean    'Is foxtrot site licensing enabled
    Private mintTotalFTXLicenses As Integer    'Total FoxtrotX Licenses
    Private mblnFTXSiteLic As Boolean
    Private mblnBotMode As Boolean
    Private mintTotalFoxBotLicenses As Integer
    Private mblnFoxBotSiteLic As Boolean
    Private mblnBotflowLicense As Boolean
    Private mintTotalBotflowLicenses As Integer
    Private mintBotflowCooldownDays As Integer
    Private mblnBotflowSiteLicense As Boolean
    Private mblnRPA2LicenseSynced As Boolean
    Private mblnPreventOfflineUse As Boolean
    Private mstrProductKey As String
    Private mstrDomainName As String    'Domain name
    Private mstrMachineName As String    'Machine name
    Private mstrExePath As String    'Path to the exe/ license server
    Private mstrLicensePath As String
    Private mstrLicensePathShare As String
    Private mblnEnterpriseLicMode As Boolean    'Enterprise Licensing mode
    Private mstrFTSessionControlPath As String
    ''' <summary>
    ''' New sets this to -1, not the Integer default of 0, so code reading WebsitesListCount before
    ''' any list is assigned sees -1.
    ''' </summary>
    Private mintWebsitesListCount As Integer
    Private mintBotflowCount As Integer
    Private mintFTSuiteVersionMajor As Integer
    Private mintFTSuiteVersionMinor As Integer
    Private mintFTSuiteVersionRevision As Integer
    Private mblnOverrideProductVersionMaintenanceFlag As Boolean
    ''' <summary>
    ''' Starts False and changes only through IsLfFileInVirtualStore; it is stored alongside
    ''' mstrLfFileVirtualPath, but neither setter updates the other.
    ''' </summary>
    Private mblnIsLfFileInVirtualStore As Boolean = False  'CH-14021 Inserted statement
    Private mstrLfFileVirtualPath As String = String.Empty 'CH-14052 Inserted statement
    Private mobjProductKeyInfo As CProductKeyInfo = Nothing 'CH-16528 Inserted statement
    ''' <summary>
    ''' Turns True at the end of the first Dispose call, so later calls skip the release and trace
    ''' block.
    ''' </summary>
    Private mblnDisposedValue As Boolean
#End Region

#Region "Properties"
    Public Property Botflows() As modLicenseConstants.BotflowInfo()
        Get
            Return mobjBotflows
        End Get
        Set(ByVal value As modLicenseConstants.BotflowInfo())
            mobjBotflows = value
        End Set
    End Property

    Public Property BotflowCount() As Integer
        Get
            Return mintBotflowCount
        End Get
        Set(ByVal value As Integer)
            mintBotflowCount = value
        End Set
    End Property

    Public Property BotflowCooldownDays() As Integer
        Get
            Return mintBotflowCooldownDays
        End Get
        Set(ByVal value As Integer)
            mintBotflowCooldownDays = value
        End Set
    End Property

    ''' <summary>
    ''' The name BotflowLicenseing is the public property name as it stands; it reads and writes
    ''' mblnBotflowLicense directly.
    ''' </summary>
    Public Property BotflowLicenseing() As Boolean
        Get
            Return mblnBotflowLicense
        End Get
        Set(ByVal value As Boolean)
            mblnBotflowLicense = value
        End Set
    End Property

    Public Property BotflowSiteLicense() As Boolean
        Get
            Return mblnBotflowSiteLicense
        End Get
        Set(ByVal value As Boolean)
            mblnBotflowSiteLicense = value
        End Set
    End Property

    Public Property Diag() As FOXDiag.CDiag
        Get
            Return mobjDiag
        End Get
        Set(ByVal value As FOXDiag.CDiag)
            mobjDiag = value
            ' Both edition objects receive the same diagnostics object, so their tracing goes to
            ' the same place as this class's. Setting Nothing only clears the local field; the
            ' edition objects keep whatever object they were given before.
            If mobjDiag IsNot Nothing Then
                ' Uses the instances created in New, or any that were later assigned through
                ' EditionInfo and Edition.
                mobjEditionInfo.Diag = mobjDiag
                mobjEdition.Diag = mobjDiag
            End If
        End Set
    End Property

    Public Property ProductKeyInfo() As CProductKeyInfo
        Get
            Return mobjProductKeyInfo
        End Get
        Set(ByVal value As CProductKeyInfo)
            mobjProductKeyInfo = value
        End Set
    End Property

    Public WriteOnly Property AlvitroContentverseBuild() As Boolean
        Set(ByVal value As Boolean)
            ' Writes a module-level flag in modLicense rather than an instance field, so the value
            ' is shared by every instance and there is no getter here.
            modLicense.gblnAlviTroContentverseBuild = value
        End Set
    End Property

    Public Property CurrentProduct() As FOXEnum.genmProduct
        Get
            ' Returns by assigning to the property name, the older VB form; most getters below use
            ' it the same way Return is used elsewhere.
            CurrentProduct = mvenmCurrentProduct
        End Get
        Set(ByVal value As FOXEnum.genmProduct)
            mvenmCurrentProduct = value
        End Set
    End Property

    Public ReadOnly Property DomainName() As String
        Get
            DomainName = mstrDomainName
        End Get
    End Property

    Public Property Edition() As CEdition
        Get
            Return mobjEdition
        End Get
        Set(ByVal value As CEdition)
            mobjEdition = value
        End Set
    End Property

    Public Property EditionInfo() As CEditionInfo_Legacy
        Get
            EditionInfo = mobjEditionInfo
        End Get
        Set(ByVal value As CEditionInfo_Legacy)
            mobjEditionInfo = value
        End Set
    End Property

    Public Property EnterpriseLicenseMode() As Boolean
        Get
            EnterpriseLicenseMode = mblnEnterpriseLicMode
        End Get
        Set(ByVal value As Boolean)
            mblnEnterpriseLicMode = value
        End Set
    End Property

    Public Property ExePath() As String
        Get
            ExePath = mstrExePath
        End Get
        Set(ByVal value As String)
            mstrExePath = value
        End Set
    End Property

    Public Property BotMode() As Boolean
        Get
            BotMode = mblnBotMode
        End Get
        Set(ByVal value As Boolean)
            mblnBotMode = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only; mblnFoxtrotX can be set but is not read by any property here.
    ''' </summary>
    Public WriteOnly Property FoxtrotX() As Boolean
        Set(ByVal value As Boolean)
            mblnFoxtrotX = value
        End Set
    End Property

    Public Property FTSessionControlPath() As String
        Get
            FTSessionControlPath = mstrFTSessionControlPath
        End Get
        Set(ByVal value As String)
            mstrFTSessionControlPath = value
        End Set
    End Property

    Public Property FTSuiteVersionMajor() As Integer
        Get
            FTSuiteVersionMajor = mintFTSuiteVersionMajor
        End Get
        Set(ByVal value As Integer)
            mintFTSuiteVersionMajor = value
        End Set
    End Property

    Public Property FTSuiteVersionMinor() As Integer
        Get
            FTSuiteVersionMinor = mintFTSuiteVersionMinor
        End Get
        Set(ByVal value As Integer)
            mintFTSuiteVersionMinor = value
        End Set
    End Property

    Public Property FTSuiteVersionRevision() As Integer
        Get
            FTSuiteVersionRevision = mintFTSuiteVersionRevision
        End Get
        Set(ByVal value As Integer)
            mintFTSuiteVersionRevision = value
        End Set
    End Property

    Public Property FTWin32APIHelper() As FOXWin32API.CWin32APIHelper
        Get
            Return mobjFTWin32APIHelper
        End Get
        Set(ByVal value As FOXWin32API.CWin32APIHelper)
            mobjFTWin32APIHelper = value
        End Set
    End Property

    Public Property FTWin32Helper() As FOXWin32.CWin32Helper
        Get
            Return mobjFTWin32Helper
        End Get
        Set(ByVal value As FOXWin32.CWin32Helper)
            mobjFTWin32Helper = value
            ' Only a non-Nothing helper replaces the API helper. Assigning Nothing leaves
            ' mobjFTWin32APIHelper pointing at the API helper of the previous Win32 helper.
            If mobjFTWin32Helper IsNot Nothing Then
                ' The API helper comes from the Win32 helper, so setting FTWin32Helper also
                ' overwrites any value given earlier through FTWin32APIHelper.
                mobjFTWin32APIHelper = mobjFTWin32Helper.Win32APIHelper
            End If
        End Set
    End Property

    Public Property FTXSiteLic() As Boolean
        Get
            FTXSiteLic = mblnFTXSiteLic
        End Get
        Set(ByVal value As Boolean)
            mblnFTXSiteLic = value
        End Set
    End Property

    Public Property IsLfFileInVirtualStore() As Boolean
        Get
            Return mblnIsLfFileInVirtualStore
        End Get
        Set(ByVal value As Boolean)
            mblnIsLfFileInVirtualStore = value
        End Set
    End Property

    Public Property LfFileVirtualStorePath() As String
        Get
            Return mstrLfFileVirtualPath
        End Get
        Set(ByVal value As String)
            mstrLfFileVirtualPath = value
        End Set
    End Property

    Public Property LicenseActivation() As CLicense
        Get
            LicenseActivation = mobjLicenseActivation
        End Get
        Set(ByVal value As CLicense)
            ' Nothing is ignored, so callers cannot clear the licence object through this
            ' property; only Dispose sets the field to Nothing.
            If value IsNot Nothing Then
                mobjLicenseActivation = value
            End If
        End Set
    End Property

    Public Property LicensePath() As String
        Get
            LicensePath = mstrLicensePath
        End Get
        Set(ByVal value As String)
            mstrLicensePath = value
            ' Runs on every assignment, even when the same path is set again, and runs after the
            ' field is stored, so the call sees the new path.
            AcquireDomainAndMachineName(mstrLicensePath)
        End Set
    End Property

    Public Property LicensePathShare() As String
        Get
            LicensePathShare = mstrLicensePathShare
        End Get
        Set(ByVal value As String)
            mstrLicensePathShare = value
        End Set
    End Property

    Public ReadOnly Property MachineName() As String
        Get
            MachineName = mstrMachineName
        End Get
    End Property

    Public Property OverrideProductVersionMaintenanceFlag() As Boolean
        Get
            OverrideProductVersionMaintenanceFlag = mblnOverrideProductVersionMaintenanceFlag
        End Get
        Set(ByVal value As Boolean)
            mblnOverrideProductVersionMaintenanceFlag = value
        End Set
    End Property

    Public Property PreventOfflineUse() As Boolean
        Get
            PreventOfflineUse = mblnPreventOfflineUse
        End Get
        Set(ByVal value As Boolean)
            mblnPreventOfflineUse = value
        End Set
    End Property

    Public Property ProductKey() As String
        Get
            ProductKey = mstrProductKey
        End Get
        Set(ByVal value As String)
            mstrProductKey = value
        End Set
    End Property

    Public Property RPA2Synchronized() As Boolean
        Get
            Return mblnRPA2LicenseSynced
        End Get
        Set(ByVal value As Boolean)
            mblnRPA2LicenseSynced = value
        End Set
    End Property

    Public Property FoxBotSiteLic() As Boolean
        Get
            Return mblnFoxBotSiteLic
        End Get
        Set(ByVal value As Boolean)
            mblnFoxBotSiteLic = value
        End Set
    End Property

    Public Property TotalBotflowLicenses() As Integer
        Get
            Return mintTotalBotflowLicenses
        End Get
        Set(ByVal value As Integer)
            mintTotalBotflowLicenses = value
        End Set
    End Property

    Public Property TotalFoxBotLicenses() As Integer
        Get
            Return mintTotalFoxBotLicenses
        End Get
        Set(ByVal value As Integer)
            mintTotalFoxBotLicenses = value
        End Set
    End Property

    Public Property TotalFTXLicenses() As Integer
        Get
            TotalFTXLicenses = mintTotalFTXLicenses
        End Get
        Set(ByVal value As Integer)
            mintTotalFTXLicenses = value
        End Set
    End Property

    Public Property TotalSuiteLicenses() As Integer
        Get
            TotalSuiteLicenses = mintTotalSuiteLicenses
        End Get
        Set(ByVal value As Integer)
            mintTotalSuiteLicenses = value
        End Set
    End Property

    Public Property TrialDaysRemaining() As Integer
        Get
            TrialDaysRemaining = mintTrialDaysRemaining
        End Get
        Set(ByVal value As Integer)
            ' Negative input is clamped. For example, a computed -3 is stored as 0, so
            ' TrialDaysRemaining never reports a negative count.
            If value < 0 Then
                value = 0
            End If
            mintTrialDaysRemaining = value
        End Set
    End Property

    Public Property TrialMode() As Boolean
        Get
            TrialMode = mblnTrialMode
        End Get
        Set(ByVal value As Boolean)
            mblnTrialMode = value
        End Set
    End Property

    Public Property WebsitesBlackList() As CBlacklistedWebsiteInfos
        Get
            WebsitesBlackList = mobjWebsitesBlackList
        End Get
        Set(ByVal value As CBlacklistedWebsiteInfos)
            mobjWebsitesBlackList = value
        End Set
    End Property

    Public Property WebsitesList() As modLicenseConstants.WebsiteInfo()
        Get
            WebsitesList = mobjWebsites
        End Get
        Set(ByVal value As modLicenseConstants.WebsiteInfo())
            mobjWebsites = value
        End Set
    End Property

    Public Property WebsitesListCount() As Integer
        Get
            WebsitesListCount = mintWebsitesListCount
        End Get
        Set(ByVal value As Integer)
            mintWebsitesListCount = value
        End Set
    End Property
#End Region

#Region "Routine: CLicenseActivationHelper (Class_Initialize)"
    '''<summary>
    '''     This routine handles initializing the attributes of the CLicenseActivationHelper class.
    '''</summary>   
    Public Sub New()

        'Error handler
        Try

            'Initialize module level variables
            mblnOverrideProductVersionMaintenanceFlag = False
            'Create instance of edition information object
            mobjEditionInfo = New CEditionInfo_Legacy
            'Create instance of edition object
            mobjEdition = New CEdition
            ' The whole body sits in a Try whose Catch does nothing, so New does not throw; any
            ' step that fails leaves the fields after it at their defaults.
            mintWebsitesListCount = -1

            ' Bot mode and FoxBot site licensing start off until a caller sets BotMode or
            ' FoxBotSiteLic.
            mblnBotMode = False
            mblnFoxBotSiteLic = False

        Catch exErr As Exception

        End Try

    End Sub
#End Region

#Region "Routine: Class_Terminate"

#Region "Public method"
    ''' <summary>
    ''' Public half of the Dispose pattern; it runs the shared release logic with blnDisposing True
    ''' to mark an explicit call from code.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Tells the runtime not to call a finalizer for this object, since its references have
        ' already been released.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Protected method"
    ' IDisposable
    Protected Overridable Sub Dispose(ByVal blnDisposing As Boolean)
        'Error handler
        On Error GoTo ErrorHandler

        ' Guards the release block so a second Dispose call does no work and writes no second
        ' trace.
        If Not Me.mblnDisposedValue Then

            ' Tracing is optional. Diag may be Nothing, and even when it is set, entries are
            ' written only while IsTraceOn is True.
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    'Add the trace enter
                    mobjDiag.AddTraceEnter(System.Reflection.MethodInfo.GetCurrentMethod(), 0, FOXEnum.genmTraceLineColor.Black, -1)

                    'Trace for the Dispose arguments
                    If blnDisposing Then
                        ' The trace text records which path reached Dispose, so a log shows
                        ' whether the caller or garbage collection released the object.
                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "blnDisposing = True -> Explicitly called programmatically", 0, 0, False, FOXEnum.genmTraceLineColor.Black, True, False, -1)
                    Else
                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "blnDisposing = False -> Called by Garbage Collection via Finalize() method", 0, 0, False, FOXEnum.genmTraceLineColor.Black, True, False, -1)
                    End If
                End If
            End If

            'Initialize module level variables
            mobjLicenseActivation = Nothing
            ' From here on references are dropped by setting them to Nothing. Only mobjEdition is
            ' disposed first, because it is the one held object this class disposes itself.
            mobjWebsites = Nothing
            mobjWebsitesBlackList = Nothing
            mobjEditionInfo = Nothing
            ' The check avoids calling Dispose on Nothing when the Edition setter was given
            ' Nothing or construction failed before the edition was created.
            If mobjEdition IsNot Nothing Then
                mobjEdition.Dispose()
                mobjEdition = Nothing
            End If
            mobjFTWin32Helper = Nothing
            mobjFTWin32APIHelper = Nothing

            ' The exit trace must come before mobjDiag is cleared; if the two steps were swapped,
            ' the exit entry would never be written.
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceExit(System.Reflection.MethodInfo.GetCurrentMethod(), 0, FOXEnum.genmTraceLineColor.Black, -1)
                End If
            End If
            ' Cleared last, so every earlier step can still trace through it.
            mobjDiag = Nothing

        End If
        ' Set outside the If, so it is also written on repeat calls, where it is already True.
        Me.mblnDisposedValue = True

        ' Any error between here and Exit Sub is ignored instead of jumping back into the handler.
        On Error Resume Next
        Exit Sub

ErrorHandler:
        ' Err.Number and Err.Description are copied first, because the tracing and printing calls
        ' that follow could reset the Err object.
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        ' Writes the error to the trace only when diagnostics are present and tracing is on.
        ' MyPrintErr below is called either way.
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        ' Reports the error through MyPrintErr, using the current method's identity and the saved
        ' number and description.
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNumber, strErrDescription)
        '   Ignore.
        Resume Next

    End Sub
#End Region

#End Region

#Region "AppendMsg subroutine"
    '''<summary>
    '''     This routine handles to append the MsgToAppend to the strOrigMsg.
    '''</summary> 
    '''<param name="strOrigMsg">The original message to be appended into.</param>
    '''<param name="strMsgToAppend">The message to be appended to the original message.</param>  
    Public Sub AppendMsg(ByRef strOrigMsg As String, ByVal strMsgToAppend As String)

        'Error handler
        On Error GoTo ErrorHandler

        'begin if-else construct 'Msg to append is empty
        If strMsgToAppend = "" Then
            'Nothing to append

        ElseIf strOrigMsg = "" Then
            'new or empty message
            strOrigMsg = strMsgToAppend

        Else
            ' For a non-empty original and addition, two CrLf pairs go between them, leaving a
            ' blank line. For example, "A" plus "B" becomes "A", CrLf, CrLf, "B". An empty
            ' addition leaves strOrigMsg unchanged. An empty original, or one that is Nothing
            ' (VB's = "" treats it as equal), is simply replaced by the addition.
            strOrigMsg = strOrigMsg & vbCrLf & vbCrLf & strMsgToAppend

        End If

        ' Stops any later error from re-entering the handler on the way out of the routine.
        On Error Resume Next
        Exit Sub

ErrorHandler:
        ' Saves the error details before any other call can clear them.
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        ' Reports the error through MyPrintErr with the same details sent to the trace.
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNumber, strErrDescription)
        ' Resumes at the statement after the one that failed, so a failed append leaves strOrigMsg
        ' as it was and does not raise an error to the caller.
        Resume Next

    End Sub
#End Region

End Class
