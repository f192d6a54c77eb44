' Shows a fixed-size dialog offering two job types, solo or data, and reports the user's pick
' through JobType and DialogResult. The constructor builds the whole layout from the constants and
' English text. Session must be set after construction: its setter copies the diagnostic and theme
' objects and then runs ApplyTheme, which calls ApplyLang. ApplyLang swaps in localized text and
' re-measures both descriptions through GetSoloDetailsRec and GetDataDetailsRec. The setter then
' calls InitFormLayout, which adds the Help/Cancel button bar and displays the form. A click on
' any part of either panel stores that type, sets OK and hides the form, while Cancel sets Cancel
' and closes it.
Imports FOXDiag
Imports FOXEnum

Public Class frmJobType
    '============================================================================
    ' Name   : frmJobType
    ' Purpose: Display Job Type
    '
    '
    '
    ' Parameters:
    '   Name                            In/Out      Description
    '   None
    '
    ' Global Variable (GLOBALS):
    '   Name                            In/Out      Description
    '   None
    '
    ' Local Variables (WORKING):
    '   Name                            Description
    '
    ' Returns:
    '============================================================================

#Region "Constants"

    ' Layout constants
    Private Const mintTOPCONTROL_SPACING As Integer = 70
    ''' <summary>
    ''' Used both as the vertical gap above each icon and between icon and title inside a panel, and
    ''' as the horizontal gap between the two panels.
    ''' </summary>
    Private Const mintCENTERCONTROL_SPACING As Integer = 20
    ''' <summary>
    ''' Left edge of the solo panel; with the data panel's 20 px gap, the two panels sit close to
    ''' centred in the 929 px client width.
    ''' </summary>
    Private Const mintSIDECONTROL_SPACING As Integer = 220
    Private Const mintHEADER_SPACING As Integer = 20
    ''' <summary>
    ''' Margin taken from each side of a panel when capping how wide a description may grow, so the
    ''' usable width is panel width minus 14.
    ''' </summary>
    Private Const mintLABEL_SPACING As Integer = 7

    'Description label minimum size
    Private Const mintMinSizeFWidth As Integer = 115
    ''' <summary>
    ''' Starting box for the first description measurement only; once the box has grown, its height
    ''' restarts from the local value 46 in the measuring functions.
    ''' </summary>
    Private Const mintMinSizeFHeight As Integer = 50
#End Region

#Region "Class Level Variables"

    ' Session object
    Private mobjSession As FOXSession.CMgrSession = Nothing

    ' Dignostic Object
    Private mobjDiag As FOXDiag.CDiag = Nothing

    ' Local copy from session
    Private mobjMainImageList As ImageList = Nothing

    ' Theme colours
    Private mobjTheme As FOXThemes.CTheme = Nothing

    ' Form Controls
    Private WithEvents mobjFormLayoutEngine As FOXControls.CFormLayoutEngine = Nothing

#End Region

#Region "Enums"

#End Region

#Region "Properties"

    ''' <summary>
    ''' Write-only because the form reads from the session but never hands it back. Setting it
    ''' drives theming, localization and the button bar, so it must be assigned once the form is
    ''' constructed and before it is shown.
    ''' </summary>
    Public WriteOnly Property Session() As FOXSession.CMgrSession
        Set(ByVal objSession As FOXSession.CMgrSession)
            On Error GoTo ErrorHandler ' #ErrorHandler#
            mobjSession = objSession
            ' With no session the diagnostic and theme objects stay Nothing and none of the later
            ' steps run, so the form keeps the constructor's English text and gets no button bar.
            If mobjSession Is Nothing Then Exit Property

            With mobjSession
                'Get local copy of diagnostic object
                mobjDiag = .Diag
                ' Grab the theme colors
                mobjTheme = .Theme
                mobjMainImageList = .MainImageList
            End With
            ' Set the control core
            mobjFormLayoutEngine.ControlCore = mobjSession

            ' Apply theme colors
            ApplyTheme()

            ' Set layout
            InitFormLayout()

            ' Switches off the jump to ErrorHandler before leaving, so nothing on the exit path
            ' can fall back into the handler; every method in this form uses the same pattern.
            On Error Resume Next ' #ErrorHandler#
            Exit Property
ErrorHandler:
            Dim intErrNumber As Integer = Err.Number
            Dim strErrDescription As String = Err.Description
            ' The number and description are copied first, because MyPrintErr receives them as
            ' values. Resume Next then carries on with the statement after the failing one, so one
            ' failed step does not stop the later steps.
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
            Resume Next
        End Set
    End Property

    'JobType Property
    Private mvenmJobType As genmMgrJobType = Nothing
    ''' <summary>
    ''' Stays at the enum's default value until HandleJobTypeSelection stores a pick. Callers should
    ''' read it only after the dialog returns OK.
    ''' </summary>
    Public Property JobType() As genmMgrJobType
        Get
            JobType = mvenmJobType
        End Get
        Set(ByVal Value As genmMgrJobType)
            mvenmJobType = Value
        End Set
    End Property


#End Region

#Region "Methods"

    ' *** Constructor ***
    Public Sub New()

        ' This call is required by the designer.
        On Error GoTo ErrorHandler ' #ErrorHandler#
        InitializeComponent()

        'error handler variables
        Dim intErrNumber As Integer
        Dim strErrDescription As String

        ' Layout Primitives
        Dim intTopPanelTop As Integer = 0
        ' All layout values below are worked out once here from the fixed client size. The Resize
        ' handler does not recompute them.
        Dim intPanelHeight As Integer = 0
        Dim intClientWidth As Integer = 0
        Dim intClientHeight As Integer = 0
        Dim intMaxPanelWidth As Integer = 0

        'label variables
        Dim intTopLblTop As Integer = 0

        Dim rectTarget As New Rectangle

        'set form properties
        With Me
            ' Placeholder text; ApplyLang replaces it with the localized title once a session with
            ' a theme is set.
            .Text = "Add job"
            .MaximizeBox = False
            .MinimizeBox = False
            .ShowInTaskbar = False
            .StartPosition = FormStartPosition.CenterParent
            ' A fixed border with no maximize or minimize box keeps the client size at the value
            ' set below, which the one-time layout depends on.
            .FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog

            'set size of form
            .ClientSize = New Size(929, 679)

            .ShowIcon = False
        End With
        'get client area
        With Me
            ' Read back after setting ClientSize so all later arithmetic works from the actual
            ' client area.
            intClientWidth = .ClientSize.Width
            intClientHeight = .ClientSize.Height
        End With

        ' Create new control layout engine
        mobjFormLayoutEngine = New FOXControls.CFormLayoutEngine

        'set size of the job panels
        intMaxPanelWidth = CInt((intClientWidth - 460) / 2)
        ' Panel width: for the 929 x 679 client, (929 - 460) / 2 = 234.5, which CInt rounds to
        ' 234. The solo panel then spans 220 to 454 and the data panel 474 to 708. Panel height
        ' subtracts 280 plus the header and help label heights from the client height.
        intPanelHeight = intClientHeight - 280 - lblHeader.Height - lblHelp.Height
        ' The header sits 70 px below the top edge.
        intTopPanelTop += mintTOPCONTROL_SPACING

        'Header
        With lblHeader
            .AutoSize = True
            .Text = "Choose the type of Job to Add:"
            ' Centred using the label's width at this moment; ApplyLang centres it again after the
            ' text changes, because AutoSize changes the width.
            .Location = New System.Drawing.Point(CInt((Me.ClientSize.Width - .Width) / 2), intTopPanelTop)
            .Font = New Font("Segoe UI", 18)
        End With

        ' Both panels start 70 px below the header's bottom edge.
        intTopPanelTop = intTopPanelTop + lblHeader.Height + mintTOPCONTROL_SPACING

        'set spacing text location and size
        With pnlSoloJob
            .Cursor = Cursors.Hand
            .SetBounds(mintSIDECONTROL_SPACING, intTopPanelTop, intMaxPanelWidth, intPanelHeight)
        End With

        With pnlDataJob
            .Cursor = Cursors.Hand
            ' Placed 20 px to the right of the solo panel's right edge, sharing its top, width and
            ' height.
            .SetBounds(pnlSoloJob.Left + pnlSoloJob.Width + mintCENTERCONTROL_SPACING, intTopPanelTop, intMaxPanelWidth, intPanelHeight)
        End With

        With pnlIconSoloJob
            .Cursor = Cursors.Hand
            .BackColor = Color.Transparent
            .BackgroundImage = My.Resources.JOBTYPE_SOLOJOB
            ' Sizing the panel to its background image shows the icon at its natural size with no
            ' stretching.
            .Size = .BackgroundImage.Size
            ' Centred horizontally within its parent's client width, 20 px below the parent's top.
            .Location = New Point(CInt((.Parent.ClientSize.Width - .BackgroundImage.Width) / 2), mintCENTERCONTROL_SPACING)
        End With

        With pnlIconDataJob
            .Cursor = Cursors.Hand
            .BackColor = Color.Transparent
            .BackgroundImage = My.Resources.JOBTYPE_DATAJOB
            .Size = .BackgroundImage.Size
            .Location = New Point(CInt((.Parent.ClientSize.Width - .BackgroundImage.Width) / 2), mintCENTERCONTROL_SPACING)
        End With

        ' Both title labels use the solo icon's height here, so the two titles share one top line.
        intTopLblTop = mintCENTERCONTROL_SPACING + pnlIconSoloJob.Height + mintCENTERCONTROL_SPACING

        With lblSoloJob
            .Cursor = Cursors.Hand
            .Text = "Solo job"
            .AutoSize = True
            .BackColor = Color.Transparent
            ' Centred inside its panel rather than the form, because the label's location is
            ' relative to its parent panel.
            .Location = New Point(CInt((pnlSoloJob.ClientSize.Width - .Width) / 2), intTopLblTop)
            .Font = New Font("Segoe UI", 18)
        End With

        With lblDataJob
            .Cursor = Cursors.Hand
            .Text = "Data job"
            .AutoSize = True
            .BackColor = Color.Transparent
            .Location = New Point(CInt((pnlDataJob.ClientSize.Width - .Width) / 2), intTopLblTop)
            .Font = New Font("Segoe UI", 18)
        End With

        With lblSoloJobDescription
            .Cursor = Cursors.Hand
            .AutoEllipsis = False
            .AutoSize = False
            .Text = "Job is worked by a single bot"
            .BackColor = Color.Transparent
            .Font = New Font("Segoe UI", 12)

            ' The font has to be set before this call, since the measuring function sizes the text
            ' with the label's current font.
            rectTarget = GetSoloDetailsRec("Job is worked by a single bot")
            .SetBounds(rectTarget.X, rectTarget.Y, rectTarget.Width, rectTarget.Height)
        End With

        With lblDataJobDescription
            .Cursor = Cursors.Hand
            .AutoEllipsis = False
            .AutoSize = False
            .Text = "Data is divided and worked by many bots"
            .BackColor = Color.Transparent
            .Font = New Font("Segoe UI", 12)

            ' Same sizing rule as the solo description, measured against the data panel.
            rectTarget = GetDataDetailsRec("Data is divided and worked by many bots")
            .SetBounds(rectTarget.X, rectTarget.Y, rectTarget.Width, rectTarget.Height)
        End With

        ' The help link sits 54 px below the panels' bottom edge (70 less 16).
        intTopLblTop = pnlSoloJob.Bottom + mintTOPCONTROL_SPACING - 16
        'Helpers
        With lblHelp
            .Cursor = Cursors.Hand
            .AutoSize = True
            .Font = New Font("Segoe UI", 12, FontStyle.Underline)
            .Text = "Help me choose"
            .Location = New System.Drawing.Point(CInt((Me.ClientSize.Width - .Width) / 2), intTopLblTop)

        End With

        On Error Resume Next ' #ErrorHandler#
        Exit Sub

ErrorHandler:
        intErrNumber = Err.Number
        strErrDescription = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next

    End Sub


    ' *** Form Methods ***
    Private Sub frmJobType_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        On Error GoTo ErrorHandler ' #ErrorHandler#

        StartPosition = FormStartPosition.CenterParent

        On Error Resume Next ' #ErrorHandler#
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next


    End Sub

    ''' <summary>
    ''' Performs no layout; positions stay as the constructor and ApplyLang set them, which the
    ''' fixed dialog border allows.
    ''' </summary>
    Private Sub frmJobType_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
        On Error GoTo ErrorHandler ' #ErrorHandler#

        On Error Resume Next ' #ErrorHandler#
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next


    End Sub

    ' *** Private Methods ***
    Private Sub ApplyLang()
        'labels
        Dim rectTarget As New Rectangle

        On Error GoTo ErrorHandler ' #ErrorHandler#
        ' Without a session the English constructor text stays in place.
        If Not mobjSession Is Nothing Then
            With mobjSession
                ' Each string is looked up by key in the default language.
                Me.Text = .Lang("FORM_JOBTYPE_TITLEBAR_TEXT", genmLanguage.LANG_DEFAULT)
                With lblHeader
                    .Text = mobjSession.Lang("FORM_JOBTYPE_HEADER", genmLanguage.LANG_DEFAULT)
                    ' Setting new text on an AutoSize label changes its width, so the label is
                    ' centred again on the form.
                    .Left = CInt((Me.ClientSize.Width - .Width) / 2)
                End With

                With lblDataJob
                    .Text = mobjSession.Lang("FORM_JOBTYPE_DATA_LABEL", genmLanguage.LANG_DEFAULT)
                    ' Only Left is recomputed; Top keeps the constructor's shared title row.
                    .Left = CInt((pnlDataJob.ClientSize.Width - .Width) / 2)
                End With

                With lblSoloJob
                    .Text = mobjSession.Lang("FORM_JOBTYPE_SOLO_LABEL", genmLanguage.LANG_DEFAULT)
                    .Left = CInt((pnlSoloJob.ClientSize.Width - .Width) / 2)
                End With

                With lblSoloJobDescription
                    .Text = mobjSession.Lang("FORM_JOBTYPE_SOLO_DESCRIPTION", genmLanguage.LANG_DEFAULT)
                    ' The localized text can differ in length, so its bounds are measured again
                    ' rather than reusing the constructor's.
                    rectTarget = GetSoloDetailsRec(.Text)
                    .SetBounds(rectTarget.X, rectTarget.Y, rectTarget.Width, rectTarget.Height)
                End With

                With lblDataJobDescription
                    .Text = mobjSession.Lang("FORM_JOBTYPE_DATA_DESCRIPTION", genmLanguage.LANG_DEFAULT)
                    rectTarget = GetDataDetailsRec(.Text)
                    .SetBounds(rectTarget.X, rectTarget.Y, rectTarget.Width, rectTarget.Height)
                End With

                lblHelp.Text = .Lang("FORM_JOBTYPE_HELP", genmLanguage.LANG_DEFAULT)

            End With
        End If
        On Error Resume Next ' #ErrorHandler#
        rectTarget = Nothing
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub

    Private Sub ApplyTheme()
        On Error GoTo ErrorHandler ' #ErrorHandler#

        ' Returning here also skips ApplyLang, so without a theme the form shows neither theme
        ' colours nor localized text.
        If mobjTheme Is Nothing Then Exit Sub

        ' Form back colour
        Me.BackColor = mobjTheme.SecondaryHeaderBackcolor

        ' Labels
        lblHeader.ForeColor = mobjTheme.AboutBoxPrimaryForecolor

        ' Panels
        pnlSoloJob.BackColor = mobjTheme.PrimaryHeaderBackcolor
        pnlDataJob.BackColor = mobjTheme.PrimaryHeaderBackcolor
        lblSoloJob.ForeColor = mobjTheme.AboutBoxPrimaryForecolor
        lblDataJob.ForeColor = mobjTheme.AboutBoxPrimaryForecolor
        lblSoloJobDescription.ForeColor = mobjTheme.AboutBoxSecondaryForecolor
        lblDataJobDescription.ForeColor = mobjTheme.AboutBoxSecondaryForecolor

        lblHelp.ForeColor = mobjTheme.AboutBoxPrimaryForecolor

        ' Localization runs only after theming, and only when a theme exists.
        ApplyLang()

        On Error Resume Next ' #ErrorHandler#
        Exit Sub
ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next

    End Sub

    ''' <summary>
    ''' Returns bounds for the solo description that hold its text inside the space below the solo
    ''' title. Starting from a 115 x 50 box, the text is measured again and again. The box widens by
    ''' one "W" width up to the panel width less 14. Then it returns to width 115 and gains one
    ''' text-line height, up to the remaining panel height. Example: with a 15 px W, a 22 px line
    ''' and a 234 px panel, widths go 115, 130 ... 220. The next step, 235, exceeds 220, so the box
    ''' becomes 115 x 68. If the panel or label is Nothing, an empty rectangle is returned.
    ''' </summary>
    Private Function GetSoloDetailsRec(ByVal strDisplayedText As String) As Rectangle
        'variables to pass to measure string function
        Dim intCharSize As Integer = 0
        Dim intNewSize As Integer = 0
        Dim sizeF As New SizeF
        Dim strTest As String = "W"

        'declare the size of the font
        Dim intFontHeight As Integer = 0
        Dim intWLength As Integer = 0

        Dim intMaxHeight As Integer = 0
        Dim intMaxWidth As Integer = 0

        Dim rectReturn As New Rectangle
        ' A graphics object from the form itself, so measurements use the form's display settings;
        ' it is disposed on the exit path.
        Dim grafContext As Graphics = Me.CreateGraphics

        Dim gszFontSize As New SizeF

        'get starting width and height
        Dim intMinWidth As Integer = mintMinSizeFWidth
        Dim intMinHeight As Integer = 46

        Dim gobjStringFormat As New StringFormat

        Dim intTestSize As Integer = 0
        Dim blnTestComplete As Boolean

        blnTestComplete = False
        Dim intTextCenterPos As Integer = 0

        On Error GoTo ErrorHandler ' #ErrorHandler#
        'error handler variables
        Dim intErrNumber As Integer
        Dim strErrDescription As String

        If Not pnlSoloJob Is Nothing AndAlso Not lblSoloJobDescription Is Nothing Then
            ' Trimming first means the fit check below compares against the trimmed length, so
            ' leading and trailing spaces never force a bigger box.
            strDisplayedText = strDisplayedText.Trim()

            'get the size of the label
            intMaxHeight = pnlSoloJob.ClientSize.Height - mintCENTERCONTROL_SPACING - pnlIconSoloJob.Height - mintCENTERCONTROL_SPACING - lblSoloJob.Height
            ' The vertical limit is the panel height left after the top gap, the icon, the second
            ' gap and the title.
            intMaxWidth = pnlSoloJob.ClientSize.Width - (2 * mintLABEL_SPACING)

            'get the size of the string
            intTestSize = strDisplayedText.Length
            With grafContext
                'get size of W in pixels
                gszFontSize = .MeasureString(strTest, lblSoloJobDescription.Font)
                ' The width of one "W" is the step by which the box widens.
                intWLength = CInt(gszFontSize.Width)
            End With

            With grafContext
                'get height of font
                gszFontSize = .MeasureString(strDisplayedText, lblSoloJobDescription.Font)
                ' The height of the unconstrained measurement is the step by which the box grows
                ' taller; it is one line tall when the text has no line breaks.
                intFontHeight = CInt(gszFontSize.Height)
            End With

            'set string format
            gobjStringFormat.Alignment = StringAlignment.Center
            gobjStringFormat.Trimming = StringTrimming.None
            ' The measuring layout is centred with no trimming, and trailing spaces count toward
            ' width.
            gobjStringFormat.FormatFlags = StringFormatFlags.MeasureTrailingSpaces

            'create Size F for the first measurement
            sizeF = New SizeF(mintMinSizeFWidth, mintMinSizeFHeight)

            'test string size. Increase control size each loop.
            Do While blnTestComplete = False
                'test string
                With grafContext
                    ' This overload reports how many characters fit in the box and how many lines
                    ' they fill; the loop uses both values.
                    gszFontSize = .MeasureString(strDisplayedText, lblSoloJobDescription.Font, sizeF, gobjStringFormat, intCharSize, intNewSize)
                End With

                'check if string is at the size
                If intCharSize = intTestSize AndAlso intNewSize * intFontHeight <= sizeF.Height Then
                    'complete test
                    blnTestComplete = True

                    'increase width
                ElseIf intMinWidth + intWLength <= intMaxWidth Then
                    intMinWidth = intMinWidth + intWLength
                    sizeF = New SizeF(CSng(intMinWidth), CSng(intMinHeight))

                    'increase height
                ElseIf intMinHeight + intFontHeight <= intMaxHeight Then
                    intMinWidth = mintMinSizeFWidth
                    intMinHeight = intMinHeight + intFontHeight
                    sizeF = New SizeF(CSng(intMinWidth), CSng(intMinHeight))
                    'get full control size
                Else
                    'complete test
                    blnTestComplete = True
                End If
            Loop
            ' Top edge: 20 + icon height + 20 + title height, plus half the space left over, so
            ' the text is centred vertically in the area below the title.
            intTextCenterPos = mintCENTERCONTROL_SPACING + pnlIconSoloJob.Height + mintCENTERCONTROL_SPACING + lblSoloJob.Height + CInt((intMaxHeight - gszFontSize.Height) / 2)

            'set size and location of control
            rectReturn = New Rectangle(CInt((pnlSoloJob.Width - gszFontSize.Width) / 2), intTextCenterPos, CInt(gszFontSize.Width), CInt(gszFontSize.Height))
            ' The left edge centres the measured text width within the panel's width.
            GetSoloDetailsRec = rectReturn
        End If
        On Error Resume Next ' #ErrorHandler#
        ' Because the error handler resumes rather than exiting, these disposals still run after a
        ' failed measurement.
        gobjStringFormat.Dispose()
        grafContext.Dispose()
        grafContext = Nothing
        Exit Function

ErrorHandler:
        intErrNumber = Err.Number
        strErrDescription = Err.Description
        ' Errors go to the diagnostic trace as well when tracing is on, then through the same
        ' MyPrintErr reporting as elsewhere.
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.TRC_EXCL_COLOR, -1)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Function

    ''' <summary>
    ''' Same box-growing measurement as GetSoloDetailsRec, run against the data panel, icon, title
    ''' and description. Keep the two functions in step when changing the sizing rules.
    ''' </summary>
    Private Function GetDataDetailsRec(ByVal strDisplayedText As String) As Rectangle
        'variables to pass to measure string function
        Dim intCharSize As Integer = 0
        Dim intNewSize As Integer = 0
        Dim sizeF As New SizeF
        Dim strTest As String = "W"

        'declare the size of the font
        Dim intFontHeight As Integer = 0
        Dim intWLength As Integer = 0

        Dim intMaxHeight As Integer = 0
        Dim intMaxWidth As Integer = 0

        Dim rectReturn As New Rectangle
        Dim grafContext As Graphics = Me.CreateGraphics

        Dim gszFontSize As New SizeF

        'get starting width and height
        Dim intMinWidth As Integer = mintMinSizeFWidth
        Dim intMinHeight As Integer = 46

        Dim gobjStringFormat As New StringFormat

        Dim intTestSize As Integer = 0
        Dim blnTestComplete As Boolean

        blnTestComplete = False
        Dim intTextCenterPos As Integer = 0

        On Error GoTo ErrorHandler ' #ErrorHandler#
        'error handler variables
        Dim intErrNumber As Integer
        Dim strErrDescription As String

        If Not pnlDataJob Is Nothing AndAlso Not lblDataJobDescription Is Nothing Then
            strDisplayedText = strDisplayedText.Trim()

            'get the size of the label
            intMaxHeight = pnlDataJob.ClientSize.Height - mintCENTERCONTROL_SPACING - pnlIconDataJob.Height - mintCENTERCONTROL_SPACING - lblDataJob.Height
            ' Usable description width inside the data panel, panel width less 14.
            intMaxWidth = pnlDataJob.ClientSize.Width - (2 * mintLABEL_SPACING)

            'get the size of the string
            intTestSize = strDisplayedText.Length
            With grafContext
                'get size of W in pixels
                gszFontSize = .MeasureString(strTest, lblDataJobDescription.Font)
                intWLength = CInt(gszFontSize.Width)
            End With

            With grafContext
                'get height of font
                gszFontSize = .MeasureString(strDisplayedText, lblDataJobDescription.Font)
                intFontHeight = CInt(gszFontSize.Height)
            End With

            'set string format
            gobjStringFormat.Alignment = StringAlignment.Center
            gobjStringFormat.Trimming = StringTrimming.None
            gobjStringFormat.FormatFlags = StringFormatFlags.MeasureTrailingSpaces

            'create Size F for the first measurement
            sizeF = New SizeF(mintMinSizeFWidth, mintMinSizeFHeight)

            'test string size. Increase control size each loop.
            Do While blnTestComplete = False
                'test string
                With grafContext
                    gszFontSize = .MeasureString(strDisplayedText, lblDataJobDescription.Font, sizeF, gobjStringFormat, intCharSize, intNewSize)
                End With

                'check if string is at the size
                If intCharSize = intTestSize AndAlso intNewSize * intFontHeight <= sizeF.Height Then
                    'complete test
                    blnTestComplete = True

                    'increase width
                ElseIf intMinWidth + intWLength <= intMaxWidth Then
                    intMinWidth = intMinWidth + intWLength
                    sizeF = New SizeF(CSng(intMinWidth), CSng(intMinHeight))

                    'increase height
                ElseIf intMinHeight + intFontHeight <= intMaxHeight Then
                    intMinWidth = mintMinSizeFWidth
                    intMinHeight = intMinHeight + intFontHeight
                    sizeF = New SizeF(CSng(intMinWidth), CSng(intMinHeight))
                    'get full control size
                Else
                    'complete test
                    blnTestComplete = True
                End If
            Loop
            ' Vertical centring in the data panel below its title, matching the solo calculation.
            intTextCenterPos = mintCENTERCONTROL_SPACING + pnlIconDataJob.Height + mintCENTERCONTROL_SPACING + lblDataJob.Height + CInt((intMaxHeight - gszFontSize.Height) / 2)
            rectReturn = New Rectangle(CInt((pnlDataJob.Width - gszFontSize.Width) / 2), intTextCenterPos, CInt(gszFontSize.Width), CInt(gszFontSize.Height))
            GetDataDetailsRec = rectReturn

        End If
        On Error Resume Next ' #ErrorHandler#
        gobjStringFormat.Dispose()
        grafContext.Dispose()
        grafContext = Nothing
        Exit Function

ErrorHandler:
        intErrNumber = Err.Number
        strErrDescription = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.TRC_EXCL_COLOR, -1)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Function

    Private Sub HandleCancelClicked()
        On Error GoTo ErrorHandler ' #ErrorHandler#
        ' The Cancel result is set before closing so the caller can tell a cancel from a
        ' selection.
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
        On Error Resume Next ' #ErrorHandler#
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Depends on Session having been set; if it is Nothing, the call fails and the error handler
    ''' logs it, and the form stays open.
    ''' </summary>
    Private Sub HandleHelpClicked()
        Dim strHelpDoc As String = String.Empty

        On Error GoTo ErrorHandler ' #ErrorHandler#
        ' Show the help
        mobjSession.ShowHelp("FoxHub\Using_FoxHub.htm")

        On Error Resume Next ' #ErrorHandler#
        Exit Sub
ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next

    End Sub

    ''' <summary>
    ''' Shared by every clickable part of both panels. The value is stored before the result is set,
    ''' so JobType is valid as soon as the dialog returns OK.
    ''' </summary>
    Private Sub HandleJobTypeSelection(ByVal venmJobType As genmMgrJobType)
        On Error GoTo ErrorHandler ' #ErrorHandler#
        mvenmJobType = venmJobType
        DialogResult = Windows.Forms.DialogResult.OK
        ' Hidden rather than closed, which ends the modal display while the form instance, and
        ' with it JobType, stays readable by the caller.
        Me.Hide()

        On Error Resume Next ' #ErrorHandler#
        Exit Sub
ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Runs only from the Session setter, after the theme and text are applied. The layout engine
    ''' is created in the constructor, so the check covers only a failed construction.
    ''' </summary>
    Private Sub InitFormLayout()
        On Error GoTo ErrorHandler ' #ErrorHandler#
        If mobjFormLayoutEngine Is Nothing Then Exit Sub
        With mobjFormLayoutEngine
            ' Setup and display the loader
            .AddBottomButtonBar(FOXControls.CFormLayoutEngine.menmButtonBarButtonCombo.Msg_Help_Cancel_Btns, True)
            ' Display is given the form itself, and only after the button bar is added.
            .Display(Me)
        End With

        On Error Resume Next ' #ErrorHandler#
        Exit Sub
ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.TRC_EXCL_COLOR, -1)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub

    Private Sub lblHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblHelp.Click
        On Error GoTo ErrorHandler ' #ErrorHandler#

        ' The help link and the bar's Help button both lead to the same help page.
        HandleHelpClicked()

        On Error Resume Next ' #ErrorHandler#
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next

    End Sub

    ''' <summary>
    ''' The panel, its icon, its title and its description each select the same type, so a click
    ''' anywhere on a panel counts, matching the hand cursor set on all of them.
    ''' </summary>
    Private Sub lblSoloJob_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblSoloJob.Click
        On Error GoTo ErrorHandler ' #ErrorHandler#

        HandleJobTypeSelection(genmMgrJobType.SOLO_JOB)
        On Error Resume Next ' #ErrorHandler#
        Exit Sub
ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Despite the generic name, this handles only the solo description and selects the solo type.
    ''' </summary>
    Private Sub lblJobTypeDescription_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblSoloJobDescription.Click
        On Error GoTo ErrorHandler ' #ErrorHandler#

        HandleJobTypeSelection(genmMgrJobType.SOLO_JOB)
        On Error Resume Next ' #ErrorHandler#
        Exit Sub
ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub

    Private Sub lblDataJob_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblDataJob.Click
        On Error GoTo ErrorHandler ' #ErrorHandler#

        HandleJobTypeSelection(genmMgrJobType.DATA_JOB)
        On Error Resume Next ' #ErrorHandler#
        Exit Sub
ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Selects the data type, like the other data-panel surfaces.
    ''' </summary>
    Private Sub lblDataJobDescription_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblDataJobDescription.Click
        On Error GoTo ErrorHandler ' #ErrorHandler#

        HandleJobTypeSelection(genmMgrJobType.DATA_JOB)
        On Error Resume Next ' #ErrorHandler#
        Exit Sub
ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Clicks on the panel background outside its child controls.
    ''' </summary>
    Private Sub pnlSoloJob_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pnlSoloJob.Click
        On Error GoTo ErrorHandler ' #ErrorHandler#

        HandleJobTypeSelection(genmMgrJobType.SOLO_JOB)
        On Error Resume Next ' #ErrorHandler#
        Exit Sub
ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub

    Private Sub pnlDataJob_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pnlDataJob.Click
        On Error GoTo ErrorHandler ' #ErrorHandler#

        HandleJobTypeSelection(genmMgrJobType.DATA_JOB)
        On Error Resume Next ' #ErrorHandler#
        Exit Sub
ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' The icon is a child control, so clicks on it need their own handler to select the solo type.
    ''' </summary>
    Private Sub pnlIconSoloJob_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pnlIconSoloJob.Click
        On Error GoTo ErrorHandler ' #ErrorHandler#
        HandleJobTypeSelection(genmMgrJobType.SOLO_JOB)

        On Error Resume Next ' #ErrorHandler#
        Exit Sub
ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Icon click for the data panel, selecting the data type.
    ''' </summary>
    Private Sub pnlIconDataJob_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pnlIconDataJob.Click
        On Error GoTo ErrorHandler ' #ErrorHandler#
        HandleJobTypeSelection(genmMgrJobType.DATA_JOB)
        On Error Resume Next ' #ErrorHandler#
        Exit Sub
ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub
#End Region

#Region "Event implementations"

    ' Layout engine button bar clicked
    Public Overridable Sub mobjFormLayoutEngine_ButtonBarButtonClick(ByVal venmButton As FOXControls.CFormLayoutEngine.menmButtonBarButton, ByVal rectItemLoc As System.Drawing.Rectangle) Handles mobjFormLayoutEngine.ButtonBarButtonClick
        ' Overridable, so a derived form can change how the bar's buttons respond.
        On Error GoTo ErrorHandler ' #ErrorHandler#
        ' What button was clicked on?
        Select Case venmButton
            ' Any button other than these two is ignored, so the form stays open.
            Case FOXControls.CFormLayoutEngine.menmButtonBarButton.Button1 ' Help button
                HandleHelpClicked()
            Case FOXControls.CFormLayoutEngine.menmButtonBarButton.Button3 ' Cancel button
                HandleCancelClicked()
        End Select
        On Error Resume Next ' #ErrorHandler#
        Exit Sub
ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        ' Traced only when a diagnostic object exists with tracing on; MyPrintErr reports the
        ' error either way.
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.TRC_EXCL_COLOR, -1)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub

#End Region


End Class
