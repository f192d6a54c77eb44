' Collects diagnostic trace lines in memory and, unless running in virtual mode, appends each one
' to a log file after passing it through CAESEncryption.Encrypt; it also holds many option flags
' that other code reads. A session begins with StartTrace, which picks the log path (asking with a
' save dialog when none is given), writes an encrypted banner and raises StartDiagnosticTrace. The
' Add* methods then funnel into AddTraceItem or AddTraceItem_Legacy, which split text into lines
' of at most 254 characters, store each in the CDiagTraceItems collection, append it to the file
' and optionally raise ShowInLiveView. StopTrace switches tracing off, raises events so a client
' can show the log, and by default clears the collection. Most public methods run inside SyncLock
' on mobjLockObject and use VB error handlers that report through modDiag.MyPrintErr and resume,
' and WriteDiagnosticTrace can later export the whole collection to a new encrypted text file with
' padded columns.
Imports FOXEnum

''' <summary>
''' Enable Diagnostic tracing for this module.
''' </summary>
<Serializable()> _
Public Class CDiag : Implements IDisposable, Runtime.Serialization.ISerializable

    ' **********************
    ' * Class declarations *
    ' **********************
    Private Const mstrENTER_TEXT As String = ">>>-- ENTER -->>>"
    ''' <summary>
    ''' These markers become the detail text of enter and exit lines; the _BEG/_END pairs wrap a
    ''' caller's detail, so AddTraceExit with the detail "done" logs "&lt;&lt;&lt;-- EXIT - done
    ''' ---&lt;&lt;&lt;".
    ''' </summary>
    Private Const mstrEXIT_TEXT As String = "<<<-- EXIT ---<<<"
    Private Const mstrENTER_TEXT_BEG As String = ">>>-- ENTER - "
    Private Const mstrENTER_TEXT_END As String = " -->>>"
    Private Const mstrEXIT_TEXT_BEG As String = "<<<-- EXIT - "
    Private Const mstrEXIT_TEXT_END As String = " ---<<<"
    ''' <summary>
    ''' Default for UIA_Delay_Inspect, kept as text because that property is a String; only the
    ''' parameterless constructor applies it.
    ''' </summary>
    Private Const mstrUIA_INSPECT_DELAY_DEFAULT As String = "5"
    ''' <summary>
    ''' Collection that every traced line is stored in. StartTrace resets its name-length maxima,
    ''' Clear empties it, Dispose disposes it, and AddTraceItem returns quietly when it is Nothing.
    ''' </summary>
    Private mobjTraceItems As CDiagTraceItems = Nothing
    ''' <summary>
    ''' Only released in Dispose; the file writes in this class go through IO.File.AppendAllText and
    ''' a local TextWriter rather than this stream.
    ''' </summary>
    Private mobjFSO As System.IO.FileStream
    Private mobjHelper As CHelper
    ''' <summary>
    ''' Gate for the SyncLock blocks in the Add* methods. SyncLock is reentrant on the same thread,
    ''' so a locked method such as AddTraceEnter can call the locked AddTraceItem without blocking
    ''' itself.
    ''' </summary>
    Private mobjLockObject As Object = Nothing
    ''' <summary>
    ''' Encrypts every line written to the live log file. When it is Nothing, StartTrace skips all
    ''' file setup and AddTraceItem returns right after storing its first line in the collection.
    ''' </summary>
    Private mobjAESEncryption As FOXEncryption.CAESEncryption = Nothing

    ' *****************************
    ' * Class property decalarions*
    ' *****************************
    Private mvenmDiagToolsMode As genmDiagToolsMode
    ''' <summary>
    ''' Master switch read by AddTraceItem and AddTraceItem_Legacy: while False they return without
    ''' storing anything. StartTrace sets it True and StopTrace sets it False.
    ''' </summary>
    Private mblnTraceOn As Boolean = False
    Private mblnLogHookedMsgs As Boolean
    Private mstrLogPath As String
    ''' <summary>
    ''' Counts physical lines added through AddTraceItem and AddTraceItem_Legacy, so a 600-character
    ''' detail split into three lines adds 3; StartTrace resets it to 0 unless asked to keep
    ''' counting.
    ''' </summary>
    Private mintLineNumber As Integer
    ''' <summary>
    ''' When False, AddTraceDivider returns before building anything, which also removes the bullet
    ''' frames in Execute_DiagnosticLine.
    ''' </summary>
    Private mblnLogTraceDividers As Boolean
    ''' <summary>
    ''' Suppresses the message boxes in StartTrace and StopTrace and, in StartTrace, the save dialog
    ''' as well.
    ''' </summary>
    Private mblnSilentMode As Boolean
    Private mblnLogEmulatorDetection As Boolean
    Private mvenmPowerTargetingMode As genmPowerTargetingMode = genmPowerTargetingMode.None
    Private mblnFoxBot_LogEvents As Boolean = False
    Private mblnShowDetailsInLiveView As Boolean = False
    Private mblnOverrideHTMLDocOnClickEvent As Boolean
    Private mblnProcessHTMLDocOnClickEvent As Boolean
    Private mvenmOnClick_FunctReturnValue As genmEventHandlerProperty
    Private mvenmOnClick_Event_CancelBubble As genmEventHandlerProperty
    Private mvenmOnClick_Event_returnValue As genmEventHandlerProperty
    Private mblnApplyBypassMouseOptions As Boolean
    Private mintMillisecondDelayBeforeMouseDown As Integer
    Private mintMillisecondDelayBeforeMouseUp As Integer
    Private mintMillisecondDelayBeforeClick As Integer
    Private mblnDisplayBypassMouseEventsInStatusBar As Boolean
    Private mblnUseCHTMLDocWithOnClick As Boolean
    Private mblnApplyDelayInsideMouseDown As Boolean
    Private mintMillisecondDelayInsideMouseDown As Integer
    Private mblnApplyDelayInsideMouseUp As Boolean
    Private mintMillisecondDelayInsideMouseUp As Integer
    Private mblnIncludeTargetSearchTrace As Boolean
    Private mblnIncludeDetailedTargetInfo As Boolean
    Private mblnFireOnMouseDownEvent As Boolean
    Private mblnFireOnMouseUpEvent As Boolean
    Private mblnIncludeSendDataKeyboardTrace As Boolean
    Private mblnIncludeWaitUntilBrowserIsReadyTrace As Boolean
    Private mblnUseCHTMLDocWithOnFocus As Boolean
    ''' <summary>
    ''' When True, traced lines stay in memory only and nothing is appended to the log file.
    ''' </summary>
    Private mblnVirtual As Boolean
    ''' <summary>
    ''' AddTraceItem drops any line flagged blnFoxOnly unless this is True.
    ''' </summary>
    Private mblnFTDiagMode As Boolean
    Private mblnUseNewQueueItemThreads As Boolean = False
    Private mblnUnmarkQueueItemRecords As Boolean = False

    ''' <summary>
    ''' The BrowserView_Include_* properties only store flags for other code to read; nothing in
    ''' this class acts on them. The parameterless constructor turns on AllElements, TablesCol and
    ''' ElemVisibility and leaves the other kinds off.
    ''' </summary>
    Public Property BrowserView_Include_AllElements As Boolean
        Get
            Return Me.mblnBrowserView_Include_AllElements
        End Get
        Set(ByVal value As Boolean)
            Me.mblnBrowserView_Include_AllElements = value
        End Set
    End Property
    Public Property BrowserView_Include_Anchors As Boolean
        Get
            Return Me.mblnBrowserView_Include_Anchors
        End Get
        Set(ByVal value As Boolean)
            Me.mblnBrowserView_Include_Anchors = value
        End Set
    End Property
    Public Property BrowserView_Include_Buttons As Boolean
        Get
            Return Me.mblnBrowserView_Include_Buttons
        End Get
        Set(ByVal value As Boolean)
            Me.mblnBrowserView_Include_Buttons = value
        End Set
    End Property
    Public Property BrowserView_Include_EmbeddedBrowsers As Boolean
        Get
            Return Me.mblnBrowserView_Include_EmbeddedBrowsers
        End Get
        Set(ByVal value As Boolean)
            Me.mblnBrowserView_Include_EmbeddedBrowsers = value
        End Set
    End Property
    Public Property BrowserView_Include_ElemDisplayProperty As Boolean
        Get
            Return Me.mblnBrowserView_Include_ElemDisplayProperty
        End Get
        Set(ByVal value As Boolean)
            Me.mblnBrowserView_Include_ElemDisplayProperty = value
        End Set
    End Property
    Public Property BrowserView_Include_ElemVisibility As Boolean
        Get
            Return Me.mblnBrowserView_Include_ElemVisibility
        End Get
        Set(ByVal value As Boolean)
            Me.mblnBrowserView_Include_ElemVisibility = value
        End Set
    End Property
    Public Property BrowserView_Include_ElemVisibilityProperty As Boolean
        Get
            Return Me.mblnBrowserView_Include_ElemVisibilityProperty
        End Get
        Set(ByVal value As Boolean)
            Me.mblnBrowserView_Include_ElemVisibilityProperty = value
        End Set
    End Property
    Public Property BrowserView_Include_ElemVisibility_FocusMethod As Boolean
        Get
            Return Me.mblnBrowserView_Include_ElemVisibility_FocusMethod
        End Get
        Set(ByVal value As Boolean)
            Me.mblnBrowserView_Include_ElemVisibility_FocusMethod = value
        End Set
    End Property
    Public Property BrowserView_Include_Images As Boolean
        Get
            Return Me.mblnBrowserView_Include_Images
        End Get
        Set(ByVal value As Boolean)
            Me.mblnBrowserView_Include_Images = value
        End Set
    End Property
    Public Property BrowserView_Include_Input As Boolean
        Get
            Return Me.mblnBrowserView_Include_Input
        End Get
        Set(ByVal value As Boolean)
            Me.mblnBrowserView_Include_Input = value
        End Set
    End Property
    Public Property BrowserView_Include_Objects As Boolean
        Get
            Return Me.mblnBrowserView_Include_Objects
        End Get
        Set(ByVal value As Boolean)
            Me.mblnBrowserView_Include_Objects = value
        End Set
    End Property
    Public Property BrowserView_Include_Tables As Boolean
        Get
            Return Me.mblnBrowserView_Include_Tables
        End Get
        Set(ByVal value As Boolean)
            Me.mblnBrowserView_Include_Tables = value
        End Set
    End Property
    Public Property BrowserView_Include_TablesCol As Boolean
        Get
            Return Me.mblnBrowserView_Include_TablesCol
        End Get
        Set(ByVal value As Boolean)
            Me.mblnBrowserView_Include_TablesCol = value
        End Set
    End Property
    Private mblnBrowserView_Include_AllElements As Boolean
    Private mblnBrowserView_Include_Anchors As Boolean
    Private mblnBrowserView_Include_Buttons As Boolean
    Private mblnBrowserView_Include_Images As Boolean
    Private mblnBrowserView_Include_Input As Boolean
    Private mblnBrowserView_Include_Objects As Boolean
    Private mblnBrowserView_Include_Tables As Boolean
    Private mblnBrowserView_Include_TablesCol As Boolean
    Private mblnBrowserView_Include_EmbeddedBrowsers As Boolean
    Private mblnBrowserView_Include_ElemVisibility As Boolean
    Private mblnBrowserView_Include_ElemDisplayProperty As Boolean
    Private mblnBrowserView_Include_ElemVisibilityProperty As Boolean
    Private mblnBrowserView_Include_ElemVisibility_FocusMethod As Boolean
    Private mblnUIADetails_LogVisualStudioElems As Boolean
    Private mblnUIA_FindInnerMostElem_FullDetails As Boolean
    ''' <summary>
    ''' Inspect delay held as text; the parameterless constructor sets it to "5" and the
    ''' Boolean-argument constructor leaves it Nothing.
    ''' </summary>
    Private mstrUIADetails_DelayInspect As String

    ' **********
    ' * Events *
    ' **********
    Public Event AddHTMLElemTraceItem(ByVal objMethodBase As System.Reflection.MethodBase, ByVal strLeadDetail As String, ByVal objElem As mshtml.IHTMLElement, ByVal intIndentLev As Integer, ByVal venmColor As FOXEnum.genmTraceLineColor, ByVal intThreadID As Integer)
    Public Event AddHTMLElemTraceItem_Legacy(ByVal strModuleName As String, ByVal strProcedureName As String, ByVal strLeadDetail As String, ByVal objElem As mshtml.IHTMLElement, ByVal intIndentLev As Integer, ByVal venmColor As FOXEnum.genmTraceLineColor)
    ''' <summary>
    ''' Raised by the DiagToolsMode setter only when the value actually changes, after the new value
    ''' has been stored.
    ''' </summary>
    Public Event DiagToolsModeChanged(ByVal venmDiagToolsMode As FOXEnum.genmDiagToolsMode)
    ''' <summary>
    ''' Raised by StopTrace with this instance when the collection holds at least one line, before
    ''' StopTrace may clear it, so a handler can still read or export every line.
    ''' </summary>
    Public Event DisplayTraceLog(ByRef objDiagnostics As CDiag)
    ''' <summary>
    ''' Raised at the end of a StartTrace that got past path selection; a cancelled or silent start
    ''' without a path does not raise it.
    ''' </summary>
    Public Event StartDiagnosticTrace()
    ''' <summary>
    ''' Raised by StopTrace after tracing is already switched off, so anything a handler traces
    ''' through AddTraceItem is dropped.
    ''' </summary>
    Public Event StopDiagnosticTrace()
    ''' <summary>
    ''' Raised by InsertDiagHeader, which StartTrace calls right after writing the log banner, so
    ''' lines a handler adds follow that banner in the file.
    ''' </summary>
    Public Event InsertDiagHeaderInfo()
    ''' <summary>
    ''' Carries one formatted line from AddTraceItem, without indentation and not encrypted,
    ''' whenever live view is on or the caller passes popup or blnForceShow.
    ''' </summary>
    Public Event ShowInLiveView(ByVal strDetails As String)
    ''' <summary>
    ''' ByRef so a handler can hand back an object; LanguageEngine returns whatever the handler
    ''' stored, or Nothing when no handler is attached.
    ''' </summary>
    Public Event LangEvent(ByRef objLanguage As Object)

    ' *****************************
    ' * Public Property Procedures*
    ' *****************************
    Public Property DiagToolsMode As genmDiagToolsMode
        Get
            DiagToolsMode = Me.mvenmDiagToolsMode
        End Get
        Set(ByVal value As genmDiagToolsMode)
            ' Setting the same value does nothing, so DiagToolsModeChanged fires only on a real
            ' change. Switching to None while tracing stops the trace before the new mode is
            ' stored, so StopDiagnosticTrace and DisplayTraceLog handlers still see the old mode;
            ' StopTrace runs with its defaults, showing the log and clearing the items.
            If Me.mvenmDiagToolsMode <> value Then
                If value = genmDiagToolsMode.None Then
                    If Me.mblnTraceOn Then
                        ' Force the log to be displayed
                        Me.mblnTraceOn = False
                        Call StopTrace()
                    End If
                End If
                Me.mvenmDiagToolsMode = value

                ' Raise an event to let client module know that the diag tools mode was changed
                RaiseEvent DiagToolsModeChanged(value)
            End If
        End Set
    End Property

    Public Property FireOnMouseDownEvent As Boolean
        Get
            Return Me.mblnFireOnMouseDownEvent
        End Get
        Set(ByVal value As Boolean)
            Me.mblnFireOnMouseDownEvent = value
        End Set
    End Property
    Public Property FireOnMouseUpEvent As Boolean
        Get
            Return Me.mblnFireOnMouseUpEvent
        End Get
        Set(ByVal value As Boolean)
            Me.mblnFireOnMouseUpEvent = value
        End Set
    End Property
    ''' <summary>
    ''' Read by AddTraceItem to decide whether lines flagged blnFoxOnly are kept.
    ''' </summary>
    Public Property FTDiagMode As Boolean
        Get
            Return Me.mblnFTDiagMode
        End Get
        Set(ByVal value As Boolean)
            Me.mblnFTDiagMode = value
        End Set
    End Property
    Public Property IncludeDetailedTargetInfo As Boolean
        Get
            Return Me.mblnIncludeDetailedTargetInfo
        End Get
        Set(ByVal value As Boolean)
            Me.mblnIncludeDetailedTargetInfo = value
        End Set
    End Property
    Public Property IncludeSendDataKeyboardTrace As Boolean
        Get
            Return Me.mblnIncludeSendDataKeyboardTrace
        End Get
        Set(ByVal value As Boolean)
            Me.mblnIncludeSendDataKeyboardTrace = value
        End Set
    End Property
    Public Property IncludeTargetSearchTrace As Boolean
        Get
            Return Me.mblnIncludeTargetSearchTrace
        End Get
        Set(ByVal value As Boolean)
            Me.mblnIncludeTargetSearchTrace = value
        End Set
    End Property
    Public Property IncludeWaitUntilBrowserIsReadyTrace As Boolean
        Get
            Return Me.mblnIncludeWaitUntilBrowserIsReadyTrace
        End Get
        Set(ByVal value As Boolean)
            Me.mblnIncludeWaitUntilBrowserIsReadyTrace = value
        End Set
    End Property
    ''' <summary>
    ''' Setting this directly only flips the switch: unlike StartTrace it chooses no log path,
    ''' writes no banner and raises no event, and unlike StopTrace it neither shows nor clears the
    ''' log.
    ''' </summary>
    Public Property IsTraceOn As Boolean
        Get
            Return Me.mblnTraceOn
        End Get
        Set(ByVal value As Boolean)
            Me.mblnTraceOn = value
        End Set
    End Property
    ''' <summary>
    ''' Exposes the running line counter so Copy can carry it from one instance to another.
    ''' </summary>
    Public Property LineNumber As Integer
        Get
            Return Me.mintLineNumber
        End Get
        Set(ByVal value As Integer)
            Me.mintLineNumber = value
        End Set
    End Property
    Public Property LogEmulatorDetection As Boolean
        Get
            Return Me.mblnLogEmulatorDetection
        End Get
        Set(ByVal value As Boolean)
            Me.mblnLogEmulatorDetection = value
        End Set
    End Property
    Public Property LogFoxBotEvents As Boolean
        Get
            Return Me.mblnFoxBot_LogEvents
        End Get
        Set(ByVal value As Boolean)
            Me.mblnFoxBot_LogEvents = value
        End Set
    End Property
    Public Property LogHookedMsgs As Boolean
        Get
            Return Me.mblnLogHookedMsgs
        End Get
        Set(ByVal value As Boolean)
            Me.mblnLogHookedMsgs = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as the helper's local exe path; StartTrace replaces it with the chosen file, or with
    ''' an empty string in virtual mode, and every file append targets whatever path is held here.
    ''' </summary>
    Public Property LogPath As String
        Get
            Return Me.mstrLogPath
        End Get
        Set(ByVal value As String)
            Me.mstrLogPath = value
        End Set
    End Property
    Public Property LogTraceDividers As Boolean
        Get
            Return Me.mblnLogTraceDividers
        End Get
        Set(ByVal value As Boolean)
            Me.mblnLogTraceDividers = value
        End Set
    End Property
    Public Property OnClick_Event_CancelBubble As genmEventHandlerProperty
        Get
            Return Me.mvenmOnClick_Event_CancelBubble
        End Get
        Set(ByVal value As genmEventHandlerProperty)
            Me.mvenmOnClick_Event_CancelBubble = value
        End Set
    End Property
    Public Property OnClick_Event_returnValue As genmEventHandlerProperty
        Get
            Return Me.mvenmOnClick_Event_returnValue
        End Get
        Set(ByVal value As genmEventHandlerProperty)
            Me.mvenmOnClick_Event_returnValue = value
        End Set
    End Property
    Public Property OnClick_FunctReturnValue As genmEventHandlerProperty
        Get
            Return Me.mvenmOnClick_FunctReturnValue
        End Get
        Set(ByVal value As genmEventHandlerProperty)
            Me.mvenmOnClick_FunctReturnValue = value
        End Set
    End Property
    Public Property OverrideHTMLDocOnClickEvent As Boolean
        Get
            Return Me.mblnOverrideHTMLDocOnClickEvent
        End Get
        Set(ByVal value As Boolean)
            Me.mblnOverrideHTMLDocOnClickEvent = value
        End Set
    End Property
    Public Property PowerTargetingMode As genmPowerTargetingMode
        Get
            PowerTargetingMode = Me.mvenmPowerTargetingMode
        End Get
        Set(ByVal value As genmPowerTargetingMode)
            Me.mvenmPowerTargetingMode = value
        End Set
    End Property
    Public Property ProcessHTMLDocOnClickEvent As Boolean
        Get
            Return Me.mblnProcessHTMLDocOnClickEvent
        End Get
        Set(ByVal value As Boolean)
            Me.mblnProcessHTMLDocOnClickEvent = value
        End Set
    End Property
    ''' <summary>
    ''' When True, every line AddTraceItem stores is also raised through ShowInLiveView; the legacy
    ''' path never raises that event.
    ''' </summary>
    Public Property ShowDetailsInLiveView As Boolean
        Get
            Return Me.mblnShowDetailsInLiveView
        End Get
        Set(ByVal value As Boolean)
            Me.mblnShowDetailsInLiveView = value
        End Set
    End Property
    ''' <summary>
    ''' In StartTrace this also suppresses the save dialog, so a non-virtual start without a
    ''' supplied path is stopped at once.
    ''' </summary>
    Public Property SilentMode As Boolean
        Get
            Return Me.mblnSilentMode
        End Get
        Set(ByVal value As Boolean)
            Me.mblnSilentMode = value
        End Set
    End Property
    ''' <summary>
    ''' Replacing the collection here changes what later lines are added to and what
    ''' WriteDiagnosticTrace exports; Dispose disposes whichever instance is held at that time.
    ''' </summary>
    Public Property TraceItems As CDiagTraceItems
        Get
            Return Me.mobjTraceItems
        End Get
        Set(ByVal value As CDiagTraceItems)
            Me.mobjTraceItems = value
        End Set
    End Property

    Public Property UIA_Delay_Inspect As String
        Get
            Return Me.mstrUIADetails_DelayInspect
        End Get
        Set(ByVal value As String)
            Me.mstrUIADetails_DelayInspect = value
        End Set
    End Property
    Public Property UIA_FindInnerMostElem_FullDetails As Boolean
        Get
            Return Me.mblnUIA_FindInnerMostElem_FullDetails
        End Get
        Set(ByVal value As Boolean)
            Me.mblnUIA_FindInnerMostElem_FullDetails = value
        End Set
    End Property
    Public Property UIADetails_LogVisualStudioElems As Boolean
        Get
            Return Me.mblnUIADetails_LogVisualStudioElems
        End Get
        Set(ByVal value As Boolean)
            Me.mblnUIADetails_LogVisualStudioElems = value
        End Set
    End Property

    ''' <summary>
    ''' Determines when the queue item record should be unmarked.
    ''' </summary>
    Public Property UnmarkQueueItemRecords As Boolean
        Get
            Return Me.mblnUnmarkQueueItemRecords
        End Get
        Set(ByVal value As Boolean)
            Me.mblnUnmarkQueueItemRecords = value
        End Set
    End Property

    Public Property UseCHTMLDocWithOnFocus As Boolean
        Get
            Return Me.mblnUseCHTMLDocWithOnFocus
        End Get
        Set(ByVal value As Boolean)
            Me.mblnUseCHTMLDocWithOnFocus = value
        End Set
    End Property
    Public Property UseNewQueueItemThreads As Boolean
        Get
            Return Me.mblnUseNewQueueItemThreads
        End Get
        Set(ByVal value As Boolean)
            Me.mblnUseNewQueueItemThreads = value
        End Set
    End Property
    ''' <summary>
    ''' StartTrace overwrites this from its blnVirtual argument, so setting it only lasts until the
    ''' next start.
    ''' </summary>
    Public Property Virtual As Boolean
        Get
            Return Me.mblnVirtual
        End Get
        Set(ByVal value As Boolean)
            Me.mblnVirtual = value
        End Set
    End Property

    ' *******************************
    ' * Public Sub procedures       *
    ' *******************************
#Region "ISerializable - Supported Methods"

    Public Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext) _
        Implements System.Runtime.Serialization.ISerializable.GetObjectData
        ' Rejects a null info with ArgumentNullException.
        If info Is Nothing Then Throw New ArgumentNullException("info")
    End Sub

    ''' <summary>
    ''' Serialization constructor; it runs none of the setup done in New(), so mobjLockObject,
    ''' mobjTraceItems, mobjHelper and the encryptor stay Nothing on an instance built this way.
    ''' </summary>
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New()
        If info Is Nothing Then Throw New ArgumentNullException("info")
    End Sub
#End Region

    Public Sub New()

        MyBase.New()

        ' Error pattern used throughout this class: on an error control jumps to the label, which
        ' reports through modDiag.MyPrintErr, and Resume Next continues with the statement after
        ' the one that failed, so one failed assignment does not leave the rest unset.
        On Error GoTo EndSub

        mobjHelper = New CHelper()
        mobjTraceItems = New CDiagTraceItems()
        mobjLockObject = New Object
        mobjAESEncryption = New FOXEncryption.CAESEncryption()
        ' Default target for file appends until StartTrace settles a real path.
        mstrLogPath = mobjHelper.GetLocalExePath
        mblnTraceOn = False
        mblnVirtual = False
        mblnFTDiagMode = False
        mblnLogTraceDividers = True
        mblnLogHookedMsgs = False
        mblnSilentMode = False
        mblnLogEmulatorDetection = False
        mblnOverrideHTMLDocOnClickEvent = False
        mblnProcessHTMLDocOnClickEvent = True
        mvenmOnClick_FunctReturnValue = genmEventHandlerProperty.NotSet
        mvenmOnClick_Event_CancelBubble = genmEventHandlerProperty.NotSet
        mvenmOnClick_Event_returnValue = genmEventHandlerProperty.NotSet
        mblnIncludeTargetSearchTrace = True
        mblnIncludeDetailedTargetInfo = True
        mblnFireOnMouseDownEvent = True
        mblnFireOnMouseUpEvent = True
        mblnIncludeSendDataKeyboardTrace = False
        mblnIncludeWaitUntilBrowserIsReadyTrace = False
        mblnUseCHTMLDocWithOnFocus = False
        ' Default browser view: all elements, table columns and element visibility on; the
        ' specific element kinds and the visibility sub-options off.
        mblnBrowserView_Include_AllElements = True
        mblnBrowserView_Include_Anchors = False
        mblnBrowserView_Include_Buttons = False
        mblnBrowserView_Include_Images = False
        mblnBrowserView_Include_Input = False
        mblnBrowserView_Include_Objects = False
        mblnBrowserView_Include_Tables = False
        mblnBrowserView_Include_TablesCol = True
        mblnBrowserView_Include_EmbeddedBrowsers = False
        mblnBrowserView_Include_ElemVisibility = True
        mblnBrowserView_Include_ElemDisplayProperty = False
        mblnBrowserView_Include_ElemVisibilityProperty = False
        mblnBrowserView_Include_ElemVisibility_FocusMethod = False
        mblnUIADetails_LogVisualStudioElems = False
        mblnUIA_FindInnerMostElem_FullDetails = False
        mstrUIADetails_DelayInspect = mstrUIA_INSPECT_DELAY_DEFAULT

        ' Drops the jump-to-label handler before leaving; Exit Sub alone already keeps the normal
        ' path out of the label block.
        On Error Resume Next
        Exit Sub

EndSub:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Same setup as New() except that tracing starts in the given state. It assigns none of the
    ''' BrowserView_Include_* fields or the UIA inspect delay, so those keep False and Nothing.
    ''' </summary>
    Public Sub New(ByVal blnTraceOn As Boolean)

        MyBase.New()

        On Error GoTo EndSub

        mobjHelper = New CHelper()
        mobjTraceItems = New CDiagTraceItems()
        mobjLockObject = New Object
        mobjAESEncryption = New FOXEncryption.CAESEncryption()
        mstrLogPath = mobjHelper.GetLocalExePath
        ' Sets the switch only: no path is chosen, no banner is written and StartDiagnosticTrace
        ' is not raised, as would happen through StartTrace.
        mblnTraceOn = blnTraceOn
        mblnVirtual = False
        mblnFTDiagMode = False
        mblnLogTraceDividers = True
        mblnLogHookedMsgs = False
        mblnSilentMode = False
        mblnLogEmulatorDetection = False
        mblnOverrideHTMLDocOnClickEvent = False
        mblnProcessHTMLDocOnClickEvent = True
        mvenmOnClick_FunctReturnValue = genmEventHandlerProperty.NotSet
        mvenmOnClick_Event_CancelBubble = genmEventHandlerProperty.NotSet
        mvenmOnClick_Event_returnValue = genmEventHandlerProperty.NotSet
        mblnIncludeTargetSearchTrace = True
        mblnIncludeDetailedTargetInfo = True
        mblnFireOnMouseDownEvent = True
        mblnFireOnMouseUpEvent = True
        mblnIncludeSendDataKeyboardTrace = False
        mblnIncludeWaitUntilBrowserIsReadyTrace = False
        mblnUseCHTMLDocWithOnFocus = False
        mblnUIADetails_LogVisualStudioElems = False
        mblnUIA_FindInnerMostElem_FullDetails = False

        On Error Resume Next
        Exit Sub

EndSub:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Releases the trace collection and the encryptor and drops the other references;
    ''' mblnDisposedValue makes repeat calls do nothing. blnDisposing is not consulted, so the same
    ''' work runs either way. Afterwards AddTraceItem returns at once because mobjTraceItems is
    ''' Nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal blnDisposing As Boolean)

        On Error GoTo EndSub

        If Not mblnDisposedValue Then

            If mobjTraceItems IsNot Nothing Then
                mobjTraceItems.Dispose()
                mobjTraceItems = Nothing
            End If

            mobjHelper = Nothing
            mobjFSO = Nothing

            mstrLogPath = Nothing
            mobjLockObject = Nothing

            If mobjAESEncryption IsNot Nothing Then
                mobjAESEncryption.Dispose()
                mobjAESEncryption = Nothing
            End If

        End If
        mblnDisposedValue = True

        On Error Resume Next
        Exit Sub

EndSub:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True) ' Call the overloaded Dispose function to help clean up resources
        GC.SuppressFinalize(Me) ' Ask to bypass the class finalizer because the Dispose() call takes care of all necessary clean-up.
    End Sub

    ''' <summary>
    ''' Guard for Dispose(Boolean); becomes True after the first call.
    ''' </summary>
    Private mblnDisposedValue As Boolean

#Region "Public Functions"
    ''' <summary>
    ''' Stores nothing itself: it raises AddHTMLElemTraceItem under the lock so a handler can
    ''' describe the element. It does not check IsTraceOn, so the event fires whether or not tracing
    ''' is on.
    ''' </summary>
    Public Sub AddElemTraceItem(ByVal objMethodBase As System.Reflection.MethodBase, ByVal strLeadDetail As String, ByVal objElem As mshtml.IHTMLElement, Optional ByVal intIndentLev As Integer = 0, Optional ByVal venmColor As FOXEnum.genmTraceLineColor = genmTraceLineColor.none, Optional ByVal intThreadID As Integer = 1)

        On Error GoTo EndSub

        SyncLock Me.mobjLockObject

            ' Raise event
            RaiseEvent AddHTMLElemTraceItem(objMethodBase, strLeadDetail, objElem, intIndentLev, venmColor, intThreadID)
        End SyncLock

        On Error Resume Next
        Exit Sub

EndSub:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Raises the legacy element event without taking the lock, so these calls are not serialized
    ''' against the locked Add* methods.
    ''' </summary>
    Public Sub AddElemTraceItem_Legacy(ByVal strModuleName As String, ByVal strProcedureName As String, ByVal strLeadDetail As String, ByVal objElem As mshtml.IHTMLElement, Optional ByVal intIndentLev As Integer = 0, Optional ByVal venmColor As FOXEnum.genmTraceLineColor = genmTraceLineColor.none)

        On Error GoTo EndSub

        ' Raise event
        RaiseEvent AddHTMLElemTraceItem_Legacy(strModuleName, strProcedureName, strLeadDetail, objElem, intIndentLev, venmColor)

        On Error Resume Next
        Exit Sub

EndSub:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    Public Sub AddHllapiItem(ByVal objMethodBase As System.Reflection.MethodBase, _
                              ByVal strHllapiFunctionNo As String, _
                              ByVal strDataString As String, _
                              ByVal shtDataLength As Short, _
                              ByVal shtReturnCode As Short, _
                              Optional ByVal intIndentLev As Integer = 0, _
                              Optional ByVal venmColor As genmTraceLineColor = genmTraceLineColor.none)

        On Error GoTo EndSub

        Dim strMessage As String = String.Empty

        SyncLock Me.mobjLockObject

            ' Example: function "1", return code 0, length 5 and data "ABCDE" give "HLLAPI FUNCT 1
            ' -> Returned: '0' -> (shtDataLength=5)(strDataString='ABCDE')".
            strMessage = "HLLAPI FUNCT " & strHllapiFunctionNo & " -> Returned: '" & shtReturnCode.ToString & "' -> (shtDataLength=" & shtDataLength.ToString & ")(strDataString='" & strDataString & "')"

            ' No window handle and blnIsError False are passed, so the line is red only when the
            ' caller passes that color; AddTraceItem still splits it into 254-character lines by
            ' default.
            Me.AddTraceItem(objMethodBase, strMessage, intIndentLev, , False, venmColor)
        End SyncLock

        On Error Resume Next
        Exit Sub

EndSub:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub


    ''' <summary>
    ''' Builds a divider line of intLength characters from strRepeatChar and logs it with no method
    ''' base, so the line has no caller attached.
    ''' </summary>
    Public Sub AddTraceDivider(Optional ByVal strRepeatChar As String = "=", Optional ByVal intIndentLev As Integer = 0, Optional ByVal intLength As Integer = 100, Optional ByVal venmColor As FOXEnum.genmTraceLineColor = genmTraceLineColor.none, Optional ByVal intThreadID As Integer = -1)

        Dim strDivider As String = String.Empty

        On Error GoTo EndSub

        ' Check if trace dividers are to be logged
        If Not mblnLogTraceDividers Then Exit Sub

        SyncLock Me.mobjLockObject

            ' A pattern longer than the target is cut to intLength; otherwise whole copies are
            ' appended until the length reaches at least intLength, so a multi-character pattern
            ' can overshoot: "-=" with length 5 gives "-=-=-=" (6 characters). An intLength of 0
            ' yields an empty divider.
            If Len(strRepeatChar) > intLength Then
                strDivider = Mid(strRepeatChar, 1, intLength)
            Else
                Do While (strDivider.Length < intLength)
                    strDivider &= strRepeatChar
                Loop
            End If

            ' Thread id -1 by default lets AddTraceItem use the calling thread's managed id.
            Call AddTraceItem(Nothing, strDivider, intIndentLev, , False, venmColor, , , intThreadID)
        End SyncLock

        On Error Resume Next
        Exit Sub

EndSub:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Logs the plain enter marker for objMethodBase; AddTraceExit writes the matching exit marker
    ''' at the indent the caller gives.
    ''' </summary>
    Public Sub AddTraceEnter(ByVal objMethodBase As Reflection.MethodBase, Optional ByVal intIndentLev As Integer = 0, Optional ByVal venmColor As FOXEnum.genmTraceLineColor = genmTraceLineColor.none, Optional ByVal intThreadID As Integer = -1)

        On Error GoTo EndSub

        SyncLock Me.mobjLockObject
            Call AddTraceItem(objMethodBase, mstrENTER_TEXT, intIndentLev, , False, venmColor, , , intThreadID)
        End SyncLock

        On Error Resume Next
        Exit Sub

EndSub:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    Public Sub AddTraceEnter(ByVal objMethodBase As System.Reflection.MethodBase, _
                                ByVal strInsertDetail As String, _
                                Optional ByVal intIndentLev As Int32 = 0, _
                                Optional ByVal venmColor As genmTraceLineColor = genmTraceLineColor.none, _
                                Optional ByVal intThreadID As Int32 = -1)

        On Error GoTo EndSub

        SyncLock Me.mobjLockObject

            ' In VB a Nothing string compares equal to "", so both fall back to the plain marker;
            ' otherwise the detail is wrapped, so "x=1" gives ">>>-- ENTER - x=1 -->>>".
            If strInsertDetail = "" Then
                Me.AddTraceEnter(objMethodBase, intIndentLev, venmColor, intThreadID)
            Else
                Call AddTraceItem(objMethodBase, mstrENTER_TEXT_BEG & strInsertDetail & mstrENTER_TEXT_END, intIndentLev, , False, venmColor, , , intThreadID)
            End If

        End SyncLock

        On Error Resume Next
        Exit Sub

EndSub:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Fixed-signature form; it resolves to the first AddTraceEnter overload with thread id -1, so
    ''' the calling thread's id is recorded.
    ''' </summary>
    Public Sub AddTraceEnter(ByVal ptmobjMethod As System.Reflection.MethodBase, ByVal ptintTraceLevel As Integer, ByVal ptenmColor As genmTraceLineColor)
        Me.AddTraceEnter(ptmobjMethod, ptintTraceLevel, ptenmColor, -1)
    End Sub

    ''' <summary>
    ''' No lock and no thread id; the marker goes through AddTraceItem_Legacy, which splits into
    ''' 254-character lines by default.
    ''' </summary>
    Public Sub AddTraceEnter_Legacy(ByVal strModuleName As String, ByVal strProcedureName As String, Optional ByVal intIndentLev As Integer = 0, Optional ByVal venmColor As FOXEnum.genmTraceLineColor = genmTraceLineColor.none)

        On Error GoTo EndSub

        Call AddTraceItem_Legacy(strModuleName, strProcedureName, mstrENTER_TEXT, intIndentLev, , venmColor)

        On Error Resume Next
        Exit Sub

EndSub:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Builds "ERROR n: description" and logs it as an error, so it is red unless another color is
    ''' passed; 91 and "Object not set" give "ERROR 91: Object not set".
    ''' </summary>
    Public Sub AddTraceErr(ByVal objMethodBase As System.Reflection.MethodBase, Optional ByVal intErrNo As Integer = 0, Optional ByVal strErrDescription As String = "", Optional ByVal intIndentLev As Integer = 0, Optional ByVal venmColor As genmTraceLineColor = genmTraceLineColor.red, Optional ByVal intThreadID As Integer = -1, Optional ByVal teclColor As genmTraceLineColor = genmTraceLineColor.none)

        Dim strMessage As String

        On Error GoTo EndSub

        ' When given, teclColor replaces venmColor, for callers that name the color that way.
        If teclColor <> genmTraceLineColor.none Then venmColor = teclColor

        SyncLock Me.mobjLockObject

            strMessage = "ERROR " & intErrNo.ToString & ": " & strErrDescription
            Call AddTraceItem(objMethodBase, strMessage, intIndentLev, , True, venmColor, , , intThreadID)
        End SyncLock

        On Error Resume Next
        Exit Sub

EndSub:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Fixed-signature form that passes thread id -1, so AddTraceItem records the calling thread.
    ''' </summary>
    Public Sub AddTraceErr(ByVal ptmobjMethod As System.Reflection.MethodBase, ByVal ptintErrNumber As Integer, ByVal ptstrErrDesc As String, ByVal ptintTraceLevel As Integer, ByVal ptenmColor As genmTraceLineColor)
        Me.AddTraceErr(ptmobjMethod, ptintErrNumber, ptstrErrDesc, ptintTraceLevel, ptenmColor, -1)
    End Sub

    ''' <summary>
    ''' Legacy error line: same message text, flagged as an error, but written through
    ''' AddTraceItem_Legacy without the lock or a thread id.
    ''' </summary>
    Public Sub AddTraceErr_Legacy(ByVal strModuleName As String, ByVal strProcedureName As String, ByVal intErrNo As Integer, ByVal strErrDescription As String, Optional ByVal intIndentLev As Integer = 0, Optional ByVal venmColor As FOXEnum.genmTraceLineColor = genmTraceLineColor.red)

        Dim strMessage As String

        On Error GoTo EndSub

        strMessage = "ERROR " & intErrNo.ToString & ": " & strErrDescription
        Call AddTraceItem_Legacy(strModuleName, strProcedureName, strMessage, intIndentLev, True, venmColor)

        On Error Resume Next
        Exit Sub

EndSub:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    Public Sub AddTraceExit(ByVal objMethodBase As System.Reflection.MethodBase, Optional ByVal intIndentLev As Integer = 0, Optional ByVal venmColor As genmTraceLineColor = genmTraceLineColor.none, Optional ByVal intThreadID As Integer = -1)

        On Error GoTo EndSub

        SyncLock Me.mobjLockObject
            ' The plain exit marker; the detail overload below wraps text in the _BEG/_END pair
            ' instead.
            Call AddTraceItem(objMethodBase, mstrEXIT_TEXT, intIndentLev, , False, venmColor, , , intThreadID)
        End SyncLock

        On Error Resume Next
        Exit Sub

EndSub:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    Public Sub AddTraceExit(ByVal objMethodBase As System.Reflection.MethodBase, _
                            ByVal strInsertDetail As String, _
                            Optional ByVal intIndentLev As Int32 = 0, _
                            Optional ByVal venmColor As genmTraceLineColor = genmTraceLineColor.none, _
                            Optional ByVal intThreadID As Int32 = -1)

        On Error GoTo EndSub

        SyncLock Me.mobjLockObject

            ' Nothing or "" falls back to the plain exit marker; "done" gives "<<<-- EXIT - done
            ' ---<<<".
            If strInsertDetail = "" Then
                Me.AddTraceExit(objMethodBase, intIndentLev, venmColor, intThreadID)
            Else
                Call AddTraceItem(objMethodBase, mstrEXIT_TEXT_BEG & strInsertDetail & mstrEXIT_TEXT_END, intIndentLev, , False, venmColor, , , intThreadID)
            End If
        End SyncLock

        On Error Resume Next
        Exit Sub

EndSub:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Exit counterpart of AddTraceEnter_Legacy, with the same lack of locking and thread id.
    ''' </summary>
    Public Sub AddTraceExit_Legacy(ByVal strModuleName As String, ByVal strProcedureName As String, Optional ByVal intIndentLev As Integer = 0, Optional ByVal venmColor As FOXEnum.genmTraceLineColor = genmTraceLineColor.none)

        On Error GoTo EndSub

        Call AddTraceItem_Legacy(strModuleName, strProcedureName, mstrEXIT_TEXT, intIndentLev, , venmColor)

        On Error Resume Next
        Exit Sub

EndSub:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    Public Sub AddTraceHeaderLine(ByVal strText As String, Optional ByVal intIndentLevel As Integer = 0, Optional ByVal venmColor As FOXEnum.genmTraceLineColor = genmTraceLineColor.none)

        On Error GoTo EndSub

        SyncLock Me.mobjLockObject
            ' Goes straight to the collection's AddTraceHeaderLine, bypassing IsTraceOn, the line
            ' counter, the log file and live view.
            Me.mobjTraceItems.AddTraceHeaderLine(strText, intIndentLevel, venmColor)
        End SyncLock

        On Error Resume Next
        Exit Sub

EndSub:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Core path for every non-legacy line. Under the lock it maps the alternate argument
    ''' spellings, picks a color, optionally truncates, then splits the text into lines of at most
    ''' 254 characters; for each line it stores a CDiagTraceItem, bumps mintLineNumber, appends an
    ''' encrypted copy to the log file unless Virtual, and raises ShowInLiveView when asked. The
    ''' Catch swallows every exception, so tracing never throws to the caller.
    ''' </summary>
    Public Sub AddTraceItem(ByVal objMethodBase As System.Reflection.MethodBase, ByVal strDetail As String, Optional ByVal intIndentLev As Integer = 0, Optional ByVal hwndTargetWindow As Integer = 0, Optional ByVal blnIsError As Boolean = False, Optional ByVal venmColor As FOXEnum.genmTraceLineColor = genmTraceLineColor.none, Optional ByVal blnSplitInto254CharLines As Boolean = True, Optional ByVal blnLimitTo254Chars As Boolean = False, Optional ByVal intThreadID As Integer = -1, Optional ByVal index As Integer = -1, Optional ByVal level As Integer = -1, Optional ByVal popup As Boolean = False, Optional ByVal blnForceShow As Boolean = False, Optional ByVal blnFoxOnly As Boolean = False, Optional ByVal blnTraceAlert As Boolean = False, Optional ByVal teclColor As FOXEnum.genmTraceLineColor = genmTraceLineColor.none, Optional ByVal objLineColor As FOXEnum.genmTraceLineColor = genmTraceLineColor.none, Optional ByVal blnIsProcessedItem As Boolean = False, Optional ByVal intTraceLevelTypeCode As Integer = 0)

        Dim objTraceItem As CDiagTraceItem = Nothing
        Dim strTraceItem As String = String.Empty
        Dim strIndent As String = String.Empty
        Dim intIndent As Integer = 0
        Dim intLimit As Integer = 0
        Dim intRemainder As Integer = 0
        Dim strRemainingText As String = String.Empty
        Dim strTextToAdd As String = String.Empty
        Dim intCurThreadID As Integer = -1

        Try

            ' Lock the current calling thread until all instructions in this scope have been completed.
            SyncLock Me.mobjLockObject

                ' Exit Sub inside SyncLock releases the lock, and the Finally block still runs.
                If Not mblnTraceOn Then Exit Sub
                If mobjTraceItems Is Nothing Then Exit Sub

                ' The callers' other spellings: level is the indent, index the thread id, teclColor
                ' and objLineColor the color, and blnTraceAlert marks an error. blnFoxOnly lines are
                ' kept only in FT diag mode; popup and blnForceShow send the line to the live view
                ' even when it is off. blnIsProcessedItem and intTraceLevelTypeCode change nothing.
                If blnFoxOnly AndAlso Not mblnFTDiagMode Then Exit Sub
                ' A level of 0 or more overrides intIndentLev; the default -1 leaves it alone.
                If level >= 0 Then intIndentLev = level
                ' index is consulted only when intThreadID was not given; if both are -1 the
                ' current managed thread id is used further down.
                If intThreadID = -1 Then intThreadID = index
                ' objLineColor is applied after teclColor, so it wins when both are set.
                If teclColor <> genmTraceLineColor.none Then venmColor = teclColor
                If objLineColor <> genmTraceLineColor.none Then venmColor = objLineColor
                If blnTraceAlert Then blnIsError = True

                ' If color not specified set it to red if report line is error
                If venmColor = genmTraceLineColor.none Then
                    If blnIsError Then
                        venmColor = genmTraceLineColor.red
                    End If
                End If

                strRemainingText = strDetail
                ' Example: a 300-character detail becomes its first 254 characters plus the
                ' 35-character truncation notice, 289 in all, which the default splitting then
                ' logs as two lines of 254 and 35.
                If blnLimitTo254Chars Then
                    If strRemainingText.Length > 254 Then

                        strRemainingText = Left(strRemainingText, 254)
                        strRemainingText &= "-> Log truncated to first 254 Chars"

                    End If
                End If

                ' With splitting off, exactly one line is logged whatever the length, even an
                ' empty one. With splitting on, 600 characters give 600 \ 254 = 2 with remainder
                ' 92, so 3 lines; 508 gives exactly 2; an empty detail gives 0, so nothing is
                ' stored at all.
                If Not blnSplitInto254CharLines Then

                    ' Add only one line
                    intLimit = 1
                Else
                    ' Calculate the number of lines to be logged based on the  detail length
                    intLimit = (strRemainingText.Length \ 254)

                    ' The remainder is what is left after the full 254-character chunks; any
                    ' leftover adds one more, shorter line.
                    intRemainder = strRemainingText.Length - (intLimit * 254)

                    ' Adjust number of lines accordingly
                    If intRemainder > 0 Then intLimit += 1

                End If

                ' Obtain the current thread id
                If intThreadID = -1 Then
                    ' -1 here means neither intThreadID nor index was supplied.
                    intCurThreadID = System.Threading.Thread.CurrentThread.ManagedThreadId
                Else
                    ' Just use the specified intThreadID
                    intCurThreadID = intThreadID
                End If

                ' -----------------------------------------------------
                ' Note: Limit lines to 254 character max so that Excel
                ' files can log the info in one cell
                ' -----------------------------------------------------
                For intCounter = 1 To intLimit

                    ' Check if the log lines are to be limited to 254 characters
                    If Not blnSplitInto254CharLines Then
                        ' Log all the information in this single call to the Add method -> no splitting
                        strTextToAdd = strRemainingText
                    Else
                        ' Get the first 254 characters of the s.
                        strTextToAdd = Left(strRemainingText, 254)

                        ' Remove the first 254 characters from the original text variable.
                        ' Also, force the original text to lose the reference it is holding to the string.
                        strRemainingText = Mid(strRemainingText, 255)
                    End If

                    ' Add the new trace item
                    Call Me.mobjTraceItems.AddTraceItem(objMethodBase, strTextToAdd, intIndentLev, blnIsError, venmColor, intCurThreadID)

                    ' Update the line number
                    mintLineNumber += 1

                    ' Add the trace to the log file, if not working in 'Virtual' mode
                    If Not Me.mblnVirtual Then

                        ' Without the encryptor the method returns here, after the current line is
                        ' stored but before its file write, its live-view event or any later split
                        ' line.
                        If mobjAESEncryption Is Nothing Then Exit Sub

                        ' Get the trace item that was just added
                        objTraceItem = mobjTraceItems(mobjTraceItems.Count)
                        ' The file line is built from the stored item's own LineNumber, time stamp
                        ' and thread id, not from mintLineNumber.
                        If objTraceItem IsNot Nothing Then

                            ' Two spaces per indent level, so level 3 puts 6 spaces before the
                            ' detail inside the brackets.
                            intIndent = 2 * objTraceItem.IndentLev
                            strIndent = New String(" "c, intIndent)
                            ' The newline is added outside the encrypted text, so each encrypted
                            ' entry sits on its own line; the plain text is "LineNumber, time,
                            ' thread, {module}, (procedure), [indent + detail]". AppendAllText
                            ' opens, appends and closes the file for every line.
                            strTraceItem = vbNewLine & mobjAESEncryption.Encrypt(objTraceItem.LineNumber _
                                                                        & ", " & objTraceItem.TimeStampString _
                                                                        & ", " & objTraceItem.ThreadID.ToString _
                                                                        & ", {" & objTraceItem.ModuleName _
                                                                        & "}, (" & objTraceItem.ProcedureName _
                                                                        & "), [" & strIndent & objTraceItem.Detail _
                                                                        & "]")

                            ' Write data to the Log file
                            Call IO.File.AppendAllText(mstrLogPath, strTraceItem)
                        End If
                    End If

                    ' Add the line to live view, if enabled
                    If Me.mblnShowDetailsInLiveView OrElse popup OrElse blnForceShow Then

                        ' The live-view line uses the same fields as the file line but has no
                        ' indentation and is not encrypted.
                        Dim strFormattedTraceItem As String = String.Empty

                        ' Reads the item back at index Count, the position of the line stored just
                        ' above.
                        objTraceItem = mobjTraceItems.Item(mobjTraceItems.Count)
                        If Not objTraceItem Is Nothing Then

                            ' Get the trace item that was just added
                            strFormattedTraceItem = vbNewLine & objTraceItem.LineNumber _
                                                            & ", " & objTraceItem.TimeStampString _
                                                            & ", " & objTraceItem.ThreadID.ToString _
                                                            & ", {" & objTraceItem.ModuleName _
                                                            & "}, (" & objTraceItem.ProcedureName _
                                                            & "), [" & objTraceItem.Detail _
                                                            & "]"

                            ' Raise event to add item to Live View
                            RaiseEvent ShowInLiveView(strFormattedTraceItem)
                        End If

                    End If

                Next intCounter

            End SyncLock

            Exit Sub

        Catch ex As Exception

            ' Pass

        Finally

            ' Locals are cleared on every exit, including the Exit Sub paths inside the lock.
            strTraceItem = Nothing
            strIndent = Nothing
            objTraceItem = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' The spelling FOXCore's database engine uses; a warning line is red.
    ''' </summary>
    Public Sub AddTraceItem(ByVal ptmobjMethod As System.Reflection.MethodBase, ByVal ptstrTrace As String, ByVal ptintTraceLevel As Integer)
        ' Logs with the default color and splitting; the summary comment on this overload applies
        ' to the next overload, which takes the warning flag.
        Me.AddTraceItem(ptmobjMethod, ptstrTrace, ptintTraceLevel, , False)
    End Sub

    Public Sub AddTraceItem(ByVal ptmobjMethod As System.Reflection.MethodBase, ByVal ptstrTrace As String, ByVal ptintTraceLevel As Integer, ByVal ptblnIsWarning As Boolean)
        ' A warning only changes the color: blnIsError stays False, so the line is red but not
        ' flagged as an error.
        Me.AddTraceItem(ptmobjMethod, ptstrTrace, ptintTraceLevel, , False, If(ptblnIsWarning, genmTraceLineColor.red, genmTraceLineColor.none))
    End Sub

    ''' <summary>
    ''' Entry point keyed by module and procedure names rather than a MethodBase. Unlike
    ''' AddTraceItem it takes no lock, records no thread id, never raises ShowInLiveView and has no
    ''' truncation option; here blnLimitTo254Chars means splitting into 254-character lines, and it
    ''' defaults to True.
    ''' </summary>
    Public Sub AddTraceItem_Legacy(ByVal strModuleName As String, ByVal strProcedureName As String, ByVal strDetail As String, Optional ByVal intIndentLev As Integer = 0, Optional ByVal blnIsError As Boolean = False, Optional ByVal venmColor As FOXEnum.genmTraceLineColor = genmTraceLineColor.none, Optional ByVal blnLimitTo254Chars As Boolean = True)

        Dim objTraceItem As CDiagTraceItem = Nothing
        Dim strTraceItem As String = String.Empty
        Dim strIndent As String = String.Empty
        Dim intIndent As Integer = 0
        Dim intLimit As Integer = 0
        Dim intRemainder As Integer = 0
        Dim strRemainingText As String = String.Empty
        Dim strTextToAdd As String = String.Empty

        Try

            ' Unlike AddTraceItem, this does not check whether mobjTraceItems is Nothing; any
            ' exception is swallowed by the Catch below.
            If Not mblnTraceOn Then Exit Sub

            ' If color not specified set it to red if report line is error
            If venmColor = genmTraceLineColor.none Then
                If blnIsError Then
                    venmColor = genmTraceLineColor.red
                End If
            End If

            ' Same line count as AddTraceItem: 600 characters give 3 lines, and an empty detail
            ' gives 0 lines when splitting.
            If Not blnLimitTo254Chars Then
                ' Add only one line
                intLimit = 1
            Else
                ' Calculate the number of lines to be logged based on the  detail length
                intLimit = (strDetail.Length \ 254)

                intRemainder = strDetail.Length - (intLimit * 254)

                ' Adjust number of lines accordingly
                If intRemainder > 0 Then intLimit += 1
            End If

            strRemainingText = strDetail

            ' -----------------------------------------------------
            ' Note: Limit lines to 254 character max so that Excel
            ' files can log the info in one cell
            ' -----------------------------------------------------
            For intCounter = 1 To intLimit

                ' Check if the log lines are to be limited to 254 characters
                If Not blnLimitTo254Chars Then
                    ' Log all the information in this single call to the Add method -> no splitting
                    strTextToAdd = strRemainingText
                Else
                    ' Get the first 254 characters of the s.
                    strTextToAdd = Left(strRemainingText, 254)

                    ' Remove the first 254 characters from the original text variable.
                    ' Also, force the original text to lose the reference it is holding to the string.
                    strRemainingText = Mid(strRemainingText, 255)
                End If

                ' Stored through the collection's legacy method, which takes names instead of a
                ' MethodBase.
                Call Me.mobjTraceItems.AddTraceItem_Legacy(strModuleName, strProcedureName, strTextToAdd, intIndentLev, blnIsError, venmColor)

                ' Update the line number
                mintLineNumber += 1

                ' Add the trace to the log file, if not working in 'Virtual' mode
                If Not Me.mblnVirtual Then

                    ' Returns after the current line is stored but before its file write when
                    ' there is no encryptor.
                    If mobjAESEncryption Is Nothing Then Exit Sub

                    ' Get the trace item that was just added
                    objTraceItem = mobjTraceItems(mobjTraceItems.Count)

                    intIndent = 2 * objTraceItem.IndentLev
                    strIndent = New String(" "c, intIndent)
                    ' Same layout as the AddTraceItem file line but without the thread id field:
                    ' "LineNumber, time, {module}, (procedure), [indent + detail]".
                    strTraceItem = vbNewLine & mobjAESEncryption.Encrypt(objTraceItem.LineNumber _
                                                                & ", " & objTraceItem.TimeStampString _
                                                                & ", {" & objTraceItem.ModuleName _
                                                                & "}, (" & objTraceItem.ProcedureName _
                                                                & "), [" & strIndent & objTraceItem.Detail _
                                                                & "]")

                    ' Write data to the Log file
                    Call IO.File.AppendAllText(mstrLogPath, strTraceItem)
                End If

            Next intCounter

            Exit Sub
        Catch ex As Exception

            ' Pass

        Finally

            strTraceItem = Nothing
            strIndent = Nothing
            objTraceItem = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Empties the collection through ClearCollection(True), then forces a full garbage collection
    ''' and waits for finalizers, which blocks the caller until they finish. StopTrace calls this by
    ''' default.
    ''' </summary>
    Public Sub Clear()

        On Error GoTo EndSub

        ' Release stored data in class collections
        Call mobjTraceItems.ClearCollection(True)

        ' Force garbage collection
        GC.Collect()
        ' If mobjTraceItems is Nothing the first call fails into the handler, which reports it and
        ' resumes here.
        GC.WaitForPendingFinalizers()

        Exit Sub

EndSub:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Copies five settings from objSource and deep-copies its items by building a new
    ''' CDiagTraceItem from each one. The copies are appended after any items already held here, and
    ''' the other option flags are not copied.
    ''' </summary>
    Public Sub Copy(ByRef objSource As CDiag)

        On Error GoTo EndSub

        With objSource

            Me.FTDiagMode = .FTDiagMode
            Me.IsTraceOn = .IsTraceOn
            Me.LineNumber = .LineNumber
            Me.LogPath = .LogPath
            Me.Virtual = .Virtual

        End With

        ' Copy the collection items
        Dim objTraceItem As CDiagTraceItem
        Dim objTraceItemNew As CDiagTraceItem

        ' Each new item is filled through CDiagTraceItem.Copy, so this instance does not share
        ' item objects with objSource.
        For Each objTraceItem In objSource.TraceItems
            objTraceItemNew = New CDiagTraceItem
            objTraceItemNew.Copy(objTraceItem)
            Me.TraceItems.Add(objTraceItemNew)
        Next

        On Error Resume Next
        Exit Sub

EndSub:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Prints the collection to the debug output with optional columns; lines are neither encrypted
    ''' nor split.
    ''' </summary>
    Public Sub Debug_DumpDiagnosticTrace(ByVal blnIncludeLineNumber As Boolean, _
                                         ByVal blnIncludeTimeStamp As Boolean, _
                                         ByVal blnIncludeModuleName As Boolean, _
                                         ByVal blnIncludeProcedureName As Boolean)

        Dim objTraceItem As CDiagTraceItem
        Dim strTraceItem As String = String.Empty
        Dim strIndent As String = String.Empty
        Dim intIndent As Integer = 0
        Dim intMaxLineLen As Integer

        Try
            ' Get the max length of the line in the trace collection
            intMaxLineLen = Len(CStr(mobjTraceItems.Count))

            ' Write lines in collection
            For Each objTraceItem In mobjTraceItems

                strTraceItem = ""

                ' Check if LineNumber is to be included
                If blnIncludeLineNumber Then

                    ' Add line number
                    strTraceItem &=
                    String.Format("{0," & intMaxLineLen & "}", objTraceItem.LineNumber) _
                        & ", "
                End If

                ' Check if Date is to be included
                If blnIncludeTimeStamp Then

                    ' Add time stamp
                    strTraceItem &= String.Format("{0,25}", objTraceItem.TimeStampString) _
                    & ", "
                End If

                ' Check if ModuleName is to be included
                If blnIncludeModuleName Then

                    ' Add module name
                    strTraceItem &= "{" _
                            & objTraceItem.ModuleName _
                            & "}, "
                End If

                ' Check if ProcedureName is to be included
                If blnIncludeProcedureName Then

                    ' Add procedure name
                    strTraceItem &= "(" _
                            & objTraceItem.ProcedureName _
                            & "), "
                End If

                ' Two spaces of indentation per level, placed inside the brackets before the
                ' detail.
                intIndent = 2 * objTraceItem.IndentLev
                strIndent = New String(" "c, intIndent)
                strTraceItem &= "[" _
                        & strIndent _
                        & objTraceItem.Detail _
                        & "]"
                ' Debug.Print emits only in builds with DEBUG defined; elsewhere the loop builds
                ' the strings and prints nothing.
                Debug.Print(strTraceItem)

            Next

        Catch ex As Exception

            ' Pass

        Finally

            strTraceItem = Nothing
            strIndent = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Forces a full garbage collection and waits for pending finalizers, tracing each step when
    ''' tracing is on, and returns True once the steps have run.
    ''' </summary>
    Public Function Execute_CollectGarbage() As Boolean

        Dim intErrNo As Integer
        Dim strErrDescription As String

        On Error GoTo EndFunct

        Execute_CollectGarbage = False

        ' With only two arguments these calls reach the optional-argument AddTraceItem,
        ' attributing each line to this method.
        If Me.IsTraceOn Then _
            Me.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Call -> GC.Collect")

        System.GC.Collect()

        If Me.IsTraceOn Then _
            Me.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef Call -> GC.WaitForPendingFinalizers")

        GC.WaitForPendingFinalizers()

        If Me.IsTraceOn Then _
            Me.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Aft Call -> GC.WaitForPendingFinalizers")

        Execute_CollectGarbage = True

        On Error Resume Next
        Exit Function

EndFunct:

        intErrNo = Err.Number
        strErrDescription = Err.Description

        If Me.IsTraceOn Then _
            Me.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErrNo, strErrDescription)

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNo, strErrDescription)
        Resume Next

    End Function

    ''' <summary>
    ''' Inserts a user-supplied line framed by bullet dividers. Returns False and sets strError when
    ''' tracing is off; on success strError keeps whatever the caller passed in. The line is
    ''' attributed to this method, not to the caller.
    ''' </summary>
    Public Function Execute_DiagnosticLine(ByVal strItemToAdd As String, ByVal venmTraceLineColor As genmTraceLineColor, ByVal intIndent As Integer, ByRef strError As String) As Boolean

        Dim intErrNo As Integer
        Dim strErrDescription As String

        Execute_DiagnosticLine = False

        On Error GoTo EndFunctErr

        SyncLock Me.mobjLockObject
            If Not Me.IsTraceOn Then
                strError = "Diagnostic logging is not turned on."
                ' GoTo out of the SyncLock block releases the lock before the jump.
                GoTo EndFunct
            End If

            ' Two 100-character bullet dividers go before the line and two after, at the same
            ' indent and color as the line itself.
            If mblnLogTraceDividers Then

                ' Add two divider lines before the line to be inserted
                AddTraceDivider("•", intIndent, 100, venmTraceLineColor)
                AddTraceDivider("•", intIndent, 100, venmTraceLineColor)
            End If

            ' Add the string inserted by user
            AddTraceItem(Reflection.MethodBase.GetCurrentMethod, strItemToAdd, intIndent, , , venmTraceLineColor)

            If mblnLogTraceDividers Then

                ' Add two divider lines after the line to be inserted
                AddTraceDivider("•", intIndent, 100, venmTraceLineColor)
                AddTraceDivider("•", intIndent, 100, venmTraceLineColor)
            End If

            ' Set inside the lock, so True means the dividers and the line were all issued.
            Execute_DiagnosticLine = True
        End SyncLock

EndFunct:

        On Error Resume Next
        Exit Function

EndFunctErr:

        intErrNo = Err.Number
        strErrDescription = Err.Description

        If Me.IsTraceOn Then _
            Me.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErrNo, strErrDescription)

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNo, strErrDescription)
        Resume Next

    End Function

    ''' <summary>
    ''' Raises InsertDiagHeaderInfo under the lock, so header lines a handler adds through the
    ''' locked Add* methods are not interleaved with other threads' lines. An error is traced as
    ''' well as reported when tracing is on.
    ''' </summary>
    Public Sub InsertDiagHeader()

        Dim intErrNo As Integer
        Dim strErrDescription As String

        On Error GoTo EndSub

        SyncLock Me.mobjLockObject
            RaiseEvent InsertDiagHeaderInfo()
        End SyncLock

        On Error Resume Next
        Exit Sub

EndSub:

        intErrNo = Err.Number
        strErrDescription = Err.Description

        If Me.IsTraceOn Then _
            Me.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErrNo, strErrDescription)

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNo, strErrDescription)
        Resume Next

    End Sub

    ''' <summary>
    ''' Gets an object from whichever handler answers LangEvent; the result is Nothing when no
    ''' handler is attached or none assigns it.
    ''' </summary>
    Public Function LanguageEngine() As Object

        Dim objLanguage As Object = Nothing

        On Error GoTo EndFunct

        ' Raise event and let do the job client
        RaiseEvent LangEvent(objLanguage)

        LanguageEngine = objLanguage

        On Error Resume Next
        Exit Function

EndFunct:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Function

    ''' <summary>
    ''' Caps a detail at intLineNumberLimit lines of 254 characters, ending it with a notice that
    ''' gives the original length. A detail at or under the cap comes back unchanged.
    ''' </summary>
    Public Function LimitTraceLength(ByVal strDetail As String, ByVal intLineNumberLimit As Integer) As String

        Dim strReturn As String = strDetail
        Dim strLimitString As String

        On Error GoTo EndFunct

        ' Check if the trace details length is longer than "intLineNumberLimit" number of lines allows
        If Len(strDetail) > (254 * intLineNumberLimit) Then

            ' Example: 600 characters with a limit of 2 lines caps at 508; the notice "] ->
            ' Trimmed due to Excess Length (600)" is 39 characters, so 469 characters are kept and
            ' the result is exactly 508.
            strLimitString = "] -> Trimmed due to Excess Length (" & Len(strDetail) & ")"
            strDetail = Left(strDetail, (254 * intLineNumberLimit) - Len(strLimitString))
            strReturn = strDetail & strLimitString
        End If

        LimitTraceLength = strReturn

        On Error Resume Next
        Exit Function

EndFunct:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Function

    Public Sub StartTrace(ByVal blnVirtual As Boolean, Optional ByRef strFullFilePath As String = "", Optional blnResetLineCount As Boolean = True)

        ' Delegates with no owner window, so the main overload falls back to the desktop handle if
        ' it needs a dialog. strFullFilePath is ByRef through both, so the caller receives the
        ' chosen path.
        StartTrace(blnVirtual, IntPtr.Zero, strFullFilePath, blnResetLineCount)

        On Error GoTo EndSub

        On Error Resume Next
        Exit Sub

EndSub:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Begins a trace session. Virtual mode keeps lines in memory with an empty log path; otherwise
    ''' the path comes from strFullFilePath or, when that is empty and not silent, from a save
    ''' dialog, and the file gets a column header if new plus an encrypted banner. A start without a
    ''' path, or a cancelled dialog, goes through StopTrace instead of raising StartDiagnosticTrace.
    ''' </summary>
    Public Sub StartTrace(ByVal blnVirtual As Boolean, ByVal hwndOwnerHandle As IntPtr, Optional ByRef strFullFilePath As String = "", Optional ByVal blnResetLineCount As Boolean = True)

        Dim strHeaderRuleString As String = String.Empty
        Dim strHeader As String = String.Empty
        Dim strDlgBoxTitle As String = "Save trace File"
        Dim strInitialDirectory As String = String.Empty
        Dim strFileFilter As String = "Trace Files (*.txt) | *.txt|All Files (*.*) |*.*"
        Dim strReturnedFileName As String = String.Empty

        On Error GoTo EndSub

        ' With blnResetLineCount False the counter carries on from the previous session.
        If blnResetLineCount Then
            mintLineNumber = 0
        End If

        ' Zeroing the name-length maxima restarts the column widths that WriteDiagnosticTrace pads
        ' module and procedure names to.
        With Me.mobjTraceItems
            .MaxModuleNameLen = 0
            .MaxProcedureNameLen = 0
        End With

        ' Tracing is switched on before the path is settled; the failure paths below switch it off
        ' again through StopTrace.
        Me.mblnVirtual = blnVirtual
        Me.mblnTraceOn = True

        ' Virtual mode writes nothing to disk, so the path is emptied and no file or banner is
        ' touched.
        If blnVirtual Then

            ' Log file not needed
            mstrLogPath = ""

        Else

            If mobjAESEncryption Is Nothing Then GoTo ExitSub

            ' A supplied path skips the dialog entirely, which is the only way a silent,
            ' non-virtual start gets past here.
            If Len(strFullFilePath) = 0 Then

                ' The dialog starts in a product subfolder of the common application data folder,
                ' adding a backslash only when the folder path lacks a trailing one.
                strInitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
                If Microsoft.VisualBasic.Right(strInitialDirectory, 1) = "\" Then
                    strInitialDirectory = strInitialDirectory & "Foxtrot Suite"
                Else
                    strInitialDirectory = strInitialDirectory & "\Foxtrot Suite"
                End If

                ' Seek a window handle if not supplied
                If hwndOwnerHandle = IntPtr.Zero Then
                    ' The dialog needs an owner; the desktop window is used when the caller gave
                    ' none.
                    hwndOwnerHandle = mobjHelper.GetDesktopWindowHandle()

                End If

                If Not Me.mblnSilentMode Then
                    ' A cancelled dialog stops the trace; with StopTrace's defaults that also
                    ' raises DisplayTraceLog if items exist and then clears them.
                    If Not PromptForSaveFileName(CInt(hwndOwnerHandle), strDlgBoxTitle, strInitialDirectory, strFileFilter, strFullFilePath) Then

                        ' Set the trace flag back to false if Diag file name was not obtained
                        Call Me.StopTrace()
                        GoTo ExitSub

                    End If

                Else

                    ' Set the trace flag back to false if Diag file name was not obtained
                    Call Me.StopTrace()
                    ' Silent mode cannot prompt, so a missing path ends the start here the same
                    ' way a cancelled dialog does.
                    GoTo ExitSub

                End If

            End If

            ' Get the log file path from the prompt
            mstrLogPath = Trim(strFullFilePath)

            ' The chosen path, trimmed of surrounding spaces, is now the target of every later
            ' file append.
            If Not Me.mblnSilentMode Then
                MsgBox("The following log file will be generated:" & vbNewLine & """" & mstrLogPath & """", MsgBoxStyle.Information, "Diagnostics")
            End If

            ' Write column headers, if this is the first time the file is being opened
            If Not mobjHelper.FileExists(mstrLogPath) Then

                ' Write data to the Diag file
                IO.File.AppendAllText(mstrLogPath, mobjAESEncryption.Encrypt("[LineNumber],[Time],[ModuleName],[ProcedureName],[Description]"))

            End If

            ' Write a starting line of equal signs to the file
            strHeaderRuleString = New String("="c, 102)
            ' Column headers are written only when the file did not exist yet, so appending to an
            ' existing log adds just this banner: a blank line, then an encrypted 102-character
            ' rule, the start notice and another rule, each on its own line. InsertDiagHeader runs
            ' next, so its lines land after the banner.
            strHeader = vbNewLine & vbNewLine & mobjAESEncryption.Encrypt(strHeaderRuleString) & vbNewLine & mobjAESEncryption.Encrypt("  -->  START NEW LOG") & vbNewLine & mobjAESEncryption.Encrypt(strHeaderRuleString) & vbNewLine

            ' Write data to the Diag file
            IO.File.AppendAllText(mstrLogPath, strHeader)

            ' Insert the diag header info.
            InsertDiagHeader()

        End If

        ' Raise an event to let client module know that the start trace event occured
        RaiseEvent StartDiagnosticTrace()

' The failure paths jump here and skip StartDiagnosticTrace, so that event marks only a start that
' got past path selection.
ExitSub:

        On Error Resume Next
        Exit Sub

EndSub:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Ends a trace session: switches tracing off, raises StopDiagnosticTrace, offers the log
    ''' through DisplayTraceLog or tells the user it is empty, and by default clears the collection.
    ''' </summary>
    Public Sub StopTrace(Optional ByVal blnClearTraceItems As Boolean = True, Optional ByVal blnDisplayTraceLog As Boolean = True)

        On Error GoTo EndSub

        ' Turned off first, so anything a StopDiagnosticTrace or DisplayTraceLog handler tries to
        ' trace through AddTraceItem is dropped.
        Me.mblnTraceOn = False

        ' Raise an event to let client module know that the stop trace event occured
        RaiseEvent StopDiagnosticTrace()

        If blnDisplayTraceLog Then

            ' The log is offered before Clear so the DisplayTraceLog handler still sees every
            ' item; with no items, a session that is not silent gets a message box instead.
            If mobjTraceItems IsNot Nothing AndAlso
                mobjTraceItems.Count > 0 Then

                ' Raise an event to let client module show the log to user
                RaiseEvent DisplayTraceLog(Me)

            ElseIf Not Me.mblnSilentMode Then

                MsgBox("No entries were added to the log.", MsgBoxStyle.Exclamation, "Results")
            End If
        End If

        ' Check if the collection is to be released
        If blnClearTraceItems Then Me.Clear()

        On Error Resume Next
        Exit Sub

EndSub:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Exports the whole collection to strFullPath, with a header, padded optional columns and each
    ''' entry encrypted through a local CAESEncryption instance rather than mobjAESEncryption.
    ''' CreateText replaces any existing file of that name, and the wait cursor shown during the
    ''' export is restored at CleanUp.
    ''' </summary>
    Public Sub WriteDiagnosticTrace(ByVal strFullPath As String, _
                                    ByVal blnIncludeLineNumber As Boolean, _
                                    ByVal blnIncludeTimeStamp As Boolean, _
                                    ByVal blnIncludeModuleName As Boolean, _
                                    ByVal blnIncludeProcedureName As Boolean)


        Dim strTraceItem As String = String.Empty
        Dim strIndent As String = String.Empty
        Dim intIndent As Integer
        Dim strHeaderRuleString As String = String.Empty
        Dim intMaxLineLen As Integer
        Dim strMaxModuleNameLen As String = String.Empty
        Dim strMaxProcedureNameLen As String = String.Empty
        Dim lngCounter As Integer = 0
        Dim objCursor As System.Windows.Forms.Cursor = Nothing

        ' Set trace item object to nothing
        Dim objTraceItem As CDiagTraceItem = Nothing

        ' Instantiate the AES Encryption object
        Dim objAESEncryption As New FOXEncryption.CAESEncryption

        ' Open a text file for writing
        Dim objStreamWriter As IO.TextWriter

        On Error GoTo EndSub

        If objAESEncryption Is Nothing Then GoTo CleanUp

        ' The current cursor is saved here so CleanUp can restore it on every path.
        objCursor = System.Windows.Forms.Cursor.Current

        ' Ensure that the path obtained from the user is valid
        If Not mobjHelper.IsValidFullPath(strFullPath) Then
            ' An invalid path ends the export with a message box and no file created.
            MsgBox("Path is NOT valid -> [" & strFullPath & "]")
            GoTo CleanUp
        End If

        ' Ensure that the save file has the proper extension
        If Right(strFullPath, 4).ToLower <> ".txt" Then strFullPath &= ".txt"

        ' Open the text file for writing
        objStreamWriter = System.IO.File.CreateText(strFullPath)

        ' By this point a name such as C:\logs\run has become C:\logs\run.txt, while RUN.TXT stays
        ' as it is because the extension check ignores case.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' Insert a line of equal signs to the file
        strHeaderRuleString = New String("="c, 102)
        ' The header repeats the banner layout used by StartTrace but adds the total line count
        ' and ends with the column line.
        Dim strHeader As String = vbNewLine & vbNewLine & objAESEncryption.Encrypt(strHeaderRuleString) &
                    vbNewLine &
                    objAESEncryption.Encrypt("  -->  START NEW LOG -> Total Diagnostic Lines: " & mobjTraceItems.Count) &
                    vbNewLine & objAESEncryption.Encrypt(strHeaderRuleString) & vbNewLine & vbNewLine &
                    objAESEncryption.Encrypt("[LineNumber],[Date],[ModuleName],[ProcedureName],[Description]") &
                    vbNewLine

        objStreamWriter.Write(strHeader)

        ' These maxima become composite-format alignments; a positive width right-aligns, so with
        ' a maximum of 10 the module CDiag is written as five spaces then CDiag, and a maximum of
        ' 0 adds no padding.
        strMaxModuleNameLen = mobjTraceItems.MaxModuleNameLen
        strMaxProcedureNameLen = mobjTraceItems.MaxProcedureNameLen

        lngCounter = 0

        ' Get the max length of the line in the trace collection
        intMaxLineLen = Len(CStr(mobjTraceItems.Count))

        ' Write all the items in the collection
        For lngCounter = 1 To mobjTraceItems.Count

            ' Items are read by index from 1 to Count; a Nothing item is skipped before its
            ' newline is written.
            objTraceItem = mobjTraceItems.Item(lngCounter)

            If objTraceItem Is Nothing Then
                Continue For
            End If

            With objTraceItem

                ' The newline is written unencrypted before each entry, and only the entry text
                ' itself is encrypted.
                strTraceItem = vbNewLine

                ' Write the data to the Log file
                Call objStreamWriter.Write(strTraceItem)

                ' Check if LineNumber is to be included
                If blnIncludeLineNumber Then

                    ' Add line number
                    strTraceItem = String.Format("{0," & intMaxLineLen & "}", .LineNumber) _
                        & ", "
                Else
                    ' Without a line number the entry starts empty, so the remaining columns are
                    ' appended to an empty string.
                    strTraceItem = ""
                End If

                ' Check if Date is to be included
                If blnIncludeTimeStamp Then

                    ' Add time stamp
                    strTraceItem &= String.Format("{0,25}", .TimeStampString) _
                    & ", "
                End If

                ' Check if ModuleName is to be included
                If blnIncludeModuleName Then

                    ' Add module name
                    strTraceItem &= "{" _
                            & String.Format("{0," & strMaxModuleNameLen & "}", .ModuleName) _
                            & "}, "
                End If

                ' Check if ProcedureName is to be included
                If blnIncludeProcedureName Then

                    ' Add procedure name
                    strTraceItem &= "{" _
                            & String.Format("{0," & strMaxProcedureNameLen & "}", .ProcedureName) _
                            & "}, "
                End If

                ' Two spaces of indentation per level, placed inside the brackets before the
                ' detail.
                intIndent = 2 * .IndentLev
                strIndent = New String(" "c, intIndent)
                strTraceItem &= "[" _
                        & strIndent _
                        & .Detail _
                        & "]"
                ' The whole composed entry, all of its columns included, is encrypted as one
                ' string.
                strTraceItem = objAESEncryption.Encrypt(strTraceItem)

                ' Write the data to the Log file
                Call objStreamWriter.Write(strTraceItem)

            End With

        Next

        ' Close the text file
        objStreamWriter.Close()

' Reached on success and on the early exits; Resume Next here keeps the cleanup from failing into
' the handler.
CleanUp:

        On Error Resume Next
        strTraceItem = Nothing
        strIndent = Nothing
        System.Windows.Forms.Cursor.Current = objCursor
        Exit Sub

' An error during the export is written into the file itself as an encrypted line naming the item
' counter and the total, then Resume Next continues with the next statement, so one failing item
' does not end the export.
EndSub:

        ' Insert an error message into the exported trace log
        strTraceItem = vbNewLine & objAESEncryption.Encrypt(System.Reflection.MethodBase.GetCurrentMethod.ToString() & " -> TraceItem " & lngCounter & " of " & mobjTraceItems.Count & " -> Error " & Err.Number & ": '" & Err.Description & "'")
        Call objStreamWriter.Write(strTraceItem)
        Resume Next

    End Sub

    ''' <summary>
    ''' Shows a save dialog and returns True only when the user confirms with a non-empty name,
    ''' which is returned through strReturnedFileName. The optional extension, existence checks and
    ''' initial name let callers adjust the dialog; StartTrace uses only the defaults.
    ''' </summary>
    Private Function PromptForSaveFileName(ByVal intOwnerHandle As Integer, ByVal strDlgBoxTitle As String, ByVal strInitialDirectory As String, ByVal strFileFilter As String, ByRef strReturnedFileName As String, Optional ByVal strGuaranteedFileExt As String = "", Optional ByVal blnCheckFileExists As Boolean = False, Optional ByVal blnCheckPathExists As Boolean = True, Optional ByVal strInitialFileName As String = "") As Boolean

        Dim objSaveFileDialog As System.Windows.Forms.SaveFileDialog = Nothing
        Dim objNativeWindow As System.Windows.Forms.NativeWindow = Nothing
        Dim enmResult As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.None

        On Error GoTo EndFunct

        PromptForSaveFileName = False

        objSaveFileDialog = New System.Windows.Forms.SaveFileDialog

        ' An empty filter falls back to showing all files.
        If strFileFilter = "" Then strFileFilter = "All Files (*.*)|*.*"

        With objSaveFileDialog
            .FileName = strInitialFileName
            .Title = strDlgBoxTitle
            .InitialDirectory = strInitialDirectory
            .Filter = strFileFilter
            .FilterIndex = 1
            .CheckFileExists = blnCheckFileExists
            .CheckPathExists = blnCheckPathExists

            ' Wrapping the raw handle in a NativeWindow lets the dialog open modal to that window;
            ' a handle of 0 shows it without an owner.
            If intOwnerHandle <> 0 Then
                objNativeWindow = New System.Windows.Forms.NativeWindow
                objNativeWindow.AssignHandle(New IntPtr(intOwnerHandle))
                enmResult = .ShowDialog(objNativeWindow)
            Else
                enmResult = .ShowDialog()
            End If

            ' Cancel, or OK with an empty name, leaves the result False and strReturnedFileName
            ' untouched.
            If enmResult = System.Windows.Forms.DialogResult.OK Then
                If .FileName <> "" Then
                    strReturnedFileName = .FileName

                    ' The extension is compared without regard to case and appended only when
                    ' missing, so ".txt" turns "log" into "log.txt" but leaves "LOG.TXT" as it is.
                    If strGuaranteedFileExt <> "" Then
                        If Right(strReturnedFileName, strGuaranteedFileExt.Length).ToLower <> strGuaranteedFileExt.ToLower Then
                            strReturnedFileName &= strGuaranteedFileExt
                        End If
                    End If

                    PromptForSaveFileName = True
                End If
            End If
        End With

        ' ReleaseHandle detaches the wrapper from the owner window before it is dropped, and the
        ' dialog is disposed on every path.
        On Error Resume Next
        If Not objNativeWindow Is Nothing Then objNativeWindow.ReleaseHandle()
        objNativeWindow = Nothing
        objSaveFileDialog.Dispose()
        objSaveFileDialog = Nothing
        Exit Function

EndFunct:

        Call modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Function
#End Region

End Class
