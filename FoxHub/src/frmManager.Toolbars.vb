' Builds the form's main toolbar in one pass: the header items (an Account menu, a Help menu and a
' version label), then a set of hidden popup menus for the system tray, queue, bots, jobs,
' history, schedule items and trigger items, and finally sizes the small logo to fit the toolbar
' height. Every item and menu entry is keyed by a module-level string constant, and each menu is
' reached through Item(key) on the key passed to AddItem. Errors are logged through MyPrintErr and
' execution resumes at the following statement, so setup keeps going after a single failed step.
Imports FOXDiag.modDiag
Imports FOXSession
Imports ValleMex

Partial Public Class frmManager
    Inherits System.Windows.Forms.Form

#Region " Private Constants "

#End Region

#Region " Private Properties "

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Reads mobjTheme, ilMain and mobjSession, so these must already be set when this runs. On
    ''' success it ends by setting mblnToolbarInitialized.
    ''' </summary>
    Private Sub Init_Main_Toolbars()

        ' -------------------------------------------------------------------
        ' Initialise the main menu and toolbars.
        ' -------------------------------------------------------------------

        On Error GoTo ErrHandler

        ' Each With .Item(key).Menu block below depends on the AddItem call just before it having
        ' created that key, so an item must be added before its menu is filled.
        With Me.tbrMain
            .Theme = mobjTheme
            .MainImageList = ilMain

            'Toolbar size
            .Height = .StandardHeight
            ' Pins the toolbar to the top edge of the form, at the height the toolbar reports as
            ' standard.
            .Top = 0

            'Main header toolbar
            .Redraw = False
            ' Redraw was switched off just above, so the three header items are drawn together
            ' once Redraw returns to True. Account is the only header item given explicit colours:
            ' dark grey (43, 43, 43) behind white text.
            .AddItem(mstrMENU_ACCOUNT, ccToolbar.genmToolbarItemType.cctlToolbarItemMenuRight, "", "Account", , , , , Color.FromArgb(43, 43, 43), Color.White)
            .AddItem(mstrMENU_HELP, ccToolbar.genmToolbarItemType.cctlToolbarItemMenu, "", "Help")
            ' The version text is read from the session helper once, here, and is not refreshed by
            ' this method.
            .AddItem(mstrMENU_VERSION, ccToolbar.genmToolbarItemType.cctlToolbarItemLabel, , mobjSession.FTWin32Helper.GetApplicationVersion())
            .Redraw = True

            'Help menu
            With .Item(mstrMENU_HELP).Menu
                ' The shortcut is passed as a KeyEventArgs: F1 for Help.
                .AddMenuItem(mstrMENU_HELP_HELP, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Help", , , , New KeyEventArgs(Keys.F1))
                .AddMenuItem(mstrMENU_HELP_DIV1, ccToolbar.genmMenuItemType.cctlMenuItemDivider)
                .AddMenuItem(mstrMENU_HELP_ABOUT, ccToolbar.genmMenuItemType.cctlMenuItemButton, "About...")
            End With

            'Popup menu - system tray
            .AddItem(mstrPOPUPMENU_SYSTRAY, ccToolbar.genmToolbarItemType.cctlToolbarItemMenu, , , , False, , False)
            ' The popup entries are added with the same AddItem call as the header items, but with
            ' two extra False arguments that the header items leave at their defaults.
            With .Item(mstrPOPUPMENU_SYSTRAY).Menu
                .AddMenuItem(mstrPOPUPMENU_SYSTRAY_SHOW, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Show...")
                .AddMenuItem(mstrPOPUPMENU_SYSTRAY_DIV1, ccToolbar.genmMenuItemType.cctlMenuItemDivider)
                .AddMenuItem(mstrPOPUPMENU_SYSTRAY_EXIT, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Exit")
            End With

            'Popup menu - queue
            .AddItem(mstrPOPUPMENU_QUEUE, ccToolbar.genmToolbarItemType.cctlToolbarItemMenu, , , , False, , False)
            With .Item(mstrPOPUPMENU_QUEUE).Menu
                .AddMenuItem(mstrPOPUPMENU_QUEUE_RUN, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Run")
                .AddMenuItem(mstrPOPUPMENU_QUEUE_STOP, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Stop")
                .AddMenuItem(mstrPOPUPMENU_QUEUE_PAUSE, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Pause")
                .AddMenuItem(mstrPOPUPMENU_QUEUE_TRIGGER, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Go to Trigger")
                .AddMenuItem(mstrPOPUPMENU_QUEUE_TRIGGERDIV, ccToolbar.genmMenuItemType.cctlMenuItemDivider)
                .AddMenuItem(mstrPOPUPMENU_QUEUE_SCHEDULE, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Go to Schedule")
                .AddMenuItem(mstrPOPUPMENU_QUEUE_SCHEDULEDIV, ccToolbar.genmMenuItemType.cctlMenuItemDivider)
                .AddMenuItem(mstrPOPUPMENU_QUEUE_DELETE, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Delete", , , , New KeyEventArgs(Keys.Delete))
                .AddMenuItem(mstrPOPUPMENU_QUEUE_DETAILSDIV, ccToolbar.genmMenuItemType.cctlMenuItemDivider)
                .AddMenuItem(mstrPOPUPMENU_QUEUE_DETAILS, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Details...")
                ' Details and its divider are created and then hidden, so both keys exist for
                ' later lookup but show nothing until set visible again.
                .Item(mstrPOPUPMENU_QUEUE_DETAILS).Visible = False
                .Item(mstrPOPUPMENU_QUEUE_DETAILSDIV).Visible = False
            End With

            'Popup menu - bots
            .AddItem(mstrPOPUPMENU_BOTS, ccToolbar.genmToolbarItemType.cctlToolbarItemMenu, , , , False, , False)
            With .Item(mstrPOPUPMENU_BOTS).Menu
                .AddMenuItem(mstrPOPUPMENU_BOTS_FIND, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Find...")
                .AddMenuItem(mstrPOPUPMENU_BOTS_FINDDIV, ccToolbar.genmMenuItemType.cctlMenuItemDivider)
                .AddMenuItem(mstrPOPUPMENU_BOTS_ADD, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Add...")
                ' Keys.E + Keys.Control yields the same value as combining them with Or, because
                ' the key code and the modifier flag share no bits, so the shortcut is Ctrl+E.
                ' Ctrl+R is bound both to Reset here and to Run in the jobs menu, each in a
                ' different menu.
                .AddMenuItem(mstrPOPUPMENU_BOTS_EDIT, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Edit...", , , , New KeyEventArgs(Keys.E + Keys.Control))
                .AddMenuItem(mstrPOPUPMENU_BOTS_DELETE, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Delete", , , , New KeyEventArgs(Keys.Delete))
                .AddMenuItem(mstrPOPUPMENU_BOTS_RESET, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Reset", , , , New KeyEventArgs(Keys.R + Keys.Control))
                .AddMenuItem(mstrPOPUPMENU_BOTS_PAUSERESUMEDIV, ccToolbar.genmMenuItemType.cctlMenuItemDivider)
                .AddMenuItem(mstrPOPUPMENU_BOTS_PAUSE, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Pause", , , , New KeyEventArgs(Keys.P + Keys.Control))
                .AddMenuItem(mstrPOPUPMENU_BOTS_RESUME, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Resume")
                ' These two entries get False in two trailing AddMenuItem arguments at creation,
                ' rather than having properties set afterwards as the queue menu does.
                .AddMenuItem(mstrPOPUPMENU_BOTS_DETAILSDIV, ccToolbar.genmMenuItemType.cctlMenuItemDivider, , , False, False)
                .AddMenuItem(mstrPOPUPMENU_BOTS_DETAILS, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Details...", , False, False)
                ' Reset is both hidden and disabled, so code that brings it back must clear both
                ' flags.
                .Item(mstrPOPUPMENU_BOTS_RESET).Visible = False
                .Item(mstrPOPUPMENU_BOTS_RESET).Enabled = False
            End With

            'Popup menu - jobs
            .AddItem(mstrPOPUPMENU_JOBS, ccToolbar.genmToolbarItemType.cctlToolbarItemMenu, , , , False, , False)
            With .Item(mstrPOPUPMENU_JOBS).Menu
                .AddMenuItem(mstrPOPUPMENU_JOBS_RUN, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Run", , , , New KeyEventArgs(Keys.R + Keys.Control))
                .AddMenuItem(mstrPOPUPMENU_JOBS_RUNDIV, ccToolbar.genmMenuItemType.cctlMenuItemDivider)
                .AddMenuItem(mstrPOPUPMENU_JOBS_ADD, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Add...")
                .AddMenuItem(mstrPOPUPMENU_JOBS_EDIT, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Edit...", , , , New KeyEventArgs(Keys.E + Keys.Control))
                .AddMenuItem(mstrPOPUPMENU_JOBS_DELETE, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Delete", , , , New KeyEventArgs(Keys.Delete))
                .AddMenuItem(mstrPOPUPMENU_JOBS_DETAILSDIV, ccToolbar.genmMenuItemType.cctlMenuItemDivider, , , False, False)
                .AddMenuItem(mstrPOPUPMENU_JOBS_DETAILS, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Details...", , False, False)
            End With

            'Popup menu - history
            .AddItem(mstrPOPUPMENU_HISTORY, ccToolbar.genmToolbarItemType.cctlToolbarItemMenu, , , , False, , False)
            ' The history popup holds a single entry, Delete, bound to the Delete key.
            With .Item(mstrPOPUPMENU_HISTORY).Menu
                .AddMenuItem(mstrPOPUPMENU_HISTORY_DELETE, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Delete", , , , New KeyEventArgs(Keys.Delete))
            End With

            'Popup menu - schedule items
            .AddItem(mstrPOPUPMENU_SCHEDULEITEMS, ccToolbar.genmToolbarItemType.cctlToolbarItemMenu, , , , False, , False)
            ' Enable is added here without a matching Disable entry, unlike the trigger menu.
            With .Item(mstrPOPUPMENU_SCHEDULEITEMS).Menu
                .AddMenuItem(mstrPOPUPMENU_SCHEDULEITEMS_ADD, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Add...")
                .AddMenuItem(mstrPOPUPMENU_SCHEDULEITEMS_EDIT, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Edit...", , , , New KeyEventArgs(Keys.E + Keys.Control))
                .AddMenuItem(mstrPOPUPMENU_SCHEDULEITEMS_DELETE, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Delete", , , , New KeyEventArgs(Keys.Delete))
                .AddMenuItem(mstrPOPUPMENU_SCHEDULEITEMS_ENABLE, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Enable")
                .AddMenuItem(mstrPOPUPMENU_SCHEDULEITEMS_DETAILSDIV, ccToolbar.genmMenuItemType.cctlMenuItemDivider, , , False, False)
                .AddMenuItem(mstrPOPUPMENU_SCHEDULEITEMS_DETAILS, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Details...", , False, False)
            End With

            'Popup menu - trigger items
            .AddItem(mstrPOPUPMENU_TRIGGERITEMS, ccToolbar.genmToolbarItemType.cctlToolbarItemMenu, , , , False, , False)
            With .Item(mstrPOPUPMENU_TRIGGERITEMS).Menu
                .AddMenuItem(mstrPOPUPMENU_TRIGGERITEMS_ADD, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Add...")
                .AddMenuItem(mstrPOPUPMENU_TRIGGERITEMS_EDIT, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Edit...", , , , New KeyEventArgs(Keys.E + Keys.Control))
                .AddMenuItem(mstrPOPUPMENU_TRIGGERITEMS_DELETE, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Delete", , , , New KeyEventArgs(Keys.Delete))
                .AddMenuItem(mstrPOPUPMENU_TRIGGERITEMS_DETAILSDIV, ccToolbar.genmMenuItemType.cctlMenuItemDivider)
                ' Disable is the only popup entry bound to F9.
                .AddMenuItem(mstrPOPUPMENU_TRIGGERITEMS_DISABLE, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Disable", , , , New KeyEventArgs(Keys.F9))
                .AddMenuItem(mstrPOPUPMENU_TRIGGERITEMS_ENABLE, ccToolbar.genmMenuItemType.cctlMenuItemButton, "Enable")
            End With
        End With

        'Initialise the logo.
        With Me.picMiniLogo
            ' The height and width set here are replaced by the Size assignment below, which
            ' scales the logo image.
            .Height = Me.tbrMain.StandardHeight * 0.8
            .Width = 120
            ' Places the logo 6 pixels from the left and 4 from the top, over the toolbar.
            .Location = New Point(6, 4)
            ' Matching the toolbar's back colour lets the picture box blend into the toolbar
            ' behind it.
            .BackColor = Me.tbrMain.BackColor
            ' The factor scales the logo image to three quarters of the toolbar height. For
            ' example, a StandardHeight of 40 and an image 200 high give 30 / 200 = 0.15.
            Dim dblResizeFactor As Double = (Me.tbrMain.StandardHeight * 0.75) / My.Resources.CYTEMEX_FOXHUB_LOGO.Height
            ' Both image dimensions use the same factor, so the aspect ratio is kept. With 0.15, a
            ' 600 by 200 image becomes 90 by 30 after conversion to whole pixels.
            .Size = New Size(My.Resources.CYTEMEX_FOXHUB_LOGO.Width * dblResizeFactor, My.Resources.CYTEMEX_FOXHUB_LOGO.Height * dblResizeFactor)
        End With

        'Record the fact that we have successfully initialised.
        Me.mblnToolbarInitialized = True
' Both the normal path and a logged error that resumes past the end reach this exit.
ExitProc:
        ' Stops any error raised while leaving from re-entering the handler.
        On Error Resume Next
        Exit Sub

ErrHandler:
        ' Err is copied into locals before the logging call, because a call can reset Err.Number
        ' and Err.Description.
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        ' Passes the current method so the log names where the error occurred.
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNum, strErrDesc)
        ' Resumes at the statement after the failing one. If an AddItem fails, the matching With
        ' .Item(key).Menu then fails too and is logged separately, and setup still reaches the
        ' logo and the flag assignment.
        Resume Next
    End Sub

#End Region

End Class
