' Opens, inspects and edits records for the database engine class, working on the shared DAO
' recordset that the class keeps open (mobjRecordset, guarded by mblnIsDatabaseOpen) or, in RPA
' bot mode, on the single mobjRPABotRecord. OpenUsingDAO is separate from that state: it checks
' that a file can be opened through a throwaway Jet workspace and then closes everything again.
' All field changes go through SetFieldVal, which picks a conversion from the field's DAO type and
' raises change events when asked. ToggleFieldValue flips one flag field between "A" and a space,
' and the range and all-records togglers call it record by record, saving the current record first
' and moving back to it at the end. ToggleRecords applies this to the "ADDED" field and then
' raises AfterMarkingRecords.
Option Strict Off
Option Explicit On

Imports FOXCollection
Imports FOXEnum
Imports FOXWin32
Imports System.IO
Imports System.Windows.Forms
Imports DAO = Microsoft.Office.Interop.Access.Dao
Imports FOXDiag

Partial Public Class CEngine_Database

    '@================================================================================
    ' Member variables
    '@================================================================================

    Public Function OpenUsingDAO(strFullPath As String, venmDataSourceType As genmDataSourceType) As Integer

        ' Tests whether a data source can be opened through DAO and returns a status code: -1 once
        ' the recordset opened, -3 when the file is missing, -2 when a table name is required but
        ' empty or a dBase file name is longer than 8 characters, and 0 for an unsupported source
        ' type or any trapped error. Every workspace, database and recordset it opens is closed in
        ' CleanUp before it returns, so no connection outlives the call.
        Const mconstrThisProcedure As String = "OpenUsingDAO"

        ' These hold the pieces of the path after splitting. strPath is later widened to the whole
        ' file path for some source types, and strTableName is overwritten for dBase sources.
        Dim strSourcePath As String = String.Empty
        Dim strPath As String = String.Empty
        Dim strFileName As String = String.Empty
        Dim strExt As String = String.Empty
        Dim strTableName As String = String.Empty
        Dim strConnect As String = String.Empty

        ' The three DAO objects start as Nothing so that CleanUp can tell which of them were
        ' actually created before an early exit or an error.
        Dim daoWrkSpace As DAO.Workspace = Nothing
        Dim daoDatabase As DAO.Database = Nothing
        Dim daoRecordSet As DAO.Recordset = Nothing

        ' Any runtime error from here on jumps to ErrorHandler, which sets the result to 0 and
        ' resumes at CleanUp so the DAO objects still get closed.
        On Error GoTo ErrorHandler

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(
                      ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                      ptintTraceLevel:=1,
                      ptenmColor:=genmTraceLineColor.BlackOnWhite)

                mobjDiag.AddTraceItem(
                        ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                        ptstrTrace:="Inbound params -> " +
                                        "(strFullPath='" + strFullPath + "')" +
                                        "(venmDataSourceType=" + venmDataSourceType.ToString + ")",
                        ptintTraceLevel:=1)
            End If
        End If

        '-------------------------------------------------------------------------------
        ' Break out the components of the source path.
        '-------------------------------------------------------------------------------
        strSourcePath = strFullPath

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(
                      ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                      ptstrTrace:="BEFORE calling .GetPathElements().",
                      ptintTraceLevel:=1)
            End If
        End If

        ' The four variables passed after the source path are read straight afterwards as this
        ' call's outputs: folder, base file name, extension and table name. The trailing False is
        ' passed through unchanged.
        mobjFTWin32.GetPathElements(strSourcePath, strPath, strFileName, strExt, strTableName, False)

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(
                      ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                     ptstrTrace:="AFTER calling .GetPathElements() -> " +
                                       "(strPath='" + strPath + "')" +
                                       "(strFileName='" + strFileName + "')" +
                                       "(strExt='" + strExt + "')" +
                                       "(strTableName='" + strTableName + "')",
                     ptintTraceLevel:=1)
            End If
        End If

        ' The existence check rebuilds the file path from folder, name and extension, so a table
        ' part taken from the source path plays no role in it.
        If Not mobjFTWin32.FileExists(strPath + strFileName + strExt, True, False) Then
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(
                          ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                          ptstrTrace:="WARNING: The specified file does NOT exist!  Setting -> OpenUsingDAO = -3",
                          ptintTraceLevel:=1,
                          ptblnIsWarning:=True)
                End If
            End If

            ' The file check comes before any DAO call, so a missing file returns -3 without
            ' creating a workspace.
            OpenUsingDAO = -3
            GoTo CleanUp
        End If

Select_Statement:
        ' The source type decides three things: whether a table name is required, whether DAO gets
        ' the file itself or only its folder, and which name is opened as the recordset.
        Select Case venmDataSourceType

            Case genmDataSourceType.EDB_Standard,
                 genmDataSourceType.EDB_NoBackup,
                 genmDataSourceType.EDB_Cases,
                 genmDataSourceType.EDB_Committals,
                 genmDataSourceType.EDB_Correspondence,
                 genmDataSourceType.EDB_C_ALL_THIS_YEAR,
                 genmDataSourceType.EDB_C_ALL_NO_3NDPRTY,
                 genmDataSourceType.EDB_Rights_Vol2,
                 genmDataSourceType.EDB_IRTPA_Vol1,
                 genmDataSourceType.EDB_OWL

                ' Every type in this group opens a named table inside the file, so an empty table
                ' name ends the call with -2 before any DAO object exists.
                If strTableName = "" Then
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(
                                 ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                                 ptstrTrace:="WARNING: The table name has NOT been specified!  Setting -> OpenUsingDAO = -2",
                                 ptintTraceLevel:=1,
                                 ptblnIsWarning:=True)
                        End If
                    End If

                    OpenUsingDAO = -2
                    GoTo CleanUp
                End If

                ' For Standard, NoBackup and OWL sources, strPath becomes the full file path
                ' (folder, name and extension) that OpenDatabase receives. The other types in this
                ' group keep only the folder in strPath.
                Select Case venmDataSourceType
                    Case genmDataSourceType.EDB_Standard, genmDataSourceType.EDB_NoBackup, genmDataSourceType.EDB_OWL
                        strPath = String.Concat(strPath, strFileName, strExt)

                End Select

            Case genmDataSourceType.DBase3Backup,
                 genmDataSourceType.DBase3

                ' A dBase source is opened by its folder, and the file's base name serves as the
                ' table name.
                strTableName = strFileName

                ' A base name of nine or more characters is rejected with -2. For example, a
                ' 10-character name fails here, while an 8-character name goes on to open.
                If Len(strFileName) > 8 Then
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(
                                  ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                                  ptstrTrace:="WARNING: DBase III file names EXCEEDED the allowed limit of 8 chars in length!  Setting -> OpenUsingDAO = -2",
                                  ptintTraceLevel:=1,
                                  ptblnIsWarning:=True)
                        End If
                    End If

                    OpenUsingDAO = -2
                    GoTo CleanUp
                End If

            ' Any source type not listed above is refused with 0, the same code that the error
            ' handler returns.
            Case Else
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(
                             ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                             ptstrTrace:="WARNING: Can't open any other database types using DAO!  Setting -> OpenUsingDAO = 0",
                             ptintTraceLevel:=1,
                             ptblnIsWarning:=True)
                    End If
                End If

                OpenUsingDAO = 0
                GoTo CleanUp

        End Select

        ' The DAO connect string comes from the source type. The False argument is passed through
        ' unchanged.
        strConnect = ConTypeToConStr(venmDataSourceType, False)

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(
                    ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                    ptstrTrace:="BEFORE calling mobjDBEngine.CreateWorkspace().",
                    ptintTraceLevel:=1)
            End If
        End If

        ' A new Jet workspace is created on each call, under the fixed name and user shown, with
        ' an empty password. CleanUp closes it again.
        daoWrkSpace = mobjDBEngine.CreateWorkspace("testdao", "admin", "", DAO.WorkspaceTypeEnum.dbUseJet)

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(
                    ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                    ptstrTrace:="AFTER calling mobjDBEngine.CreateWorkspace().",
                    ptintTraceLevel:=1)
            End If
        End If

        ' These Nothing checks only write trace lines and do not branch, so a missing object shows
        ' up as an error on the next call into it, and that error lands in ErrorHandler with a
        ' result of 0.
        If daoWrkSpace Is Nothing Then

            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(
                        ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                        ptstrTrace:="daoWrkSpace is NOTHING!",
                        ptintTraceLevel:=1)
                End If
            End If

        Else

            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(
                        ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                        ptstrTrace:="daoWrkSpace is NOT Nothing.",
                        ptintTraceLevel:=1)
                End If
            End If

        End If

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(
                    ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                    ptstrTrace:="BEFORE calling daoWrkSpace.OpenDatabase().",
                    ptintTraceLevel:=1)
            End If
        End If

        ' The database is opened non-exclusively and for read/write. For dBase sources strPath
        ' names the folder, and for the other accepted types it names the folder or the full file,
        ' as set in the Select above.
        daoDatabase = daoWrkSpace.OpenDatabase(Name:=strPath, Options:=False, [ReadOnly]:=False, Connect:=strConnect)

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(
                    ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                    ptstrTrace:="AFTER calling daoWrkSpace.OpenDatabase().",
                    ptintTraceLevel:=1)
            End If
        End If

        If daoDatabase Is Nothing Then

            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(
                        ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                        ptstrTrace:="daoDatabase is NOTHING!",
                        ptintTraceLevel:=1)
                End If
            End If

        Else

            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(
                        ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                        ptstrTrace:="daoDatabase is NOT Nothing.",
                        ptintTraceLevel:=1)
                End If
            End If

        End If

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(
                    ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                    ptstrTrace:="BEFORE calling daoDatabase.OpenRecordset().",
                    ptintTraceLevel:=1)
            End If
        End If

        ' The table is opened as a dynaset. The Options and LockEdit arguments are passed as
        ' Missing, so DAO uses its own defaults for them.
        daoRecordSet = daoDatabase.OpenRecordset(Name:=strTableName, Type:=DAO.RecordsetTypeEnum.dbOpenDynaset, Options:=System.Reflection.Missing.Value, LockEdit:=System.Reflection.Missing.Value)

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(
                    ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                    ptstrTrace:="AFTER calling daoDatabase.OpenRecordset().",
                    ptintTraceLevel:=1)
            End If
        End If

        If daoRecordSet Is Nothing Then

            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(
                        ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                        ptstrTrace:="daoRecordSet is NOTHING!",
                        ptintTraceLevel:=1)
                End If
            End If

        Else

            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(
                        ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                        ptstrTrace:="daoRecordSet is NOT Nothing.",
                        ptintTraceLevel:=1)
                End If
            End If

        End If

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(
                    ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                    ptstrTrace:="SUCCESSFULLY opened the file using DAO! Setting -> OpenUsingDAO = -1",
                    ptintTraceLevel:=1)
            End If
        End If

        ' Success is -1, and it is set only after every step above ran without an error. Execution
        ' then falls straight into CleanUp.
        OpenUsingDAO = -1

' Both the normal path and ErrorHandler (through Resume CleanUp) arrive here, so this is the
' single place where the DAO objects are released.
CleanUp:
        '-------------------------------------------------------------------------------
        ' This block is entered regardless of whether there is an error.
        '-------------------------------------------------------------------------------
        'Don't bother with any error checking now, we just want to free up any resources.
        On Error Resume Next

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(
                    ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                    ptstrTrace:="Entering CleanUp routine.",
                    ptintTraceLevel:=1)
            End If
        End If

        ' Objects are closed in reverse order of creation: recordset, then database, then
        ' workspace. Because error trapping is now Resume Next, a failed Close cannot send control
        ' back into ErrorHandler.
        If Not daoRecordSet Is Nothing Then
            daoRecordSet.Close()
            daoRecordSet = Nothing
        End If

        If Not daoDatabase Is Nothing Then
            daoDatabase.Close()
            daoDatabase = Nothing
        End If

        If Not daoWrkSpace Is Nothing Then
            daoWrkSpace.Close()
            daoWrkSpace = Nothing
        End If

        ' With no diagnostics object there is nothing to trace, so the function returns straight
        ' away with whatever result was set earlier.
        If mobjDiag Is Nothing Then Exit Function

        If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceExit(System.Reflection.MethodInfo.GetCurrentMethod(), 1, genmTraceLineColor.BlackOnWhite, -1)
        End If

        Exit Function

ErrorHandler:
        '-------------------------------------------------------------------------------
        ' This block is entered only if there is an error.
        '-------------------------------------------------------------------------------
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        ' The error number and text are copied before anything else runs, because the calls that
        ' follow can reset Err. Error 3420 is answered with Resume Next, which carries on after
        ' the failing statement with no trace or report. Every other error is traced, printed and
        ' turns the result into 0.
        lngErrNum = Err.Number
        strErrDesc = Err.Description

        'we're not in production mode, so print any errors to the debug window to aid in support and development
        If lngErrNum = 3420 Then Resume Next

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(
                    ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                    ptintErrNumber:=lngErrNum,
                    ptstrErrDesc:=strErrDesc,
                    ptintTraceLevel:=1,
                    ptenmColor:=genmTraceLineColor.RedOnWhite)
            End If
        End If

        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNum, strErrDesc)
        OpenUsingDAO = 0
        ' Resume CleanUp clears the error and guarantees that the opened DAO objects are closed
        ' even after a failure.
        Resume CleanUp

    End Function

    ''' <summary>
    ''' Reports whether there is no usable current record. In RPA bot mode only mobjRPABotRecord is
    ''' tested. Otherwise the result is True when the shared recordset is Nothing or the database is
    ''' flagged as closed, so an existing recordset on a closed database still counts as nothing.
    ''' </summary>
    Public Function RecIsNothing() As Boolean

        Const mconstrThisProcedure As String = "RecIsNothing"

        On Error GoTo ErrorHandler

        ' Bot mode never looks at mobjRecordset or mblnIsDatabaseOpen, so callers such as
        ' SetFieldVal get their answer purely from the bot record.
        If mblnRPABotMode Then

            If mobjRPABotRecord Is Nothing Then
                RecIsNothing = True
            Else
                RecIsNothing = False
            End If

        Else

            If (mobjRecordset Is Nothing) OrElse (Not mblnIsDatabaseOpen) Then
                RecIsNothing = True
            Else
                RecIsNothing = False
            End If

        End If


        On Error Resume Next

        Exit Function

' After an error is printed, Resume Next carries on after the failing statement. If the error came
' before any assignment, the function returns the Boolean default of False.
ErrorHandler:
        '-------------------------------------------------------------------------------
        ' This block is entered only if there is an error.
        '-------------------------------------------------------------------------------
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        '-------------------------------------------------------------------------------
        '  We're not in production mode, so print any errors to the debug window to aid
        '   in support and development.
        '-------------------------------------------------------------------------------
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNum, strErrDesc)

        '-------------------------------------------------------------------------------
        ' Default error handling behaviour.
        '-------------------------------------------------------------------------------
        Resume Next

    End Function

    ''' <summary>
    ''' Re-reads the Fields collection of the shared recordset. It returns True only when the
    ''' recordset exists, the database is open and the refresh raised no error.
    ''' </summary>
    Public Function Refresh(Optional blnIgnoreErrorObj As Boolean = False) As Boolean

        Const mconstrThisProcedure As String = "Refresh"

        Refresh = False

        On Error GoTo ErrorHandler

        '-------------------------------------------------------------------------------
        ' Don't allow this if the recordset doesn't exist or if the database is closed.
        '-------------------------------------------------------------------------------
        If (mobjRecordset Is Nothing) OrElse (Not mblnIsDatabaseOpen) Then Exit Function

        '-------------------------------------------------------------------------------
        ' Update the Fields collection.
        '-------------------------------------------------------------------------------
        mobjRecordset.Fields.Refresh()

        ' True is set only after Fields.Refresh returns. Both the early exit for a missing or
        ' closed recordset and the error path leave the result False.
        Refresh = True

        On Error Resume Next

        Exit Function

ErrorHandler:
        '-------------------------------------------------------------------------------
        ' This block is entered only if there is an error.
        '-------------------------------------------------------------------------------
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        Refresh = False
        lngErrNum = Err.Number
        strErrDesc = Err.Description

        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNum, strErrDesc)
        '-------------------------------------------------------------------------------
        ' Default error handling behaviour.
        '-------------------------------------------------------------------------------
        If blnIgnoreErrorObj Then
            ' When blnIgnoreErrorObj is True, the error goes out as an FTError event to listeners
            ' instead of being recorded through the run settings' Error_Action. Every method below
            ' that has this flag follows the same rule.
            RaiseEvent FTError(strErrDesc, System.Reflection.MethodInfo.GetCurrentMethod().ToString, 0, 0)
        Else
            mobjRunSettings.Error_Action.SetUnexpectedError(lngErrNum, strErrDesc, System.Reflection.MethodInfo.GetCurrentMethod())
        End If

    End Function

    ''' <summary>
    ''' Moves the shared recordset to the record whose RECORDNMBR matches intRecIndex and returns
    ''' what the find call reported. It returns False when there is no recordset, the database is
    ''' closed or an error is trapped.
    ''' </summary>
    Public Function SetCurrentRec(intRecIndex As Integer, Optional blnIgnoreErrorObj As Boolean = False) As Boolean

        Const mconstrThisProcedure As String = "SetCurrentRec"

        Dim strSearch As String

        SetCurrentRec = False

        On Error GoTo ErrorHandler

        '-------------------------------------------------------------------------------
        ' Don't allow this if the recordset doesn't exist or if the database is closed.
        '-------------------------------------------------------------------------------
        If (mobjRecordset Is Nothing) OrElse (Not mblnIsDatabaseOpen) Then Exit Function

        ' The search strategy depends on the connection. When the connect string contains "ODBC;"
        ' anywhere, a plain field-value lookup is used; otherwise the record is found with a DAO
        ' criteria expression.
        If InStr(mobjDatabase.Connect, "ODBC;") = 0 Then
            ' Val() turns the stored RECORDNMBR into a number before comparing, so for intRecIndex
            ' = 42 the criteria string is "val(RECORDNMBR)=42".
            strSearch = "val(RECORDNMBR)=" & CStr(intRecIndex).Trim
            SetCurrentRec = FindFirst(strSearch, False, False)
        Else
            ' For ODBC sources the record number is passed as a trimmed string, for example "42",
            ' and matched against the RECORDNMBR field.
            SetCurrentRec = FindFirstFieldVal("RECORDNMBR", CStr(intRecIndex).Trim, False, False)

        End If

        Exit Function

ErrorHandler:
        '-------------------------------------------------------------------------------
        ' This block is entered only if there is an error.
        '-------------------------------------------------------------------------------
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        SetCurrentRec = False
        lngErrNum = Err.Number
        strErrDesc = Err.Description

        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNum, strErrDesc)
        '-------------------------------------------------------------------------------
        ' Default error handling behaviour.
        '-------------------------------------------------------------------------------
        If blnIgnoreErrorObj Then
            RaiseEvent FTError(strErrDesc, System.Reflection.MethodInfo.GetCurrentMethod().ToString, 0, 0)
        Else
            mobjRunSettings.Error_Action.SetUnexpectedError(lngErrNum, strErrDesc, System.Reflection.MethodInfo.GetCurrentMethod())
        End If

    End Function

    ''' <summary>
    ''' Flips a flag field on the current record between "A" and a single space and returns
    ''' SetFieldVal's result. A value of exactly "A" becomes " ". Anything else, including an empty
    ''' string or "B", becomes "A".
    ''' </summary>
    Public Function ToggleFieldValue(strFieldName As String, Optional blnRaiseEvents As Boolean = False) As Boolean

        Const mconstrThisProcedure As String = "ToggleFieldValue"

        Dim lngErrNum As Integer
        Dim strErrDesc As String

        ToggleFieldValue = False

        On Error GoTo ErrorHandler

        '-------------------------------------------------------------------------------
        ' Toggle the value of the specified field.
        '-------------------------------------------------------------------------------
        If FieldVal(strFieldName, False).ToString = "A" Then
            ' The comparison is case-sensitive and exact, so "a" or " A" counts as not set and is
            ' changed to "A".
            ToggleFieldValue = SetFieldVal(strFieldName, " ", blnRaiseEvents)
        Else
            ToggleFieldValue = SetFieldVal(strFieldName, "A", blnRaiseEvents)
        End If

        On Error Resume Next

        Exit Function

ErrorHandler:
        '-------------------------------------------------------------------------------
        ' This block is entered only if there is an error.
        '-------------------------------------------------------------------------------

        ToggleFieldValue = False
        ' Errors are only traced, at level 0. No FTError event is raised and Error_Action is not
        ' called, so the caller sees nothing but a False result.
        lngErrNum = Err.Number
        strErrDesc = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(
                ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                ptintErrNumber:=lngErrNum,
                ptstrErrDesc:=strErrDesc,
                ptintTraceLevel:=0,
                ptenmColor:=genmTraceLineColor.RedOnWhite)
            End If
        End If

        '-------------------------------------------------------------------------------
        ' Default error handling behaviour.  Whatever action you take, just be sure to
        ' clean up your resources in the CleanUp block (see below)
        '-------------------------------------------------------------------------------
        Resume CleanUp

' Both the normal path and the error path end here, and the result set before reaching it is the
' one returned.
CleanUp:
        '-------------------------------------------------------------------------------
        ' This block is entered regardless of whether there is an error.
        '-------------------------------------------------------------------------------

    End Function

    ''' <summary>
    ''' Toggles strFieldName on every record the recordset yields, filtered by venmTargetRecords,
    ''' and returns 1 on success or -1000 when there is no open recordset or an error is trapped.
    ''' Records are visited from first to EOF. Afterwards the record that was current on entry,
    ''' identified by its RECORDNMBR, is made current again.
    ''' </summary>
    Public Function ToggleFieldValForAll(strFieldName As String, Optional venmTargetRecords As genmTaggedRecordType = genmTaggedRecordType.All, Optional blnIgnoreErrorObj As Boolean = False) As Integer

        Const mconstrThisProcedure As String = "ToggleFieldValForAll"

        ' This holds the RECORDNMBR of the record that was current on entry. The loop compares
        ' against it, and it is used to move back there at the end.
        Dim ptintCurRecPtr As Integer

        ' The flag becomes True once the entry record has been toggled. From then on the
        ' record-number comparison is no longer made for the remaining records.
        Dim cblnFirstIneligibleRecEncountered As Boolean
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        On Error GoTo ErrorHandler

        '-------------------------------------------------------------------------------
        ' Don't allow this if the recordset doesn't exist or if the database is closed.
        '-------------------------------------------------------------------------------
        If (mobjRecordset Is Nothing) OrElse (Not mblnIsDatabaseOpen) Then
            ' -1000 is the failure code for both a missing or closed recordset and a trapped
            ' error, so callers cannot tell the two apart.
            ToggleFieldValForAll = -1000
            Exit Function
        End If
        '-------------------------------------------------------------------------------
        ' Keep track of the current record.
        '-------------------------------------------------------------------------------
        ptintCurRecPtr = CInt(FieldVal("RECORDNMBR", False))

        '-------------------------------------------------------------------------------
        ' This flag indicates whether the first record NOT eligible for toggling
        ' has been encountered.  It is used for determining if Then is safe to leave
        ' the routine, or in other words, if we've already looped through all the
        ' eligible records.
        '-------------------------------------------------------------------------------
        cblnFirstIneligibleRecEncountered = False

        '-------------------------------------------------------------------------------
        ' Move to the first record to get the ball rolling.
        '-------------------------------------------------------------------------------
        MoveFirst(False)

        ' The progress total is the full record count when no filter is set, and the cached
        ' filtered count otherwise.
        If mstrFilter = "" Then
            RaiseEvent WaitMsgLoad("Processing Records", 1, GetRecordCount(False), True, False)
        Else
            RaiseEvent WaitMsgLoad("Processing Records", 1, mintFilteredRecCount, True, False)
        End If

        ' MoveFirst before the loop makes the EOF test start from the first record, and each pass
        ' ends with MoveNext at SkipIt, so every record is visited exactly once.
        Do While Not Me.EOF

            RaiseEvent WaitMsgProgress()

            ' With the default All, neither Case matches and every record is toggled. LoggedOnly
            ' skips records whose LOGTEXT is null or only whitespace, and UnloggedOnly skips the
            ' rest.
            Select Case venmTargetRecords

                Case genmTaggedRecordType.LoggedOnly
                    If FieldValIsNull("LOGTEXT", False) Then
                        GoTo SkipIt
                    ElseIf Len(FieldVal("LOGTEXT", False).ToString.Trim) <= 0 Then
                        GoTo SkipIt
                    End If

                ' This is the inverse of LoggedOnly: a null or whitespace-only LOGTEXT lets the
                ' record through, and any real text sends it to SkipIt.
                Case genmTaggedRecordType.UnloggedOnly
                    If FieldValIsNull("LOGTEXT", False) Then
                        'no text ==> OK
                    ElseIf Len(FieldVal("LOGTEXT", False).ToString.Trim) <= 0 Then
                        'no text ==> OK
                    Else
                        GoTo SkipIt
                    End If

            End Select


            '-------------------------------------------------------------------------------
            ' Had we already encountered at least one eligible record that we are NOT
            ' going to toggle yet?
            '-------------------------------------------------------------------------------
            If Not cblnFirstIneligibleRecEncountered Then
                '-------------------------------------------------------------------------------
                ' We haven't yet encountered at least one eligible record that we are NOT
                ' going to toggle yet....
                '-------------------------------------------------------------------------------

                '-------------------------------------------------------------------------------
                ' Is this the first record NOT eligible for toggling?
                '-------------------------------------------------------------------------------
                If CInt(FieldVal("RECORDNMBR", False)) = ptintCurRecPtr Then
                    '-------------------------------------------------------------------------------
                    ' Yes.  Register current recordset pointer as such and toggle it with
                    ' events raised.
                    '-------------------------------------------------------------------------------
                    cblnFirstIneligibleRecEncountered = True

                    ' Only the record that was current on entry is toggled with events raised, so
                    ' listeners see RecValWillChange and RecValChangeCompleted once. For example,
                    ' starting on record 7 of 10, records 1 to 6 and 8 to 10 change silently.
                    ToggleFieldValue(strFieldName, True)

                Else

                    ' This and every other toggle in the loop passes no events, which keeps
                    ' per-record notifications down to the single entry record.
                    ToggleFieldValue(strFieldName)

                End If

            Else
                '-------------------------------------------------------------------------------
                ' We have now encountered at least one eligible record that we are NOT going
                ' to toggle yet....
                '-------------------------------------------------------------------------------

                '-------------------------------------------------------------------------------
                ' Toggle flag like for normal.  We will no longer bother to look for the
                ' first ineligible record.  lease includes all the rest.  (Simply put, this
                ' is the second pass through this loop, and all following ones)
                '-------------------------------------------------------------------------------
                ToggleFieldValue(strFieldName)

            End If

' Skipped and toggled records meet here, so MoveNext runs on every pass. Without it the loop would
' never reach EOF.
SkipIt:
            MoveNext(False)

        Loop

        ' Moving back by the saved RECORDNMBR restores the user's position, which the walk to EOF
        ' had moved.
        MoveTo(ptintCurRecPtr, False, False)
        RaiseEvent WaitMsgClose()
        ' 1 is returned only after the whole loop and the move back have completed.
        ToggleFieldValForAll = 1

CleanUp:
        '-------------------------------------------------------------------------------
        ' This block is entered regardless of whether there is an error.
        '-------------------------------------------------------------------------------

        Exit Function

' Errors print, then go either to an FTError event or to Error_Action depending on
' blnIgnoreErrorObj, and the result is -1000.
ErrorHandler:
        '-------------------------------------------------------------------------------
        ' This block is entered only if there is an error.
        '-------------------------------------------------------------------------------
        ToggleFieldValForAll = -1000

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNum, strErrDesc)
        '-------------------------------------------------------------------------------
        ' Default error handling behaviour.  Whatever action you take, just be sure to
        ' clean up your resources in the CleanUp block (see below)
        '-------------------------------------------------------------------------------
        If blnIgnoreErrorObj Then
            RaiseEvent FTError(strErrDesc, System.Reflection.MethodInfo.GetCurrentMethod().ToString, 0, 0)
        Else
            mobjRunSettings.Error_Action.SetUnexpectedError(lngErrNum, strErrDesc, System.Reflection.MethodInfo.GetCurrentMethod())
        End If

        Resume CleanUp

    End Function

    ''' <summary>
    ''' Toggles strFieldName on records intStart through intEnd inclusive, moving to each number
    ''' with MoveTo, and returns 1 on success or -1000 when there is no open recordset or an error
    ''' is trapped. The record current on entry is restored afterwards. When intStart is greater
    ''' than intEnd the loop does not run, but the move back and the return of 1 still happen.
    ''' </summary>
    Public Function ToggleFieldValRange(strFieldName As String, ByRef intStart As Integer, ByRef intEnd As Integer, Optional blnLoggedTextOnly As Boolean = False, Optional blnSurpressProgressBar As Boolean = False, Optional blnIgnoreErrorObj As Boolean = False) As Integer

        Const mconstrThisProcedure As String = "ToggleFieldValForRange"

        Dim ptintCurRecPtr As Integer

        Dim cintCntr As Integer
        Dim cblnFirstIneligibleRecEncountered As Boolean
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        On Error GoTo ErrorHandler

        '-------------------------------------------------------------------------------
        ' Don't allow this if the recordset doesn't exist or if the database is closed.
        '-------------------------------------------------------------------------------
        If (mobjRecordset Is Nothing) OrElse (Not mblnIsDatabaseOpen) Then
            ' The guard runs before the current RECORDNMBR is read, so a missing recordset never
            ' reaches FieldVal.
            ToggleFieldValRange = -1000
            Exit Function
        End If
        '-------------------------------------------------------------------------------
        ' Keep track of the current record.
        '-------------------------------------------------------------------------------
        ptintCurRecPtr = CInt(FieldVal("RECORDNMBR", False))

        '-------------------------------------------------------------------------------
        ' This flag indicates whether the first record NOT eligible for toggling
        ' has been encountered.  It is used for determining if Then is safe to leave
        ' the routine, or in other words, if we've already looped through all the
        ' eligible records.
        '-------------------------------------------------------------------------------
        cblnFirstIneligibleRecEncountered = False


        ' The progress total is the whole (or filtered) record count, not the length of the range.
        ' With blnSurpressProgressBar set, no WaitMsg events are raised at all.
        If Not blnSurpressProgressBar Then
            If mstrFilter = "" Then
                RaiseEvent WaitMsgLoad("Processing Records", 1, GetRecordCount(False), True, False)
            Else
                RaiseEvent WaitMsgLoad("Processing Records", 1, mintFilteredRecCount, True, False)
            End If
        End If

        For cintCntr = intStart To intEnd

            ' Each record is reached by number rather than by stepping. For intStart = 3 and
            ' intEnd = 5, the calls are MoveTo(3), MoveTo(4) and MoveTo(5).
            MoveTo(cintCntr, False, False)

            If Not blnSurpressProgressBar Then RaiseEvent WaitMsgProgress()

            ' With blnLoggedTextOnly set, records whose LOGTEXT is null or zero-length fall into
            ' the empty branch and are left alone. Unlike the all-records version, the text is not
            ' trimmed here, so a LOGTEXT made only of spaces still gets toggled.
            If blnLoggedTextOnly AndAlso (FieldValIsNull("LOGTEXT", False) OrElse Len(FieldVal("LOGTEXT", False)) <= 0) Then

            Else

                '-------------------------------------------------------------------------------
                ' Had we already encountered at least one eligible record that we are NOT
                ' going to toggle yet?
                '-------------------------------------------------------------------------------
                If Not cblnFirstIneligibleRecEncountered Then
                    '-------------------------------------------------------------------------------
                    ' We haven't yet encountered at least one eligible record that we are NOT
                    ' going to toggle yet....
                    '-------------------------------------------------------------------------------

                    '-------------------------------------------------------------------------------
                    ' Is this the first record NOT eligible for toggling?
                    '-------------------------------------------------------------------------------
                    If CInt(FieldVal("RECORDNMBR", False)) = ptintCurRecPtr Then
                        '-------------------------------------------------------------------------------
                        ' Yes.  Register current recordset pointer as such and toggle it with
                        ' events raised.
                        '-------------------------------------------------------------------------------
                        cblnFirstIneligibleRecEncountered = True

                        ' As in the all-records version, only the record that was current on entry
                        ' raises change events. Records that merely fall inside the range toggle
                        ' silently.
                        ToggleFieldValue(strFieldName, True)

                    Else

                        ToggleFieldValue(strFieldName)

                    End If

                Else
                    '-------------------------------------------------------------------------------
                    ' We have now encountered at least one eligible record that we are NOT going
                    ' to toggle yet....
                    '-------------------------------------------------------------------------------

                    '-------------------------------------------------------------------------------
                    ' Toggle flag like for normal.  We will no longer bother to look for the
                    ' first ineligible record.  lease includes all the rest.  (Simply put, this
                    ' is the second pass through this loop, and all following ones)
                    '-------------------------------------------------------------------------------
                    ToggleFieldValue(strFieldName)

                End If

            End If

        Next

        ' The saved RECORDNMBR is restored whether or not it lay inside the range.
        MoveTo(ptintCurRecPtr, False, False)

        If Not blnSurpressProgressBar Then RaiseEvent WaitMsgClose()

        ToggleFieldValRange = 1

CleanUp:
        '-------------------------------------------------------------------------------
        ' This block is entered regardless of whether there is an error.
        '-------------------------------------------------------------------------------

        Exit Function

' This mirrors the all-records handler: print the error, route it by blnIgnoreErrorObj, return
' -1000 and resume at CleanUp.
ErrorHandler:
        '-------------------------------------------------------------------------------
        ' This block is entered only if there is an error.
        '-------------------------------------------------------------------------------
        ToggleFieldValRange = -1000

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNum, strErrDesc)
        '-------------------------------------------------------------------------------
        ' Default error handling behaviour.  Whatever action you take, just be sure to
        ' clean up your resources in the CleanUp block (see below)
        '-------------------------------------------------------------------------------
        If blnIgnoreErrorObj Then
            RaiseEvent FTError(strErrDesc, System.Reflection.MethodInfo.GetCurrentMethod().ToString, 0, 0)
        Else
            mobjRunSettings.Error_Action.SetUnexpectedError(lngErrNum, strErrDesc, System.Reflection.MethodInfo.GetCurrentMethod())
        End If

        Resume CleanUp

    End Function

    ''' <summary>
    ''' Marks records by toggling the "ADDED" field, then raises AfterMarkingRecords. A positive
    ''' start with a positive end toggles that range. A positive start with an end of 0 or less
    ''' toggles only the start record, so ToggleRecords(4) touches record 4 alone. A start of 0 or
    ''' less toggles every record.
    ''' </summary>
    Public Sub ToggleRecords(Optional intStartingRecord As Integer = 0, Optional intEndingRecord As Integer = 0, Optional blnSupressProgressBar As Boolean = False)

        Const mconstrThisProcedure As String = "ToggleRecords"

        Dim lngErrNum As Integer
        Dim strErrDesc As String

        '-------------------------------------------------------------------------------
        ' Toggle records
        '-------------------------------------------------------------------------------
        On Error GoTo ErrorHandler

        If intStartingRecord > 0 Then
            If intEndingRecord > 0 Then
                ' The toggler takes its bounds ByRef, so the caller's arguments are handed over
                ' directly. The shown toggler only reads them.
                ToggleFieldValRange("ADDED", intStartingRecord, intEndingRecord, blnSurpressProgressBar:=blnSupressProgressBar)

            Else
                ' Passing the same number as both bounds makes the range loop run once, on that
                ' record.
                ToggleFieldValRange("ADDED", intStartingRecord, intStartingRecord, blnSurpressProgressBar:=blnSupressProgressBar)

            End If

        Else
            ' The all-records path gets neither the progress-bar flag nor a record filter, so it
            ' always shows progress and covers every record.
            ToggleFieldValForAll("ADDED")

        End If

        ' The event is raised after any of the three paths. The togglers trap their own errors and
        ' return codes, so it still fires when a toggle failed.
        RaiseEvent AfterMarkingRecords()

        Exit Sub

        '-------------------------------------------------------------------------------
        ' Error Handler
        '-------------------------------------------------------------------------------
ErrorHandler:
        '-------------------------------------------------------------------------------
        ' This block is entered only if there is an error.
        '-------------------------------------------------------------------------------

        lngErrNum = Err.Number
        ' After the error is printed, Resume Next carries on after the failing statement, which
        ' can still raise AfterMarkingRecords.
        strErrDesc = Err.Description

        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNum, strErrDesc)
        '-------------------------------------------------------------------------------
        ' Default error handling behaviour.
        '-------------------------------------------------------------------------------
        Resume Next

    End Sub

    ''' <summary>
    ''' Writes vntValue into strFieldName on the current record and returns True on success. In RPA
    ''' bot mode the value goes into the bot record's item. Otherwise the shared DAO recordset is
    ''' edited and updated, with the value converted according to the field's DAO type. With
    ''' blnRaiseEvents set, listeners receive the old value before the change and the stored value
    ''' after it.
    ''' </summary>
    Public Function SetFieldVal(strFieldName As String, vntValue As Object, Optional blnRaiseEvents As Boolean = False, Optional blnIgnoreErrorObj As Boolean = False) As Boolean

        Const mconstrThisProcedure As String = "SetFieldVal"
        Dim ptintCurRecPtr As Integer
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        On Error GoTo ErrorHandler

        ' Bot mode returns early through Return, so the DAO editing and the CleanUp block are
        ' never reached on this path.
        If mblnRPABotMode Then

            ' In bot mode RecIsNothing tests only mobjRPABotRecord, so this branch means there is
            ' no bot record to write into.
            If RecIsNothing() Then

                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(ptmobjMethod:=
                                                   System.Reflection.MethodInfo.GetCurrentMethod(),
                                               ptstrTrace:="mobjRPABotRecord is Nothing.",
                                               ptintTraceLevel:=1,
                                               ptblnIsWarning:=True)
                    End If
                End If

                Return False
            Else

                If FieldExists(strFieldName) Then
                    ' A field missing from the bot record is caught first by FieldExists and
                    ' reported as False with a warning trace, instead of raising an error.
                    mobjRPABotRecord.Item(strFieldName) = vntValue
                    Return True
                Else
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(ptmobjMethod:=
                                                       System.Reflection.MethodInfo.GetCurrentMethod(),
                                                   ptstrTrace:="Field [" & strFieldName & "] Does not exist in mobjRPABotRecord.",
                                                   ptintTraceLevel:=1,
                                                   ptblnIsWarning:=True)
                        End If
                    End If
                    Return False
                End If

            End If

        Else

            ' Edit, assignment, Update and the events all work through this local reference to the
            ' shared recordset.
            Dim objCachedRecordset As DAO.Recordset

            '-------------------------------------------------------------------------------
            ' Don't allow this if the recordset doesn't exist or if the database is closed.
            '-------------------------------------------------------------------------------
            If (mobjRecordset Is Nothing) OrElse (Not mblnIsDatabaseOpen) Then
                SetFieldVal = False
                Exit Function
            End If

            '-------------------------------------------------------------------------------
            ' Keep track of the current record (SetFieldVal sometimes flips back to record 1).
            ' Also keep track of the current fieldname in case it was a bad one (and therefore
            ' doesn't exist).
            '-------------------------------------------------------------------------------
            objCachedRecordset = mobjRecordset
            ' The position is saved so that the ODBC branch of the error handler can move back to
            ' it with MoveTo.
            ptintCurRecPtr = CurRecPtr

            ' The event carries the value as it was before Edit. A field name that does not exist
            ' fails here already, before Edit is called.
            If blnRaiseEvents Then RaiseEvent RecValWillChange(strFieldName, objCachedRecordset.Fields(strFieldName).Value)

            ' Edit must come before any Value assignment, and Update below must follow it. Without
            ' that pair the assignments are not written to the record.
            objCachedRecordset.Edit()

            '-------------------------------------------------------------------------------
            ' Account for differing data types
            '-------------------------------------------------------------------------------
Select_GetVarType:
            ' The field's DAO type decides the conversion. Field types not listed in any Case get
            ' no assignment, but Update still runs and the function returns True.
            Select Case FieldType(strFieldName, False)

                Case DAO.DataTypeEnum.dbBoolean
                    ' A string counts as True when it contains the letter T in any case, so "true"
                    ' or "T" give True, while "yes" or "FALSE" give False.
                    If VarType(vntValue) = Microsoft.VisualBasic.VariantType.String Then
                        If InStr(1, CStr(vntValue).ToUpper, "T") > 0 Then
                            objCachedRecordset.Fields(strFieldName).Value = True

                        Else
                            objCachedRecordset.Fields(strFieldName).Value = False

                        End If

                    Else
                        ' Non-string values go through CBool, so 1 or -1 give True and 0 gives
                        ' False. A value that cannot be converted raises an error and lands in
                        ' ErrorHandler.
                        objCachedRecordset.Fields(strFieldName).Value = CBool(vntValue)

                    End If
                Case DAO.DataTypeEnum.dbChar, DAO.DataTypeEnum.dbText

                    ' Text longer than the field's declared size is cut with Left. With Size = 10,
                    ' a 14-character string keeps only its first 10 characters, and no error is
                    ' raised.
                    If Len(CStr(vntValue)) > objCachedRecordset.Fields(strFieldName).Size Then
                        '-------------------------------------------------------------------------------
                        ' Our new value is too long!
                        '-------------------------------------------------------------------------------
                        objCachedRecordset.Fields(strFieldName).Value = Left(CStr(vntValue), objCachedRecordset.Fields(strFieldName).Size)

                    Else
                        '-------------------------------------------------------------------------------
                        ' Assign the new value
                        '-------------------------------------------------------------------------------
                        If (CStr(vntValue) = "") AndAlso (objCachedRecordset.Fields(strFieldName).AllowZeroLength = False) Then
                            ' An empty string goes into a field that does not allow zero length as
                            ' a single space, so an empty input is stored as " " rather than
                            ' failing.
                            objCachedRecordset.Fields(strFieldName).Value = " "

                        Else
                            objCachedRecordset.Fields(strFieldName).Value = CStr(vntValue)

                        End If

                    End If

                ' Numeric and binary types get the raw value, and any conversion or range check is
                ' left to DAO. A mismatch raises an error that ErrorHandler turns into False.
                Case DAO.DataTypeEnum.dbByte, DAO.DataTypeEnum.dbInteger, DAO.DataTypeEnum.dbDecimal, DAO.DataTypeEnum.dbCurrency, DAO.DataTypeEnum.dbLong, DAO.DataTypeEnum.dbNumeric, DAO.DataTypeEnum.dbBinary, DAO.DataTypeEnum.dbSingle, DAO.DataTypeEnum.dbDouble, DAO.DataTypeEnum.dbFloat
                    objCachedRecordset.Fields(strFieldName).Value = vntValue

                Case DAO.DataTypeEnum.dbDate, DAO.DataTypeEnum.dbTime, DAO.DataTypeEnum.dbTimeStamp
                    If VarType(vntValue) = Microsoft.VisualBasic.VariantType.Date OrElse VarType(vntValue) = Microsoft.VisualBasic.VariantType.String Then
                        ' CDate keeps both the date and any time of day. A value of
                        ' any other type leaves the field unchanged, yet Update below still runs
                        ' and the function returns True.
                        objCachedRecordset.Fields(strFieldName).Value = CDate(vntValue)
                    End If

            End Select

            ' Update writes the edited record back. An oversized record raises error 3047 here,
            ' which the handler reports with its own message.
            objCachedRecordset.Update()

            ' The completion event reads the field back after Update, so it carries the stored
            ' value, for example truncated or turned into a space, rather than the value passed
            ' in.
            If blnRaiseEvents Then RaiseEvent RecValChangeCompleted(strFieldName, objCachedRecordset.Fields(strFieldName).Value)

            ' Only the local reference is cleared here. mobjRecordset itself stays open.
            objCachedRecordset = Nothing
            SetFieldVal = True
        End If

' The DAO path falls through to here after success, and ErrorHandler jumps here through Resume
' CleanUp.
CleanUp:
        '-------------------------------------------------------------------------------
        ' This block is entered regardless of whether there is an error.
        '-------------------------------------------------------------------------------
        On Error Resume Next

        Exit Function

' The result is forced to False first, so every trapped error in either mode returns False.
ErrorHandler:
        '-------------------------------------------------------------------------------
        ' This block is entered only if there is an error.
        '-------------------------------------------------------------------------------
        SetFieldVal = False

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(
                ptmobjMethod:=System.Reflection.MethodInfo.GetCurrentMethod(),
                ptintErrNumber:=lngErrNum,
                ptstrErrDesc:=strErrDesc,
                ptintTraceLevel:=0,
                ptenmColor:=genmTraceLineColor.RedOnWhite)
            End If
        End If

        ' Error 3047 gets the fixed record-size message, sent as an FTError event or recorded
        ' through Error_Action.SetError as chosen by blnIgnoreErrorObj. All other errors are
        ' passed on only when mobjRunSettings exists.
        If lngErrNum = 3047 Then
            If blnIgnoreErrorObj Then
                RaiseEvent FTError("The record size is too large for the database engine. Please reduce the number or size of your fields and try again. (The widths of all fields combined must be less than 2,048 and the total number of fields cannot exceed 252 fields, not including Foxtrot's three fields).", System.Reflection.MethodInfo.GetCurrentMethod().ToString, 0, 0)
            Else
                mobjRunSettings.Error_Action.SetError(
                    genmActionErrorType.ERR_PATH_TOO_LONG,
                    System.Reflection.MethodInfo.GetCurrentMethod,
                    "The record size is too large for the database engine. Please reduce the number or size of your fields and try again. (The widths of all fields combined must be less than 2,048 and the total number of fields cannot exceed 252 fields, not including Foxtrot's three fields).",
                    False)
            End If
        ElseIf Not mobjRunSettings Is Nothing Then
            ' When mobjRunSettings is Nothing, errors other than 3047 are only traced, with no
            ' event and no Error_Action call.
            If blnIgnoreErrorObj Then
                RaiseEvent FTError(strErrDesc, System.Reflection.MethodInfo.GetCurrentMethod().ToString, 0, 0)
            Else
                mobjRunSettings.Error_Action.SetUnexpectedError(lngErrNum, strErrDesc, System.Reflection.MethodInfo.GetCurrentMethod())
            End If
        End If

        '-------------------------------------------------------------------------------
        ' Required in order to update the Fields collection.  (ODBC Databases only)
        '-------------------------------------------------------------------------------
        If UsingODBC() Then MoveTo(ptintCurRecPtr, blnRaiseEvents, False)

        ' Before the jump to CleanUp, ODBC sources move back to the record saved in
        ' ptintCurRecPtr, so a failed edit does not leave the position changed.
        Resume CleanUp

    End Function

End Class
