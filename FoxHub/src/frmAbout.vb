Imports FOXEnum
Imports FOXSession
Imports FOXDiag
Imports FOXThemes
Imports ValleMex

Public Class frmAbout

#Region "Class Variables"

    ''' <summary>
    ''' Number of version-label clicks needed before CountVersionClick enables diagnostic tools; it
    ''' is held in a field rather than a constant, and nothing in this class changes it.
    ''' </summary>
    Private mintVERSION_CLICK_COUNT As Integer = 5

    Private mobjControlCore As IControlCore = Nothing
    Private mobjDiag As CDiag = Nothing
    Private mobjMainImageList As ImageList = Nothing
    Private mobjTheme As CTheme = Nothing

    Private mstrEditionName As String = String.Empty
    Private mblnFoxBot As Boolean = False
    Private mintSessionID As Integer

    ''' <summary>
    ''' Running total of clicks and double-clicks on the version label; it is never reset, so it
    ''' keeps growing after the threshold is passed.
    ''' </summary>
    Private mintVersionClickCount As Integer = 0

#End Region

#Region "Class Methods"

    Public Sub New()
        ' Every method here follows the same pattern. An error jumps to ErrorHandler, which passes
        ' the method, error number and description to MyPrintErr and then resumes at the next
        ' statement, so one failed layout step doesn't skip the rest.
        On Error GoTo ErrorHandler

        InitializeComponent()

        Text = "About"                                                              'Window title

        'Handle sizing and positioning
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        ClientSize = New Size(525, 570)

        'Handle return/escape keys
        AcceptButton = btnOK
        ' Enter and Escape both route to btnOK, whose Click handler closes the form.
        CancelButton = btnOK

        'pnlButtons
        With pnlButtons
            .TabStop = False
            .Height = btnOK.StandardHeight
        End With

        'btnOK
        With btnOK
            .UseAcceptButtonColors = True
            .Text = "OK"
            ' Places the button 83 pixels in from the right edge of the button panel, using the
            ' panel's width at construction time.
            .SetBounds(pnlButtons.Width - 83, 0, .StandardWidth, .StandardHeight)
        End With

        'pnlLogo
        With pnlLogo
            .TabStop = False
            .BackgroundImageLayout = ImageLayout.None
        End With

        'lblEdition
        With lblEdition
            .AutoSize = True
            .Font = New Font("Segoe UI", 11, FontStyle.Regular)
            ' This centring formula is used throughout. For the 525-wide client area and a
            ' 125-wide label, Left = (525 - 125) / 2 = 200. An odd difference such as 399 gives
            ' 199.5, which CInt rounds to the even 200. The label has no text yet, so EditionName
            ' centres it again once text arrives.
            .Left = CInt((ClientSize.Width - .Width) / 2)
            ' Label tops chain downward from the logo panel's bounds as they stand now;
            ' FoxtrotLogo later moves and resizes the panel but leaves these tops where they are.
            .Top = pnlLogo.Bottom + 17
        End With

        'lblVersion
        With lblVersion
            .AutoSize = True
            .Font = New Font("Segoe UI", 11, FontStyle.Regular)
            .Left = CInt((ClientSize.Width - .Width) / 2)
            ' With AutoSize on, lblEdition's height here is the height for its current text and
            ' font.
            .Top = lblEdition.Top + lblEdition.Height + 9

        End With

        'lblSessionID
        With lblSessionID
            .AutoSize = True
            .Font = New Font("Segoe UI", 10, FontStyle.Regular)
            .Left = CInt((ClientSize.Width - .Width) / 2)
            .Top = lblVersion.Top + lblVersion.Height + 9
        End With

        'lblTechnicalSupport
        With lblTechnicalSupport
            .AutoSize = True
            .Text = "Technical Support:"
            .Font = New Font("Segoe UI", 11, FontStyle.Regular)
            .Left = CInt((ClientSize.Width - .Width) / 2)
            .Top = 275
        End With

        'lblPhone
        With lblPhone
            .AutoSize = True
            .Text = "1-800-555-0199"
            .Font = New Font("Segoe UI", 11, FontStyle.Regular)
            .Left = CInt((ClientSize.Width - .Width) / 2)
            .Top = lblTechnicalSupport.Top + lblTechnicalSupport.Height + 9
        End With

        'lblEmail
        With lblEmail
            .AutoSize = True
            .Text = "support@vendor.example"
            .Font = New Font("Segoe UI", 11, FontStyle.Regular)
            .Left = CInt((ClientSize.Width - .Width) / 2)
            .Top = lblPhone.Top + lblPhone.Height + 9
        End With

        'lblWebsite
        With lblWebsite
            .AutoSize = True
            .Text = "www.vendor.example/support"
            .Font = New Font("Segoe UI", 11, FontStyle.Regular)
            .Left = CInt((ClientSize.Width - .Width) / 2)
            .Top = lblEmail.Top + lblEmail.Height + 9
        End With

        'lblOCRCopyright
        With lblOCRCopyright
            .AutoSize = True
            .TextAlign = ContentAlignment.MiddleCenter
            ' The end of the year range is read from the clock when the form is constructed.
            .Text = "Portions of this product were created using Nicomsoft OCR" & vbNewLine & _
                    "Copyright © 2009-" & Now.Year & " Nicomsoft Ltd. All rights reserved."
            .Font = New Font("Segoe UI", 9, FontStyle.Regular)
            .Left = CInt((ClientSize.Width - .Width) / 2)
            .Top = 435
        End With

        'lblCopyright
        With lblCopyright
            .AutoSize = True
            .Text = "Copyright © 1995-" & Now.Year & " Cytemex UK Ltd.  All rights reserved." 'Copyright statement
            .Font = New Font("Segoe UI", 10, FontStyle.Regular)
            .Left = CInt((ClientSize.Width - .Width) / 2)
            ' Adds 5 pixels to the usual 9-pixel gap to set the two notices further apart.
            .Top = lblOCRCopyright.Top + lblOCRCopyright.Height + 9 + 5
        End With

        On Error Resume Next
        Exit Sub
ErrorHandler:
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next

    End Sub

#End Region

#Region "Private Methods"

    Private Sub ApplyTheme()
        On Error GoTo ErrorHandler

        ' With no theme, the form keeps its designer colours; the empty Then branch is how Nothing
        ' is skipped.
        If mobjTheme Is Nothing Then
        Else

            With Me
                .BackColor = mobjTheme.AboutBoxBackcolor
            End With

            With lblEdition
                ' Edition and version get the primary text colour, and every other label gets the
                ' secondary colour.
                .ForeColor = mobjTheme.AboutBoxPrimaryForecolor
            End With

            With lblVersion
                .ForeColor = mobjTheme.AboutBoxPrimaryForecolor
            End With

            With lblSessionID
                .ForeColor = mobjTheme.AboutBoxSecondaryForecolor
            End With

            With lblTechnicalSupport
                .ForeColor = mobjTheme.AboutBoxSecondaryForecolor
            End With

            With lblPhone
                .ForeColor = mobjTheme.AboutBoxSecondaryForecolor
            End With

            With lblEmail
                .ForeColor = mobjTheme.AboutBoxSecondaryForecolor
            End With

            With lblWebsite
                .ForeColor = mobjTheme.AboutBoxSecondaryForecolor
            End With

            With lblCopyright
                .ForeColor = mobjTheme.AboutBoxSecondaryForecolor
            End With

            With lblOCRCopyright
                .ForeColor = mobjTheme.AboutBoxSecondaryForecolor
            End With

            With pnlButtons
                .BackColor = mobjTheme.ButtonBarBackcolor
            End With

            With btnOK
                ' The button receives the whole theme object and takes its own colours from it.
                .Theme = mobjTheme
            End With

        End If

        On Error Resume Next
        Exit Sub
ErrorHandler:
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next

    End Sub

    Private Sub CountVersionClick()
        On Error GoTo ErrorHandler

        'Count version label clicks in an attempt to reveal hidden menu item
        mintVersionClickCount = mintVersionClickCount + 1
        ' Because the test uses >=, every click from the fifth onward re-checks the mode. Clicks 1
        ' to 4 do nothing, and click 5 or any later click enables tools if the mode is still
        ' Disabled.
        If mintVersionClickCount >= mintVERSION_CLICK_COUNT Then
            ' Only a Disabled mode is switched; any other value is left alone, and nothing here
            ' switches it back. If ControlCore was never set, mobjDiag is Nothing and this access
            ' goes to ErrorHandler.
            If mobjDiag.DiagToolsMode = genmDiagToolsMode.Disabled Then
                mobjDiag.DiagToolsMode = genmDiagToolsMode.Enabled
            End If
        End If

        On Error Resume Next
        Exit Sub
ErrorHandler:
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next

    End Sub

#End Region

#Region "Properties"
    Public WriteOnly Property ControlCore() As FOXSession.IControlCore
        Set(ByVal value As FOXSession.IControlCore)
            On Error GoTo ErrorHandler

            mobjControlCore = value
            ' Setting Nothing stores it but leaves the previously cached diagnostics, theme and
            ' image list in place.
            If mobjControlCore Is Nothing Then
            Else

                With mobjControlCore
                    mobjDiag = .Diagnostics
                    mobjTheme = .Theme
                    mobjMainImageList = .MainImageList
                End With

                ' Colours are applied as soon as the core arrives, so setting ControlCore after
                ' the form is shown also recolours it.
                ApplyTheme()

            End If

            On Error Resume Next
            Exit Property
ErrorHandler:
            MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Set
    End Property

    Public WriteOnly Property EditionName() As String
        Set(ByVal value As String)

            mstrEditionName = value
            With lblEdition
                .Text = mstrEditionName
                ' An AutoSize label changes width with its text, so it has to be re-centred after
                ' each text change.
                .Left = CInt((ClientSize.Width - .Width) / 2)
            End With

        End Set
    End Property

    Public Property FoxBot() As Boolean
        Get
            Return mblnFoxBot
        End Get
        Set(ByVal value As Boolean)
            mblnFoxBot = value
        End Set
    End Property

    Public WriteOnly Property FoxtrotLogo() As System.Drawing.Image
        Set(ByVal value As System.Drawing.Image)
            On Error GoTo ErrorHandler

            With pnlLogo
                .BackgroundImage = value
                ' The panel takes the image's own size, so with ImageLayout.None the whole image
                ' shows. Passing Nothing makes value.Size fail into ErrorHandler.
                .Size = value.Size
                .Left = CInt((ClientSize.Width - .Width) / 2)
                .Top = 60
            End With

            Exit Property
ErrorHandler:
            MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Set
    End Property

    Public WriteOnly Property SessionID() As Integer
        Set(ByVal value As Integer)

            ' The value is only stored here. The label text is built in frmAbout_Load, so this
            ' must be set before the form is first shown for the value to appear.
            mintSessionID = value

        End Set
    End Property

    Public WriteOnly Property Version() As String
        Set(ByVal value As String)

            With lblVersion
                .Text = value
                .Left = CInt((ClientSize.Width - .Width) / 2)
            End With

        End Set
    End Property

#End Region

#Region "Event Methods"

    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        On Error GoTo ErrorHandler

        With lblSessionID
            ' For example, a session ID of 42 displays as "Session 42", and the label is then
            ' re-centred for its new width.
            .Text = "Session " & mintSessionID.ToString()
            .Left = CInt((ClientSize.Width - .Width) / 2)
        End With

        On Error Resume Next
        Exit Sub
ErrorHandler:
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next

    End Sub

    Private Sub frmAbout_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        On Error GoTo ErrorHandler

        On Error Resume Next
        Exit Sub
ErrorHandler:
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        On Error GoTo ErrorHandler

        Me.Close()

        On Error Resume Next
        Exit Sub
ErrorHandler:
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next

    End Sub

    Private Sub lblVersion_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblVersion.Click
        On Error GoTo ErrorHandler

        CountVersionClick()

        On Error Resume Next
        Exit Sub
ErrorHandler:
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next

    End Sub

    Private Sub lblVersion_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lblVersion.DoubleClick
        On Error GoTo ErrorHandler

        ' Double-clicks count as well, so rapid clicks that the system groups into a double-click
        ' still advance the counter.
        CountVersionClick()

        On Error Resume Next
        Exit Sub
ErrorHandler:
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next

    End Sub

#End Region

End Class
