' Drives a dialog in which the user schedules one job, either once or on a recurring rule, and
' hands the result back as a schedule item. The caller supplies the session and, for editing, a
' schedule item and mode through the properties. The Load event then builds the controls through
' the layout engine, fills them from the private fields in LoadValues, and displays them. Combo,
' textbox and checkbox events raised by the layout engine copy the user's input into those fields
' and show or hide the recurrence and end-condition rows. On OK the chosen job is resolved,
' Validation checks the fields, and the ScheduleItem getter packs them into a new object for the
' caller.
Imports FOXEnum
Imports FOXDiag
Imports System.Globalization
Imports System.Threading
Imports FOXControls
Imports FOXSession
Imports FOXCore
Imports ValleMex
Imports FOXThemes
Imports DraroRa

''' <summary>
''' Expected use: set Session first, since InitFormLayout and most handlers read mobjSession. For
''' editing, also set Mode and ScheduleItem before the form loads. Then show the dialog and, when
''' DialogResult is OK, read ScheduleItem. Mode and ScheduleItem are independent, so loading a
''' schedule item does not switch the form to Edit mode by itself.
''' </summary>
Public Class frmScheduleItemJob

    ' Constant
    Private Const mstrDEFAULT_NO_DATE As String = "2000/01/01 09:00"
    ''' <summary>
    ''' Used with ParseExact and the invariant culture to build the initial start and end dates from
    ''' mstrDEFAULT_NO_DATE, so those starting values do not depend on the machine's regional
    ''' settings.
    ''' </summary>
    Private Const mstrDEFAULT_DATE_FORMAT As String = "yyyy/MM/dd HH:mm"
    Private Const mstrCOLUMN_KEY_JOB As String = "COLUMN_JOB"
    Private Const mstrKEY_LABEL_STARTFORMAT As String = "lblStartFromat"
    ''' <summary>
    ''' Each key names one control inside the layout engine. Control(key) and SetCellVisibility(key,
    ''' ...) must receive the same key string that InitFormLayout passed when it created the
    ''' control. Every lookup below is guarded by IsNot Nothing, so a mismatched key quietly skips
    ''' that step instead of raising an error.
    ''' </summary>
    Private Const mstrKEY_LABEL_STARTDATE As String = "lblStartDate"
    Private Const mstrKEY_TEXTBOX_STARTDATE As String = "txtStartDate"
    Private Const mstrKEY_LABEL_STARTTIME As String = "lblStartTime"
    Private Const mstrKEY_TEXTBOX_STARTTIME As String = "txtStartTime"
    Private Const mstrKEY_LABEL_SCHEDULETYPE As String = "lblScheduleType"
    Private Const mstrKEY_COMBO_SCHEDULETYPE As String = "cboScheduleType"
    Private Const mstrKEY_HEADER_RECURRENCE As String = "hdrRecurrence"
    Private Const mstrKEY_LABEL_RECURRENCERULES As String = "lblRecurrenceRules"
    Private Const mstrKEY_COMBO_RECURRENCERULES As String = "cboRecurrenceRules"
    Private Const mstrKEY_LABEL_XMINS As String = "lblXMinutes"
    Private Const mstrKEY_TEXTBOX_XMINS As String = "txtXMinutes"
    Private Const mstrKEY_LABEL_XMINS2 As String = "lblXMinutes2"
    Private Const mstrKEY_LABEL_XHRS As String = "lblXHours"
    Private Const mstrKEY_TEXTBOX_XHRS As String = "txtXHours"
    Private Const mstrKEY_LABEL_XHRS2 As String = "lblXHours2"
    Private Const mstrKEY_LABEL_XDAYS As String = "lblXDays"
    Private Const mstrKEY_TEXTBOX_XDAYS As String = "txtXDays"
    Private Const mstrKEY_LABEL_XDAYS2 As String = "lblXDays2"
    Private Const mstrKEY_LABEL_XWEEKS As String = "lblXWeeks"
    Private Const mstrKEY_TEXTBOX_XWEEKS As String = "txtXWeeks"
    Private Const mstrKEY_LABEL_XWEEKS2 As String = "lblXWeeks2"
    ''' <summary>
    ''' Key of the second layout section, which holds the seven day checkboxes. Its panel is hidden
    ''' when built, and HideCheckboxes and ShowCheckboxes toggle it through
    ''' Sections(...).RealSectionPanel.
    ''' </summary>
    Private Const mstrKEY_SECTION_WEEKDAYS As String = "SECTION_WEEKDAYS"
    Private Const mstrKEY_CHECKBOX_MONDAY As String = "chkMonday"
    Private Const mstrKEY_CHECKBOX_TUESDAY As String = "chkTuesday"
    Private Const mstrKEY_CHECKBOX_WEDNESDAY As String = "chkWednesday"
    Private Const mstrKEY_CHECKBOX_THURSDAY As String = "chkThursday"
    Private Const mstrKEY_CHECKBOX_FRIDAY As String = "chkFriday"
    Private Const mstrKEY_CHECKBOX_SATURDAY As String = "chkSaturday"
    Private Const mstrKEY_CHECKBOX_SUNDAY As String = "chkSunday"
    Private Const mstrKEY_LABEL_ENDFORMAT As String = "lblEndFormat"
    Private Const mstrKEY_LABEL_ENDDATETYPE As String = "lbleEndDateType"
    Private Const mstrKEY_COMBO_ENDDATETYPE As String = "cboEndDateType"
    Private Const mstrKEY_LABEL_XRUNS As String = "lblXRuns"
    Private Const mstrKEY_TEXTBOX_XRUNS As String = "txtXRuns"
    Private Const mstrKEY_LABEL_ENDDATE As String = "lblEndDate"
    Private Const mstrKEY_TEXTBOX_ENDDATE As String = "txtEndDate"
    Private Const mstrKEY_LABEL_ENDTIME As String = "lblEndTime"
    Private Const mstrKEY_TEXTBOX_ENDTIME As String = "txtEndTime"
    Private Const mstrKEY_LABEL_JOBSTOADD As String = "lblJobsToAdd"
    Private Const mstrKEY_COMBO_JOBSTOADD As String = "cboJobsToAdd"

    ' Variables
    ' Session
    Private mobjSession As CMgrSession = Nothing
    ''' <summary>
    ''' Copied from the session in the Session setter. The error handlers write a trace entry only
    ''' when this is set and tracing is on; otherwise they fall back to MyPrintErr alone.
    ''' </summary>
    Private mobjDiag As CDiag = Nothing
    Private mobjTheme As CTheme = Nothing
    Private mobjMainImageList As ImageList = Nothing
    Private mobjCurrentUser As CUser = Nothing
    ''' <summary>
    ''' Declared WithEvents so the handlers in the Events region can use Handles clauses on it. It
    ''' is created in New, before Session is assigned, because the Session setter writes ControlCore
    ''' on it.
    ''' </summary>
    Private WithEvents mobjFormLayoutEngine As CFormLayoutEngine = Nothing

    ' Class Level
    Private mlstTimes As List(Of CDropdownItem) = Nothing
    ''' <summary>
    ''' Evaluated when the form object is built, unless the caller overrides it through CurrentDate.
    ''' In Add mode it fills the start date text, and it decides whether rounding the start time
    ''' past midnight moves that date forward.
    ''' </summary>
    Private mdtCurDate As Date = Now
    ''' <summary>
    ''' Backing list for the JobIDs property only. The schedule item's job list is built from
    ''' mdicJobID instead.
    ''' </summary>
    Private mlstJobIDs As New List(Of Integer)
    ''' <summary>
    ''' Maps each job ID to its name, filled in InitFormLayout in the same sorted order as the job
    ''' combo. HandleOKClick searches it to turn the combo's selected tag back into a job ID and
    ''' schedule name.
    ''' </summary>
    Private mdicAvailableJobs As Dictionary(Of Integer, String)

    ' Properties
    Private mvenmFormMode As genmFormMode = genmFormMode.Add
    Private mstrNotes As String = String.Empty
    Private mintScheduleID As Integer = 0

    ''' <summary>
    ''' Selected jobs, keyed by a running index that starts at 1, with the job ID held as a string
    ''' value. HandleOKClick rebuilds it with one entry, and the ScheduleItem getter copies it entry
    ''' by entry into the returned object.
    ''' </summary>
    Private mdicJobID As Dictionary(Of Integer, String) = Nothing
    ''' <summary>
    ''' Holds the parsed start date and time. It starts at the default date, is overwritten by the
    ''' ScheduleItem setter in Edit mode, and is set from mstrStartDate and mstrStartTime in
    ''' Validation.
    ''' </summary>
    Private mdtStartDate As Date = Date.ParseExact(mstrDEFAULT_NO_DATE, mstrDEFAULT_DATE_FORMAT, System.Globalization.CultureInfo.InvariantCulture)
    ''' <summary>
    ''' These four strings hold the last non-blank, trimmed text typed into the start and end
    ''' date/time boxes. The change handlers ignore blank text, so clearing a box keeps the previous
    ''' value here.
    ''' </summary>
    Private mstrStartDate As String = String.Empty
    Private mstrStartTime As String = String.Empty
    Private mdtEndDate As Date = Date.ParseExact(mstrDEFAULT_NO_DATE, mstrDEFAULT_DATE_FORMAT, System.Globalization.CultureInfo.InvariantCulture)
    Private mstrEndDate As String = String.Empty
    Private mstrEndTime As String = String.Empty
    ''' <summary>
    ''' Chosen from the end-type combo. NoEndDate needs no further input; EndDate uses mstrEndDate
    ''' and mstrEndTime; NumberOfRuns uses mstrNumberOfRuns.
    ''' </summary>
    Private mvenmScheduleEndType As genmScheduleEndType = genmScheduleEndType.NoEndDate
    ''' <summary>
    ''' Starts at NONE, which matches none of the rule combo's items. LoadValues then selects Days
    ''' for a new schedule.
    ''' </summary>
    Private mvenmScheduleRecurrenceRule As genmScheduleRecurrenceRule = genmScheduleRecurrenceRule.NONE
    Private mvenmScheduleType As genmScheduleType = genmScheduleType.Once
    Private mvenmScheduleTriggerType As genmMgrTriggerType = genmMgrTriggerType.ScheduleItem
    Private mvenmScheduleItemType As genmScheduleItemType = genmScheduleItemType.Job
    Private mstrScheduleName As String = String.Empty
    Private mblnActive As Boolean = False
    ''' <summary>
    ''' One flag per weekday. HandleCheckboxChanged sets each flag from its checkbox, and the
    ''' ScheduleItem property copies the flags in and out.
    ''' </summary>
    Private mblnSunday As Boolean = False
    Private mblnMonday As Boolean = False
    Private mblnTuesday As Boolean = False
    Private mblnWednesday As Boolean = False
    Private mblnThursday As Boolean = False
    Private mblnFriday As Boolean = False
    Private mblnSaturday As Boolean = False
    ''' <summary>
    ''' The interval counts are kept as text, just as typed in the spin textboxes.
    ''' HandleRecurrenceRuleChanged resets the counts of rules that are not selected to these same
    ''' defaults ("15" for minutes, "1" for the others). Validation checks only the count of the
    ''' selected rule, using IsNumeric.
    ''' </summary>
    Private mstrNumberOfMins As String = "15"
    Private mstrNumberOfHrs As String = "1"
    Private mstrNumberOfDays As String = "1"
    Private mstrNumberOfWeeks As String = "1"
    ''' <summary>
    ''' "2" matches the first argument given to the runs spinner in InitFormLayout, where the
    ''' interval spinners are given 1.
    ''' </summary>
    Private mstrNumberOfRuns As String = "2"

    ''' <summary>
    ''' Sets up only the window frame and the two job dictionaries. No layout controls exist until
    ''' the Load event runs InitFormLayout.
    ''' </summary>
    Public Sub New()
        ' The error pattern used throughout: an error jumps to PROC_ERR, which logs it and then
        ' uses Resume Next to continue at the statement after the one that failed. A failing step
        ' therefore does not stop the rest of the method.
        On Error GoTo PROC_ERR
        InitializeComponent()
        mobjFormLayoutEngine = New CFormLayoutEngine
        mdicJobID = New Dictionary(Of Integer, String)
        mdicAvailableJobs = New Dictionary(Of Integer, String)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = windows.forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        MyBase.Text = "Schedule a job"
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Size = New Size(600, 450)
        ' Starting as Cancel means that closing the window any way other than through
        ' HandleOKClick reports Cancel to the caller.
        Me.DialogResult = DialogResult.Cancel


PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Builds and fills the layout each time the form loads. It relies on Session having been set
    ''' before the dialog is shown.
    ''' </summary>
    Private Sub frmScheduleItemJob_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        On Error GoTo PROC_ERR

        Me.CenterToParent()

        ' If mobjSession is still Nothing here, each Lang call in InitFormLayout errors and is
        ' resumed past, so the form comes up with missing captions rather than failing.
        InitFormLayout()

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' When the button bar handles the key, the function returns True without calling the base.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, keyData As System.Windows.Forms.Keys) As Boolean
        On Error GoTo PROC_ERR
        ' Lets the button bar act on the key before the form does. InitFormLayout binds Enter to
        ' OK and Escape to Cancel, so those keys are consumed here and never reach the base class.
        If mobjFormLayoutEngine.BottomButtonBar IsNot Nothing Then
            If mobjFormLayoutEngine.bottombuttonbar.handlehotkeys(keyData) Then
                Return True
            End If
        End If

        Return MyBase.ProcessCmdKey(msg, keyData)

PROC_EXIT:
        On Error Resume Next
        Exit Function

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Function
    ''' <summary>
    ''' Only the form's back colour is themed here. It is called from the Session setter, so it runs
    ''' before the controls exist.
    ''' </summary>
    Private Sub ApplyTheme()
        On Error GoTo PROC_ERR

        If mobjSession.Theme Is Nothing Then Exit Sub

        Me.BackColor = mobjSession.Theme.FormBackcolor

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Unticks each weekday checkbox but leaves the mbln day flags alone. Those flags change only
    ''' through HandleCheckboxChanged, if unticking a box raises CheckboxCheckedChanged.
    ''' </summary>
    Private Sub ClearCheckboxes()
        On Error GoTo PROC_ERR

        If mobjFormLayoutEngine Is Nothing OrElse mobjSession Is Nothing Then Exit Sub

        ' Returns early when the weekday section was never added, so the checkbox lookups below
        ' are not attempted.
        If mobjFormLayoutEngine.Sections(mstrKEY_SECTION_WEEKDAYS) Is Nothing Then Exit Sub

        With mobjFormLayoutEngine
            If .Control(mstrKEY_CHECKBOX_SUNDAY) IsNot Nothing Then
                CType(.Control(mstrKEY_CHECKBOX_SUNDAY), ccCheckbox).Checked = False
            End If

            If .Control(mstrKEY_CHECKBOX_MONDAY) IsNot Nothing Then
                CType(.Control(mstrKEY_CHECKBOX_MONDAY), ccCheckbox).Checked = False
            End If

            If .Control(mstrKEY_CHECKBOX_TUESDAY) IsNot Nothing Then
                CType(.Control(mstrKEY_CHECKBOX_TUESDAY), ccCheckbox).Checked = False
            End If

            If .Control(mstrKEY_CHECKBOX_WEDNESDAY) IsNot Nothing Then
                CType(.Control(mstrKEY_CHECKBOX_WEDNESDAY), ccCheckbox).Checked = False
            End If

            If .Control(mstrKEY_CHECKBOX_THURSDAY) IsNot Nothing Then
                CType(.Control(mstrKEY_CHECKBOX_THURSDAY), ccCheckbox).Checked = False
            End If

            If .Control(mstrKEY_CHECKBOX_FRIDAY) IsNot Nothing Then
                CType(.Control(mstrKEY_CHECKBOX_FRIDAY), ccCheckbox).Checked = False
            End If

            If .Control(mstrKEY_CHECKBOX_SATURDAY) IsNot Nothing Then
                CType(.Control(mstrKEY_CHECKBOX_SATURDAY), ccCheckbox).Checked = False
            End If
        End With

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Opens the multi-job picker dialog seeded with the current mdicJobID. On OK it replaces
    ''' mdicJobID with the picker's dictionary, then matches each ID against the session's jobs. The
    ''' layout is refreshed only when at least one ID matched a job.
    ''' </summary>
    Private Sub HandleAddJobs()

        Dim objJob As CJob = Nothing
        Dim objFormAddScheduleItemJobs As New frmAddScheduleItemJobs
        Dim lstJobs As New List(Of CJob)

        On Error GoTo PROC_ERR

        If mobjFormLayoutEngine Is Nothing OrElse mobjSession Is Nothing Then GoTo PROC_EXIT


        With objFormAddScheduleItemJobs
            .Session = mobjSession
            ' The picker receives the same dictionary instance this form holds, not a copy.
            .JobIDs = Me.mdicJobID
            .ShowDialog(Me)
            If .DialogResult <> DialogResult.OK Then GoTo PROC_EXIT
            mdicJobID = .JobIDs
        End With

        ' Each value in mdicJobID is a job ID string that the For Each turns into an Integer. The
        ' inner loop is a linear scan of the session's jobs, so every ID costs one pass over all
        ' jobs.
        For Each intJobID As Integer In mdicJobID.Values
            For Each objCurJob As CJob In mobjSession.Jobs.Values
                If objCurJob.JobID = intJobID Then
                    objJob = objCurJob
                    lstJobs.Add(objJob)
                End If
            Next
        Next

        ' Nothing is refreshed when no picked ID matched a session job. mdicJobID still keeps the
        ' picker's result in that case.
        If lstJobs.Count < 1 Then GoTo PROC_EXIT
        mobjFormLayoutEngine.RefreshDisplay()


PROC_EXIT:
        On Error Resume Next
        objJob = Nothing

        ' PROC_EXIT is reached on every path, including the early GoTo after a non-OK result, so
        ' the picker form is closed here each time.
        If Not objFormAddScheduleItemJobs Is Nothing Then
            objFormAddScheduleItemJobs.Close()
            objFormAddScheduleItemJobs = Nothing
        End If

        Exit Sub

PROC_ERR:
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Explicitly sets Cancel before closing, so any earlier DialogResult value is overwritten.
    ''' </summary>
    Private Sub HandleCancelClick()

        On Error GoTo PROC_ERR

        Me.DialogResult = DialogResult.Cancel
        Me.Close()

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' Copies one checkbox's state into its matching day flag, chosen by the control key that
    ''' raised the event. For example, the key "chkFriday" reads that checkbox and stores its
    ''' Checked value in mblnFriday.
    ''' </summary>
    Private Sub HandleCheckboxChanged(strKey As String)
        On Error GoTo PROC_ERR

        If mobjFormLayoutEngine Is Nothing OrElse mobjSession Is Nothing Then Exit Sub
        If mobjFormLayoutEngine.Sections(mstrKEY_SECTION_WEEKDAYS) Is Nothing Then Exit Sub

        With mobjFormLayoutEngine
            Select Case strKey
                Case mstrKEY_CHECKBOX_SUNDAY
                    If .Control(mstrKEY_CHECKBOX_SUNDAY) IsNot Nothing Then
                        With CType(.Control(mstrKEY_CHECKBOX_SUNDAY), ccCheckbox)
                            mblnSunday = .Checked
                        End With
                    End If

                Case mstrKEY_CHECKBOX_MONDAY
                    If .Control(mstrKEY_CHECKBOX_MONDAY) IsNot Nothing Then
                        With CType(.Control(mstrKEY_CHECKBOX_MONDAY), ccCheckbox)
                            mblnMonday = .Checked
                        End With
                    End If

                Case mstrKEY_CHECKBOX_TUESDAY
                    If .Control(mstrKEY_CHECKBOX_TUESDAY) IsNot Nothing Then
                        With CType(.Control(mstrKEY_CHECKBOX_TUESDAY), ccCheckbox)
                            mblnTuesday = .Checked
                        End With
                    End If

                Case mstrKEY_CHECKBOX_WEDNESDAY
                    If .Control(mstrKEY_CHECKBOX_WEDNESDAY) IsNot Nothing Then
                        With CType(.Control(mstrKEY_CHECKBOX_WEDNESDAY), ccCheckbox)
                            mblnWednesday = .Checked
                        End With
                    End If

                Case mstrKEY_CHECKBOX_THURSDAY
                    If .Control(mstrKEY_CHECKBOX_THURSDAY) IsNot Nothing Then
                        With CType(.Control(mstrKEY_CHECKBOX_THURSDAY), ccCheckbox)
                            mblnThursday = .Checked
                        End With
                    End If

                Case mstrKEY_CHECKBOX_FRIDAY
                    If .Control(mstrKEY_CHECKBOX_FRIDAY) IsNot Nothing Then
                        With CType(.Control(mstrKEY_CHECKBOX_FRIDAY), ccCheckbox)
                            mblnFriday = .Checked
                        End With
                    End If

                Case mstrKEY_CHECKBOX_SATURDAY
                    If .Control(mstrKEY_CHECKBOX_SATURDAY) IsNot Nothing Then
                        With CType(.Control(mstrKEY_CHECKBOX_SATURDAY), ccCheckbox)
                            mblnSaturday = .Checked
                        End With
                    End If

                ' A key that matches none of the weekday keys unticks all the boxes instead of
                ' updating a flag.
                Case Else
                    ClearCheckboxes()
            End Select
        End With

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' Reads the end type from the combo and then sets which end inputs are shown. EndDate shows
    ''' the end date and time boxes, refilled from the stored strings. NumberOfRuns shows the runs
    ''' box. Any other type hides all three.
    ''' </summary>
    Private Sub HandleEndDateTypeChanged()
        Dim dtmEndDate As Date
        Dim dtmEndTime As Date

        On Error GoTo PROC_ERR

        If mobjFormLayoutEngine Is Nothing OrElse mobjSession Is Nothing Then Exit Sub
        If mobjFormLayoutEngine.Control(mstrKEY_COMBO_ENDDATETYPE) Is Nothing Then Exit Sub

        With CType(mobjFormLayoutEngine.Control(mstrKEY_COMBO_ENDDATETYPE), ccCombo)
            If Not .SelectedItemTag Is Nothing Then
                mvenmScheduleEndType = CType(.SelectedItemTag, genmScheduleEndType)
            End If
        End With

        ' When the combo has no selected tag, the previous mvenmScheduleEndType is kept and this
        ' switch uses it.
        Select Case mvenmScheduleEndType
            Case FOXEnum.genmScheduleEndType.EndDate
                If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDDATE) IsNot Nothing Then
                    With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDDATE), ucTextbox)
                        .Text = mstrEndDate
                        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_ENDDATE, True)
                    End With
                End If

                If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDTIME) IsNot Nothing Then
                    With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDTIME), ucTextbox)
                        .Text = mstrEndTime
                        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_ENDTIME, True)
                    End With
                End If

                ' The runs text is rewritten from the stored count before its row is hidden, so
                ' switching back to NumberOfRuns later shows the last value entered.
                If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XRUNS) IsNot Nothing Then
                    With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XRUNS), ucTextbox)
                        .Text = mstrNumberOfRuns
                    End With

                    mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XRUNS, False)
                End If
            Case FOXEnum.genmScheduleEndType.NumberOfRuns
                If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDDATE) IsNot Nothing Then
                    With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDDATE), ucTextbox)
                        .Text = mstrEndDate
                    End With

                    mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_ENDDATE, False)
                End If

                If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDTIME) IsNot Nothing Then
                    With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDTIME), ucTextbox)
                        .Text = mstrEndTime
                    End With
                    mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_ENDTIME, False)
                End If

                If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XRUNS) IsNot Nothing Then
                    mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XRUNS, True)
                End If
            Case Else
                If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDDATE) IsNot Nothing Then
                    mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_ENDDATE, False)
                End If

                If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDTIME) IsNot Nothing Then
                    mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_ENDTIME, False)
                End If

                If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XRUNS) IsNot Nothing Then
                    mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XRUNS, False)
                End If
        End Select

        ' Visibility changes made through SetCellVisibility above are followed by this refresh
        ' call.
        mobjFormLayoutEngine.RefreshDisplay()

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' Stores the trimmed end date text, but only when it is not blank. Validation later combines
    ''' it with mstrEndTime.
    ''' </summary>
    Private Sub HandleEndDateValueChanged()

        Dim dtmEndDate As Date

        On Error GoTo PROC_ERR

        If mobjFormLayoutEngine Is Nothing OrElse mobjSession Is Nothing Then Exit Sub
        If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDDATE) Is Nothing Then Exit Sub

        If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDDATE) IsNot Nothing Then
            With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDDATE), ucTextbox)
                ' Blank or whitespace text is ignored, so mstrEndDate keeps its earlier value. The
                ' Weeks branch of HandleRecurrenceRuleChanged relies on this when it clears the
                ' box.
                If Not String.IsNullOrWhiteSpace(.Text.Trim) Then
                    mstrEndDate = .Text.Trim
                End If
            End With
        End If


PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' Same rule as HandleEndDateValueChanged: mstrEndTime is only ever replaced by non-blank,
    ''' trimmed text.
    ''' </summary>
    Private Sub HandleEndTimeValueChanged()

        Dim dtmEndTime As Date

        On Error GoTo PROC_ERR

        If mobjFormLayoutEngine Is Nothing OrElse mobjSession Is Nothing Then Exit Sub
        If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDTIME) Is Nothing Then Exit Sub


        If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDTIME) IsNot Nothing Then
            With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDTIME), ucTextbox)
                If Not String.IsNullOrWhiteSpace(.Text.Trim) Then
                    mstrEndTime = .Text.Trim
                End If
            End With
        End If

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' Same rule for the start time. Picking an entry from the time dropdown is expected to reach
    ''' here as a text change, since the dropdown is set to clear the text when an item is selected.
    ''' </summary>
    Private Sub HandleStartTimeValueChanged()

        Dim dtmStartTime As Date

        On Error GoTo PROC_ERR

        If mobjFormLayoutEngine Is Nothing OrElse mobjSession Is Nothing Then Exit Sub
        If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_STARTTIME) Is Nothing Then Exit Sub


        If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_STARTTIME) IsNot Nothing Then
            With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_STARTTIME), ucTextbox)
                If Not String.IsNullOrWhiteSpace(.Text.Trim) Then
                    mstrStartTime = .Text.Trim
                End If
            End With
        End If

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' Opens a fixed help page through the session. The path is relative to wherever the session
    ''' resolves help files.
    ''' </summary>
    Private Sub HandleHelpClick()

        On Error GoTo PROC_ERR

        mobjSession.ShowHelp("FoxHub\Using_FoxHub.htm")

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' Turns the job combo's selection into mdicJobID and the schedule name, runs Validation, and
    ''' closes with OK only when it passes. On a validation failure the dialog stays open so the
    ''' user can correct the input.
    ''' </summary>
    Private Sub HandleOKClick()

        On Error GoTo PROC_ERR
        Dim intIndex As Integer = 0

        If mobjFormLayoutEngine.Control(mstrKEY_COMBO_JOBSTOADD) IsNot Nothing Then

            With CType(mobjFormLayoutEngine.Control(mstrKEY_COMBO_JOBSTOADD), ccCombo)
                If Not .SelectedItemTag Is Nothing Then
                    ' The job list is emptied before matching. If the selected tag matches no
                    ' entry in mdicAvailableJobs, the list stays empty and Validation then reports
                    ' that no job was chosen.
                    mdicJobID.Clear()
                    For Each item In mdicAvailableJobs
                        ' The combo tag is the job ID as text, so the ID is compared as an ordinal
                        ' string. For example, job ID 42 becomes mdicJobID {1: "42"}, and that
                        ' job's name becomes the schedule name.
                        If String.CompareOrdinal(item.Key.ToString, CStr(.selecteditemtag)) = 0 Then
                            intIndex += 1
                            mdicJobID.Add(intIndex, item.Key.ToString)
                            mstrScheduleName = item.Value
                            Exit For
                        End If
                    Next
                End If
            End With

        End If

        ' Validation has already shown its own warning and focused the bad field, so this only has
        ' to stop here.
        If Validation() = False Then Exit Sub


        ' The notes are read back from the layout engine only when the input is accepted, so
        ' cancelling leaves mstrNotes as it was.
        mstrNotes = mobjFormLayoutEngine.NotesText
        Me.DialogResult = DialogResult.OK
        Me.Close()

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Reads the recurrence rule and, but only for a recurring schedule, sets up the matching
    ''' fields. The chosen rule's count box is shown with its stored value, and the other count
    ''' boxes and their fields are reset to defaults and hidden. The end-type row is re-evaluated as
    ''' well. For example, enter 30 minutes, switch to Hours, then back to Minutes: the minutes box
    ''' shows 15, because leaving Minutes reset mstrNumberOfMins.
    ''' </summary>
    Private Sub HandleRecurrenceRuleChanged()
        Dim blnVisible As Boolean = False
        Dim dtmEndDate As Date
        Dim dtmEndTime As Date

        On Error GoTo PROC_ERR

        If mobjFormLayoutEngine Is Nothing OrElse mobjSession Is Nothing Then Exit Sub
        If mobjFormLayoutEngine.Control(mstrKEY_COMBO_RECURRENCERULES) Is Nothing Then Exit Sub


        With CType(mobjFormLayoutEngine.Control(mstrKEY_COMBO_RECURRENCERULES), ccCombo)
            If Not .SelectedItemTag Is Nothing Then
                mvenmScheduleRecurrenceRule = CType(.SelectedItemTag, genmScheduleRecurrenceRule)
            End If
        End With

        ' For a Once schedule the rule is still recorded above, but no rows are shown or hidden;
        ' HideRecurrence has already hidden them.
        If mvenmScheduleType = genmScheduleType.Recurring Then

            Select Case mvenmScheduleRecurrenceRule
                Case genmScheduleRecurrenceRule.Minutes
                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XMINS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XMINS), ucTextbox)
                            blnVisible = True
                            .Text = mstrNumberOfMins
                        End With
                        ' blnVisible is reused across the blocks below, and each block assigns it
                        ' before use, so the earlier value carries no meaning.
                        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XMINS, blnVisible)

                    End If

                    ' Both the textbox and the backing string are reset. The explicit assignment
                    ' to mstrNumberOfHrs keeps the field at "1" even if setting the text raises no
                    ' change event.
                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XHRS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XHRS), ucTextbox)
                            .Text = "1"
                        End With
                        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XHRS, False)
                    End If
                    ' Hours are reset to "1" whether or not the hours control exists, so the
                    ' ScheduleItem getter never reports an hours count left over from an earlier
                    ' rule.
                    mstrNumberOfHrs = "1"


                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XDAYS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XDAYS), ucTextbox)
                            .Text = "1"
                        End With
                        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XDAYS, False)
                    End If
                    mstrNumberOfDays = "1"

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XWEEKS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XWEEKS), ucTextbox)
                            .Text = "1"
                        End With
                        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XWEEKS, False)
                    End If
                    mstrNumberOfWeeks = "1"

                    ' Non-week rules untick and hide the weekday checkboxes, in that order, while
                    ' the section panel still exists.
                    If mobjFormLayoutEngine.Sections(mstrKEY_SECTION_WEEKDAYS) IsNot Nothing Then
                        ClearCheckboxes()
                        HideCheckboxes()
                    End If

                    ' The end-type combo is shown again here and its current tag is read again,
                    ' because the end date, end time and runs rows below depend on it.
                    If mobjFormLayoutEngine.Control(mstrKEY_COMBO_ENDDATETYPE) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_COMBO_ENDDATETYPE), ccCombo)
                            mobjFormLayoutEngine.SetCellVisibility(mstrKEY_COMBO_ENDDATETYPE, True)

                            If Not .SelectedItemTag Is Nothing Then
                                mvenmScheduleEndType = CType(.SelectedItemTag, genmScheduleEndType)
                            End If
                        End With
                    End If

                    ' The end date and time boxes are shown and refilled only for the EndDate
                    ' type. Otherwise they are hidden but their text is kept.
                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDDATE) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDDATE), ucTextbox)
                            If mvenmScheduleEndType = genmScheduleEndType.EndDate Then
                                blnVisible = True
                                .Text = mstrEndDate

                            Else
                                blnVisible = False
                            End If
                            mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_ENDDATE, blnVisible)

                        End With
                    End If

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDTIME) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDTIME), ucTextbox)
                            If mvenmScheduleEndType = genmScheduleEndType.EndDate Then
                                blnVisible = True
                                .Text = mstrEndTime

                            Else
                                blnVisible = False

                            End If

                            mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_ENDTIME, blnVisible)
                        End With
                    End If

                    ' The runs text is refreshed from mstrNumberOfRuns in every case, and the row
                    ' is shown only for NumberOfRuns.
                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XRUNS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XRUNS), ucTextbox)
                            If mvenmScheduleEndType = genmScheduleEndType.NumberOfRuns Then
                                blnVisible = True
                            Else
                                blnVisible = False
                            End If
                            .Text = mstrNumberOfRuns
                            mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XRUNS, blnVisible)
                        End With
                    End If


                ' Mirror of the Minutes case, with the hours box as the one shown and minutes
                ' reset to "15".
                Case genmScheduleRecurrenceRule.Hours
                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XMINS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XMINS), ucTextbox)
                            .Text = "15"
                        End With
                        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XMINS, False)
                    End If
                    mstrNumberOfMins = "15"

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XHRS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XHRS), ucTextbox)
                            .Text = mstrNumberOfHrs
                        End With
                        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XHRS, True)
                    End If

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XDAYS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XDAYS), ucTextbox)
                            .Text = "1"
                        End With
                        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XDAYS, False)
                    End If
                    mstrNumberOfDays = "1"

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XWEEKS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XWEEKS), ucTextbox)
                            .Text = "1"
                        End With
                        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XWEEKS, False)
                    End If

                    mstrNumberOfWeeks = "1"
                    If mobjFormLayoutEngine.Sections(mstrKEY_SECTION_WEEKDAYS) IsNot Nothing Then
                        ClearCheckboxes()
                        HideCheckboxes()
                    End If

                    If mobjFormLayoutEngine.Control(mstrKEY_COMBO_ENDDATETYPE) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_COMBO_ENDDATETYPE), ccCombo)
                            mobjFormLayoutEngine.SetCellVisibility(mstrKEY_COMBO_ENDDATETYPE, True)
                            If Not .SelectedItemTag Is Nothing Then
                                mvenmScheduleEndType = CType(.SelectedItemTag, genmScheduleEndType)
                            End If
                        End With
                    End If

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDDATE) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDDATE), ucTextbox)
                            If mvenmScheduleEndType = genmScheduleEndType.EndDate Then
                                blnVisible = True
                                .Text = mstrEndDate
                            Else
                                blnVisible = False
                            End If
                            mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_ENDDATE, blnVisible)
                        End With
                    End If

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDTIME) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDTIME), ucTextbox)
                            If mvenmScheduleEndType = genmScheduleEndType.EndDate Then
                                blnVisible = True
                                .Text = mstrEndTime
                            Else
                                blnVisible = False
                            End If
                            mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_ENDTIME, blnVisible)
                        End With
                    End If

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XRUNS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XRUNS), ucTextbox)
                            If mvenmScheduleEndType = genmScheduleEndType.NumberOfRuns Then
                                blnVisible = True
                            Else
                                blnVisible = False
                            End If
                            .Text = mstrNumberOfRuns
                            mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XRUNS, blnVisible)
                        End With
                    End If

                ' Mirror of the Minutes case, with the days box as the one shown and minutes,
                ' hours and weeks reset.
                Case genmScheduleRecurrenceRule.Days
                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XMINS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XMINS), ucTextbox)
                            .Text = "15"
                        End With
                        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XMINS, False)
                    End If
                    mstrNumberOfMins = "15"

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XHRS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XHRS), ucTextbox)
                            .Text = "1"
                        End With
                        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XHRS, False)
                    End If
                    mstrNumberOfHrs = "1"


                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XDAYS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XDAYS), ucTextbox)
                            .Text = mstrNumberOfDays
                        End With
                        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XDAYS, True)
                    End If

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XWEEKS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XWEEKS), ucTextbox)
                            .Text = "1"
                        End With
                        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XWEEKS, False)
                    End If
                    mstrNumberOfWeeks = "1"

                    If mobjFormLayoutEngine.Sections(mstrKEY_SECTION_WEEKDAYS) IsNot Nothing Then
                        ClearCheckboxes()
                        HideCheckboxes()
                    End If

                    If mobjFormLayoutEngine.Control(mstrKEY_COMBO_ENDDATETYPE) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_COMBO_ENDDATETYPE), ccCombo)
                            mobjFormLayoutEngine.SetCellVisibility(mstrKEY_COMBO_ENDDATETYPE, True)
                            If Not .SelectedItemTag Is Nothing Then
                                mvenmScheduleEndType = CType(.SelectedItemTag, genmScheduleEndType)
                            End If
                        End With
                    End If

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDDATE) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDDATE), ucTextbox)
                            If mvenmScheduleEndType = genmScheduleEndType.EndDate Then
                                blnVisible = True
                                .Text = mstrEndDate
                            Else
                                blnVisible = False
                            End If
                            mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_ENDDATE, blnVisible)
                        End With
                    End If

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDTIME) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDTIME), ucTextbox)
                            If mvenmScheduleEndType = genmScheduleEndType.EndDate Then
                                blnVisible = True
                                .Text = mstrEndTime
                            Else
                                blnVisible = False
                            End If
                            mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_ENDTIME, blnVisible)
                        End With
                    End If

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XRUNS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XRUNS), ucTextbox)
                            If mvenmScheduleEndType = genmScheduleEndType.NumberOfRuns Then
                                blnVisible = True
                            Else
                                blnVisible = False
                            End If
                            .Text = mstrNumberOfRuns
                            mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XRUNS, blnVisible)
                        End With
                    End If

                ' Week rule: only the weeks box is shown. Unlike the other rules, the weekday
                ' checkboxes are not cleared or hidden here.
                Case genmScheduleRecurrenceRule.Weeks
                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XMINS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XMINS), ucTextbox)
                            .Text = "15"
                        End With
                        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XMINS, False)
                    End If
                    mstrNumberOfMins = "15"

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XHRS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XHRS), ucTextbox)
                            .Text = "1"
                        End With
                        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XHRS, False)
                    End If
                    mstrNumberOfHrs = "1"

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XDAYS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XDAYS), ucTextbox)
                            .Text = "1"
                        End With
                        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XDAYS, False)
                    End If
                    mstrNumberOfDays = "1"

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XWEEKS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XWEEKS), ucTextbox)
                            .Text = mstrNumberOfWeeks
                        End With
                        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XWEEKS, True)
                    End If

                    If mobjFormLayoutEngine.Sections(mstrKEY_SECTION_WEEKDAYS) IsNot Nothing Then
                    End If

                    If mobjFormLayoutEngine.Control(mstrKEY_COMBO_ENDDATETYPE) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_COMBO_ENDDATETYPE), ccCombo)
                            mobjFormLayoutEngine.SetCellVisibility(mstrKEY_COMBO_ENDDATETYPE, True)
                            If Not .SelectedItemTag Is Nothing Then
                                mvenmScheduleEndType = CType(.SelectedItemTag, genmScheduleEndType)
                            End If
                        End With
                    End If

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDDATE) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDDATE), ucTextbox)
                            If mvenmScheduleEndType = genmScheduleEndType.EndDate Then
                                blnVisible = True
                                .Text = mstrEndDate
                            Else
                                blnVisible = False
                                ' The hidden end date box is blanked here.
                                ' HandleEndDateValueChanged ignores blank text, so mstrEndDate
                                ' keeps its value and reappears if EndDate is chosen again.
                                .Text = ""
                            End If
                            mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_ENDDATE, blnVisible)
                        End With
                    End If

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDTIME) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDTIME), ucTextbox)
                            If mvenmScheduleEndType = genmScheduleEndType.EndDate Then
                                blnVisible = True
                                .Text = mstrEndTime
                            Else
                                blnVisible = False
                                .Text = ""
                            End If
                            mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_ENDTIME, blnVisible)
                        End With
                    End If

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XRUNS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XRUNS), ucTextbox)
                            If mvenmScheduleEndType = genmScheduleEndType.NumberOfRuns Then
                                blnVisible = True
                            Else
                                blnVisible = False
                            End If
                            .Text = mstrNumberOfRuns
                            mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XRUNS, blnVisible)
                        End With
                    End If
                Case Else
                    'this will never happen but just
                    'in case a default should be sat.
                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XMINS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XMINS), ucTextbox)
                            .Text = "15"
                        End With
                        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XMINS, False)
                    End If
                    mstrNumberOfMins = "15"

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XHRS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XHRS), ucTextbox)
                            .Text = "1"
                        End With
                        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XHRS, False)
                    End If
                    mstrNumberOfHrs = "1"

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XDAYS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XDAYS), ucTextbox)
                            .Text = "1"
                        End With
                        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XDAYS, False)
                    End If
                    mstrNumberOfDays = "1"

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XWEEKS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XWEEKS), ucTextbox)
                            .Text = "1"
                        End With
                        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XWEEKS, False)
                    End If
                    mstrNumberOfWeeks = "1"

                    If mobjFormLayoutEngine.Control(mstrKEY_COMBO_ENDDATETYPE) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_COMBO_ENDDATETYPE), ccCombo)
                            ' The end type is forced back to NoEndDate and its combo is hidden.
                            ' The field is also set directly on the next statement, because False
                            ' is passed here and this branch does not rely on any change event.
                            .SelectItemByTag(genmScheduleEndType.NoEndDate, False)
                            mobjFormLayoutEngine.SetCellVisibility(mstrKEY_COMBO_ENDDATETYPE, False)
                        End With
                    End If
                    mvenmScheduleEndType = genmScheduleEndType.NoEndDate

                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDDATE) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDDATE), ucTextbox)
                            .Text = ""
                            mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_ENDDATE, False)
                        End With
                    End If


                    ' The end date returns to the same default value the field was built with.
                    mdtEndDate = Date.ParseExact(mstrDEFAULT_NO_DATE, mstrDEFAULT_DATE_FORMAT, System.Globalization.CultureInfo.InvariantCulture)
                    If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XRUNS) IsNot Nothing Then
                        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XRUNS), ucTextbox)
                            .Text = mstrNumberOfRuns
                            mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_XRUNS, False)
                        End With
                    End If
            End Select

        End If

        ' One refresh after all visibility changes, run even when the schedule type is not
        ' Recurring.
        mobjFormLayoutEngine.RefreshDisplay()

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' Reads Once or Recurring from the combo, resizes the dialog to fit, and shows or hides the
    ''' recurrence block. Recurring uses the full 600 by 450 size; Once shrinks the height to 260.
    ''' </summary>
    Private Sub HandleScheduleTypeChanged()
        On Error GoTo PROC_ERR

        If mobjFormLayoutEngine Is Nothing OrElse mobjSession Is Nothing Then Exit Sub


        ' Unlike the other handlers, this lookup is not guarded here; the caller in
        ' ComboSelectionChanged has already checked that the combo exists.
        With CType(mobjFormLayoutEngine.Control(mstrKEY_COMBO_SCHEDULETYPE), ccCombo)
            If Not .SelectedItemTag Is Nothing Then
                mvenmScheduleType = CType(.SelectedItemTag, genmScheduleType)
            End If
        End With

        Select Case mvenmScheduleType
            Case genmScheduleType.Recurring
                ' Restores the height that a previous switch to Once may have reduced.
                Me.Size = New Size(600, 450)
                ShowRecurrence()
                ' ShowRecurrence shows only the header and two combos. Reselecting the stored rule
                ' here is what leads, through ComboSelectionChanged if the selection raises it, to
                ' HandleRecurrenceRuleChanged, which shows the correct count and end rows.
                With CType(mobjFormLayoutEngine.Control(mstrKEY_COMBO_RECURRENCERULES), ccCombo)
                    .SelectItemByTag(mvenmScheduleRecurrenceRule, True)
                End With

            Case Else
                ' With the recurrence rows hidden, the shorter dialog height is enough for the
                ' rest of the controls.
                Me.Size = New Size(600, 260)
                HideRecurrence()
        End Select

        mobjFormLayoutEngine.RefreshDisplay()

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Stores the trimmed start date text when it is not blank. Validation parses it together with
    ''' mstrStartTime.
    ''' </summary>
    Private Sub HandleStartDateValueChanged()

        Dim dtmStartDate As Date

        On Error GoTo PROC_ERR

        If mobjFormLayoutEngine Is Nothing OrElse mobjSession Is Nothing Then Exit Sub
        If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_STARTDATE) Is Nothing Then Exit Sub


        If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_STARTDATE) IsNot Nothing Then
            With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_STARTDATE), ucTextbox)
                If Not String.IsNullOrWhiteSpace(.Text.Trim) Then
                    mstrStartDate = .Text.Trim
                End If
            End With
        End If


PROC_EXIT:
        On Error Resume Next
        Exit Sub


PROC_ERR:
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' Hides the weekday section panel and each checkbox cell, leaving their checked state
    ''' untouched.
    ''' </summary>
    Private Sub HideCheckboxes()
        On Error GoTo PROC_ERR

        If mobjFormLayoutEngine Is Nothing OrElse mobjSession Is Nothing Then Exit Sub
        If mobjFormLayoutEngine.Sections(mstrKEY_SECTION_WEEKDAYS) Is Nothing Then Exit Sub

        With mobjFormLayoutEngine
            ' The whole section panel is hidden first. Hiding only the cells would still leave the
            ' section's panel on the form.
            .Sections(mstrKEY_SECTION_WEEKDAYS).RealSectionPanel.Visible = False
            If .Control(mstrKEY_CHECKBOX_SUNDAY) IsNot Nothing Then
                .SetCellVisibility(mstrKEY_CHECKBOX_SUNDAY, False)
            End If

            If .Control(mstrKEY_CHECKBOX_MONDAY) IsNot Nothing Then
                .SetCellVisibility(mstrKEY_CHECKBOX_MONDAY, False)
            End If

            If .Control(mstrKEY_CHECKBOX_TUESDAY) IsNot Nothing Then
                .SetCellVisibility(mstrKEY_CHECKBOX_TUESDAY, False)
            End If

            If .Control(mstrKEY_CHECKBOX_WEDNESDAY) IsNot Nothing Then
                .SetCellVisibility(mstrKEY_CHECKBOX_WEDNESDAY, False)
            End If

            If .Control(mstrKEY_CHECKBOX_THURSDAY) IsNot Nothing Then
                .SetCellVisibility(mstrKEY_CHECKBOX_THURSDAY, False)
            End If

            If .Control(mstrKEY_CHECKBOX_FRIDAY) IsNot Nothing Then
                .SetCellVisibility(mstrKEY_CHECKBOX_FRIDAY, False)
            End If


            If .Control(mstrKEY_CHECKBOX_SATURDAY) IsNot Nothing Then
                .SetCellVisibility(mstrKEY_CHECKBOX_SATURDAY, False)
            End If
        End With

PROC_EXIT:
        On Error Resume Next
        Exit Sub


PROC_ERR:
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' Hides every recurrence-related row at once: the header, rule combo, four count boxes,
    ''' end-type combo, runs box, and end date and time. Values stored in the fields are left as
    ''' they are, so switching back to Recurring can restore them.
    ''' </summary>
    Private Sub HideRecurrence()
        On Error GoTo PROC_ERR

        If mobjFormLayoutEngine Is Nothing OrElse mobjSession Is Nothing Then Exit Sub

        With mobjFormLayoutEngine
            .SetCellVisibility(mstrKEY_HEADER_RECURRENCE, False)
            .SetCellVisibility(mstrKEY_COMBO_RECURRENCERULES, False)
            .SetCellVisibility(mstrKEY_TEXTBOX_XMINS, False)
            .SetCellVisibility(mstrKEY_TEXTBOX_XHRS, False)
            .SetCellVisibility(mstrKEY_TEXTBOX_XDAYS, False)
            .SetCellVisibility(mstrKEY_TEXTBOX_XWEEKS, False)
            .SetCellVisibility(mstrKEY_COMBO_ENDDATETYPE, False)
            .SetCellVisibility(mstrKEY_TEXTBOX_XRUNS, False)
            .SetCellVisibility(mstrKEY_TEXTBOX_ENDDATE, False)
            .SetCellVisibility(mstrKEY_TEXTBOX_ENDTIME, False)
        End With

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Builds the whole layout in display order, fills it with LoadValues, then displays it. The
    ''' first section holds the job combo, start date and time, run type, and the recurrence block.
    ''' The second holds the weekday checkboxes. Notes and the OK/Cancel/Help bar come last.
    ''' </summary>
    Private Sub InitFormLayout()

        On Error GoTo PROC_ERR

        ' The title set in New is replaced here by the session's translated text.
        MyBase.Text = mobjSession.Lang("FORM_SCHEDULEITEMJOB_TITLEBAR_TEXT")

        With mobjFormLayoutEngine
            ' Session jobs are copied into a local list so they can be sorted by name without
            ' changing the session's collection.
            Dim lstOrderedJobs As New List(Of CJob)

            With .AddSection("SECTION1", 1).Column(1)

                'Job/s to add
                With .AddLabelCombo(mstrKEY_LABEL_JOBSTOADD, mobjSession.Lang("FORM_SCHEDULEITEMJOB_JOB") & ":", mstrKEY_COMBO_JOBSTOADD)
                    For Each item As CJob In mobjSession.Jobs.Values
                        lstOrderedJobs.Add(item)

                    Next

                    ' Sorts by JobName with String.CompareTo, which compares using the current
                    ' culture. The first job in this order is the one LoadValues selects for a new
                    ' schedule.
                    lstOrderedJobs.Sort(Function(x As CJob, y As CJob) x.JobName.CompareTo(y.JobName))
                    For Each item In lstOrderedJobs
                        ' The combo shows the job name and stores the ID as a string tag. Adding
                        ' to mdicAvailableJobs with the same ID twice would raise an error, which
                        ' the handler logs before resuming.
                        .AddItem(item.JobName, item.JobID.ToString)
                        mdicAvailableJobs.Add(item.JobID, item.JobName)
                    Next
                End With

                'start
                With .AddLabelTextboxTextbox(mstrKEY_LABEL_STARTDATE, mobjSession.Lang("FORM_SCHEDULEITEMJOB_START") & ":", mstrKEY_TEXTBOX_STARTDATE, CLayoutControl.genmLayoutWidth_Textbox.DateTime, 249, mstrKEY_TEXTBOX_STARTTIME, CLayoutControl.genmLayoutWidth_Textbox.DateTime, 249, 1, 1, False, False)
                    ' The calendar button is added to the start date/time textbox that the With
                    ' block above returns.
                    .AddButton(ucTextbox.genmTextboxButtonTypes.Calendar, True)
                    ' With this set, picking a dropdown entry replaces the box's text instead of
                    ' appending to it.
                    .ClearTextOnDropdownSelected = True
                End With

                'run
                With .AddLabelCombo(mstrKEY_LABEL_SCHEDULETYPE, mobjSession.Lang("FORM_SCHEDULEITEMJOB_RUN") & ":", mstrKEY_COMBO_SCHEDULETYPE)
                    ' The tags are the schedule-type enum values, which HandleScheduleTypeChanged
                    ' casts back from SelectedItemTag.
                    .AddItem(mobjSession.Lang("FORM_SCHEDULEITEMJOB_RUN_ONCE"), genmScheduleType.Once)
                    .AddItem(mobjSession.Lang("FORM_SCHEDULEITEMJOB_RUN_RECURRING"), genmScheduleType.Recurring)
                End With

                'Recurrence card
                .AddHeader(mstrKEY_HEADER_RECURRENCE, mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_RECURRENCE"))

                With .AddLabelCombo(mstrKEY_LABEL_RECURRENCERULES, mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_RULE_RULE") & ":", mstrKEY_COMBO_RECURRENCERULES)
                    .AddItem(mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_RULE_MINS"), genmScheduleRecurrenceRule.Minutes)
                    .AddItem(mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_RULE_HRS"), genmScheduleRecurrenceRule.Hours)
                    .AddItem(mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_RULE_DAYS"), genmScheduleRecurrenceRule.Days)
                    .AddItem(mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_RULE_WEEKS"), genmScheduleRecurrenceRule.Weeks)
                End With

                'Options for recurrence
                .AddLabelTextboxLabel(mstrKEY_LABEL_XMINS, mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_EVERY") & ":", mstrKEY_TEXTBOX_XMINS, CLayoutControl.genmLayoutWidth_Textbox.Numeric, 0, mstrKEY_LABEL_XMINS2, mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_MINS")).AddSpinButtons(1, 1000000000, 1)
                ' Each count box is paired with its own "every ... unit" labels and spin buttons.
                ' All four are created here, and HandleRecurrenceRuleChanged decides which one is
                ' visible.
                .AddLabelTextboxLabel(mstrKEY_LABEL_XHRS, mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_EVERY") & ":", mstrKEY_TEXTBOX_XHRS, CLayoutControl.genmLayoutWidth_Textbox.Numeric, 0, mstrKEY_LABEL_XHRS2, mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_HRS")).AddSpinButtons(1, 1000000000, 1)
                .AddLabelTextboxLabel(mstrKEY_LABEL_XDAYS, mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_EVERY") & ":", mstrKEY_TEXTBOX_XDAYS, CLayoutControl.genmLayoutWidth_Textbox.Numeric, 0, mstrKEY_LABEL_XDAYS2, mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_DAYS")).AddSpinButtons(1, 1000000000, 1)
                .AddLabelTextboxLabel(mstrKEY_LABEL_XWEEKS, mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_EVERY") & ":", mstrKEY_TEXTBOX_XWEEKS, CLayoutControl.genmLayoutWidth_Textbox.Numeric, 0, mstrKEY_LABEL_XWEEKS2, mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_WEEKS")).AddSpinButtons(1, 1000000000, 1)

                'end recurrence
                With .AddLabelCombo(mstrKEY_LABEL_ENDDATETYPE, mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_ENDTYPE") & ":", mstrKEY_COMBO_ENDDATETYPE)
                    ' Tag order here does not matter to the code, which reads SelectedItemTag, not
                    ' the index.
                    .AddItem(mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_ENDTYPE_NOEND"), genmScheduleEndType.NoEndDate)
                    .AddItem(mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_ENDTYPE_ENDDATE"), genmScheduleEndType.EndDate)
                    .AddItem(mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_ENDTYPE_RUNSCOMPLETED"), genmScheduleEndType.NumberOfRuns)
                End With

                'Date/Time after week option has been chosen.
                With .AddLabelTextboxTextbox(mstrKEY_LABEL_ENDDATE, mobjSession.Lang("FORM_SCHEDULEITEMJOB_END") & ":", mstrKEY_TEXTBOX_ENDDATE, CLayoutControl.genmLayoutWidth_Textbox.DateTime, 251, mstrKEY_TEXTBOX_ENDTIME, CLayoutControl.genmLayoutWidth_Textbox.DateTime, 251, 1, 1, False, False)

                    .AddButton(ucTextbox.genmTextboxButtonTypes.Calendar, True)
                    .ClearTextOnDropdownSelected = True
                End With
                ' The end date row starts hidden because the starting end type is NoEndDate. The
                ' other recurrence rows are hidden later through HideRecurrence or the rule
                ' handler.
                mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_ENDDATE, False)


                'Run for/repeat x runs option has been chosen.
                With .AddLabelTextbox(mstrKEY_LABEL_XRUNS, mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_ENDTYPE_RUNS") & ":", mstrKEY_TEXTBOX_XRUNS)
                    ' The runs spinner is given 2 as its first argument, while the interval
                    ' spinners use 1.
                    .AddSpinButtons(2, 1000000000, 1)
                End With

            End With

            ' The weekday section is built with three columns, and its checkboxes are placed in
            ' columns 2 and 3: Sunday to Wednesday, then Thursday to Saturday.
            With .AddSection(mstrKEY_SECTION_WEEKDAYS, 3)
                'Weekdays to run when recurrence by weekdays is selected.
                With .Column(2)
                    .AddCheckbox(mstrKEY_CHECKBOX_SUNDAY, mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_WEEKDAY_SUNDAY"))
                    .AddCheckbox(mstrKEY_CHECKBOX_MONDAY, mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_WEEKDAY_MONDAY"))
                    .AddCheckbox(mstrKEY_CHECKBOX_TUESDAY, mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_WEEKDAY_TUESDAY"))
                    .AddCheckbox(mstrKEY_CHECKBOX_WEDNESDAY, mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_WEEKDAY_WEDNESDAY"))
                End With
                With .Column(3)
                    .AddCheckbox(mstrKEY_CHECKBOX_THURSDAY, mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_WEEKDAY_THURDSAY"))
                    .AddCheckbox(mstrKEY_CHECKBOX_FRIDAY, mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_WEEKDAY_FRIDAY"))
                    .AddCheckbox(mstrKEY_CHECKBOX_SATURDAY, mobjSession.Lang("FORM_SCHEDULEITEMJOB_RECURRENCE_WEEKDAY_SATURDAY"))
                End With
                ' The weekday panel starts hidden, and only ShowCheckboxes turns it back on.
                .RealSectionPanel.Visible = False
            End With
            .AddNotesField(True)
            .AddBottomButtonBar(CFormLayoutEngine.menmButtonBarButtonCombo.OKCancelHelp, True)
            ' These hotkeys are what ProcessCmdKey passes to the button bar.
            .BottomButtonBar.ButtonBarItem(CFormLayoutEngine.menmButtonBarButton.OK).HotKeys = New KeyEventArgs(Keys.Enter)
            .BottomButtonBar.ButtonBarItem(CFormLayoutEngine.menmButtonBarButton.Cancel).HotKeys = New KeyEventArgs(Keys.Escape)

            ' LoadValues has to run after every control has been added, because it finds each one
            ' by key. It also runs before Display, so the first paint already shows the values.
            LoadValues()
            .Display(Me)
        End With


PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' Copies the private fields into the controls. Add mode uses the current date, the next
    ''' rounded half hour, the first job, the Days rule and NoEndDate. Edit mode uses the fields
    ''' filled by the ScheduleItem setter. The thread culture is switched to the session's culture
    ''' for the duration, so the short date and time strings written here use the same culture that
    ''' Validation later parses with.
    ''' </summary>
    Private Sub LoadValues()

        ' The caller's culture is saved before the error handler is armed, so PROC_EXIT can put it
        ' back on every path.
        Dim culCurrentCulture As CultureInfo = Thread.CurrentThread.CurrentCulture

        On Error GoTo PROC_ERR

        If mobjFormLayoutEngine Is Nothing Then Exit Sub
        ' ToShortDateString and ToShortTimeString read the current thread culture, which is why it
        ' is switched here and not passed as an argument.
        Thread.CurrentThread.CurrentCulture = mobjSession.LanguageEngine.Culture


        With mobjFormLayoutEngine

            '<Schedule Edit Form> 
            If mvenmFormMode = FOXEnum.genmFormMode.Add Then
                '<Schedule Edit Form> 
            ElseIf mvenmScheduleItemType = genmScheduleItemType.Job Then
                '<Schedule Edit Form> 
            Else
                ' Edit mode with an item type other than Job jumps straight to PROC_EXIT, leaving
                ' the controls unfilled; the culture is still restored there.
                GoTo PROC_EXIT
            End If


            If .Control(mstrKEY_COMBO_SCHEDULETYPE) IsNot Nothing Then
                With CType(.Control(mstrKEY_COMBO_SCHEDULETYPE), ccCombo)
                    '<Schedule Edit Form> 
                    If mvenmFormMode = genmFormMode.Add Then
                        mvenmScheduleType = genmScheduleType.Once

                    Else
                        ' In Edit mode the schedule type comes from the ScheduleItem setter. It is
                        ' forced to Once only when the stored rule is the Once rule value.
                        If mvenmScheduleRecurrenceRule = genmScheduleRecurrenceRule.Once Then
                            mvenmScheduleType = genmScheduleType.Once
                        End If
                    End If
                    ' Selecting the schedule type here is also what hides or shows the recurrence
                    ' block on first display, through HandleScheduleTypeChanged if the selection
                    ' raises ComboSelectionChanged.
                    .SelectItemByTag(mvenmScheduleType, True)

                End With
            End If


            If .Control(mstrKEY_TEXTBOX_STARTDATE) IsNot Nothing Then
                With CType(.Control(mstrKEY_TEXTBOX_STARTDATE), ucTextbox)
                    '<Schedule Edit Form> 
                    If mvenmFormMode = genmFormMode.Add Then
                        ' A new schedule starts on mdtCurDate, which the caller can set through
                        ' CurrentDate.
                        .Text = mdtCurDate.ToShortDateString
                    Else
                        .Text() = mdtStartDate.ToShortDateString
                    End If
                End With
            End If

            If .Control(mstrKEY_TEXTBOX_STARTTIME) IsNot Nothing Then
                With CType(.Control(mstrKEY_TEXTBOX_STARTTIME), ucTextbox)
                    '<Schedule Edit Form> 
                    If mvenmFormMode = genmFormMode.Add Then
                        ' The date textbox is filled from mdtCurDate. If that is today and rounding
                        ' moves the time past midnight, the date text is moved forward to match.
                        Dim dtmTime As Date = Now
                        ' This rounds the current time up to the next half hour. For example,
                        ' 10:17 gets 13 minutes and becomes 10:30, and 10:45 gets 15 minutes and
                        ' becomes 11:00. Minutes 0 and 30 move on by a full half hour.
                        If dtmTime.Minute >= 0 AndAlso dtmTime.Minute <= 29 Then
                            dtmTime = dtmTime.AddMinutes(30 - dtmTime.Minute)

                        ElseIf dtmTime.Minute >= 30 AndAlso dtmTime.Minute <= 59 Then
                            dtmTime = dtmTime.AddMinutes(60 - dtmTime.Minute)
                        End If

                        If dtmTime.Date > mdtCurDate.Date AndAlso mdtCurDate.Date = Now.Date AndAlso mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_STARTDATE) IsNot Nothing Then
                            CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_STARTDATE), ucTextbox).Text = dtmTime.ToShortDateString
                        End If

                        .Text = dtmTime.ToShortTimeString
                    Else
                        .Text() = mdtStartDate.ToShortTimeString
                    End If
                    ' Rebuilds the half-hour dropdown so the entry equal to the time just written
                    ' is marked selected.
                    RefreshTimeGrid(.Text)
                End With
            End If

            If .Control(mstrKEY_COMBO_JOBSTOADD) IsNot Nothing Then
                With CType(.Control(mstrKEY_COMBO_JOBSTOADD), ccCombo)
                    ' In Edit mode each stored job ID is passed to SelectItemByTag. The combo tags
                    ' are ID strings, which matches the string values kept in mdicJobID.
                    If mvenmFormMode = genmFormMode.Edit Then
                        If mdicJobID.Count > 0 Then
                            For Each item In mdicJobID
                                .SelectItemByTag(item.Value, True)
                            Next
                        End If
                    Else
                        ' Index 0 is the first job in name order from InitFormLayout.
                        .SelectItemByIndex(0, True)
                    End If
                End With
            End If
            If .Control(mstrKEY_COMBO_RECURRENCERULES) IsNot Nothing Then
                '<Schedule Edit Form> 
                With CType(.Control(mstrKEY_COMBO_RECURRENCERULES), ccCombo)
                    If mvenmFormMode = genmFormMode.Edit Then
                        .SelectItemByTag(mvenmScheduleRecurrenceRule, True)
                    Else
                        ' A new schedule starts with the Days rule selected, even though the run
                        ' type starts as Once.
                        .SelectItemByTag(genmScheduleRecurrenceRule.Days, True)
                    End If
                End With
            End If
            ' The count boxes get their stored text in both modes, so in Add mode they show the
            ' field defaults of 15, 1, 1 and 1.
            If .Control(mstrKEY_TEXTBOX_XMINS) IsNot Nothing Then
                With CType(.Control(mstrKEY_TEXTBOX_XMINS), ucTextbox)
                    .Text = mstrNumberOfMins
                End With
            End If
            If .Control(mstrKEY_TEXTBOX_XHRS) IsNot Nothing Then
                With CType(.Control(mstrKEY_TEXTBOX_XHRS), ucTextbox)
                    .Text = mstrNumberOfHrs
                End With
            End If
            If .Control(mstrKEY_TEXTBOX_XDAYS) IsNot Nothing Then
                With CType(.Control(mstrKEY_TEXTBOX_XDAYS), ucTextbox)
                    .Text = mstrNumberOfDays
                End With
            End If
            If .Control(mstrKEY_TEXTBOX_XWEEKS) IsNot Nothing Then
                With CType(.Control(mstrKEY_TEXTBOX_XWEEKS), ucTextbox)
                    .Text = mstrNumberOfWeeks
                End With
            End If
            If .Control(mstrKEY_CHECKBOX_SUNDAY) IsNot Nothing Then
                With CType(.Control(mstrKEY_CHECKBOX_SUNDAY), ccCheckbox)
                    ' New schedules start with every weekday unticked; the stored flags are shown
                    ' only in Edit mode.
                    If mvenmFormMode = genmFormMode.Edit Then
                        .Checked = mblnSunday
                    Else

                        .Checked = False
                    End If
                End With
            End If
            If .Control(mstrKEY_CHECKBOX_MONDAY) IsNot Nothing Then
                With CType(.Control(mstrKEY_CHECKBOX_MONDAY), ccCheckbox)
                    If mvenmFormMode = genmFormMode.Edit Then
                        .Checked = mblnMonday
                    Else

                        .Checked = False
                    End If
                End With
            End If
            If .Control(mstrKEY_CHECKBOX_TUESDAY) IsNot Nothing Then
                With CType(.Control(mstrKEY_CHECKBOX_TUESDAY), ccCheckbox)
                    If mvenmFormMode = genmFormMode.Edit Then
                        .Checked = mblnTuesday
                    Else

                        .Checked = False
                    End If
                End With
            End If
            If .Control(mstrKEY_CHECKBOX_WEDNESDAY) IsNot Nothing Then
                With CType(.Control(mstrKEY_CHECKBOX_WEDNESDAY), ccCheckbox)
                    If mvenmFormMode = genmFormMode.Edit Then
                        .Checked = mblnWednesday
                    Else

                        .Checked = False
                    End If
                End With
            End If
            If .Control(mstrKEY_CHECKBOX_THURSDAY) IsNot Nothing Then
                With CType(.Control(mstrKEY_CHECKBOX_THURSDAY), ccCheckbox)
                    If mvenmFormMode = genmFormMode.Edit Then
                        .Checked = mblnThursday
                    Else

                        .Checked = False
                    End If
                End With
            End If
            If .Control(mstrKEY_CHECKBOX_FRIDAY) IsNot Nothing Then
                With CType(.Control(mstrKEY_CHECKBOX_FRIDAY), ccCheckbox)
                    If mvenmFormMode = genmFormMode.Edit Then
                        .Checked = mblnFriday
                    Else

                        .Checked = False
                    End If
                End With
            End If
            If .Control(mstrKEY_CHECKBOX_SATURDAY) IsNot Nothing Then
                With CType(.Control(mstrKEY_CHECKBOX_SATURDAY), ccCheckbox)
                    If mvenmFormMode = genmFormMode.Edit Then
                        .Checked = mblnSaturday
                    Else

                        .Checked = False
                    End If
                End With
            End If

            If .Control(mstrKEY_COMBO_ENDDATETYPE) IsNot Nothing Then
                '<Schedule Edit Form> 
                With CType(.Control(mstrKEY_COMBO_ENDDATETYPE), ccCombo)
                    If mvenmFormMode = genmFormMode.Edit Then
                        .SelectItemByTag(mvenmScheduleEndType, True)
                    Else
                        ' A new schedule starts with no end condition, which keeps the end date
                        ' row hidden.
                        .SelectItemByTag(genmScheduleEndType.NoEndDate, True)
                    End If
                End With
            End If

            If .Control(mstrKEY_TEXTBOX_ENDDATE) IsNot Nothing Then
                With CType(.Control(mstrKEY_TEXTBOX_ENDDATE), ucTextbox)
                    '<Schedule Edit Form> 
                    If mvenmFormMode = genmFormMode.Edit Then
                        .Text = mdtEndDate.ToShortDateString
                    Else
                        ' In Add mode the end date and time are copied from the start boxes filled
                        ' just above. This order matters: the start boxes must be filled first, or
                        ' these would copy empty text.
                        .Text = CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_STARTDATE), ucTextbox).Text
                    End If
                End With
            End If

            If .Control(mstrKEY_TEXTBOX_ENDTIME) IsNot Nothing Then
                With CType(.Control(mstrKEY_TEXTBOX_ENDTIME), ucTextbox)
                    If mvenmFormMode = genmFormMode.Edit Then
                        '<Schedule Edit Form> 
                        .Text = mdtEndDate.ToShortTimeString
                    Else
                        '<Schedule Edit Form> 
                        .Text = CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_STARTTIME), ucTextbox).Text
                    End If
                End With
            End If


            If .Control(mstrKEY_TEXTBOX_XRUNS) IsNot Nothing Then
                With CType(.Control(mstrKEY_TEXTBOX_XRUNS), ucTextbox)
                    .Text = mstrNumberOfRuns
                End With
            End If

            ' Notes go into the engine's notes field, and HandleOKClick reads them back from
            ' there.
            .NotesText = mstrNotes

        End With

PROC_EXIT:
        On Error Resume Next
        ' The culture is restored only if it was changed, so a failure before the switch leaves
        ' the caller's culture untouched.
        If culCurrentCulture IsNot Thread.CurrentThread.CurrentCulture Then
            Thread.CurrentThread.CurrentCulture = culCurrentCulture
        End If

        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Builds the 48 half-hour entries of one day, from midnight to half past eleven at night, and
    ''' shares that one list with both the start and end time boxes. The entry whose time equals
    ''' strStartTime is marked selected. For example, "10:30" selects the 22nd entry, while "10:17"
    ''' matches none, so nothing is selected.
    ''' </summary>
    Private Sub RefreshTimeGrid(ByVal strStartTime As String)
        Dim objItem As CDropdownItem = Nothing
        Dim culCurrentCulture As CultureInfo = Thread.CurrentThread.CurrentCulture
        On Error GoTo PROC_ERR

        Thread.CurrentThread.CurrentCulture = mobjSession.LanguageEngine.Culture

        ' A fixed day is used only to carry the parsed time. The date part never reaches the
        ' dropdown text.
        Dim dtmStartTime As New Date(2018, 1, 1, 0, 0, 0)
        ' The time is parsed with the session's culture after a short date produced under that
        ' same culture. If parsing fails, TryParse sets dtmStartTime to Date.MinValue, which
        ' equals no entry in the list.
        Date.TryParse(dtmStartTime.ToShortDateString & " " & strStartTime, mobjSession.LanguageEngine.Culture, DateTimeStyles.AssumeLocal, dtmStartTime)

        mlstTimes = New List(Of CDropdownItem)

        Dim dtmTime As New Date(2018, 1, 1, 0, 0, 0)
        ' The loop stops once adding 30 minutes rolls past midnight into day 2, which gives
        ' exactly 48 entries.
        While (dtmTime.Day = 1)
            'initialize the current item
            objItem = New CDropdownItem

            With objItem
                .Text = dtmTime.ToShortTimeString
                .Tag = dtmTime.ToShortTimeString
                ' Equality needs an exact match of the date and time components, so only start
                ' times that fall on the half hour get a selected entry.
                If dtmStartTime = dtmTime Then
                    .Selected = True
                End If
            End With

            mlstTimes.Add(objItem)
            dtmTime = dtmTime.AddMinutes(30)
        End While

        ' Both textboxes receive the same list instance, so any change to one entry's Selected
        ' flag is seen by both.
        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_STARTTIME), ucTextbox)
            .DropdownItems = mlstTimes
        End With
        With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDTIME), ucTextbox)
            .DropdownItems = mlstTimes
        End With

PROC_EXIT:
        On Error Resume Next
        If culCurrentCulture IsNot Thread.CurrentThread.CurrentCulture Then
            Thread.CurrentThread.CurrentCulture = culCurrentCulture
        End If

        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' Counterpart of HideCheckboxes: it shows the weekday panel and each checkbox cell without
    ''' changing the checked states.
    ''' </summary>
    Private Sub ShowCheckboxes()
        On Error GoTo PROC_ERR

        If mobjFormLayoutEngine Is Nothing OrElse mobjSession Is Nothing Then Exit Sub
        If mobjFormLayoutEngine.Sections(mstrKEY_SECTION_WEEKDAYS) Is Nothing Then Exit Sub

        With mobjFormLayoutEngine
            .Sections(mstrKEY_SECTION_WEEKDAYS).RealSectionPanel.Visible = True

            If .Control(mstrKEY_CHECKBOX_SUNDAY) IsNot Nothing Then
                .SetCellVisibility(mstrKEY_CHECKBOX_SUNDAY, True)
            End If

            If .Control(mstrKEY_CHECKBOX_MONDAY) IsNot Nothing Then
                .SetCellVisibility(mstrKEY_CHECKBOX_MONDAY, True)
            End If

            If .Control(mstrKEY_CHECKBOX_TUESDAY) IsNot Nothing Then
                .SetCellVisibility(mstrKEY_CHECKBOX_TUESDAY, True)
            End If

            If .Control(mstrKEY_CHECKBOX_WEDNESDAY) IsNot Nothing Then
                .SetCellVisibility(mstrKEY_CHECKBOX_WEDNESDAY, True)
            End If

            If .Control(mstrKEY_CHECKBOX_THURSDAY) IsNot Nothing Then
                .SetCellVisibility(mstrKEY_CHECKBOX_THURSDAY, True)
            End If

            If .Control(mstrKEY_CHECKBOX_FRIDAY) IsNot Nothing Then
                .SetCellVisibility(mstrKEY_CHECKBOX_FRIDAY, True)
            End If


            If .Control(mstrKEY_CHECKBOX_SATURDAY) IsNot Nothing Then
                .SetCellVisibility(mstrKEY_CHECKBOX_SATURDAY, True)
            End If
        End With

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' Shows only the recurrence header, the rule combo and the end-type combo. The count boxes,
    ''' runs box and end date/time rows stay as they are until the rule and end-type handlers set
    ''' them.
    ''' </summary>
    Private Sub ShowRecurrence()
        On Error GoTo PROC_ERR

        If mobjFormLayoutEngine Is Nothing OrElse mobjSession Is Nothing Then Exit Sub

        With mobjFormLayoutEngine
            .SetCellVisibility(mstrKEY_HEADER_RECURRENCE, True)
            .SetCellVisibility(mstrKEY_COMBO_RECURRENCERULES, True)
            .SetCellVisibility(mstrKEY_COMBO_ENDDATETYPE, True)
        End With

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' Checks the fields in order, stopping at the first problem with a warning and focus on the
    ''' related control: a job must be chosen, the start date and time must be present and parse,
    ''' and a new schedule must start in the future. For recurring schedules, the selected rule's
    ''' count must be numeric and the end condition must be complete. Parsing uses the session
    ''' culture, matching the text written by LoadValues.
    ''' </summary>
    Private Function Validation() As Boolean
        ' Stays False unless the function reaches the end of the checks, so every GoTo PROC_EXIT
        ' above that point returns False.
        Dim blnResult As Boolean = False
        Dim blnIsRunDateSelected As Boolean = False
        Dim culCurrentCulture As CultureInfo = Thread.CurrentThread.CurrentCulture
        On Error GoTo PROC_ERR

        ' Exit Function here returns the default False before the culture is switched, so nothing
        ' needs restoring.
        If mobjSession Is Nothing OrElse mobjFormLayoutEngine Is Nothing Then Exit Function
        Thread.CurrentThread.CurrentCulture = mobjSession.LanguageEngine.Culture

        With mobjFormLayoutEngine

            ' The two checks are the same test, and an empty job list shows the job warning.
            If mdicJobID IsNot Nothing Then
                If Not mdicJobID Is Nothing Then

                    If mdicJobID.Count < 1 Then
                        MsgBox(mobjSession.Lang("FORM_SCHEDULEITEMJOB_VALIDATION_JOB"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                        CType(mobjFormLayoutEngine.Control(mstrKEY_COMBO_JOBSTOADD), ccCombo).Focus()
                        GoTo PROC_EXIT
                    End If
                End If
            End If

            If .Control(mstrKEY_TEXTBOX_STARTDATE) IsNot Nothing Then
                With CType(.Control(mstrKEY_TEXTBOX_STARTDATE), ucTextbox)
                    ' A blank box is refilled from the last non-blank value stored by the change
                    ' handler. Only when that stored value is also blank does the warning appear.
                    If String.IsNullOrWhiteSpace(.Text.Trim) Then
                        .Text = mstrStartDate
                        If String.IsNullOrWhiteSpace(mstrStartDate) Then
                            MsgBox(mobjSession.Lang("FORM_SCHEDULEITEMJOB_VALIDATION_STARTDATEEMPTY"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                            .Focus()
                            GoTo PROC_EXIT
                        End If
                        If .Text.Trim <> mstrStartDate Then
                            mstrStartDate = .Text.Trim
                        End If
                    End If
                End With

            End If

            If .Control(mstrKEY_TEXTBOX_STARTTIME) IsNot Nothing Then
                With CType(.Control(mstrKEY_TEXTBOX_STARTTIME), ucTextbox)
                    If String.IsNullOrWhiteSpace(.Text.Trim) Then
                        .Text = mstrStartTime
                        If String.IsNullOrWhiteSpace(mstrStartTime) Then
                            MsgBox(mobjSession.Lang("FORM_SCHEDULEITEMJOB_VALIDATION_STARTTIME"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                            .Focus()
                            GoTo PROC_EXIT
                        End If
                        If .Text.Trim <> mstrStartTime Then
                            mstrStartTime = .Text.Trim
                        End If
                    End If
                End With
            End If


            'Start Date
            Dim dtmTime As Date = Date.MinValue
            ' Date and time are joined with a space and parsed together, so a time that cannot be
            ' read makes the start date invalid as well, and the warning then focuses the date
            ' box.
            If (Date.TryParse(mstrStartDate & " " & mstrStartTime, mobjSession.LanguageEngine.Culture, DateTimeStyles.AssumeLocal, dtmTime)) Then

                mdtStartDate = dtmTime
                If mvenmFormMode <> genmFormMode.Edit Then
                    ' Only new schedules must start later than the current moment. For example,
                    ' opened at 10:17 the default start is 10:30, but pressing OK at 10:31 now
                    ' fails this check.
                    If mdtStartDate <= Now Then
                        If .Control(mstrKEY_TEXTBOX_STARTDATE) IsNot Nothing Then
                            With CType(.Control(mstrKEY_TEXTBOX_STARTDATE), ucTextbox)
                                MsgBox(mobjSession.Lang("FORM_SCHEDULEITEMJOB_VALIDATION_INVALIDSTARTDATE"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                                .Focus()
                                GoTo PROC_EXIT

                            End With
                        End If
                    End If
                End If
            Else
                If .Control(mstrKEY_TEXTBOX_STARTDATE) IsNot Nothing Then
                    With CType(.Control(mstrKEY_TEXTBOX_STARTDATE), ucTextbox)
                        MsgBox(mobjSession.Lang("FORM_SCHEDULEITEMJOB_VALIDATION_INVALIDSTARTDATE"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                        .Focus()
                        GoTo PROC_EXIT

                    End With
                End If
            End If


            ' The rule and end-condition checks apply only to non-Once schedules, so a Once
            ' schedule passes with just a job and a valid future start.
            If mvenmScheduleType <> genmScheduleType.Once Then
                Select Case mvenmScheduleRecurrenceRule
                    Case genmScheduleRecurrenceRule.Minutes
                        ' Only the selected rule's count is checked. IsNumeric rejects text such
                        ' as "abc"; a blank box is caught by the whitespace test.
                        If String.IsNullOrWhiteSpace(mstrNumberOfMins) OrElse Not IsNumeric(mstrNumberOfMins) Then
                            If .Control(mstrKEY_TEXTBOX_XMINS) IsNot Nothing Then
                                With CType(.Control(mstrKEY_TEXTBOX_XMINS), ucTextbox)
                                    MsgBox(mobjSession.Lang("FORM_SCHEDULEITEMJOB_VALIDATION_NUMBEROFMINUTES"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                                    .Focus()
                                    GoTo PROC_EXIT
                                End With
                            End If
                        End If


                    Case genmScheduleRecurrenceRule.Hours
                        If String.IsNullOrWhiteSpace(mstrNumberOfHrs) OrElse Not IsNumeric(mstrNumberOfHrs) Then
                            If .Control(mstrKEY_TEXTBOX_XHRS) IsNot Nothing Then
                                With CType(.Control(mstrKEY_TEXTBOX_XHRS), ucTextbox)
                                    MsgBox(mobjSession.Lang("FORM_SCHEDULEITEMJOB_VALIDATION_NUMBEROFHOURS"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                                    .Focus()
                                    GoTo PROC_EXIT
                                End With
                            End If
                        End If

                    Case genmScheduleRecurrenceRule.Days
                        If String.IsNullOrWhiteSpace(mstrNumberOfDays) OrElse Not IsNumeric(mstrNumberOfDays) Then
                            If .Control(mstrKEY_TEXTBOX_XDAYS) IsNot Nothing Then
                                With CType(.Control(mstrKEY_TEXTBOX_XDAYS), ucTextbox)
                                    MsgBox(mobjSession.Lang("FORM_SCHEDULEITEMJOB_VALIDATION_NUMBEROFDAYS"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                                    .Focus()
                                    GoTo PROC_EXIT
                                End With
                            End If
                        End If

                    Case genmScheduleRecurrenceRule.Weeks
                        If String.IsNullOrEmpty(mstrNumberOfWeeks) OrElse Not IsNumeric(mstrNumberOfWeeks) Then
                            If .Control(mstrKEY_TEXTBOX_XWEEKS) IsNot Nothing Then
                                With CType(.Control(mstrKEY_TEXTBOX_XWEEKS), ucTextbox)
                                    MsgBox(mobjSession.Lang("FORM_SCHEDULEITEMJOB_VALIDATION_NUMBEROFWEEKS"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                                    .Focus()
                                    GoTo PROC_EXIT
                                End With
                            End If

                        End If

                    ' Passes when at least one weekday flag is set. The flags come from
                    ' HandleCheckboxChanged, not from reading the checkboxes here.
                    Case genmScheduleRecurrenceRule.Weekdays
                        If mblnSunday Then
                            blnIsRunDateSelected = True
                        End If
                        If mblnMonday Then
                            blnIsRunDateSelected = True
                        End If
                        If mblnTuesday Then
                            blnIsRunDateSelected = True
                        End If
                        If mblnWednesday Then
                            blnIsRunDateSelected = True
                        End If
                        If mblnThursday Then
                            blnIsRunDateSelected = True
                        End If
                        If mblnFriday Then
                            blnIsRunDateSelected = True
                        End If

                        If mblnSaturday Then
                            blnIsRunDateSelected = True
                        End If

                        If blnIsRunDateSelected = False Then
                            If .Control(mstrKEY_COMBO_RECURRENCERULES) IsNot Nothing Then
                                With CType(.Control(mstrKEY_COMBO_RECURRENCERULES), ccCombo)
                                    MsgBox(mobjSession.Lang("FORM_SCHEDULEITEMJOB_VALIDATION_WEEKDAY"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                                    .Focus()
                                    GoTo PROC_EXIT
                                End With
                            End If
                        End If

                    Case Else
                        If .Control(mstrKEY_COMBO_RECURRENCERULES) IsNot Nothing Then
                            With CType(.Control(mstrKEY_COMBO_RECURRENCERULES), ccCombo)
                                MsgBox(mobjSession.Lang("FORM_SCHEDULEITEMJOB_VALIDATION_DEFAULTRECURRENCE"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                                blnResult = True
                                GoTo PROC_EXIT
                            End With
                        End If

                End Select

                ' NoEndDate needs no further input. NumberOfRuns needs numeric text. EndDate must
                ' parse and fall after both the current moment and the start.
                Select Case mvenmScheduleEndType
                    Case genmScheduleEndType.NoEndDate

                    Case genmScheduleEndType.NumberOfRuns
                        If String.IsNullOrEmpty(mstrNumberOfRuns) OrElse Not IsNumeric(mstrNumberOfRuns) Then
                            If .Control(mstrKEY_TEXTBOX_XRUNS) IsNot Nothing Then
                                With CType(.Control(mstrKEY_TEXTBOX_XRUNS), ucTextbox)
                                    MsgBox(mobjSession.Lang("FORM_SCHEDULEITEMJOB_VALIDATION_NUMBEROFRUNS"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                                    .Focus()
                                    GoTo PROC_EXIT
                                End With
                            End If
                        End If
                    Case genmScheduleEndType.EndDate
                        Dim dtmEndDateTime As Date = Date.MinValue
                        ' End date and time are parsed as one string under the session culture,
                        ' the same way as the start.
                        If Date.TryParse(mstrEndDate & " " & mstrEndTime, mobjSession.LanguageEngine.Culture, DateTimeStyles.AssumeLocal, dtmEndDateTime) Then
                            mdtEndDate = dtmEndDateTime
                            ' Both limits apply. For example, a start of 10:30 with an end of
                            ' 10:00 on the same day fails because the end is not after the start,
                            ' even when both are in the future.
                            If mdtEndDate <= Now OrElse mdtEndDate <= mdtStartDate Then
                                If .Control(mstrKEY_TEXTBOX_ENDDATE) IsNot Nothing Then
                                    With CType(.Control(mstrKEY_TEXTBOX_ENDDATE), ucTextbox)
                                        MsgBox(mobjSession.Lang("FORM_SCHEDULEITEMJOB_VALIDATION_ENDDATEINVALID"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                                        .Focus()
                                        GoTo PROC_EXIT
                                    End With
                                End If
                            End If
                        Else
                            If .Control(mstrKEY_TEXTBOX_ENDDATE) IsNot Nothing Then
                                With CType(.Control(mstrKEY_TEXTBOX_ENDDATE), ucTextbox)
                                    MsgBox(mobjSession.Lang("FORM_SCHEDULEITEMJOB_VALIDATION_ENDDATEINVALID"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                                    .Focus()
                                    GoTo PROC_EXIT
                                End With
                            End If
                        End If
                    Case Else
                        If .Control(mstrKEY_TEXTBOX_ENDDATE) IsNot Nothing Then
                            With CType(.Control(mstrKEY_TEXTBOX_ENDDATE), ucTextbox)
                                MsgBox(mobjSession.Lang("FORM_SCHEDULEITEMJOB_VALIDATION_INVALIDENDDTATETYPE"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                                .Focus()
                                GoTo PROC_EXIT
                            End With
                        End If
                End Select
            End If 'OnceOrRecurring
        End With

        ' Reached only after every check above has passed.
        blnResult = True

PROC_EXIT:
        On Error Resume Next
        ' Runs on every exit path, including validation failures, so the thread culture is
        ' restored before control returns to HandleOKClick.
        If culCurrentCulture IsNot Thread.CurrentThread.CurrentCulture Then Thread.CurrentThread.CurrentCulture = culCurrentCulture
        Validation = blnResult
        Exit Function

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Function

#Region "Events"
    ''' <summary>
    ''' Sends each button bar click to its handler. This is also where the Enter and Escape hotkeys
    ''' end up.
    ''' </summary>
    Private Sub mobjFormLayoutEngine_ButtonBarItemClick(venmButton As CFormLayoutEngine.menmButtonBarButton, rectItemLoc As Rectangle) Handles mobjFormLayoutEngine.ButtonBarButtonClick
        On Error GoTo PROC_ERR

        Select Case venmButton
            Case CFormLayoutEngine.menmButtonBarButton.OK
                HandleOKClick()

            Case CFormLayoutEngine.menmButtonBarButton.Cancel
                HandleCancelClick()

            Case CFormLayoutEngine.menmButtonBarButton.Help
                HandleHelpClick()

        End Select


PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Forwards the key of the changed checkbox; HandleCheckboxChanged decides which day flag to
    ''' update.
    ''' </summary>
    Private Sub mobjFromLayoutEngine_CheckboxCheckChanged(ByRef objSender As ccCheckbox, eventArgs As System.EventArgs, strKey As String) Handles mobjFormLayoutEngine.CheckboxCheckedChanged
        On Error GoTo PROC_ERR

        HandleCheckboxChanged(strKey)

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' Sends combo changes to their handler by control key. The job combo is deliberately left
    ''' alone, because its selection is read only when OK is pressed.
    ''' </summary>
    Private Sub mobjFormLayoutEngine_ComboSelectionChanged(ByRef objSender As ccCombo, strKey As String) Handles mobjFormLayoutEngine.ComboSelectionChanged
        On Error GoTo PROC_ERR

        If mobjFormLayoutEngine Is Nothing OrElse mobjSession Is Nothing Then Exit Sub


        Select Case strKey
            Case mstrKEY_COMBO_SCHEDULETYPE
                If mobjFormLayoutEngine.Control(mstrKEY_COMBO_SCHEDULETYPE) IsNot Nothing Then
                    HandleScheduleTypeChanged()
                End If

            Case mstrKEY_COMBO_ENDDATETYPE
                If mobjFormLayoutEngine.Control(mstrKEY_COMBO_ENDDATETYPE) IsNot Nothing Then
                    HandleEndDateTypeChanged()
                End If

            Case mstrKEY_COMBO_RECURRENCERULES
                If mobjFormLayoutEngine.Control(mstrKEY_COMBO_RECURRENCERULES) IsNot Nothing Then
                    HandleRecurrenceRuleChanged()
                End If
            ' No action on job selection; HandleOKClick resolves the chosen job instead.
            Case mstrKEY_COMBO_JOBSTOADD

            Case Else
                MyPrintMsg(System.Reflection.MethodBase.GetCurrentMethod(), "Unhandled Control type.")

        End Select

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Stores textbox edits in the backing fields. The date and time boxes go through handlers that
    ''' ignore blank text. The count boxes copy their text as it stands, blank included, and
    ''' Validation catches non-numeric values.
    ''' </summary>
    Private Sub mobjFormLayoutEngine_TextBoxTextChanged(ByRef objSender As ucTextbox, e As System.EventArgs, strkey As String) Handles mobjFormLayoutEngine.TextboxTextChanged
        On Error GoTo PROC_ERR

        If mobjFormLayoutEngine Is Nothing OrElse mobjSession Is Nothing Then Exit Sub


        Select Case strkey
            Case mstrKEY_TEXTBOX_STARTTIME
                If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_STARTTIME) IsNot Nothing Then
                    HandleStartTimeValueChanged()
                End If

            Case mstrKEY_TEXTBOX_STARTDATE
                If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_STARTDATE) IsNot Nothing Then
                    HandleStartDateValueChanged()
                End If

            Case mstrKEY_TEXTBOX_ENDDATE
                If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDDATE) IsNot Nothing Then
                    HandleEndDateValueChanged()
                End If

            Case mstrKEY_TEXTBOX_ENDTIME
                If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ENDTIME) IsNot Nothing Then
                    HandleEndTimeValueChanged()
                End If

            ' Unlike the date boxes, a blank count is stored as blank. With the Minutes rule
            ' selected, OK then stops on the minutes warning.
            Case mstrKEY_TEXTBOX_XMINS
                If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XMINS) IsNot Nothing Then
                    With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XMINS), ucTextbox)
                        mstrNumberOfMins = .Text
                    End With
                End If

            Case mstrKEY_TEXTBOX_XHRS
                If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XHRS) IsNot Nothing Then
                    With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XHRS), ucTextbox)
                        mstrNumberOfHrs = .Text
                    End With
                End If

            Case mstrKEY_TEXTBOX_XDAYS
                If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XDAYS) IsNot Nothing Then
                    With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XDAYS), ucTextbox)
                        mstrNumberOfDays = .Text
                    End With
                End If

            Case mstrKEY_TEXTBOX_XRUNS
                If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XRUNS) IsNot Nothing Then
                    With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XRUNS), ucTextbox)
                        mstrNumberOfRuns = .Text
                    End With
                End If

            Case mstrKEY_TEXTBOX_XWEEKS
                If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XWEEKS) IsNot Nothing Then
                    With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_XWEEKS), ucTextbox)
                        mstrNumberOfWeeks = .Text
                    End With
                End If

        End Select

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Overrides the date used for a new schedule's start date. It must be set before the form
    ''' loads, because LoadValues reads it only once.
    ''' </summary>
    Public WriteOnly Property CurrentDate() As Date
        Set(ByVal value As Date)
            mdtCurDate = value
        End Set
    End Property
    ''' <summary>
    ''' Exposes mlstJobIDs, which is separate from the jobs held in mdicJobID and reported by
    ''' ScheduleItem.
    ''' </summary>
    Public Property JobIDs() As List(Of Integer)
        Get
            Return mlstJobIDs
        End Get
        Set(value As List(Of Integer))
            mlstJobIDs = value
        End Set
    End Property
    ''' <summary>
    ''' Must be set before the form loads; LoadValues and Validation both read it.
    ''' </summary>
    Public Property Mode() As FOXEnum.genmFormMode
        Get
            Return mvenmFormMode
        End Get
        Set(ByVal value As FOXEnum.genmFormMode)
            mvenmFormMode = value

        End Set
    End Property
    ''' <summary>
    ''' Sets the starting Once or Recurring type. In Add mode LoadValues replaces it with Once, and
    ''' in Edit mode the ScheduleItem setter also writes it, so the last one set wins.
    ''' </summary>
    Public Property ScheduleType() As FOXEnum.genmScheduleType
        Get
            Return mvenmScheduleType
        End Get
        Set(ByVal value As FOXEnum.genmScheduleType)
            mvenmScheduleType = value

        End Set
    End Property
    ''' <summary>
    ''' Get builds a new schedule item from the current fields on every call, so changes made to the
    ''' returned object do not flow back into the form. Set copies an item's values into the fields,
    ''' which LoadValues then shows in Edit mode.
    ''' </summary>
    Public Property ScheduleItem() As CScheduleItem
        Get
            Dim objScheduleItem As New CScheduleItem

            With objScheduleItem
                .ScheduleID = mintScheduleID

                .EndDateTime = mdtEndDate
                .EndType = mvenmScheduleEndType
                .Friday = mblnFriday
                ' Job entries keep the running index as key and the ID string as value, exactly as
                ' they are stored in mdicJobID.
                For Each item In mdicJobID
                    objScheduleItem.JobIDs.Add(item.Key, item.Value)
                Next
                .Monday = mblnMonday
                .Notes = mstrNotes
                .RecurrenceRule = mvenmScheduleRecurrenceRule
                .Saturday = mblnSaturday
                .StartDateTime = mdtStartDate
                .Sunday = mblnSunday
                .Thursday = mblnThursday
                .ScheduleItemName = mstrScheduleName
                .ScheduleType = mvenmScheduleType
                .ScheduleItemType = mvenmScheduleItemType
                .Tuesday = mblnTuesday
                .Wednesday = mblnWednesday
                .NumberOfMinutes = mstrNumberOfMins
                .NumberOfHours = mstrNumberOfHrs
                .NumberOfDays = mstrNumberOfDays
                .NumberOfWeeks = mstrNumberOfWeeks
                .NumberOfRuns = mstrNumberOfRuns
                .ScheduledTriggerType = mvenmScheduleTriggerType

            End With
            Return objScheduleItem
        End Get
        Set(ByVal value As CScheduleItem)

            ' The item's values overwrite the fields, but nothing on screen changes here. The
            ' controls pick them up only when LoadValues runs during Load.
            With value
                mdtEndDate = .EndDateTime
                mvenmScheduleEndType = .EndType
                mblnFriday = .Friday
                mintScheduleID = .ScheduleID

                ' Jobs are added to mdicJobID with Add and without clearing it first. This setter
                ' has no error handler, so a key that is already present raises an exception to
                ' the caller.
                For Each item In .JobIDs
                    mdicJobID.Add(item.Key, item.Value)
                Next

                mblnMonday = .Monday
                mstrNotes = .Notes
                mvenmScheduleRecurrenceRule = .RecurrenceRule
                mblnSaturday = .Saturday
                mdtStartDate = .StartDateTime
                mblnSunday = .Sunday
                mblnThursday = .Thursday
                mstrScheduleName = .ScheduleItemName

                mblnTuesday = .Tuesday
                mblnWednesday = .Wednesday
                mstrNumberOfMins = .NumberOfMinutes
                mstrNumberOfHrs = .NumberOfHours
                mstrNumberOfDays = .NumberOfDays
                mstrNumberOfWeeks = .NumberOfWeeks
                mstrNumberOfRuns = .NumberOfRuns
                mvenmScheduleType = .ScheduleType
                mvenmScheduleItemType = .ScheduleItemType
                mvenmScheduleTriggerType = .ScheduledTriggerType
            End With

        End Set
    End Property
    ''' <summary>
    ''' Notes loaded into the notes field by LoadValues and replaced with the field's text when OK
    ''' is accepted.
    ''' </summary>
    Public Property Notes() As String
        Get
            Return mstrNotes
        End Get
        Set(ByVal value As String)
            mstrNotes = value
        End Set
    End Property
    ''' <summary>
    ''' Must be set before the form is shown. It stores the session and the diag, theme, user and
    ''' image list taken from it, connects the layout engine to the session, and applies the theme.
    ''' </summary>
    Public WriteOnly Property Session() As FOXSession.CMgrSession
        Set(ByVal value As FOXSession.CMgrSession)

            On Error GoTo PROC_ERR

            mobjSession = value

            With mobjSession
                mobjCurrentUser = .CurrentUser
                mobjDiag = .Diag
                mobjTheme = .Theme
                mobjMainImageList = .MainImageList

            End With

            With mobjFormLayoutEngine
                ' The layout engine gets the session as ControlCore before any controls are added
                ' in InitFormLayout.
                .ControlCore = mobjSession
            End With

            ' The theme is applied as soon as the session arrives, so the back colour is in place
            ' before Load builds the layout.
            ApplyTheme()

PROC_EXIT:
            On Error Resume Next
            Exit Property

PROC_ERR:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Set
    End Property
#End Region

End Class
