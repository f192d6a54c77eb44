' Implements the create-shortcut action. It reads a name, location and target from the action's
' extended properties, expands tokens in each, and resolves the location either to a known Windows
' folder chosen by label or to a literal path. It then checks that the destination directory
' exists, that the name ends in .lnk, and that the target's directory (and file, when one is
' named) exists, recording an action error in the run settings when a check fails. The .lnk file
' is written through the Windows Script Host shell object only when no file is already at that
' path. The result is True whenever a file is found there afterwards; unexpected runtime errors go
' to a handler that logs them and returns False.
Imports FOXDiag.modDiag
Imports FOXEnum
Imports FOXTokens
Imports FOXProject
Imports FOXWin32

Partial Public Class CTarget_NoTarget
    Implements IDisposable

#Region "Actions"

    ''' <summary>
    ''' Creates a Shortcut in the specified location with the specified targedt
    ''' </summary>
    Public Function Execute_CreateShorcut(ByRef objAction As FOXProject.CAction) As Boolean
        ' The shell object is created here, ahead of On Error GoTo, so an exception while creating
        ' it reaches the caller instead of ErrorHandler.
        Dim objWShell As New IWshRuntimeLibrary.WshShell
        Dim objShellLink As IWshRuntimeLibrary.IWshShortcut

        ' Despite the m prefix these are locals. They start empty, so a property absent from the
        ' action leaves an empty string, which the location, name and target checks below treat as
        ' missing.
        Dim mstrShortcutName As String = String.Empty
        Dim mstrShortcutLocation As String = String.Empty
        Dim mstrShortcutTarget As String = String.Empty
        Dim mstrDestination As String = String.Empty
        ' strPath is the full .lnk path; the three strings after it receive the pieces of the
        ' target split by GetPathElements.
        Dim strPath As String = String.Empty
        Dim strDirectory As String = String.Empty
        Dim strFile As String = String.Empty
        Dim strExtension As String = String.Empty
        ' Hold the error number and text captured in ErrorHandler.
        Dim lngErrNumber As Integer
        Dim strErrDescription As String

        ' From here any runtime error, including one from the COM shortcut calls, jumps to
        ' ErrorHandler, which returns False.
        On Error GoTo ErrorHandler

        ' The null-conditional makes the test false when mobjDiag is Nothing, so tracing is
        ' skipped rather than failing; every trace call in this method uses the same guard.
        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod)
        ' Default result; only the final existence check sets True, so each early exit through
        ' ExitHandler returns False.
        Execute_CreateShorcut = False

        ' A missing action takes this empty branch and returns False without recording an action
        ' error.
        If objAction Is Nothing Then

        Else
            ' Each property is copied only when present; CStr turns the stored value into text.
            With objAction.ExtProp
                If (.PropertyExists("SHORTCUTNAME")) Then mstrShortcutName = CStr(.Value("SHORTCUTNAME"))
                If (.PropertyExists("SHORTCUTLOCATION")) Then mstrShortcutLocation = CStr(.Value("SHORTCUTLOCATION"))
                If (.PropertyExists("SHORTCUTTARGET")) Then mstrShortcutTarget = CStr(.Value("SHORTCUTTARGET"))
            End With

            ' Tokens are expanded in all three strings before any of them is used, so a token can
            ' yield a location label, a folder path, a name or a target. With no token engine the
            ' raw property text is used.
            If mobjEngine_Tokens IsNot Nothing Then
                With mobjEngine_Tokens
                    mstrShortcutName = .TranslateEntireString(mstrShortcutName)
                    mstrShortcutLocation = .TranslateEntireString(mstrShortcutLocation)
                    mstrShortcutTarget = .TranslateEntireString(mstrShortcutTarget)
                End With
            End If

            '// Determine DESTINATION
            Select Case mstrShortcutLocation
                ' Each label maps to one known-folder value; GetKnownFolder fills mstrDestination
                ' and reports success. On failure only a trace line is written, and the length and
                ' directory checks after the Select decide whether to go on.
                Case "Contacts"
                    If mobjWin32Helper.GetKnownFolder(genmKnownFolder.KF_Contacts, mstrDestination) Then
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Successfully obtained the location of the shortcut {mstrShortcutLocation}->" _
                                                                            & $" '{mstrDestination}'")

                    Else
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Failed to get the location of the shortcut {mstrShortcutLocation}.")

                    End If

                Case "Desktop"
                    If mobjWin32Helper.GetKnownFolder(genmKnownFolder.KF_Desktop, mstrDestination) Then
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Successfully obtained the location of the shortcut {mstrShortcutLocation}->" _
                                                                            & $" '{mstrDestination}'")

                    Else
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Failed to get the location of the shortcut {mstrShortcutLocation}.")

                    End If

                Case "Downloads"
                    If mobjWin32Helper.GetKnownFolder(genmKnownFolder.KF_Downloads, mstrDestination) Then
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Successfully obtained the location of the shortcut {mstrShortcutLocation}->" _
                                                                            & $" '{mstrDestination}'")

                    Else
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Failed to get the location of the shortcut {mstrShortcutLocation}.")

                    End If

                Case "Favorites"
                    If mobjWin32Helper.GetKnownFolder(genmKnownFolder.KF_Favorites, mstrDestination) Then
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Successfully obtained the location of the shortcut {mstrShortcutLocation}->" _
                                                                            & $" '{mstrDestination}'")

                    Else
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Failed to get the location of the shortcut {mstrShortcutLocation}.")

                    End If

                Case "Games"
                    If mobjWin32Helper.GetKnownFolder(genmKnownFolder.KF_Games, mstrDestination) Then
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Successfully obtained the location of the shortcut {mstrShortcutLocation}->" _
                                                                            & $" '{mstrDestination}'")

                    Else
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Failed to get the location of the shortcut {mstrShortcutLocation}.")

                    End If

                Case "History"
                    If mobjWin32Helper.GetKnownFolder(genmKnownFolder.KF_HistoryFolder, mstrDestination) Then
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Successfully obtained the location of the shortcut {mstrShortcutLocation}->" _
                                                                            & $" '{mstrDestination}'")

                    Else
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Failed to get the location of the shortcut {mstrShortcutLocation}.")

                    End If

                Case "My Documents"
                    If mobjWin32Helper.GetKnownFolder(genmKnownFolder.KF_Documents, mstrDestination) Then
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Successfully obtained the location of the shortcut {mstrShortcutLocation}->" _
                                                                            & $" '{mstrDestination}'")

                    Else
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Failed to get the location of the shortcut {mstrShortcutLocation}.")

                    End If

                Case "My Music"
                    If mobjWin32Helper.GetKnownFolder(genmKnownFolder.KF_Music, mstrDestination) Then
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Successfully obtained the location of the shortcut {mstrShortcutLocation}->" _
                                                                            & $" '{mstrDestination}'")

                    Else
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Failed to get the location of the shortcut {mstrShortcutLocation}.")

                    End If

                Case "My Pictures"
                    If mobjWin32Helper.GetKnownFolder(genmKnownFolder.KF_Pictures, mstrDestination) Then
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Successfully obtained the location of the shortcut {mstrShortcutLocation}->" _
                                                                            & $" '{mstrDestination}'")

                    Else
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Failed to get the location of the shortcut {mstrShortcutLocation}.")

                    End If

                Case "My PlayList"
                    If mobjWin32Helper.GetKnownFolder(genmKnownFolder.KF_Playlists, mstrDestination) Then
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Successfully obtained the location of the shortcut {mstrShortcutLocation}->" _
                                                                            & $" '{mstrDestination}'")

                    Else
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Failed to get the location of the shortcut {mstrShortcutLocation}.")

                    End If

                Case "My Videos"
                    If mobjWin32Helper.GetKnownFolder(genmKnownFolder.KF_Videos, mstrDestination) Then
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Successfully obtained the location of the shortcut {mstrShortcutLocation}->" _
                                                                            & $" '{mstrDestination}'")

                    Else
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Failed to get the location of the shortcut {mstrShortcutLocation}.")

                    End If

                Case "Public Desktop"
                    If mobjWin32Helper.GetKnownFolder(genmKnownFolder.KF_PublicDesktop, mstrDestination) Then
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Successfully obtained the location of the shortcut {mstrShortcutLocation}->" _
                                                                            & $" '{mstrDestination}'")

                    Else
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Failed to get the location of the shortcut {mstrShortcutLocation}.")

                    End If

                Case "Public Documents"
                    If mobjWin32Helper.GetKnownFolder(genmKnownFolder.KF_PublicDocuments, mstrDestination) Then
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Successfully obtained the location of the shortcut {mstrShortcutLocation}->" _
                                                                            & $" '{mstrDestination}'")

                    Else
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Failed to get the location of the shortcut {mstrShortcutLocation}.")

                    End If

                Case "Public Downloads"
                    If mobjWin32Helper.GetKnownFolder(genmKnownFolder.KF_PublicDownloads, mstrDestination) Then
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Successfully obtained the location of the shortcut {mstrShortcutLocation}->" _
                                                                            & $" '{mstrDestination}'")

                    Else
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Failed to get the location of the shortcut {mstrShortcutLocation}.")

                    End If

                Case "Public Music"
                    If mobjWin32Helper.GetKnownFolder(genmKnownFolder.KF_PublicMusic, mstrDestination) Then
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Successfully obtained the location of the shortcut {mstrShortcutLocation}->" _
                                                                            & $" '{mstrDestination}'")

                    Else
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Failed to get the location of the shortcut {mstrShortcutLocation}.")

                    End If

                Case "Public Pictures"
                    If mobjWin32Helper.GetKnownFolder(genmKnownFolder.KF_PublicPictures, mstrDestination) Then
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Successfully obtained the location of the shortcut {mstrShortcutLocation}->" _
                                                                            & $" '{mstrDestination}'")

                    Else
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Failed to get the location of the shortcut {mstrShortcutLocation}.")

                    End If

                Case "Public Videos"
                    If mobjWin32Helper.GetKnownFolder(genmKnownFolder.KF_PublicVideos, mstrDestination) Then
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Successfully obtained the location of the shortcut {mstrShortcutLocation}->" _
                                                                            & $" '{mstrDestination}'")

                    Else
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Failed to get the location of the shortcut {mstrShortcutLocation}.")

                    End If

                Case "Start Menu"
                    If mobjWin32Helper.GetKnownFolder(genmKnownFolder.KF_StartMenu, mstrDestination) Then
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Successfully obtained the location of the shortcut {mstrShortcutLocation}->" _
                                                                            & $" '{mstrDestination}'")

                    Else
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Failed to get the location of the shortcut {mstrShortcutLocation}.")

                    End If

                Case "Startup"
                    If mobjWin32Helper.GetKnownFolder(genmKnownFolder.KF_Startup, mstrDestination) Then
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Successfully obtained the location of the shortcut {mstrShortcutLocation}->" _
                                                                            & $" '{mstrDestination}'")

                    Else
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                            $"Failed to get the location of the shortcut {mstrShortcutLocation}.")

                    End If

                ' Text that matches none of the labels, including an empty location, is used
                ' directly as the destination path; for example 'D:\Tools' becomes the folder the
                ' .lnk is written to.
                Case Else
                    mstrDestination = mstrShortcutLocation

            End Select

            ' A non-empty destination gets a trailing backslash so the name can be appended
            ' directly: 'C:\Links' becomes 'C:\Links\'.
            If Len(mstrDestination) > 0 Then
                If Right(mstrDestination, 1) <> "\" Then
                    mstrDestination = mstrDestination & "\"
                End If

            Else
                '// Make sure there is actually a destination
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionTargetErr,
                                                        System.Reflection.MethodBase.GetCurrentMethod,
                                                        $"Failed to obtain a destination for the shortcut. '{mstrShortcutLocation}'",
                                                        False)

                ' After recording the error this branch does not jump to ExitHandler; execution
                ' goes on to the DirectoryExists check below.
                If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                                                        $"Failed to obtain a destination for the shortcut.")
            End If

            ' The destination must be an existing directory. This method creates no folders, so a
            ' literal path to a missing folder ends the action here.
            If mobjWin32Helper.DirectoryExists(mstrDestination) Then
                If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                                                        $"The destination for the shortcut is '{mstrDestination}'",
                                                                        0, 0, False, genmTraceLineColor.BLACK)
            Else
                '// Make sure there is actually a destination
                If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                                                        $"Cannot locate the destination for the shortcut '{mstrShortcutLocation}'")

                ' The error quotes the original location text, not the resolved path, so a failed
                ' label shows the label that was asked for.
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionTargetErr,
                                                        System.Reflection.MethodBase.GetCurrentMethod,
                                                        $"Cannot locate the destination for the shortcut '{mstrShortcutLocation}'",
                                                        False)
                ' Leaving via ExitHandler keeps the default False result.
                GoTo ExitHandler
            End If

            '// WAS-> This appears to be redundant to the OBJECT ACTION function if we put the safety net code there
            If mstrShortcutName.Length > 0 Then
                ' Names longer than four characters keep an existing .lnk suffix, compared
                ' case-insensitively: 'Tool.LNK' stays as it is, while 'Tool.exe' becomes
                ' 'Tool.exe.lnk'.
                If mstrShortcutName.Length > 4 Then '// SHORTEST NAME is 'x.lnk'
                    If Right(mstrShortcutName.ToUpper, 4) <> ".LNK" Then
                        mstrShortcutName = mstrShortcutName & ".lnk"
                    End If

                Else
                    ' Names of four characters or fewer always get the suffix, so 'App' becomes
                    ' 'App.lnk' and 'Tool' becomes 'Tool.lnk'.
                    mstrShortcutName = mstrShortcutName & ".lnk"
                End If
            Else
                ' An empty name, including one that token expansion reduced to empty, stops the
                ' action before the target is examined.
                If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                                                        $"There is no name for the shortcut.")

                mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionTargetErr,
                                                        System.Reflection.MethodBase.GetCurrentMethod,
                                                        "There is no name for the shortcut.",
                                                        False)
                GoTo ExitHandler
            End If

            ' Full .lnk path, e.g. 'C:\Links\' & 'App.lnk' gives 'C:\Links\App.lnk'. It is used
            ' both to create the shortcut and to verify it afterwards.
            strPath = mstrDestination & mstrShortcutName

            If mstrShortcutTarget.Length > 0 Then
                With mobjWin32Helper
                    ' Splits the target into directory, file and extension through its output
                    ' arguments; only the directory and file parts are tested below.
                    .GetPathElements(mstrShortcutTarget, strDirectory, strFile, strExtension)

                    ' The target's directory must exist whatever the file part holds.
                    If .DirectoryExists(strDirectory) Then
                        ' A target with no file part is accepted on the directory check alone; a
                        ' non-empty file part must also exist as a file.
                        If strFile.Length > 0 Then
                            ' The full target string is tested here, not the split parts.
                            If Not .FileExists(mstrShortcutTarget) Then

                                If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                              $"The target File does not EXIST! '{mstrShortcutTarget}'", 0, 0, True, genmTraceLineColor.BLACK)

                                mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionTargetErr,
                                                                      System.Reflection.MethodBase.GetCurrentMethod,
                                                                      $"The target File '{mstrShortcutTarget}' cannot be found.",
                                                                      False)
                                GoTo ExitHandler
                            End If
                        End If

                    Else
                        ' Both the split directory and the full target are traced so the result of
                        ' the split can be compared with the input.
                        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                      $"The target Directory does not EXIST! strDirectory -> '{strDirectory}' strShortcutTarget -> '{mstrShortcutTarget}.",
                                                                      0, 0, True, genmTraceLineColor.BLACK)

                        mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionTargetErr,
                                                          System.Reflection.MethodBase.GetCurrentMethod,
                                                          $"The target directory for '{mstrShortcutTarget}' cannot be found.",
                                                          False)
                        GoTo ExitHandler
                    End If
                End With

            Else
                ' An empty target stops the action before any shell call, so no shortcut without a
                ' target path is written.
                If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                      $"There is no Target for the shortcut.",
                                                                      0, 0, True, genmTraceLineColor.BLACK)

                mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionTargetErr,
                                                          System.Reflection.MethodBase.GetCurrentMethod,
                                                          "There is no Target for the shortcut.",
                                                          False)
                GoTo ExitHandler
            End If

            ' An existing file at strPath is left untouched: it is neither overwritten nor
            ' compared with the requested target.
            If Not mobjWin32Helper.FileExists(strPath) Then
                If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                  $"Bef -> creating the shortcut it Does NOT EXIST.",
                                                                  0, 0, False, genmTraceLineColor.BLACK)

                ' CreateShortcut returns a late-bound object for the path. The cast gives typed
                ' access to TargetPath and Save, and nothing is written to disk until Save.
                objShellLink = CType(objWShell.CreateShortcut(strPath), IWshRuntimeLibrary.IWshShortcut)
                ' Only the target is set; arguments, working directory, icon and description keep
                ' the shell's defaults.
                objShellLink.TargetPath = mstrShortcutTarget
                ' Save writes the .lnk file; a COM failure here jumps to ErrorHandler.
                objShellLink.Save()

            Else
                ' This branch sets no error, so a file already present at strPath lets the action
                ' succeed at the check below.
                If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                  $"Bef -> creating the shortcut it ALREADY EXIST.",
                                                                  0, 0, False, genmTraceLineColor.BLACK)
            End If

            '// Verify shortcut exists
            If mobjWin32Helper.FileExists(strPath) Then
                ' Success depends only on whether the file is present, so both a freshly saved
                ' shortcut and a file that was already there return True.
                If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                  $"<<<< AFTER creating the shortcut '{strPath}' SUCCESS ",
                                                                  0, 0, False, genmTraceLineColor.BLACK)
                Execute_CreateShorcut = True
            Else
                ' Reached only after Save ran without raising yet no file is found, so it is
                ' recorded as an action error rather than a runtime error.
                If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                                  $"<<<< AFTER creating the shortcut '{strPath}' FAILED ")

                mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionTargetErr,
                                                      System.Reflection.MethodBase.GetCurrentMethod,
                                                      $"Failed to create the Shortcut {strPath}.",
                                                      False)
            End If
        End If

' Common exit for normal completion, early GoTo exits and resumed errors. The return value is
' whatever was last assigned before arriving here.
ExitHandler:
        ' Errors from the exit trace are ignored, so they cannot send control back into
        ' ErrorHandler.
        On Error Resume Next

        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod)
        ' Exit Function keeps normal completion from falling through into ErrorHandler.
        Exit Function

ErrorHandler:
        ' Reset in case the error arose after True had been assigned, for example in a trace call.
        Execute_CreateShorcut = False
        ' The Err values are copied before any other call, since tracing and printing could reset
        ' the Err object before it is read.
        lngErrNumber = Err.Number
        strErrDescription = Err.Description

        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        ' Runtime errors are not passed to Error_Action.SetError as the check failures are;
        ' MyPrintErr reports them whether or not tracing is on.
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)

        ' Resume clears the error state and continues at ExitHandler, so the exit trace still runs
        ' and the function returns False.
        Resume ExitHandler
    End Function

#End Region

End Class
