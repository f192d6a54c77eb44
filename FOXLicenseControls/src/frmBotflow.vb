' Shows a fixed-size dialog that edits one botflow record: name, signature, domain, machine name
' and last-modified date. The caller sets FormMode, Botflow, ProductKey, MainImageList and Theme
' before the form loads. Load then applies the image list and theme to each control and, in edit
' mode only, copies the record into the text boxes through LoadFormValues. Button bar clicks reach
' btnOkCancel_ItemClicked. OK runs Validation and then writes the trimmed texts back into the
' record that the Botflow property returns, while Cancel closes the dialog without touching the
' record. Every routine shares one error pattern: write to the Diag trace when tracing is on,
' print through MyPrintErr, then Resume Next.
#Region "Imports"

Imports System.Windows.Forms
Imports ValleMex
Imports FOXClientLicense
Imports FOXDiag
Imports FOXThemes
Imports FOXLanguage
Imports FOXEnum

#End Region
Public Class frmBotflow
#Region "Variables"
    ''' <summary>
    ''' Optional. When it is Nothing or tracing is off, errors are reported only through MyPrintErr.
    ''' </summary>
    Private mobjDiag As CDiag = Nothing
    Private mobjLicense As CLicense = Nothing
    Private mobjMainImageList As ImageList = Nothing
    Private mobjTheme As CTheme = Nothing
    Private mobjLanguage As CLanguage = Nothing
    ''' <summary>
    ''' Starts as a fresh BotflowInfo, so Handle_OKClicked has a record to fill even when the caller
    ''' never sets Botflow.
    ''' </summary>
    Private mobjBotflowInfo As modLicenseConstants.BotflowInfo = New modLicenseConstants.BotflowInfo()
    ''' <summary>
    ''' Read once in Load. Only FORMMODE_EDIT fills the boxes and adds the signature edit button;
    ''' any other value skips both steps.
    ''' </summary>
    Private mvenmFormMode As genmFormMode
    ''' <summary>
    ''' Shown only as the window caption, in edit mode, where LoadFormValues replaces the "Botflow"
    ''' title with it.
    ''' </summary>
    Private mstrProductKey As String = String.Empty
    Private mintCoolDownDays As Integer = 0
    Private mstrStatus As String = String.Empty
#End Region
#Region "Constructor/Destructor"
    ''' <summary>
    ''' Sets the fixed window chrome and builds the button bar before any property can be set, so
    ''' the caller's theme and image list are applied later, in Load.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' mobjDiag is always Nothing while the constructor runs, so a failure here is reported
        ' only through modDiag.MyPrintErr and never reaches the trace.
        On Error GoTo ErrorHandler

        ' This call is required by the designer.
        InitializeComponent()

        Me.Text = "Botflow"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Size = New Size(900, 300)
        Me.ShowIcon = False
        Me.FormBorderStyle = FormBorderStyle.FixedDialog

        'Setup the Cancel/OK button bar:
        With Me.btnOkCancel
            .TabStop = False
            ' The keys CANCEL and OK given here are the strings that btnOkCancel_ItemClicked
            ' matches to choose an action.
            .AddItem("CANCEL", ccButtonBar.genmButtonBarItemType.TYPICAL_BUTTON, String.Empty, "Cancel", Nothing, True, True, True, False)
            .AddItem("OK", ccButtonBar.genmButtonBarItemType.TYPICAL_BUTTON, String.Empty, "OK", Nothing, True, True, True, True)

            'Dock the ButtonBar at the bottom:
            .SetBounds(0, Me.ClientSize.Height - .StandardHeight, Me.ClientSize.Width, .StandardHeight)
            ' SetBounds places the bar along the bottom of the current client area. The anchor
            ' keeps it there and stretches its width when the form is resized.
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        End With

        ' Switching to Resume Next before leaving keeps a late error from jumping back into the
        ' handler below.
        On Error Resume Next
        Exit Sub
' A failing statement is logged and then skipped. Resume Next continues with the statement after
' it, so one bad step does not abort the rest of the setup.
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc, 0, genmTraceLineColor.LineColor_Black, -1)
            End If
        End If
        Call modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub

#End Region
#Region "Properties"
    ''' <summary>
    ''' Returns the field that Handle_OKClicked writes into, so the caller reads the edited values
    ''' here after the dialog hides with DialogResult OK.
    ''' </summary>
    Public Property Botflow As modLicenseConstants.BotflowInfo
        Get
            Return mobjBotflowInfo
        End Get
        Set(value As modLicenseConstants.BotflowInfo)
            mobjBotflowInfo = value
        End Set
    End Property
    Public Property Diag() As CDiag
        Get
            Return mobjDiag
        End Get
        Set(ByVal Value As CDiag)
            mobjDiag = Value
        End Set
    End Property
    Public Property FormMode() As genmFormMode
        Get
            Return mvenmFormMode
        End Get
        Set(ByVal Value As genmFormMode)
            mvenmFormMode = Value
        End Set
    End Property
    Public Property LanguageEngine() As CLanguage
        Get
            Return mobjLanguage
        End Get
        Set(ByVal Value As CLanguage)
            mobjLanguage = Value
        End Set
    End Property
    ''' <summary>
    ''' Only stored. Load passes it to each control once, so setting it after the form has loaded
    ''' does not reach the controls.
    ''' </summary>
    Public Property MainImageList() As ImageList
        Get
            Return mobjMainImageList
        End Get
        Set(ByVal Value As ImageList)
            On Error GoTo ErrorHandler

            mobjMainImageList = Value

            On Error Resume Next
            Exit Property
ErrorHandler:
            Dim lngErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc, 0, genmTraceLineColor.LineColor_Black, -1)
            End If
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
            Resume Next

        End Set
    End Property
    ''' <summary>
    ''' Write-only. The key is never read back except as the caption set by LoadFormValues.
    ''' </summary>
    Public WriteOnly Property ProductKey() As String
        Set(ByVal Value As String)
            mstrProductKey = Value
        End Set
    End Property
    ''' <summary>
    ''' Like MainImageList, the theme is handed to the controls only in Load.
    ''' </summary>
    Public Property Theme() As CTheme
        Get
            Return mobjTheme
        End Get
        Set(ByVal Value As CTheme)
            mobjTheme = Value
        End Set
    End Property

#End Region
#Region "Form"
    ''' <summary>
    ''' Runs once before first display and applies the image list, theme and mode taken from the
    ''' properties to every text box and to the button bar.
    ''' </summary>
    Private Sub frmBotflow_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrorHandler

        With Me.txtBotflowName
            .TabStop = True
            .Visible = True
            .Enabled = True
            .MainImagelist = mobjMainImageList
            .Theme = mobjTheme
        End With

        With Me.lblBotflowName
            .Text = "Botflow name:"
            .TabStop = False
        End With

        With Me.lblSignature
            .Text = "Signature:"
            .TabStop = False
        End With
        With Me.txtSignature
            .TabStop = True
            .Visible = True
            ' Only in edit mode does the signature box get an edit button, passed a message that
            ' asks the user to confirm before changing the value.
            If mvenmFormMode = genmFormMode.FORMMODE_EDIT Then
                .AddEditButton(True, "The file Signature is a unique identifier that is generated by Foxtrot." & vbCrLf & " Are you sure you would like to edit this value?", True)
            End If
            .MainImagelist = mobjMainImageList
            .Theme = mobjTheme

        End With

        With Me.lblDomain
            .Text = "Domain:"
            .TabStop = False
        End With

        With Me.txtDomain
            .TabStop = True
            .Visible = True
            .MainImagelist = mobjMainImageList
            .Theme = mobjTheme
        End With

        With Me.lblMachineName
            .Text = "Machine name:"
            .TabStop = False
        End With
        With Me.txtMachineName
            .TabStop = True
            .Visible = True
            .Enabled = True
            .MainImagelist = mobjMainImageList
            .Theme = mobjTheme
        End With

        With Me.lblDateLastModified
            .Text = "Date last modified:"
            .TabStop = False
        End With
        With Me.txtDateLastModified
            .TabStop = True
            .Visible = True
            .Enabled = True
            .MainImagelist = mobjMainImageList
            .Theme = mobjTheme
        End With

        With Me.btnOkCancel
            .Visible = True
            .Enabled = True
            .TabStop = True
            .MainImageList = mobjMainImageList
            .Theme = mobjTheme

        End With

        ' Position the form:
        Me.StartPosition = FormStartPosition.CenterParent
        ' Makes the Escape key act on the bar's Cancel item.
        Me.CancelButton = Me.btnOkCancel.Item("Cancel")

        ' Filling happens after the controls are set up, and only in edit mode; in any other mode
        ' the boxes are not filled from Botflow.
        If mvenmFormMode = genmFormMode.FORMMODE_EDIT Then
            Call LoadFormValues()
        End If

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc, 0, genmTraceLineColor.LineColor_Black, -1)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Lays out five label and text box rows from the top down. Each row sits 6 pixels below the
    ''' bottom of the box above, and each label is centred vertically on its box.
    ''' </summary>
    Private Sub frmBotflow_Resize(sender As System.Object, e As System.EventArgs) Handles MyBase.Resize
        Const lngSPACE_LEFT As Integer = 20
        ' All text boxes share one left edge: the width of the Date last modified label plus two
        ' 20-pixel margins. With that label 100 wide, the boxes start at 140; with a client width
        ' of 884, the name and signature boxes get 884 - 140 - 10 = 734, and the other three get
        ' half of that, 367.
        Dim lngTBoxLeft As Integer = Me.lblDateLastModified.Width + (2 * lngSPACE_LEFT)
        Dim lngTBoxTop As Integer = 20

        On Error GoTo ErrorHandler
        With Me.txtBotflowName
            .SetBounds(lngTBoxLeft, lngTBoxTop, Me.ClientRectangle.Width - lngTBoxLeft - 10, .Height)

        End With
        With Me.lblBotflowName
            ' Centres the label on its box. The / yields a Double, which is rounded to Integer for
            ' SetBounds. A 24-high box and a 13-high label give 20 + 5.5 = 25.5, which rounds to
            ' 26.
            .SetBounds(lngSPACE_LEFT, lngTBoxTop + (((Me.txtBotflowName.Height) - .Height) / 2), .Width, .Height)
        End With

        ' Each row's top comes from the actual Bottom of the box above, so a taller box pushes
        ' every later row down.
        lngTBoxTop = (Me.txtBotflowName.Bottom) + 6
        With Me.txtSignature
            .SetBounds(lngTBoxLeft, lngTBoxTop, Me.ClientRectangle.Width - lngTBoxLeft - 10, .Height)
        End With
        With Me.lblSignature
            .SetBounds(lngSPACE_LEFT, lngTBoxTop + (((Me.txtSignature.Height) - .Height) / 2), .Width, .Height)
        End With

        lngTBoxTop = Me.txtSignature.Bottom + 6
        With Me.txtDomain
            ' The domain, machine name and date boxes are half the width of the full rows, and the
            ' halved width is rounded the same way.
            .SetBounds(lngTBoxLeft, lngTBoxTop, (Me.ClientRectangle.Width - lngTBoxLeft - 10) / 2, .Height)
        End With
        With Me.lblDomain
            .SetBounds(lngSPACE_LEFT, lngTBoxTop + (((Me.txtDomain.Height) - .Height) / 2), .Width, .Height)
        End With


        lngTBoxTop = Me.txtDomain.Bottom + 6
        With Me.txtMachineName
            .SetBounds(lngTBoxLeft, lngTBoxTop, (Me.ClientRectangle.Width - lngTBoxLeft - 10) / 2, .Height)
        End With
        With Me.lblMachineName
            .SetBounds(lngSPACE_LEFT, lngTBoxTop + (((Me.txtMachineName.Height) - .Height) / 2), .Width, .Height)
        End With
        lngTBoxTop = Me.txtMachineName.Bottom + 6
        With Me.txtDateLastModified
            .SetBounds(lngTBoxLeft, lngTBoxTop, (Me.ClientRectangle.Width - lngTBoxLeft - 10) / 2, .Height)
        End With

        With Me.lblDateLastModified
            .SetBounds(lngSPACE_LEFT, lngTBoxTop + (((Me.txtDateLastModified.Height) - .Height) / 2), .Width, .Height)
        End With
        lngTBoxTop = Me.txtDateLastModified.Bottom + 6


        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc, 0, genmTraceLineColor.LineColor_Black, -1)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub
#End Region
#Region "User Controls"

    Private Sub GenerateSignature()
        Dim curOld As Cursor = Cursor.Current

        On Error GoTo ErrorHandler

        On Error Resume Next
        ' Puts back the cursor captured on entry if something replaced it. The comparison is by
        ' reference, through Is.
        If Cursor.Current Is curOld = False Then
            Cursor.Current = curOld
        End If

        Exit Sub
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc, 0, genmTraceLineColor.LineColor_Black, -1)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Closes with Cancel and leaves the Botflow record as it was, because only Handle_OKClicked
    ''' writes to it.
    ''' </summary>
    Private Sub Handle_CancelClicked()

        On Error GoTo ErrorHandler
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        ' Hide keeps the form object alive, so the caller can still read from it after the dialog
        ' returns.
        Me.Hide()

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc, 0, genmTraceLineColor.LineColor_Black, -1)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Validates first. On any failed check the dialog stays open with focus on the box that
    ''' failed; otherwise each box is trimmed and copied into the record.
    ''' </summary>
    Private Sub Handle_OKClicked()
        Dim objEdition As CEdition = Nothing
        Dim strField As String = String.Empty

        On Error GoTo ErrorHandler

        'Validate the Form:
        If Validation() = False Then
            Exit Sub
        End If
        With mobjBotflowInfo

            .BotflowFileName = Me.txtBotflowName.Text.Trim()
            .Signature = Me.txtSignature.Text.Trim()
            .Domain = Me.txtDomain.Text.Trim()
            .MachineName = Me.txtMachineName.Text.Trim()
            ' The date text is converted on assignment, using the current culture as IsDate does.
            ' Validation has already required IsDate to be True for this text before it gets here.
            .DateLastChanged = txtDateLastModified.Text.Trim()
        End With


        ' DialogResult is set before hiding, so a caller waiting on the dialog sees OK and can
        ' then read Botflow.
        Me.DialogResult = DialogResult.OK
        Me.Hide()

        On Error Resume Next
        If objEdition IsNot Nothing Then
            objEdition.Dispose()
            objEdition = Nothing
        End If

        Exit Sub
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc, 0, genmTraceLineColor.LineColor_Black, -1)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Copies the stored record into the boxes. Handle_OKClicked later reads the same boxes back,
    ''' so both routines must keep the same box-to-field pairing.
    ''' </summary>
    Private Sub LoadFormValues()
        Dim objEdition As CEdition = Nothing
        Dim strField As String = String.Empty
        On Error GoTo ErrorHandler

        ' Replaces the "Botflow" caption set in the constructor with the product key.
        Me.Text = mstrProductKey

        With Me.txtBotflowName
            .Text = mobjBotflowInfo.BotflowFileName
        End With

        With Me.txtSignature
            .Text = mobjBotflowInfo.Signature
        End With

        With Me.txtDomain
            .Text = mobjBotflowInfo.Domain
        End With

        With Me.txtMachineName
            .Text = mobjBotflowInfo.MachineName
        End With

        With Me.txtDateLastModified
            ' ToShortDateString shows only the date part, in the current culture's short format,
            ' so any time of day stored in the record is not displayed.
            .Text = mobjBotflowInfo.DateLastChanged.ToShortDateString
        End With

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc, 0, genmTraceLineColor.LineColor_Black, -1)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Checks the five boxes in screen order and stops at the first problem. That box gets focus
    ''' and a warning, and the function exits early.
    ''' </summary>
    Private Function Validation() As Boolean

        Dim bValid As Boolean = False

        On Error GoTo ErrorHandler
        With Me.txtBotflowName
            ' A box holding only spaces counts as empty, because the text is trimmed before the
            ' test.
            If .Text.Trim() = "" Then
                .Focus()
                MsgBox("Please enter a Botflow name." & vbCrLf & "The Botflow name is the Full path with the File name and extension.", MsgBoxStyle.Exclamation, "Warning")
                Exit Function
            End If
        End With

        With Me.txtSignature
            If .Text.Trim() = "" Then
                .Focus()
                MsgBox("Please enter a Botflow signature." & vbCrLf & "The signature is a unique identifier generated by Foxtrot.", MsgBoxStyle.Exclamation, "Warning")
                Exit Function
            End If
        End With

        With Me.txtDomain
            If .Text.Trim() = "" Then
                .Focus()
                MsgBox("Please enter a domain name.", MsgBoxStyle.Exclamation, "Warning")
                Exit Function
            End If
        End With

        With Me.txtMachineName
            If .Text.Trim() = "" Then
                .Focus()
                MsgBox("Please enter a machine name.", MsgBoxStyle.Exclamation, "Warning")
                Exit Function
            End If
        End With
        With Me.txtDateLastModified
            If .Text.Trim() = "" Then
                .Focus()
                MsgBox("Please enter a Date last modified.", MsgBoxStyle.Exclamation, "Warning")
                Exit Function
            End If
            ' The date box must be both filled and parseable. Text such as abc passes the first
            ' test and fails here.
            If Not IsDate(.Text.Trim()) Then
                .Focus()
                MsgBox("Please enter a valid Date last modified.", MsgBoxStyle.Exclamation, "Warning")
                Exit Function
            End If
        End With


        bValid = True

        On Error Resume Next
        ' The return value is assigned only here. Every earlier Exit Function leaves it at the
        ' Boolean default, False.
        Validation = bValid
        Exit Function

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc, 0, genmTraceLineColor.LineColor_Black, -1)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Function
    ''' <summary>
    ''' A click on the bar as a whole triggers no action; OK and Cancel are handled per item in
    ''' btnOkCancel_ItemClicked.
    ''' </summary>
    Private Sub btnOKCancel_Click(sender As Object, e As EventArgs) Handles btnOkCancel.Click

        On Error GoTo ErrorHandler

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc, 0, genmTraceLineColor.LineColor_Black, -1)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub
    Private Sub EditClicked()

        On Error GoTo ErrorHandler

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc, 0, genmTraceLineColor.LineColor_Black, -1)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Routes an item click by its key. Keys other than CANCEL and OK are ignored, and the item
    ''' type and location arguments are not used.
    ''' </summary>
    Private Sub btnOkCancel_ItemClicked(ByVal venmItemType As ValleMex.ccButtonBar.genmButtonBarItemType, ByVal strKey As String, ByVal rectItemLoc As System.Drawing.Rectangle) Handles btnOkCancel.ItemClicked

        On Error GoTo ErrorHandler

        Select Case strKey
            Case "CANCEL"
                Call Handle_CancelClicked()
            Case "OK"
                Call Handle_OKClicked()
        End Select

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc, 0, genmTraceLineColor.LineColor_Black, -1)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next

    End Sub
#End Region

End Class
