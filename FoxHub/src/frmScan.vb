' Shows a dialog that scans the network for bot computers on a background thread and lists each
' one found as a checkable grid row. The constructor builds the grid and button bar, then starts
' an STA background thread whose worker calls ScanDomain on the service client. Found names come
' back through NotifyRPABotClientAdded, and the end of the scan comes back through the
' ScansComplete event of the scan-bots object; both are marshalled onto the UI thread before the
' grid or title is touched. Stop sets mblnScanStopped, which later name events check, and the
' checked rows are read back through SelectedBots after OK passes Validation.
Imports ValleMex
Imports FOXDiag
Imports FOXEnum
Imports FOXLanguage
Imports FOXSession
Imports DraroRa
Imports FOXThemes
Imports System.ComponentModel
Imports System.Reflection
Imports System.Threading

Public Class frmScan

    'Variables
    Public Enum menmButtonBarButton
        ''' <summary>
        ''' The numeric values double as the button bar item keys, which are added as strings such
        ''' as "1" and converted back to this enum in bbrStopOKCancel_Click.
        ''' </summary>
        OKButton = 1
        CancelButton = 2
        StopScan = 3
    End Enum

    ''' <summary>
    ''' Filled by the Session or ControlCore setter and handed to frmBot as its ControlCore when a
    ''' row is edited.
    ''' </summary>
    Private mobjSession As ISession = Nothing

    'mod 20200728 - FC-234 - Gbl var for the Session object's CDiag object.
    Private mobjDiag As CDiag = Nothing

    'mod 20190729 - Gbl var for the Main ImageList object.
    Private mobjMainImageList As ImageList = Nothing

    'mod 20190909 - Gbl var for the Theme object.
    Private mobjTheme As CTheme = Nothing

    ''' <summary>
    ''' Declared WithEvents so NotifyRPABotClientAdded is wired to whichever client is assigned,
    ''' whether by the constructor or the ServiceClient setter.
    ''' </summary>
    Private WithEvents mobjServiceClient As CServiceClient

    Private mobjScanThread As Thread = Nothing

    ''' <summary>
    ''' Passed to ScanDomain and watched for ScansComplete; HandleScanBotsComplete disposes it and
    ''' sets it to Nothing, so Stop falls back to it only while it still exists.
    ''' </summary>
    Private WithEvents mobjScanBotsThread As CScanBotsThread


    'Variables for editing and adding rows.
    Private mblnAddingGridRow As Boolean = False
    Private mblnEditingGridRow As Boolean = False
    Private mintEditGridRow As Integer = 0

    'mod 20190320 - This variable is used to check when the GetComputerNames method is done. 
    Private mblnGetComputerNamesComplete As Boolean = False

    ''' <summary>
    ''' Set by the stop handler and read on both the UI thread and event threads: it makes later
    ''' name events be ignored and picks "Scan stopped" over "Scan completed".
    ''' </summary>
    Private mblnScanStopped As Boolean = False


    '***Procedures
    Public Sub New(objServiceClient As CServiceClient)

        ' Every handler in this form logs the error and resumes at the next statement, so a
        ' failing step is skipped rather than aborting the whole method.
        On Error GoTo ErrorHandler

        'This call is required by the designer
        InitializeComponent()

        'Set the values for the new Service Client Class
        mobjServiceClient = objServiceClient

        'mod 20190729 - Changed the following Me.Resizeredraw = True to this.
        Me.ResizeRedraw = True
        Me.DoubleBuffered = True 'mod 20190904 - Turned DoubleBuffered on.

        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        Me.Text = "Scan"
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Size = New Size(600, 500)
        ' Cancel is the default result, so closing the window any way other than OK reports Cancel
        ' to the caller.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.ShowIcon = False

        'Set the ButtonBar controls
        With Me.bbrStopOKCancel
            ' Cancel is added before OK; the key is the enum's integer as text, for example "2"
            ' for CancelButton.
            .AddItem(CStr(CInt(menmButtonBarButton.CancelButton)),
                     ccButtonBar.genmButtonBarItemType.ccButtonBarTypeclick, , "Cancel", , , , , False)
            .AddItem(CStr(CInt(menmButtonBarButton.OKButton)),
                     ccButtonBar.genmButtonBarItemType.ccButtonBarTypeclick, , "OK", , , , , True)

        End With

        'Set the Start/Stop Scan button text
        With Me.btnStop
            .Text = "Stop"
        End With

        'Set the Grid
        With grdBots
            ' Column 1 holds the computer name, which SelectedBots and DoCmd_EditRow read and
            ' write by that index.
            .AddColumn("Bot", 100, 10, True, False, False, 0,
                       Nothing, CGridCol.menmTextAlignment.ccTextAlignLeft)

            .MultiSelect = True
            .ShowCheckboxes = True
            .EnableIcons(False, True)
            .CheckboxesDefaultToFalse = True
            .ShowNotes = True

        End With

        ' Must exist before the thread starts, because ScanForBots passes this object to
        ' ScanDomain.
        mobjScanBotsThread = New CScanBotsThread

        ' The first status text is set here on the UI thread, before the scan thread starts.
        UpdateDisplayedText("Scanning...")

        ' The scan starts from the constructor, so it can run before ControlCore or Session have
        ' set mobjDiag; every trace call therefore checks for Nothing first.
        mobjScanThread = New Thread(AddressOf ThreadWorker_Scan)

        ' The worker thread is set to the single-threaded apartment before it is started, since
        ' the apartment state can only be set before Start.
        mobjScanThread.SetApartmentState(ApartmentState.STA)

        mobjScanThread.Name = "ThreadWorker_Scan"

        ' As a background thread it does not keep the process alive if the application exits while
        ' the scan is still running.
        mobjScanThread.IsBackground = True

        mobjScanThread.Start()

CleanExit:
        On Error Resume Next

        Exit Sub
ErrorHandler:
        Dim lngErrCode As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        MyPrintErr(MethodBase.GetCurrentMethod, lngErrCode, strErrDesc)
        Resume Next

    End Sub

    Private Sub frmScan_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        On Error GoTo ErrorHandler

CleanExit:
        On Error Resume Next

        Exit Sub
ErrorHandler:
        MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Lays the grid over the whole client area above the button bar and pins the bar to the
    ''' bottom. For example, with a client height of 461 and a StandardHeight of 40, the grid is 421
    ''' high and the bar starts at y = 421. The Stop button sits over the left end of the bar.
    ''' </summary>
    Private Sub frmScan_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        On Error GoTo ErrorHandler

        With Me.grdBots
            .Location = New Point(0, 0)
            .Width = Me.ClientSize.Width
            .Height = Me.ClientSize.Height - Me.bbrStopOKCancel.StandardHeight
        End With

        With Me.bbrStopOKCancel
            .Location = New Point(0, Me.ClientSize.Height - .StandardHeight)
            .Height = .StandardHeight
            .Width = Me.ClientSize.Width
        End With

        With Me.btnStop
            .Width = .StandardWidth
            .Height = Me.bbrStopOKCancel.Height
            .Location = New Point(0, Me.ClientSize.Height - Me.bbrStopOKCancel.StandardHeight)
        End With

CleanExit:
        On Error Resume Next

        Exit Sub
ErrorHandler:
        MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' blnDoDefault starts False and nothing here changes it, so every key goes to the base form's
    ''' processing; returning True instead would mark the key as handled.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, keyData As System.Windows.Forms.Keys) As Boolean

        Dim blnDoDefault As Boolean = False

        On Error GoTo ErrorHandler

        If blnDoDefault = True Then
            Return True

        Else
            Return MyBase.ProcessCmdKey(msg, keyData)

        End If


CleanExit:
        On Error Resume Next
        Exit Function
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            End If
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next

    End Function


    Private Sub ApplyTheme()

        On Error GoTo ErrorHandler

        ' Returns at once when no theme has been supplied by Session or ControlCore.
        If mobjTheme Is Nothing Then Exit Sub

CleanExit:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Edits the last entry in SelectedRows through a modal frmBot in edit mode. If the dialog
    ''' returns OK, it writes the new name into column 1 and the row tag, and the new notes into the
    ''' row.
    ''' </summary>
    Private Sub DoCmd_EditRow()
        'Global setup variables
        Dim strEditComputerName As String = String.Empty
        Dim strEditNotes As String = String.Empty

        On Error GoTo ErrorHandler

        'Get the Computer name of the selected Row
        With Me.grdBots
            ' The row tag holds the computer name set by HandleScan_BotFound, so it is read here
            ' rather than the cell text.
            strEditComputerName = .GetRowTag(.SelectedRows(.SelectedRows.Count - 1))

            'Get the Notes from the selected Row
            strEditNotes = .GetRowNotes(.SelectedRows(.SelectedRows.Count - 1))

        End With

        'Set the Edit window values
        Dim frmFoxbot As New frmBot

        With frmFoxbot
            .ControlCore = mobjSession
            .FormMode = genmFormMode.ccEditMode
            .EditingFindForm = True
            .BotComputerName = strEditComputerName
            .Notes = strEditNotes

            .ShowDialog()

            'mod 20190224 - Updated handling of DialogResult when clicking the red X.
            If .DialogResult <> Windows.Forms.DialogResult.OK Then GoTo CleanExit
        End With

        'Set the new values
        With Me.grdBots
            ' Redraw is turned off while the three values are written so that the grid repaints
            ' only once at the end.
            .Redraw = False

            'Column 1 - Computer
            .SetCellText(.SelectedRows(.SelectedRows.Count - 1), 1, frmFoxbot.BotComputerName, False)

            .SetRowNotes(.SelectedRows(.SelectedRows.Count - 1), frmFoxbot.Notes)

            'Keep the Computer name which ties to the XML file in CGrid somewhere.
            .SetRowTag(.SelectedRows(.SelectedRows.Count - 1), frmFoxbot.BotComputerName)

            .Redraw = True
            Me.Refresh()

        End With

CleanExit:
        On Error Resume Next
        ' Runs on both the OK and the non-OK paths, so the edit form is always disposed after
        ' ShowDialog.
        If frmFoxbot IsNot Nothing Then frmFoxbot.Dispose()
        Exit Sub
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            End If
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    Private Sub HandleButtonBarOK_Clicked()

        On Error GoTo ErrorHandler

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod)
            End If
        End If

        'Check the validation
        If Validation() = False Then GoTo CleanExit

        ' The result is set only after Validation passes; hiding ends the dialog but keeps the
        ' grid alive, so SelectedBots can still be read.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()

CleanExit:
        On Error Resume Next

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod)
            End If
        End If

        Exit Sub
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            End If
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    Private Sub HandleButtonBarStopScan_Clicked()


        On Error GoTo ErrorHandler

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod)
            End If
        End If

        ' The flag is set first, so name events arriving during the stop are already ignored.
        mblnScanStopped = True

        'Check which Thread is active.
        If mobjScanThread.IsAlive Then
            'The Stop Scan on the Service Class only works for the
            '  GetComputerNamesByIP Method.  The GetComputerNames
            '  Method uses the Scan Thread.
            If mobjServiceClient IsNot Nothing Then
                mobjServiceClient.StopScan()
            End If
        ElseIf mobjScanBotsThread IsNot Nothing Then
            mobjScanBotsThread.StopScan()
        End If


CleanExit:
        On Error Resume Next

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod)
            End If
        End If

        Exit Sub
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            End If
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Runs on the UI thread, reached through BeginInvoke from the name event. Appends one row,
    ''' takes RowCount as the new row's index, puts the name in column 1 and repeats it in the row
    ''' tag for later edits.
    ''' </summary>
    Private Sub HandleScan_BotFound(strRPABotComputerName As String)

        'This routine handles when a computer is found on the network.

        Dim lngRow As Integer = 0

        On Error GoTo ErrorHandler
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod)
            End If
        End If

        ' DoEvents runs while the lock is held, so other queued messages, including further calls
        ' to this method, are processed before the row is added.
        SyncLock Me.grdBots
            System.Windows.Forms.Application.DoEvents()

            With Me.grdBots
                .Redraw = False

                ' Both colours stay empty Color values and are passed to AddRow as they are.
                Dim clrBlack As Color = Nothing
                Dim clrWhite As Color = Nothing

                .AddRow(clrWhite, clrBlack)
                ' After AddRow the row count equals the one-based index of the new row; for
                ' example, a third bot makes RowCount 3 and fills row 3.
                lngRow = .RowCount

                .Cell(lngRow, 1).Text = strRPABotComputerName

                .SetRowTag(lngRow, strRPABotComputerName)

                .AutosizeColumns()

                .Redraw = True
                .Refresh()

            End With


        End SyncLock


CleanExit:
        On Error Resume Next
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod)
            End If
        End If

        Exit Sub
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            End If
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Invoked on the UI thread from the ScansComplete handler. It releases the scan-bots object
    ''' and shows the final status text chosen by mblnScanStopped.
    ''' </summary>
    Private Sub HandleScanBotsComplete()

        'This routine handles when a all of the machines were checked to
        '  see if the program exists.

        On Error Resume Next

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod)
            End If
        End If

        If mobjScanBotsThread IsNot Nothing Then
            mobjScanBotsThread.Dispose()
            ' Clearing the field makes the stop handler skip this object and makes any later
            ' ScansComplete handler return early.
            mobjScanBotsThread = Nothing

        End If

        If mblnScanStopped = True Then
            'mod 20200218
            UpdateDisplayedText("Scan stopped")

        Else
            'mod 20200218
            UpdateDisplayedText("Scan completed")

        End If

CleanExit:
        On Error Resume Next

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod)
            End If
        End If

        Exit Sub
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            End If
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Runs on the worker thread. It asks the service client to scan the domain and, on failure,
    ''' turns the returned error number into a status message posted to the UI thread.
    ''' </summary>
    Private Sub ScanForBots()

        'mod [FC-163] 20210727 - variables moved from more specific code and declared at start for later use in CleanExit and ErrorHandler sections
        Dim lngErrCode As Integer
        Dim strErrDesc As String

        Dim strDomainName As String = String.Empty
        Dim lngErrorNumber As Integer = 0
        Dim strErrorDescription As String = String.Empty
        Dim objAction As Action(Of String) = Nothing

        On Error GoTo ErrorHandler
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod)
            End If
        End If

        ' The stop flag is cleared first; otherwise a stop from an earlier scan could end this
        ' scan early and make the check below report "Scan stopped" wrongly.
        mobjServiceClient.StopTryingConnections = False 'mod 20200106 - FC-147 - Reset the value to false before the scan starts.

        ' The domain name is passed empty, and lngErrorNumber is examined only when the call
        ' returns False.
        If mobjServiceClient.ScanDomain(Me.mobjScanBotsThread, strDomainName, lngErrorNumber, Nothing, True) = True Then
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Successfully collected Computer names.")
                End If
            End If
        Else

            ' The two codes checked here map to the two fixed messages; any other code falls
            ' through to the stopped-or-failed check.
            If lngErrorNumber = -2146233088 Then
                strErrorDescription = "No available Active Directory domain."

            ElseIf lngErrorNumber = -2146233087 Then
                strErrorDescription = "Logon failure: Unknown username or bad password."

            Else
                'mod 20200108 - FC-147
                'Check if the user really stopped the scan.  A general error could also force the ScanDomain function to return false.
                If mobjServiceClient.StopTryingConnections = True Then
                    strErrorDescription = "Scan stopped."

                Else
                    strErrorDescription = "The network scan failed."

                End If

            End If

            ' This method normally runs on the scan thread, so the text update is queued onto the
            ' UI thread with BeginInvoke and the scan thread does not wait for it.
            If Me.InvokeRequired = True Then
                objAction = New Action(Of String)(AddressOf UpdateDisplayedText)
                Me.BeginInvoke(objAction, strErrorDescription)
            Else
                UpdateDisplayedText(strErrorDescription)
            End If
        End If

CleanExit:
        On Error Resume Next

        objAction = Nothing

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod)
            End If
        End If

        Exit Sub
ErrorHandler:
        lngErrCode = Err.Number
        strErrDesc = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrCode, strErrDesc)
            End If
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErrCode, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Entry point of the scan thread started in the constructor; it only wraps ScanForBots with
    ''' enter and exit tracing.
    ''' </summary>
    Private Sub ThreadWorker_Scan()

        On Error GoTo ErrorHandler

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod)
            End If
        End If

        ScanForBots()

CleanExit:
        On Error Resume Next

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod)
            End If
        End If

        Exit Sub
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            End If
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Shows the same text as the grid's empty-list message and as the window title. It touches
    ''' controls, so callers on other threads reach it through BeginInvoke.
    ''' </summary>
    Private Sub UpdateDisplayedText(strDisplayText As String)

        On Error GoTo ErrorHandler

        With Me.grdBots
            .NoRowsToDisplayText = strDisplayText
            .Refresh()
        End With
        Me.Text = strDisplayText

CleanExit:
        On Error Resume Next

        Exit Sub
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            End If
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Returns True only when at least one row is checked. An empty grid or a grid with no checked
    ''' rows leaves through Exit Function before CleanExit assigns blnRet, so the function returns
    ''' its default, False, and in the second case a warning is shown.
    ''' </summary>
    Private Function Validation() As Boolean

        'Global variables
        Dim lngRow As Integer = 0
        Dim blnRet As Boolean = False
        Dim blnRowChecked As Boolean = False

        On Error GoTo ErrorHandler

        'Check that something was checked.
        With Me.grdBots
            If .RowCount = 0 Then Exit Function

            'The user needs to have at least 1 row checked.
            'Else exit.
            For lngRow = 1 To .RowCount
                ' RowChecked is given a zero-based index, so the loop counter is reduced by one;
                ' the same pattern is used in SelectedBots.
                If .RowChecked(lngRow - 1) = True Then
                    blnRowChecked = True
                    Exit For
                End If
            Next

            If blnRowChecked = False Then
                .Focus()
                MsgBox("Please check at least one Bot on the list.", MsgBoxStyle.Exclamation, "Warning")

                Exit Function
            Else
                blnRet = True

            End If

        End With

CleanExit:
        On Error Resume Next

        'Return the return value
        Validation = blnRet

        Exit Function
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            End If
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next

    End Function

    Private Sub bbrStopOKCancel_Click(venmItemType As Integer,
                                strKey As String, ByVal rectItemLoc As System.Drawing.Rectangle) _
                                Handles bbrStopOKCancel.ItemClicked

        On Error GoTo ErrorHandler

        ' The key string is converted to the enum, so "1" selects OK, "2" Cancel and "3" StopScan.
        Select Case CType(strKey, menmButtonBarButton)
            Case menmButtonBarButton.CancelButton
                ' Cancel closes without validation, while OK goes through
                ' HandleButtonBarOK_Clicked and can stay open when nothing is checked.
                Me.DialogResult = Windows.Forms.DialogResult.Cancel

                Me.Hide()
            Case menmButtonBarButton.OKButton
                HandleButtonBarOK_Clicked()
            Case menmButtonBarButton.StopScan
                HandleButtonBarStopScan_Clicked()

        End Select

CleanExit:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            End If
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next

    End Sub

    Private Sub grdAvailableFoxBots_EditClicked() Handles grdBots.EditClicked

        On Error GoTo ErrorHandler

        DoCmd_EditRow()

CleanExit:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            End If
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Raised by the scan-bots object, possibly from another thread. Invoke is synchronous, so the
    ''' raising thread waits until HandleScanBotsComplete has finished on the UI thread.
    ''' </summary>
    Private Sub mobjScanBotsThread_ScansComplete(sender As Object, e As EventArgs) Handles mobjScanBotsThread.ScansComplete

        Dim objRecoveryDoRecChangeLock As New Object

        On Error GoTo ErrorHandler

        ' Returns early once HandleScanBotsComplete has already released the object.
        If mobjScanBotsThread Is Nothing Then Exit Sub

        SyncLock (objRecoveryDoRecChangeLock)

            'Check if the UI is active with InvokeRequired.
            With Me
                If .InvokeRequired Then
                    'Sub to run when the invoke is called.
                    Dim objInvoke As New Action(AddressOf HandleScanBotsComplete)

                    'Invoke the sub so that it runs on the UI thread
                    Me.Invoke(objInvoke)
                Else
                    HandleScanBotsComplete()
                End If
            End With


        End SyncLock

CleanExit:
        On Error Resume Next

        Exit Sub
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Raised by the service client for each machine found. After Stop the name is only logged and
    ''' no row is added; otherwise the row is added on the UI thread through BeginInvoke, so the
    ''' scan does not wait on the UI.
    ''' </summary>
    Private Sub mobjServiceClient_NotifyRPABotClientAdded(sender As Object, strMachineName As String) Handles mobjServiceClient.NotifyRPABotClientAdded

        Dim objAction As Action(Of String) = Nothing

        On Error GoTo ErrorHandler

        If mblnScanStopped = False Then
            MyPrintMsg(MethodBase.GetCurrentMethod, "Scann Not stopped.")
            If Me.InvokeRequired = True Then
                objAction = New Action(Of String)(AddressOf HandleScan_BotFound)
                Me.BeginInvoke(objAction, strMachineName)
            Else
                HandleScan_BotFound(strMachineName)
            End If

        Else
            MyPrintMsg(MethodBase.GetCurrentMethod, "Scann stopped.")
        End If

CleanExit:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            End If
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Stop acts on mouse down, not on a full click, using the same handler as the button bar's
    ''' StopScan key.
    ''' </summary>
    Private Sub btnStop_MouseDown(sender As Object, e As MouseEventArgs) Handles btnStop.MouseDown

        On Error GoTo ErrorHandler

        HandleButtonBarStopScan_Clicked()

CleanExit:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            End If
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next

    End Sub


    '***Properties
    Public ReadOnly Property SelectedBots As List(Of Tuple(Of String, String))

        Get
            On Error GoTo ErrorHandler

            Dim lstBots As New List(Of Tuple(Of String, String))

            'Get all of the rows that were checked.
            With grdBots
                For i As Integer = 1 To .RowCount
                    If .RowChecked(i - 1) Then
                        Dim tplBot As New Tuple(Of String, String)(.GetCellText(i, 1), .GetRowNotes(i))

                        lstBots.Add(tplBot)

                    End If
                Next


            End With

            On Error Resume Next
            ' Assigning to the property name sets the value the Get returns.
            SelectedBots = lstBots

            Exit Property
ErrorHandler:
            Dim lngErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description

            MyPrintErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            Resume Next

        End Get
    End Property

    ''' <summary>
    ''' Replacing the WithEvents field moves the NotifyRPABotClientAdded handler to the new client.
    ''' </summary>
    Public WriteOnly Property ServiceClient As CServiceClient

        Set(value As CServiceClient)
            mobjServiceClient = value

        End Set
    End Property

    ''' <summary>
    ''' A Nothing value clears mobjSession but leaves the earlier diagnostics, theme and image list
    ''' in place.
    ''' </summary>
    Public WriteOnly Property Session As CSession

        Set(value As CSession)

            On Error GoTo ErrorHandler

            'Set to the Interface class
            mobjSession = value

            If mobjSession Is Nothing Then
            Else
                With mobjSession
                    'Save the values of the Interface
                    mobjDiag = .Diag
                    mobjTheme = .Theme
                    mobjMainImageList = .MainImageList

                    grdBots.Theme = .Theme
                    grdBots.MainImageList = .MainImageList

                End With

                ApplyTheme()

            End If


CleanExit:
            On Error Resume Next

            Exit Property
ErrorHandler:
            Dim lngErrCode As Integer = Err.Number
            Dim strErrDesc As String = Err.Description

            MyPrintErr(MethodBase.GetCurrentMethod, lngErrCode, strErrDesc)
            Resume Next

        End Set

    End Property

    ''' <summary>
    ''' Unlike Session, this reads Diagnostics, Theme and the language engine straight from the
    ''' interface. If value is not an ISession, TryCast leaves mobjSession Nothing while the other
    ''' fields are still filled.
    ''' </summary>
    Public WriteOnly Property ControlCore As IControlCore

        Set(value As IControlCore)
            On Error GoTo ErrorHandler

            'Set to the Interface class
            mobjSession = TryCast(value, ISession)

            'Save the values of the Interface
            mobjDiag = value.Diagnostics
            mobjTheme = value.Theme
            mobjMainImageList = value.MainImageList

            grdBots.Theme = value.Theme
            grdBots.MainImageList = value.MainImageList
            grdBots.LanguageEngine = value.LanguageEngine

            'mod -20190802 - FIX-127 -
            grdBots.NoRowsToDisplayText = "Scanning..."

            'Set the STart/Stop Scan button theme.
            Me.btnStop.Theme = value.Theme

            With Me.bbrStopOKCancel
                ' Uses the fields set just above, so these assignments must stay after them.
                .Theme = mobjTheme
                .MainImageList = mobjMainImageList

            End With

            ApplyTheme()


CleanExit:
            On Error Resume Next

            Exit Property
ErrorHandler:
            Dim lngErrCode As Integer = Err.Number
            Dim strErrDesc As String = Err.Description

            MyPrintErr(MethodBase.GetCurrentMethod, lngErrCode, strErrDesc)
            Resume Next

        End Set

    End Property


End Class
