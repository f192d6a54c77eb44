' Holds the license state for one product key as a COM-visible property bag: purchase counts,
' customer trial and activation flags, version triples, per-module license counts,
' broadcast-message settings and key dates. The constructor builds three owned objects: a legacy
' edition-info object, an edition whose features start fully restricted, and a fully initialized
' overridden-feature collection. Other code then fills the properties. Copy duplicates another
' instance into this one, mostly field by field through the setters. The Diag property is shared
' with the edition-info object, so both trace to one diagnostics instance. Dispose releases the
' edition and drops the references, and it traces only when a diagnostics object with tracing on
' is attached.
Option Explicit On

Imports FOXDiag.modDiag
Imports FOXEnum.modEnum

''' <summary>
''' ComClass exposes the public properties and methods to COM callers. IDisposable is implemented
''' because the instance owns a CEdition whose Dispose must be called.
''' </summary>
<Microsoft.VisualBasic.ComClass()> Public Class CProductKeyInfo
    Implements IDisposable

    ' *** CProductKeyInfo ***
    ' For class design, see 13. JustNotes.txt

    Private mobjDiag As FOXDiag.CDiag

    ''' <summary>
    ''' Created in New and handed the Diag value whenever Diag is set. Dispose only drops this
    ''' reference; it does not call a Dispose on it.
    ''' </summary>
    Private mobjEditionInfo As CEditionInfo_Legacy
    ''' <summary>
    ''' Owned by this instance: restricted to no features in New and disposed in Dispose. The
    ''' Edition setter stores a new reference without disposing the old one, so whoever replaces it
    ''' keeps responsibility for the previous object.
    ''' </summary>
    Private mobjEdition As CEdition
    ''' <summary>
    ''' Created in New with every feature initialized. Copy leaves this collection untouched, and
    ''' Dispose neither disposes nor clears it.
    ''' </summary>
    Private mobjOverriddenFeatures As CFeatures ' Edition:FREE, SQL or Purchased online

    'Purchase("PKey")
    Private mintTotalLicenses As Integer
    Private mintProductID As Integer
    Private mstrProductKey As String
    Private mstrProductName As String

    'Purchase("Customer")
    Private mintTotalUsed As Integer
    Private mblnTrial As Boolean
    Private mintTrialLength As Integer
    ''' <summary>
    ''' Stored exactly as assigned. Nothing in this class derives it from TrialStartDate and
    ''' TrialLength.
    ''' </summary>
    Private mintTrialRemaining As Integer
    Private mblnDisabled As Boolean
    Private mdatTrialStartDate As Date
    Private mdatMustActivateBy As Date
    ''' <summary>
    ''' A plain flag kept beside MustActivateBy. This class never compares the date with the current
    ''' time; that check, if any, belongs to callers.
    ''' </summary>
    Private mblnEnforceActivateBy As Boolean
    Private mblnActivated As Boolean
    Private mintClientID As Integer
    Private mintIssuerID As Integer
    Private mstrNotes As String
    Private mblnPurchasedOnline As Boolean

    'Version
    Private mintVerMajor As Integer
    Private mintVerMinor As Integer
    Private mintVerRevision As Integer
    Private mblnVerPreRelease As Boolean
    'DownloadableVersion("CurVer")
    Private mintCurVerMajor As Integer
    Private mintCurVerMinor As Integer
    Private mintCurVerRevision As Integer
    'UnsupportedVersion("Unsuppor Ver")
    Private mintUnsupportedVerMajor As Integer
    Private mintUnsupportedVerMinor As Integer
    Private mintUnsupportedVerRevision As Integer


    ''' <summary>
    ''' The FTX and FoxBot groups each pair a total, a used count and a site-license flag. The class
    ''' does not check used against total, so used can exceed total if callers store it that way.
    ''' </summary>
    Private mintFTXTotalLicenses As Integer
    Private mintFTXUsedLicenses As Integer
    Private mblnFTXSiteLicense As Boolean

    Private mintFoxBotTotalLicenses As Integer
    Private mintFoxBotUsedLicenses As Integer
    Private mblnFoxBotSiteLicense As Boolean

    Private mblnTestingNewVersion As Boolean
    Private mblnDisasterRecovery As Boolean

    ''' <summary>
    ''' ShowBroadcastMsg and the four target flags are independent booleans. No setter here makes
    ''' one depend on another.
    ''' </summary>
    Private mblnShowBroadcastMsg As Boolean
    Private mblnBroadcastToAC As Boolean
    Private mblnBroadcastToFT As Boolean
    Private mblnBroadcastToLE As Boolean
    Private mblnBroadcastToFTX As Boolean
    Private mstrBroadcastTitle As String
    Private mstrBroadcastSubtitle As String
    Private mstrBroadcastMsg As String

    'MM2017 10.02
    Private mdatCreatedOn As Date '06.11
    Private mdatUpdatesEndOn As Date
    ''' <summary>
    ''' New sets this to 1 January 1900, so an instance never contacted reports that date rather
    ''' than Date.MinValue. Copy does not carry this field over.
    ''' </summary>
    Private mdatLastContactDate As Date '13.01.06a

    ''' <summary>
    ''' These explicit initializers match the type defaults. Copy copies none of the three
    ''' Botflow-related fields, so a copy target keeps its own values.
    ''' </summary>
    Private mintBotflowTotalBotflowLicenses As Integer = 0 '08.03.06b
    Private mblnBotflowSiteLicense As Boolean = False '08.03.06b

    Private mintCoolDownDays As Integer = 0

    ''' <summary>
    ''' Set by Dispose(Boolean) so that a repeated call skips the cleanup block.
    ''' </summary>
    Private mblnDisposedValue As Boolean ' To detect redundant calls


    ''' <summary>
    ''' Every step sits in a Try with an empty Catch. If one constructor throws, the objects after
    ''' it stay Nothing and the caller gets no error; later calls such as the Diag setter or Copy
    ''' then depend on which objects were created.
    ''' </summary>
    Public Sub New()
        Try
            '21.07.06
            mobjEditionInfo = New CEditionInfo_Legacy
            mobjEdition = New CEdition
            mobjOverriddenFeatures = New CFeatures
            ' The named argument asks the collection to initialize each feature while clearing.
            ' Callers therefore start from a known feature set rather than an empty one.
            mobjOverriddenFeatures.ClearCollection(blnInitializeFeature:=True)
            ' The edition begins in its fully restricted state. An instance that is never filled
            ' from a key therefore carries no enabled features.
            mobjEdition.Features.InitializeFeatures_RestrictAllFeatures()

            ' Sentinel "never contacted" date; see the field comment.
            mdatLastContactDate = New Date(1900, 1, 1) '13.01.06a
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shared by the explicit Dispose path and the garbage-collection path. blnDisposing only
    ''' chooses which trace message is written; the cleanup is identical either way. Errors jump to
    ''' Err_, are logged, and execution resumes at the next statement, so one failing step does not
    ''' stop the rest of the cleanup.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal blnDisposing As Boolean)
        On Error GoTo Err_

        ' A second call finds the flag set and skips straight to the end.
        If Not Me.mblnDisposedValue Then
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    ' Tracing is wrapped in two checks because mobjDiag may never have been
                    ' assigned, and tracing may be off.
                    mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0)

                    If blnDisposing Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "blnDisposing = True -> Explicitly called programmatically")
                    Else
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "blnDisposing = False -> Called by Garbage Collection via Finalize() method")
                    End If

                End If
            End If

            ' The edition-info reference is only dropped. The edition is disposed before its
            ' reference is cleared, because it is the one owned object with a Dispose call here.
            mobjEditionInfo = Nothing
            If mobjEdition IsNot Nothing Then
                mobjEdition.Dispose()
                mobjEdition = Nothing
            End If

            ' The exit trace must come before the next line clears mobjDiag; otherwise nothing
            ' could be written.
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0)
                End If
            End If
            mobjDiag = Nothing
        End If
        ' Sits outside the If, so the flag is set even when the handler has resumed past a failed
        ' step.
        mblnDisposedValue = True
        ' Switches off the Err_ handler before leaving, so nothing can fall through into the error
        ' block.
        On Error Resume Next
        Exit Sub

Err_:
        ' Err.Number and Err.Description are captured first, because the trace calls that follow
        ' could reset the Err object.
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDesc)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDesc)
        ' Resumes at the statement after the one that failed. Disposal always runs to completion,
        ' even if some resources were not released.
        Resume Next
    End Sub

    ''' <summary>
    ''' Runs the managed cleanup path, then tells the runtime that finalization is no longer needed
    ''' for this object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal blnDisposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


#Region "Properties"

    Public Property Activated As Boolean
        Get
            Activated = mblnActivated
        End Get
        Set(value As Boolean)
            mblnActivated = value
        End Set
    End Property

    ' Added 04.03.06b
    Public Property Botflows As Integer
        Get
            Botflows = mintBotflowTotalBotflowLicenses
        End Get
        Set(value As Integer)
            mintBotflowTotalBotflowLicenses = value
        End Set
    End Property

    ' Added 04.03.06b
    Public Property BotflowCoolDownDays As Integer
        Get
            BotflowCoolDownDays = mintCoolDownDays
        End Get
        Set(value As Integer)
            mintCoolDownDays = value
        End Set
    End Property

    ' Added 04.03.06b
    Public Property BotflowSiteLicense As Boolean
        Get
            BotflowSiteLicense = mblnBotflowSiteLicense
        End Get
        Set(value As Boolean)
            mblnBotflowSiteLicense = value
        End Set
    End Property

    Public Property BroadcastMsg As String
        Get
            BroadcastMsg = mstrBroadcastMsg
        End Get
        Set(value As String)
            mstrBroadcastMsg = value
        End Set
    End Property

    Public Property BroadcastSubTitle As String
        Get
            BroadcastSubTitle = mstrBroadcastSubtitle
        End Get
        Set(value As String)
            mstrBroadcastSubtitle = value
        End Set
    End Property

    Public Property BroadcastToAC As Boolean
        Get
            BroadcastToAC = mblnBroadcastToAC
        End Get
        Set(value As Boolean)
            mblnBroadcastToAC = value
        End Set
    End Property

    Public Property BroadcastToFT As Boolean
        Get
            BroadcastToFT = mblnBroadcastToFT
        End Get
        Set(value As Boolean)
            mblnBroadcastToFT = value
        End Set
    End Property

    Public Property BroadcastToFTX As Boolean
        Get
            BroadcastToFTX = mblnBroadcastToFTX
        End Get
        Set(value As Boolean)
            mblnBroadcastToFTX = value
        End Set
    End Property

    Public Property BroadcastToLE As Boolean
        Get
            BroadcastToLE = mblnBroadcastToLE
        End Get
        Set(value As Boolean)
            mblnBroadcastToLE = value
        End Set
    End Property

    Public Property BroadcastTitle As String
        Get
            BroadcastTitle = mstrBroadcastTitle
        End Get
        Set(value As String)
            mstrBroadcastTitle = value
        End Set
    End Property

    Public Property ClientID As Integer
        Get
            ClientID = mintClientID
        End Get
        Set(value As Integer)
            mintClientID = value
        End Set
    End Property

    Public Property CreatedOn As Date
        Get
            CreatedOn = mdatCreatedOn
        End Get
        Set(value As Date)
            mdatCreatedOn = value
        End Set
    End Property

    Public Property CurVerMajor As Integer
        Get
            CurVerMajor = mintCurVerMajor
        End Get
        Set(value As Integer)
            mintCurVerMajor = value
        End Set
    End Property

    Public Property CurVerMinor As Integer
        Get
            CurVerMinor = mintCurVerMinor
        End Get
        Set(value As Integer)
            mintCurVerMinor = value
        End Set
    End Property

    Public Property CurVerRevision As Integer
        Get
            CurVerRevision = mintCurVerRevision
        End Get
        Set(value As Integer)
            mintCurVerRevision = value
        End Set
    End Property

    ''' <summary>
    ''' Setting Diag also forwards the value to the edition-info object, but not to the edition or
    ''' the overridden features.
    ''' </summary>
    Public Property Diag As FOXDiag.CDiag
        Get
            Diag = mobjDiag
        End Get
        Set(value As FOXDiag.CDiag)
            mobjDiag = value

            ' This setter has no error handling, so it requires mobjEditionInfo to be non-Nothing.
            ' After Dispose, or after EditionInfo is set to Nothing, assigning Diag raises a
            ' null-reference error to the caller.
            mobjEditionInfo.Diag = mobjDiag
        End Set
    End Property

    Public Property Disabled As Boolean
        Get
            Disabled = mblnDisabled
        End Get
        Set(value As Boolean)
            mblnDisabled = value
        End Set
    End Property

    Public Property DisasterRecovery As Boolean
        Get
            DisasterRecovery = mblnDisasterRecovery
        End Get
        Set(value As Boolean)
            mblnDisasterRecovery = value
        End Set
    End Property

    Public Property Edition As CEdition
        Get
            Edition = mobjEdition
        End Get
        Set(value As CEdition)
            ' Replaces the reference only. The previous edition is not disposed, and a later
            ' Dispose will dispose whichever object is assigned here.
            mobjEdition = value
        End Set
    End Property

    Public Property EditionInfo As CEditionInfo_Legacy
        Get
            EditionInfo = mobjEditionInfo
        End Get
        Set(value As CEditionInfo_Legacy)
            ' Replaces the reference only. A later Diag assignment goes to this new object.
            mobjEditionInfo = value
        End Set
    End Property

    Public Property EnforceActivateBy As Boolean
        Get
            EnforceActivateBy = mblnEnforceActivateBy
        End Get
        Set(value As Boolean)
            mblnEnforceActivateBy = value
        End Set
    End Property

    Public Property FoxBotSiteLicense As Boolean
        Get
            FoxBotSiteLicense = mblnFoxBotSiteLicense
        End Get
        Set(value As Boolean)
            mblnFoxBotSiteLicense = value
        End Set
    End Property

    Public Property FoxBotTotalLicenses As Integer
        Get
            FoxBotTotalLicenses = mintFoxBotTotalLicenses
        End Get
        Set(value As Integer)
            mintFoxBotTotalLicenses = value
        End Set
    End Property

    Public Property FoxBotUsedLicenses As Integer
        Get
            FoxBotUsedLicenses = mintFoxBotUsedLicenses
        End Get
        Set(value As Integer)
            mintFoxBotUsedLicenses = value
        End Set
    End Property

    Public Property FTXSiteLicense As Boolean
        Get
            FTXSiteLicense = mblnFTXSiteLicense
        End Get
        Set(value As Boolean)
            mblnFTXSiteLicense = value
        End Set
    End Property

    Public Property FTXTotalLicenses As Integer
        Get
            FTXTotalLicenses = mintFTXTotalLicenses
        End Get
        Set(value As Integer)
            mintFTXTotalLicenses = value
        End Set
    End Property

    Public Property FTXUsedLicenses As Integer
        Get
            FTXUsedLicenses = mintFTXUsedLicenses
        End Get
        Set(value As Integer)
            mintFTXUsedLicenses = value
        End Set
    End Property

    Public Property IssuerID As Integer
        Get
            IssuerID = mintIssuerID
        End Get
        Set(value As Integer)
            mintIssuerID = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the 1900 sentinel until a real contact date is stored.
    ''' </summary>
    Public Property LastContactDate As Date
        Get
            LastContactDate = mdatLastContactDate
        End Get
        Set(value As Date)
            mdatLastContactDate = value
        End Set
    End Property

    Public Property MustActivateBy As Date
        Get
            MustActivateBy = mdatMustActivateBy
        End Get
        Set(value As Date)
            mdatMustActivateBy = value
        End Set
    End Property

    Public Property Notes As String
        Get
            Notes = mstrNotes
        End Get
        Set(value As String)
            mstrNotes = value
        End Set
    End Property

    Public Property OverriddenFeatures As CFeatures
        Get
            OverriddenFeatures = mobjOverriddenFeatures
        End Get
        Set(value As CFeatures)
            ' Replaces the collection reference that New initialized. The caller is responsible
            ' for the state of the collection passed in.
            mobjOverriddenFeatures = value
        End Set
    End Property

    Public Property ProductID As Integer
        Get
            ProductID = mintProductID
        End Get
        Set(value As Integer)
            mintProductID = value
        End Set
    End Property

    Public Property ProductKey As String
        Get
            ProductKey = mstrProductKey
        End Get
        Set(value As String)
            mstrProductKey = value
        End Set
    End Property

    Public Property ProductName As String
        Get
            ProductName = mstrProductName
        End Get
        Set(value As String)
            mstrProductName = value
        End Set
    End Property

    'Added 04.03.06b
    Public Property PurchasedOnline As Boolean
        Get
            PurchasedOnline = mblnPurchasedOnline
        End Get
        Set(value As Boolean)
            mblnPurchasedOnline = value
        End Set
    End Property

    Public Property ShowBroadcastMsg As Boolean
        Get
            ShowBroadcastMsg = mblnShowBroadcastMsg
        End Get
        Set(value As Boolean)
            mblnShowBroadcastMsg = value
        End Set
    End Property

    Public Property TestingNewVersion As Boolean
        Get
            TestingNewVersion = mblnTestingNewVersion
        End Get
        Set(value As Boolean)
            mblnTestingNewVersion = value
        End Set
    End Property

    Public Property TotalLicenses As Integer
        Get
            TotalLicenses = mintTotalLicenses
        End Get
        Set(value As Integer)
            mintTotalLicenses = value
        End Set
    End Property

    Public Property TotalUsed As Integer
        Get
            TotalUsed = mintTotalUsed
        End Get
        Set(value As Integer)
            mintTotalUsed = value
        End Set
    End Property

    Public Property Trial As Boolean
        Get
            Trial = mblnTrial
        End Get
        Set(value As Boolean)
            mblnTrial = value
        End Set
    End Property

    Public Property TrialLength As Integer
        Get
            TrialLength = mintTrialLength
        End Get
        Set(value As Integer)
            mintTrialLength = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given; see the field comment on mintTrialRemaining.
    ''' </summary>
    Public Property TrialRemaining As Integer
        Get
            TrialRemaining = mintTrialRemaining
        End Get
        Set(value As Integer)
            mintTrialRemaining = value
        End Set
    End Property

    Public Property TrialStartDate As Date
        Get
            TrialStartDate = mdatTrialStartDate
        End Get
        Set(value As Date)
            mdatTrialStartDate = value
        End Set
    End Property


    Public Property UnsupportedVerMajor As Integer
        Get
            UnsupportedVerMajor = mintUnsupportedVerMajor
        End Get
        Set(value As Integer)
            mintUnsupportedVerMajor = value
        End Set
    End Property

    Public Property UnsupportedVerMinor As Integer
        Get
            UnsupportedVerMinor = mintUnsupportedVerMinor
        End Get
        Set(value As Integer)
            mintUnsupportedVerMinor = value
        End Set
    End Property

    Public Property UnsupportedVerRevision As Integer
        Get
            UnsupportedVerRevision = mintUnsupportedVerRevision
        End Get
        Set(value As Integer)
            mintUnsupportedVerRevision = value
        End Set
    End Property

    'MM2017 10.02
    Public Property UpdatesEndOn As Date
        Get
            UpdatesEndOn = mdatUpdatesEndOn
        End Get
        Set(value As Date)
            mdatUpdatesEndOn = value
        End Set
    End Property

    Public Property VerMajor As Integer
        Get
            VerMajor = mintVerMajor
        End Get
        Set(value As Integer)
            mintVerMajor = value
        End Set
    End Property

    Public Property VerMinor As Integer
        Get
            VerMinor = mintVerMinor
        End Get
        Set(value As Integer)
            mintVerMinor = value
        End Set
    End Property

    Public Property VerPreRelease As Boolean
        Get
            VerPreRelease = mblnVerPreRelease
        End Get
        Set(value As Boolean)
            mblnVerPreRelease = value
        End Set
    End Property

    Public Property VerRevision As Integer
        Get
            VerRevision = mintVerRevision
        End Get
        Set(value As Integer)
            mintVerRevision = value
        End Set
    End Property

#End Region


    'See new Copy method in CProductKeyInfos Class
    Public Sub Copy(ByRef objSource As CProductKeyInfo)
        ' Overwrites this instance with the source's values and leaves the source unchanged; ByRef
        ' is never used to reassign the argument. A Nothing source is traced and ignored, so the
        ' target keeps all its current values.
        On Error GoTo Err_

        If objSource Is Nothing Then
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Incoming objSource (CProductKeyInfo) is NOTHING -> Exit Funct")
                End If
            End If
            Exit Sub
        End If

        ' Goes through the property setter, so this instance's edition info also receives the
        ' source's diagnostics object. Afterwards both instances share one CDiag reference.
        Me.Diag = objSource.Diag
        ' The nested objects copy themselves into the objects this instance already owns, so no
        ' references are shared with the source. Both must exist here; if either is Nothing, the
        ' handler logs the error and the line is skipped.
        Me.EditionInfo.Copy(objSource.EditionInfo)
        Me.Edition.Copy(objSource.Edition)

        ' Scalars and dates are copied by value. Strings share references, which is harmless
        ' because strings are immutable. LastContactDate, OverriddenFeatures and the three Botflow
        ' properties are not listed, so the target keeps its own values for those.
        Me.Activated = objSource.Activated
        Me.BroadcastMsg = objSource.BroadcastMsg
        Me.BroadcastSubTitle = objSource.BroadcastSubTitle
        Me.BroadcastTitle = objSource.BroadcastTitle
        Me.BroadcastToAC = objSource.BroadcastToAC
        Me.BroadcastToFT = objSource.BroadcastToFT
        Me.BroadcastToFTX = objSource.BroadcastToFTX
        Me.BroadcastToLE = objSource.BroadcastToLE
        Me.ClientID = objSource.ClientID
        Me.CurVerMajor = objSource.CurVerMajor
        Me.CurVerMinor = objSource.CurVerMinor
        Me.CurVerRevision = objSource.CurVerRevision
        Me.Disabled = objSource.Disabled
        Me.DisasterRecovery = objSource.DisasterRecovery
        Me.EnforceActivateBy = objSource.EnforceActivateBy
        Me.FoxBotSiteLicense = objSource.FoxBotSiteLicense
        Me.FoxBotTotalLicenses = objSource.FoxBotTotalLicenses
        Me.FoxBotUsedLicenses = objSource.FoxBotUsedLicenses
        Me.FTXSiteLicense = objSource.FTXSiteLicense
        Me.FTXTotalLicenses = objSource.FTXTotalLicenses
        Me.FTXUsedLicenses = objSource.FTXUsedLicenses
        Me.IssuerID = objSource.IssuerID
        Me.MustActivateBy = objSource.MustActivateBy
        Me.Notes = objSource.Notes
        Me.ProductID = objSource.ProductID
        Me.ProductKey = objSource.ProductKey
        Me.ProductName = objSource.ProductName
        Me.PurchasedOnline = objSource.PurchasedOnline
        Me.ShowBroadcastMsg = objSource.ShowBroadcastMsg
        Me.TestingNewVersion = objSource.TestingNewVersion
        Me.TotalLicenses = objSource.TotalLicenses
        Me.TotalUsed = objSource.TotalUsed
        Me.Trial = objSource.Trial
        Me.TrialLength = objSource.TrialLength
        Me.TrialRemaining = objSource.TrialRemaining
        Me.TrialStartDate = objSource.TrialStartDate
        Me.UnsupportedVerMajor = objSource.UnsupportedVerMajor
        Me.UnsupportedVerMinor = objSource.UnsupportedVerMinor
        Me.UnsupportedVerRevision = objSource.UnsupportedVerRevision
        Me.VerMajor = objSource.VerMajor
        Me.VerMinor = objSource.VerMinor
        Me.VerPreRelease = objSource.VerPreRelease
        Me.VerRevision = objSource.VerRevision
        'MM2017 10.02
        Me.CreatedOn = objSource.CreatedOn
        Me.UpdatesEndOn = objSource.UpdatesEndOn

        ' Disables the handler before the normal exit so execution cannot fall into Err_.
        On Error Resume Next
        Exit Sub
' Because of Resume Next, a failure on one assignment skips only that line and copying continues.
' The caller can end up with a partly copied object and receives no error.
Err_:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDesc)
            End If
        End If
        ' MyPrintErr is called on every error regardless of the trace setting, so errors are
        ' reported even with tracing off.
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDesc)
        Resume Next
    End Sub

End Class
