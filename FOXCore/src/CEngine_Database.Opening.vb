' Opens a file-based data source through DAO, such as a dBASE, Paradox, Lotus, spreadsheet, text
' or Access table. It then makes sure the table carries the working columns ADDED, LOGTEXT and
' RECORDNMBR, plus RPA_RESULT when mblnMgrDatabase is set, renumbers RECORDNMBR, and leaves the
' table open in the class's module-level workspace, database and recordset. GetDatabase first
' closes any open database and splits the path, and for some source types probes the file with
' OpenUsingDAO to choose between a Jet workspace and an ODBC workspace built on a configured DSN.
' Missing columns are added in place with ALTER TABLE on the ODBC route, or on the Jet route by
' building a TEMP table, copying every record into it and swapping it for the original. Errors go
' to a numbered handler that retries some cases with adjusted names or recordset types and reports
' others through FTError or the run settings' error object, depending on blnIgnoreErrorObj.
Imports FOXDiag
Imports FOXEnum

Partial Public Class CEngine_Database

  ''' <summary>
  ''' Has no return value. Success shows as mblnIsDatabaseOpen = True, with mobjWorkspace,
  ''' mobjDatabase and mobjRecordset open on the table, the path and name fields filled, and
  ''' AfterOpenDatabase raised. Once the open has started, a failure leaves those module string
  ''' fields cleared. blnOpenedViaAutomation and blnAdjustRunMode are copied into module fields only
  ''' on success; blnAdjustRunMode is also passed to CloseDatabase at the start.
  ''' </summary>
  Public Sub GetDatabase(ByVal strFullFilePath As String, _
                         ByVal venmConnectionType As genmDataSourceType, _
                         Optional ByVal blnOpenedViaAutomation As Boolean = False, _
                         Optional ByVal blnAdjustRunMode As Boolean = True, _
                         Optional blnIgnoreErrorObj As Boolean = False _
                         )

    ' =======================================================================================================
    ' PURPOSE: This procedure is called when we are trying to Open a database.  A
    '          source file (PARDOX or Access 97) is passed to this routine, where
    '          we attempt to open the file with DAO (Office 97).  If the file
    '          did open in DAO, it must be an Access 97 database and it can be used directly.
    '
    '          If we could NOT open the file in DAO, then the file must be a
    '          Microsoft Access 2000 or Microsoft Access 2003 file.  In any case,
    '          these files are opened using the Microsoft Access 2000 database engine
    '          (.accdb).  For speed reasons, we use Access 2000's Low Level Database
    '          Engine (DAO 3.6).
    ' =======================================================================================================

    ' =======================================================================================================
    ' PARAMETER DOCUMENTATION
    ' =======================================================================================================

    ' strFullFilePath: (INPUT PARAMETER) (STRING), passes the full file specification (file path)
    '                  for the Pardox or Dbase III database.
    ' venmConnectionType: (INPUT PARAMETER) (genmDataSourceType ENUM), passes the code that
    '                     represents the database connection type we are going to be working with.
    ' blnOpenedViaAutomation: (INPUT PARAMETER) (BOOLEAN), True if we are processing a Foxtrot
    '                         automation file.  This procedure should automatically exit if it's
    '                         called during playback of an automation file.
    ' blnAdjustRunMode: (INPUT PARAMETER) (BOOLEAN), True if the procedure is to Adjust the
    '                   Run Mode, as necessary.
    ' blnIgnoreErrorObj: (INPUT PARAMETER) (BOOLEAN), True if a calling procedure forces a
    '                    routine to NOT actually set the Action Error Object so errors can
    '                    be handled directly within the calling procedure.

    ' =======================================================================================================
    ' POSSIBLE ERRORS:
    ' =======================================================================================================
    ' 429: Foxtrot has encountered an error opening the database engine. Please call technical support.
    ' 3017: This file is not in a format Foxtrot can import. Try exporting it to a 'dbf' format from the application that created it.
    ' 3043: A disk error has occurred
    ' 2250: Foxtrot has encountered a problem opening the database. Please confirm that the file isn't opened in Access and the correct database type has been selected and try again
    ' 3016: The record size is too large for the database engine to load.

    Dim blnLegalFieldExists As Boolean
    ' Besides its field-scan role, this flag first records whether ValidateDSN accepted a connect
    ' string on the DSN route; the field scan resets it to False before reusing it.
    Dim blnLegalRecNumbrExists As Boolean
    Dim blnLegalLogtextExists As Boolean
    Dim blnLegalRptResultExists As Boolean
    Dim blnModifyTable As Boolean
    ' Progress messages are shown only for tables of 1000 records or more; the open path sets this
    ' explicitly once the record count is known.
    Dim blnShowProgress As Boolean = True

    ' intAPIRC is reused in turn as the OpenUsingDAO return code, then the position of '!' in the
    ' path, then the running record number while copying and renumbering.
    Dim intAPIRC As Integer
    Dim intRecordCount As Integer

    Dim strFilePath As String = String.Empty
    Dim strFileName As String = String.Empty
    Dim strFileExt As String = String.Empty

    Dim odbTempTableDef As Microsoft.Office.Interop.Access.Dao.TableDef
    Dim strDbaseConnectionStr As String

    Dim strConnect As String
    Dim intFldCount As Integer
    Dim intFieldCounter As Integer
    ' intRecCount is passed as the DAO recordset type to OpenRecordset. It starts at 2
    ' (dbOpenDynaset), and the 3219 handler steps it to 1 (table), 4 (snapshot) and 8
    ' (forward-only) before giving up.
    Dim intRecCount As Integer

    Dim strTableName As String = String.Empty
    Dim strSQL As String

    Dim intFieldCtr As Integer
    Dim tempDAOFields() As Microsoft.Office.Interop.Access.Dao.Field

    Dim objInputWorkspace As Microsoft.Office.Interop.Access.Dao.Workspace
    Dim objInputDatabase As Microsoft.Office.Interop.Access.Dao.Database
    Dim objInputRecordset As Microsoft.Office.Interop.Access.Dao.Recordset

    Dim objTempWorkspace As Microsoft.Office.Interop.Access.Dao.Workspace
    Dim objTempDatabase As Microsoft.Office.Interop.Access.Dao.Database
    Dim objTempRecordset As Microsoft.Office.Interop.Access.Dao.Recordset

    ' The origin type decides how the table is first read. It is switched to dbUseODBC only on the
    ' DSN route, and together with a non-empty strDSNConnect it selects the ODBC branch at every
    ' later open. The format type stays dbUseJet and is used for the workspace created when the
    ' rebuilt table is swapped in.
    Dim enmOriginRecordsetType As Microsoft.Office.Interop.Access.Dao.WorkspaceTypeEnum
    Dim enmFormatRecordsetType As Microsoft.Office.Interop.Access.Dao.WorkspaceTypeEnum

    ' Both stay empty unless the DSN route is taken; later checks test strDSNConnect rather than
    ' mblnUseDSN.
    Dim strDSN As String = String.Empty
    Dim strDSNConnect As String = String.Empty


    ' From here every runtime error jumps to Error_Handler. The handler either retries the failing
    ' statement with Resume, skips it with Resume Next, or reports the error and jumps to CleanUp.
    ' Some blocks below switch to Resume Next for a few statements.
    On Error GoTo Error_Handler

    ' Each trace block checks both that mobjDiag exists and that tracing is on, so with no
    ' diagnostics object or tracing off none of the trace strings are built.
    If Not mobjDiag Is Nothing Then
      With mobjDiag
        If .IsTraceOn = True Then
          .AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.gintTraceLineColorNormal, -1)
          .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Inbound param -> (strFullFilePath='" & strFullFilePath & "')", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
          .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Inbound param -> (venmConnectionType=" & venmConnectionType.ToString & ")", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
          .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Inbound param -> (blnOpenedViaAutomation=" & blnOpenedViaAutomation.ToString & ")", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
          .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Inbound param -> (blnAdjustRunMode=" & blnAdjustRunMode.ToString & ")", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
        End If
      End With
    End If

    ' Close database, if necessary.
    Call CloseDatabase(blnAdjustRunMode)


    ' Both workspace kinds default to Jet; only the DSN branch below changes the origin type.
    enmOriginRecordsetType = Microsoft.Office.Interop.Access.Dao.WorkspaceTypeEnum.dbUseJet
    enmFormatRecordsetType = Microsoft.Office.Interop.Access.Dao.WorkspaceTypeEnum.dbUseJet


    ' strDbaseConnectionStr keeps the connect string for the requested type for the whole call.
    ' strConnect, copied from it later, may be switched to "dBASE III;" if the table turns out not
    ' to be updatable.
    strDbaseConnectionStr = ConTypeToConStr(venmConnectionType, False)

    ' This group covers sources whose path names a table. The Paradox-to-Lotus range matches every
    ' enum value that lies numerically between those two members. Here GetPathElements supplies
    ' the table name, whereas the Case Else group takes it from the file name.
    Select Case venmConnectionType
      Case genmDataSourceType.gintCONNECTION_DBASE, _
           genmDataSourceType.gintCONNECTION_PARADOX_3X To genmDataSourceType.gintCONNECTION_LOTUS_WK4, _
           genmDataSourceType.gintCONNECTION_SPREADSHEET_SINGLE, _
           genmDataSourceType.gintCONNECTION_ODBC_DBASE, _
           genmDataSourceType.gintCONNECTION_ODBC_MSACCESS

        ' Splits strFullFilePath into folder, file name, extension and table name through its
        ' arguments, as the trace below shows. strFilePath is later joined directly with names
        ' such as "TEMP" & strFileExt, so it carries its trailing separator.
        Call mobjFTWin32.GetPathElements(strFullFilePath, strFilePath, strFileName, strFileExt, strTableName, False)
        If Not mobjDiag Is Nothing Then
          With mobjDiag
            If .IsTraceOn = True Then
              .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "GetPathElements returned -> (strFilePath='" & strFilePath & "')(strFileName='" & strFileName & "')(strFileExt='" & strFileExt & "')(strTableName='" & strTableName & "')", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
            End If
          End With
        End If

        ' With no table name the method ends quietly. Nothing is opened and no error is reported,
        ' but CloseDatabase has already run.
        Select Case strTableName
          Case ""
            GoTo CleanUp
        End Select


        ' Only these three types are probed with OpenUsingDAO. Paradox, Lotus and ODBC_MSACCESS
        ' skip the probe and are opened through a Jet workspace with strDbaseConnectionStr.
        Select Case venmConnectionType
          Case genmDataSourceType.gintCONNECTION_DBASE, _
               genmDataSourceType.gintCONNECTION_SPREADSHEET_SINGLE, _
               genmDataSourceType.gintCONNECTION_ODBC_DBASE

            If Not mobjDiag Is Nothing Then
              With mobjDiag
                If .IsTraceOn = True Then
                  .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE calling OpenUsingDAO().", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
                End If
              End With
            End If

            ' The return code picks one of three branches. -1 handles a path with a '!' table
            ' suffix, 0 tries the ODBC DSN route, and any other value is reported as a missing or
            ' inaccessible file.
            intAPIRC = OpenUsingDAO(strFullFilePath, venmConnectionType)

            If Not mobjDiag Is Nothing Then
              With mobjDiag
                If .IsTraceOn = True Then
                  .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER calling OpenUsingDAO() -> (intAPIRC=" & intAPIRC.ToString & ")", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
                End If
              End With
            End If

            If intAPIRC = -1 Then
              ' The database can be opened using DAO (Office 97).  This must be an Access 97 file.
              If Not mobjDiag Is Nothing Then
                With mobjDiag
                  If .IsTraceOn = True Then
                    .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Database CAN be opened using DAO, so it must be an Access 97 file.", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
                  End If
                End With
              End If

              ' A '!' separates the file from the table. For "C:\data\shop.mdb!Orders" the '!' is
              ' at position 17. Mid from 18 gives strFileName "Orders", and Left of 16 gives
              ' "C:\data\shop.mdb", which becomes both strFullFilePath and strFilePath.
              If InStr(1, strFullFilePath, "!") > 0 Then
                ' Must be loading a DSN, convert strFileName to strTableName
                intAPIRC = InStr(1, strFullFilePath, "!")
                strFileName = Mid(strFullFilePath, intAPIRC + 1)
                strFullFilePath = Left(strFullFilePath, intAPIRC - 1)
                strFilePath = strFullFilePath
              Else
                ' With -1 and no '!' the method goes straight to CleanUp, so nothing is opened on
                ' this path.
                GoTo CleanUp
              End If

            ElseIf intAPIRC = 0 Then
              ' The database can NOT be opened using DAO, so it must be an Access 2000 (or newer) file.
              ' Make sure we use a 2000 version DSN
              If Not mobjDiag Is Nothing Then
                With mobjDiag
                  If .IsTraceOn = True Then
                    .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Database can NOT be opened using DAO, so it must be an Access 2000 (or newer) file.", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
                  End If
                End With
              End If

              ' DSN use is switched on but no DSN name is configured, so the error is reported and
              ' nothing is opened.
              If mblnUseDSN = True AndAlso mstrAccessDSN = "" Then
                ' This reporting pattern is used throughout. With blnIgnoreErrorObj True the
                ' message goes to FTError listeners; otherwise it is stored in the run settings'
                ' error action, in this case as a dialog without Cancel.
                If blnIgnoreErrorObj = True Then
                  RaiseEvent FTError("The 'DSN' option has been enabled, but NO 'DSN' (Data source name) has been selected.  In the Admin Center, please ensure that you have the proper DSN settings for Microsoft Access.", "Warning", 0, MsgBoxStyle.Exclamation)
                Else
                  mobjRunSettings.Error_Action.SetError(genmActionErrorType.gintActionErrorDialogNoCancel, _
                    System.Reflection.MethodBase.GetCurrentMethod, "The 'DSN' option has been enabled, but NO 'DSN' (Data source name) has been selected.  In the Admin Center, please ensure that you have the proper DSN settings for Microsoft Access.", False)
                End If
                GoTo CleanUp
              ElseIf mblnUseDSN = True AndAlso mstrAccessDSN <> "" Then
                If Not mobjDiag Is Nothing Then
                  With mobjDiag
                    If .IsTraceOn = True Then
                      .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Use ODBC DSN driver to open the database.", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
                    End If
                  End With
                End If
                ' From here the table is read through an ODBC workspace. The DSN name goes into
                ' the connect strings built for OpenDatabase. strDSNConnect is a driver-based
                ' string used for ValidateDSN and for the ALTER TABLE statements.
                enmOriginRecordsetType = Microsoft.Office.Interop.Access.Dao.WorkspaceTypeEnum.dbUseODBC
                strDSN = mstrAccessDSN

                ' The driver is chosen by extension, compared in upper case. "Sales.accdb" gives
                ' ".ACCDB" and the driver that lists both *.mdb and *.accdb; any other extension
                ' first tries the *.mdb-only driver.
                If strFileExt.ToUpper() = ".ACCDB" Then
                  strDSNConnect = "Driver={Microsoft Access Driver (*.mdb, *.accdb)};DBQ=" & strFilePath & strFileName & strFileExt
                Else
                  strDSNConnect = "Driver={Microsoft Access Driver (*.mdb)};DBQ=" & strFilePath & strFileName & strFileExt
                End If

                If Not mobjDiag Is Nothing Then
                  With mobjDiag
                    If .IsTraceOn = True Then
                      .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Setting up DSN -> (strDSN='" & strDSNConnect & "')", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
                    End If
                  End With
                End If
                ' The field-scan flag is borrowed here to hold whether a connect string passed
                ' ValidateDSN.
                blnLegalRecNumbrExists = False
                If mobjFTWin32.ValidateDSN(strDSNConnect, "") = True Then
                  ' The DSN already exists, nothing more to do!
                  If Not mobjDiag Is Nothing Then
                    With mobjDiag
                      If .IsTraceOn = True Then
                        .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The DSN is VALID!", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
                      End If
                    End With
                  End If
                  blnLegalRecNumbrExists = True
                Else
                  If Not mobjDiag Is Nothing Then
                    With mobjDiag
                      If .IsTraceOn = True Then
                        .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The DSN is INVALID! Trying another one (is possible)...", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
                      End If
                    End With
                  End If
                  ' The fallback to the combined driver applies only to non-.accdb files, because
                  ' an .accdb file was already tried with it. For .accdb the flag simply stays
                  ' False.
                  If strFileExt.ToUpper() = ".ACCDB" Then
                  Else
                    strDSNConnect = "Driver={Microsoft Access Driver (*.mdb, *.accdb)};DBQ=" & strFilePath & strFileName & strFileExt
                    If Not mobjDiag Is Nothing Then
                      With mobjDiag
                        If .IsTraceOn = True Then
                          .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Trying NEW DSN -> (strDSN='" & strDSNConnect & "')", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
                        End If
                      End With
                    End If
                    If mobjFTWin32.ValidateDSN(strDSNConnect, "") = True Then
                      ' The DSN already exists, nothing more to do!
                      If Not mobjDiag Is Nothing Then
                        With mobjDiag
                          If .IsTraceOn = True Then
                            .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "NEW DSN is VALID!", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
                          End If
                        End With
                      End If
                      blnLegalRecNumbrExists = True
                    Else
                      If Not mobjDiag Is Nothing Then
                        With mobjDiag
                          If .IsTraceOn = True Then
                            .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "NEW DSN is INVALID!", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
                          End If
                        End With
                      End If
                      ' Don't change the DSN, simply import using DSN as most recent Access 2000 format
                    End If
                  End If
                End If
                ' Neither string validated. A missing file is reported as such; an existing file
                ' instead leads to the DSNInvalid event with the last string tried.
                If blnLegalRecNumbrExists = False Then
                  ' DSN doesn't exist, check to see if the file exists
                  If mobjFTWin32.FileExists(strFullFilePath, True, False) = False Then
                    If blnIgnoreErrorObj = True Then
                      RaiseEvent FTError("The specified file does not exist or is inaccessible:" & vbNewLine & vbNewLine & strFullFilePath, "Warning", 0, MsgBoxStyle.Exclamation)
                    Else
                      mobjRunSettings.Error_Action.SetError(genmActionErrorType.gintActionErrorDialogNoCancel, System.Reflection.MethodBase.GetCurrentMethod, "The specified file does not exist or is inaccessible:" & vbNewLine & vbNewLine & strFullFilePath, False)
                    End If
                    GoTo CleanUp
                  Else
                    ' Add File and Restart
                    RaiseEvent DSNInvalid(strDSNConnect)
                    ' After DSNInvalid is raised, the wait message is closed and the method ends
                    ' without opening anything. Any follow-up is left to the event's listeners.
                    RaiseEvent WaitMsgClose()
                    GoTo CleanUp
                  End If
                Else
                  ' DSN exists, continue on.
                End If
              Else
                ' We're NOT supposed to use DSN connections!
              End If
            Else
              ' Any OpenUsingDAO result other than -1 or 0 is reported as a missing or
              ' inaccessible file.
              If blnIgnoreErrorObj = True Then
                RaiseEvent FTError("The specified file does not exist or is inaccessible:" & vbNewLine & vbNewLine & strFullFilePath, "Warning", 0, MsgBoxStyle.Exclamation)
              Else
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.gintActionErrorDialogNoCancel, System.Reflection.MethodBase.GetCurrentMethod, "The specified file does not exist or is inaccessible:" & vbNewLine & vbNewLine & strFullFilePath, False)
              End If
              GoTo CleanUp
            End If

        End Select

      ' For every other type the table name is the bare file name. GetPathElements receives an
      ' empty literal for its table-name argument, so that output is dropped.
      Case Else
        mobjFTWin32.GetPathElements(strFullFilePath, strFilePath, strFileName, strFileExt, "", False)
        strTableName = strFileName 'This is a stopgap measure in case there are Excel files with more than 10 characters in the sheet name.

        If venmConnectionType = genmDataSourceType.gintCONNECTION_SPREADSHEET_MULTIPLE Or _
           venmConnectionType = genmDataSourceType.gintCONNECTION_ODBC_TEXT Then

          ' Multi-sheet spreadsheets and ODBC text sources are limited to eight-character names;
          ' "Quarterly" has nine and is refused. This exit sets the error object even when
          ' blnIgnoreErrorObj is True. It leaves by Exit Sub, so CleanUp and its exit trace do not
          ' run.
          If Len(strFileName) > 8 Then
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.gintActionErrorDialogNoCancel, System.Reflection.MethodBase.GetCurrentMethod, "The selected table or spreadsheet has a name the database engine cannot accommodate. Please rename it with an 8-character name and try again. Database names can include numbers and underscore characters [ _ ] but can't include punctuation or spaces." & vbNewLine & vbNewLine & "(You can rename databases by right-clicking on the file in the Load Database dialog)", False)
            Exit Sub
          End If
        End If

    End Select


    ' An empty file name closes the wait message and falls to CleanUp with nothing opened; any
    ' other name proceeds with the open.
    Select Case strFileName
      Case ""
        'KNOWN BUG IN VB6.
        'SEE TOPIC:  93E0D93B-6FCB-49E5-BC3E-FA4EFB1DFCD2
        '             BEFORE CONVERTING THESE CASE STATEMENTS
        '             TO IF/ELSE.
        RaiseEvent WaitMsgClose()
      Case Else

        ' BeforeOpenDatabase is raised before the module fields are cleared, so listeners receive
        ' whatever mstrDBFullPath held after CloseDatabase ran.
        RaiseEvent BeforeOpenDatabase(mstrDBFullPath)

        ' Clearing these first means that a failure from here on leaves no earlier path or table
        ' names in place.
        mstrRecSource = ""
        mstrDBFullPath = ""
        mstrTableName = ""
        mstrDbaseName = ""
        mstrInputFilePath = ""

        ' The previous module DAO objects are only released here, not closed; closing them is left
        ' to the CloseDatabase call at the start.
        If Not (mobjWorkspace Is Nothing) Then
          mobjWorkspace = Nothing
        End If

        If Not (mobjDatabase Is Nothing) Then
          mobjDatabase = Nothing
        End If

        If Not (mobjRecordset Is Nothing) Then
          mobjRecordset = Nothing
        End If


        strConnect = strDbaseConnectionStr
        ' 2 is DAO's dbOpenDynaset. The value is kept in a variable so the 3219 handler can change
        ' it and Resume the failing OpenRecordset with another recordset type.
        intRecCount = 2

        If Not mobjDiag Is Nothing Then
          With mobjDiag
            If .IsTraceOn = True Then
              .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE calling mobjDBEngine.CreateWorkspace().", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
            End If
          End With
        End If

        ' The later verification reopen goes through this same workspace, so it is kept open
        ' through the ODBC modify step.
        objInputWorkspace = mobjDBEngine.CreateWorkspace("new", "admin", "", enmOriginRecordsetType)

        If Not mobjDiag Is Nothing Then
          With mobjDiag
            If .IsTraceOn = True Then
              .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER calling mobjDBEngine.CreateWorkspace().", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
            End If
          End With
        End If

        If Not mobjDiag Is Nothing Then
          With mobjDiag
            If .IsTraceOn = True Then
              If objInputWorkspace Is Nothing Then
                .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "WARNING: objInputWorkspace is Nothing!", 0, 0, True, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
              Else
                .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objInputWorkspace is NOT Nothing.", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
              End If
            End If
          End With
        End If


        ' The ODBC branch needs both a DSN connect string and the ODBC workspace type; every other
        ' route takes the Jet ISAM branch below.
        If strDSNConnect <> "" AndAlso enmOriginRecordsetType = Microsoft.Office.Interop.Access.Dao.WorkspaceTypeEnum.dbUseODBC Then
          ' Use this method to read database files that are in 2000 or later format (Access 2000+)

          If Not mobjDiag Is Nothing Then
            With mobjDiag
              If .IsTraceOn = True Then
                .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Use ODBC to open the database file (Access 2000 or later).", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
                .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE calling objInputWorkspace.OpenDatabase().", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
              End If
            End With
          End If

          ' The name "Test" is only a label; the connection comes from the ODBC connect string,
          ' whose DBQ is the file path rebuilt from folder, name and extension.
          ' dbDriverCompleteRequired lets the driver prompt only for required details the string
          ' lacks.
          objInputDatabase = objInputWorkspace.OpenDatabase("Test", Microsoft.Office.Interop.Access.Dao.DriverPromptEnum.dbDriverCompleteRequired, False, "ODBC;DSN=" & strDSN & ";DBQ=" & strFilePath & strFileName & strFileExt & ";DriverId=25;FIL=" & strDSN & ";MaxBufferSize=2048;PageTimeout=5;UID=admin;")

          If Not mobjDiag Is Nothing Then
            With mobjDiag
              If .IsTraceOn = True Then
                .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER calling objInputWorkspace.OpenDatabase().", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
              End If
            End With
          End If
          If mobjDiag Is Nothing Then
          ElseIf objInputDatabase Is Nothing Then
            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objInputDatabase is NOTHING!", 0, 0, True, genmTraceLineColor.gintTraceLineColorError, True, False, -1)
          Else
            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objInputDatabase is NOT Nothing.", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
          End If

          ' Brackets keep table names that contain spaces or punctuation valid in the SQL.
          strSQL = "SELECT * FROM [" & strTableName & "]"

          If Not mobjDiag Is Nothing Then
            With mobjDiag
              If .IsTraceOn = True Then
                .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE calling objInputDatabase.OpenRecordset(strSQL) -> (strSQL='" & strSQL & "')", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
              End If
            End With
          End If

          objInputRecordset = objInputDatabase.OpenRecordset(strSQL, intRecCount, , )

          If Not mobjDiag Is Nothing Then
            With mobjDiag
              If .IsTraceOn = True Then
                .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER calling objInputDatabase.OpenRecordset(strSQL).", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
              End If
            End With
          End If
          If mobjDiag Is Nothing Then
          ElseIf objInputRecordset Is Nothing Then
            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objInputRecordset is NOTHING!", 0, 0, True, genmTraceLineColor.gintTraceLineColorError, True, False, -1)
          Else
            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objInputRecordset is NOT Nothing.", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
          End If

        Else
          ' Use this method to read database files that are in 1997 format (Dbase III, Access 97)

          If Not mobjDiag Is Nothing Then
            With mobjDiag
              If .IsTraceOn = True Then
                .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Use DAO (MS Jet 3.51) to open the Dbase III or Access 97 file.", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
                .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE calling objInputWorkspace.OpenDatabase().", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
              End If
            End With
          End If

          ' For ISAM sources the DAO database is the folder in strFilePath and the connect string
          ' names the format, so the table is then opened by name, not through SQL.
          objInputDatabase = objInputWorkspace.OpenDatabase(strFilePath, False, False, strConnect)

          If Not mobjDiag Is Nothing Then
            With mobjDiag
              If .IsTraceOn = True Then
                .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER calling objInputWorkspace.OpenDatabase().", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
              End If
            End With
          End If
          If objInputDatabase Is Nothing Then
            If Not mobjDiag Is Nothing Then
              With mobjDiag
                If .IsTraceOn = True Then
                  .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objInputDatabase is NOTHING!", 0, 0, True, genmTraceLineColor.gintTraceLineColorError, True, False, -1)
                End If
              End With
            End If
          Else
            If Not mobjDiag Is Nothing Then
              With mobjDiag
                If .IsTraceOn = True Then
                  .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objInputDatabase is NOT Nothing.", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
                End If
              End With
            End If
          End If

          objInputRecordset = objInputDatabase.OpenRecordset(strTableName, intRecCount, , )

        End If

        ' For Excel read through ODBC, the extension is appended to the table name after the table
        ' has been opened. Later opens and messages therefore use, for example, "Budget.xls"
        ' instead of "Budget".
        If venmConnectionType = genmDataSourceType.gintCONNECTION_ODBC_MSEXCEL Then
          strTableName = strTableName & strFileExt
          If Not mobjDiag Is Nothing Then
            With mobjDiag
              If .IsTraceOn = True Then
                .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "strTableName CHANGED to -> (strTableName='" & strTableName & "')", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
              End If
            End With
          End If
        End If


        ' A read-only recordset forces the table to be modified below and switches strConnect to
        ' the dBASE III format. On the Jet route this makes the rebuild convert numeric and text
        ' field types and write TEMP in dBASE III format. It is also the connect string the module
        ' database is finally opened with.
        If objInputRecordset.Updatable = False Then
          strConnect = "dBASE III;"
        End If

        ' Errors are ignored while counting. If MoveLast fails on an empty recordset, the count
        ' reads 0 and the no-records branch below handles it.
        On Error Resume Next
        With objInputRecordset
          .MoveLast()
          intRecordCount = .RecordCount

          If Not mobjDiag Is Nothing Then
            With mobjDiag
              If .IsTraceOn = True Then
                .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Record Count -> (intRecordCount=" & intRecordCount.ToString & ")", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
              End If
            End With
          End If

          .MoveFirst()

          ' A recordset that reports -1 is counted by stepping through every record, which leaves
          ' its cursor at EOF.
          If intRecordCount = -1 Then
            intRecordCount = 0
            Do While Not .EOF
              intRecordCount = intRecordCount + 1
              .MoveNext()
            Loop
          End If
        End With

        ' If we are opening Excel, we'll have to give Access time to 'clean' 
        ' the temp workfile.  According to MS the file is locked until shutdown occurs.
        ' (http://support.microsoft.com/kb/249074)

        System.Windows.Forms.Application.DoEvents()

        ' With no records the error is reported and control falls through to CleanUp without
        ' opening the table. Error trapping is still Resume Next on this path.
        If intRecordCount < 1 Then
          If blnIgnoreErrorObj = True Then
            RaiseEvent FTError("There are no records to import.", "Warning", 0, MsgBoxStyle.Exclamation)
          Else
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.gintActionErrorDialogNoCancel, System.Reflection.MethodBase.GetCurrentMethod, "There are no records to import.", False)
          End If
        Else
          ' Progress is shown from 1000 records up. A table of 999 records runs without a wait
          ' message; one of 1000 shows a message ranging from 1 to 1000.
          If intRecordCount < 1000 Then
            blnShowProgress = False
          Else
            blnShowProgress = True
            RaiseEvent WaitMsgLoad("Opening '" & strTableName.ToUpper() & "'", 1, intRecordCount, False, False)
          End If

          ' ====================================================================================================================================
          ' The database engine didn't create a legal RecNumbr field.  Once we've copied the file, we'll
          ' have to create one, populate it with row numbers, and replace the invalid file name. The code
          ' is a bit different for Workgroup and Standard, as for Dbase we have to use DAO to create
          ' the database.
          ' ====================================================================================================================================

          On Error GoTo Error_Handler

          ' These four flags record which working columns already exist; any flag still False
          ' after the scan causes the table to be modified.
          blnLegalFieldExists = False
          blnLegalRecNumbrExists = False
          blnLegalLogtextExists = False
          blnLegalRptResultExists = False

          ' Fields are scanned from last to first and compared trimmed and in upper case, so "
          ' added " counts as ADDED. The scan stops early once every column needed for the current
          ' mode has been seen.
          For intFieldCtr = objInputRecordset.Fields.Count - 1 To 0 Step -1
            Select Case objInputRecordset.Fields(intFieldCtr).Name.Trim.ToUpper
              Case "ADDED"
                blnLegalFieldExists = True
              Case "LOGTEXT"
                blnLegalLogtextExists = True
              Case "RECORDNMBR"
                blnLegalRecNumbrExists = True
              Case "RPA_RESULT"
                blnLegalRptResultExists = True

            End Select

            ' When mblnMgrDatabase is set, RPA_RESULT is required as well as the three columns
            ' both modes need.
            If mblnMgrDatabase = False Then
              If blnLegalFieldExists Then
                If blnLegalRecNumbrExists Then
                  If blnLegalLogtextExists Then
                    Exit For
                  End If
                End If
              End If
            Else
              If blnLegalFieldExists Then
                If blnLegalRecNumbrExists Then
                  If blnLegalLogtextExists Then
                    If blnLegalRptResultExists Then
                      Exit For
                    End If
                  End If
                End If
              End If
            End If


          Next
          ' ABORT is checked before any modification starts, so an abort recorded by this point
          ' leaves the source table untouched.
          If ABORT Then
            GoTo CleanUp
          End If
          ' The table is modified when a required column is missing, when the recordset is
          ' read-only, or in DemoMode. On the Jet route a DemoMode rebuild stops after 50 records.
          If mblnMgrDatabase Then
            If blnLegalFieldExists = False _
            OrElse blnLegalRecNumbrExists = False _
            OrElse blnLegalLogtextExists = False _
            OrElse blnLegalRptResultExists = False _
            OrElse objInputRecordset.Updatable = False _
            OrElse mobjSessionSettings.DemoMode = True _
            Then
              blnModifyTable = True
            End If
          Else
            If blnLegalFieldExists = False _
              OrElse blnLegalRecNumbrExists = False _
              OrElse blnLegalLogtextExists = False _
              OrElse objInputRecordset.Updatable = False _
              OrElse mobjSessionSettings.DemoMode = True _
              Then
              blnModifyTable = True
            End If
          End If


          ' If someone is linking up to a DbaseIV table that is NOT editable, then the database engine
          ' cannot edit the data.  In this case, we'll have to drop the link, modify the real table, 
          ' then relink it using non-dbase III methods.  In order to do this, we'd really be better off 
          ' to drop the table until after all the processing is done, and relink it then.

          If blnModifyTable Then
            ' On the ODBC route, missing columns are added in place with ALTER TABLE through
            ' strDSNConnect and no copy is made. In DemoMode with every column present, no
            ' statement runs here.
            If enmOriginRecordsetType = Microsoft.Office.Interop.Access.Dao.WorkspaceTypeEnum.dbUseODBC Then
              ' SQL Capable.  Use ALTER TABLE statement (DSN links only!)
              If blnShowProgress = True Then
                RaiseEvent WaitMsgLoad("Modifying '" & strTableName.ToUpper() & "'", 1, intRecordCount, False, False)
              End If

              ' The recordset and database are closed before the ALTER TABLE statements run on
              ' their own connection. The workspace stays open because the table is reopened
              ' through it later.
              If Not (objInputRecordset Is Nothing) Then
                objInputRecordset.Close()
                objInputRecordset = Nothing
              End If

              If Not (objInputDatabase Is Nothing) Then
                objInputDatabase.Close()
                objInputDatabase = Nothing
              End If

              ' Each ExecuteSQLStatement call fills sSQLError, and the same variable is reused
              ' across all four statements.
              Dim sSQLError As String = ""
              Dim UpdateDBErrors As String = String.Empty


              ' A failed ALTER TABLE is reported but does not stop the method: the remaining
              ' columns are still attempted and the open continues.
              If blnLegalFieldExists = False Then
                strSQL = "ALTER TABLE [" & strTableName & "] ADD COLUMN Added varchar(1)"
                ' Add 'Added' field
                If Not (mobjDiag Is Nothing) Then
                  With mobjDiag
                    If .IsTraceOn Then
                      .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef Call to mobjFTWin32.ExecuteSQLStatement(strDSN=[" & strDSNConnect & "], strSQL=[" & strSQL & "])", 0, 0, False, genmTraceLineColor.gintTraceLineColorError, True, False, -1)
                    End If
                  End With
                End If
                If Not (mobjFTWin32.ExecuteSQLStatement(strDSNConnect, strSQL, sSQLError)) Then
                  If Not (mobjDiag Is Nothing) Then
                    With mobjDiag
                      If .IsTraceOn Then
                        .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft Call to mobjFTWin32.ExecuteSQLStatement() -> FAILED! -> SQLError = [" & sSQLError & "]", 1, 0, False, genmTraceLineColor.gintTraceLineColorFailed, True, False, -1)
                      End If
                    End With
                  End If
                  If sSQLError <> "" Then
                    UpdateDBErrors = "Unable to add the 'Added' field to the database." & vbNewLine & vbNewLine & sSQLError
                  Else
                    UpdateDBErrors = "Unable to add the 'Added' field to the database."
                  End If
                  If blnIgnoreErrorObj = True Then
                    RaiseEvent FTError(UpdateDBErrors, "Warning", 0, MsgBoxStyle.Exclamation)
                  Else
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.gintActionErrorDialogNoCancel, System.Reflection.MethodBase.GetCurrentMethod, UpdateDBErrors, False)
                  End If
                Else
                  If Not (mobjDiag Is Nothing) Then
                    With mobjDiag
                      If .IsTraceOn Then
                        .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft Call to mobjFTWin32.ExecuteSQLStatement() -> SUCCEEDED!", 0, 0, False, genmTraceLineColor.gintTraceLineColorError, True, False, -1)
                      End If
                    End With
                  End If
                End If
              End If

              ' Column widths match those of the Jet route: 1 for Added, 8 for Recordnmbr, 30 for
              ' Logtext and 254 for RPA_RESULT.
              If blnLegalRecNumbrExists = False Then
                strSQL = "ALTER TABLE [" & strTableName & "] ADD COLUMN Recordnmbr varchar(8)"

                ' Add 'RecordNmbr' field
                If Not (mobjDiag Is Nothing) Then
                  With mobjDiag
                    If .IsTraceOn Then
                      .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef Call to mobjFTWin32.ExecuteSQLStatement(strDSN=[" & strDSNConnect & "], strSQL=[" & strSQL & "])", 0, 0, False, genmTraceLineColor.gintTraceLineColorError, True, False, -1)
                    End If
                  End With
                End If
                If Not (mobjFTWin32.ExecuteSQLStatement(strDSNConnect, strSQL, sSQLError)) Then
                  If Not (mobjDiag Is Nothing) Then
                    With mobjDiag
                      If .IsTraceOn Then
                        .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft Call to mobjFTWin32.ExecuteSQLStatement() -> FAILED! -> SQLError = [" & sSQLError & "]", 1, 0, False, genmTraceLineColor.gintTraceLineColorFailed, True, False, -1)
                      End If
                    End With
                  End If
                  If sSQLError <> "" Then
                    UpdateDBErrors = "Unable to add the 'Recordnmbr' field to the database." & vbNewLine & vbNewLine & sSQLError
                  Else
                    UpdateDBErrors = "Unable to add the 'Recordnmbr' field to the database."
                  End If

                  If blnIgnoreErrorObj = True Then
                    RaiseEvent FTError(UpdateDBErrors, "Warning", 0, MsgBoxStyle.Exclamation)
                  Else
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.gintActionErrorDialogNoCancel, System.Reflection.MethodBase.GetCurrentMethod, UpdateDBErrors, False)
                  End If
                Else
                  If Not (mobjDiag Is Nothing) Then
                    With mobjDiag
                      If .IsTraceOn Then
                        .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft Call to mobjFTWin32.ExecuteSQLStatement() -> SUCCEEDED!", 0, 0, False, genmTraceLineColor.gintTraceLineColorError, True, False, -1)
                      End If
                    End With
                  End If
                End If
              End If

              If blnLegalLogtextExists = False Then
                strSQL = "ALTER TABLE [" & strTableName & "] ADD COLUMN Logtext varchar(30)"

                ' Add 'LogText' field
                If Not (mobjDiag Is Nothing) Then
                  With mobjDiag
                    If .IsTraceOn Then
                      .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef Call to mobjFTWin32.ExecuteSQLStatement(strDSN=[" & strDSNConnect & "], strSQL=[" & strSQL & "])", 0, 0, False, genmTraceLineColor.gintTraceLineColorError, True, False, -1)
                    End If
                  End With
                End If
                If Not (mobjFTWin32.ExecuteSQLStatement(strDSNConnect, strSQL, sSQLError)) Then
                  If Not (mobjDiag Is Nothing) Then
                    With mobjDiag
                      If .IsTraceOn Then
                        .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft Call to mobjFTWin32.ExecuteSQLStatement() -> FAILED! -> SQLError = [" & sSQLError & "]", 1, 0, False, genmTraceLineColor.gintTraceLineColorFailed, True, False, -1)
                      End If
                    End With
                  End If
                  If sSQLError <> "" Then
                    UpdateDBErrors = "Unable to add the 'Logtext' field to the database." & vbNewLine & vbNewLine & sSQLError
                  Else
                    UpdateDBErrors = "Unable to add the 'Logtext' field to the database."
                  End If
                  If blnIgnoreErrorObj = True Then
                    RaiseEvent FTError(UpdateDBErrors, "Warning", 0, MsgBoxStyle.Exclamation)
                  Else
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.gintActionErrorDialogNoCancel, System.Reflection.MethodBase.GetCurrentMethod, UpdateDBErrors, False)
                  End If
                Else
                  If Not (mobjDiag Is Nothing) Then
                    With mobjDiag
                      If .IsTraceOn Then
                        .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft Call to mobjFTWin32.ExecuteSQLStatement() -> SUCCEEDED!", 0, 0, False, genmTraceLineColor.gintTraceLineColorError, True, False, -1)
                      End If
                    End With
                  End If
                End If
              End If

              ' RPA_RESULT is added only when mblnMgrDatabase is set, matching the scan above.
              If mblnMgrDatabase = True Then
                If blnLegalRptResultExists = False Then
                  strSQL = "ALTER TABLE [" & strTableName & "] ADD COLUMN RPA_RESULT varchar(254)"

                  ' Add 'RPA_RESULT' field
                  If Not (mobjDiag Is Nothing) Then
                    With mobjDiag
                      If .IsTraceOn Then
                        .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef Call to mobjFTWin32.ExecuteSQLStatement(strDSN=[" & strDSNConnect & "], strSQL=[" & strSQL & "])", 0, 0, False, genmTraceLineColor.gintTraceLineColorError, True, False, -1)
                      End If
                    End With
                  End If
                  If Not (mobjFTWin32.ExecuteSQLStatement(strDSNConnect, strSQL, sSQLError)) Then
                    If Not (mobjDiag Is Nothing) Then
                      With mobjDiag
                        If .IsTraceOn Then
                          .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft Call to mobjFTWin32.ExecuteSQLStatement() -> FAILED! -> SQLError = [" & sSQLError & "]", 1, 0, False, genmTraceLineColor.gintTraceLineColorFailed, True, False, -1)
                        End If
                      End With
                    End If
                    If sSQLError <> "" Then
                      UpdateDBErrors = "Unable to add the 'RPA_RESULT' field to the database." & vbNewLine & vbNewLine & sSQLError
                    Else
                      UpdateDBErrors = "Unable to add the 'RPA_RESULT' field to the database."
                    End If
                    If blnIgnoreErrorObj = True Then
                      RaiseEvent FTError(UpdateDBErrors, "Warning", 0, MsgBoxStyle.Exclamation)
                    Else
                      mobjRunSettings.Error_Action.SetError(genmActionErrorType.gintActionErrorDialogNoCancel, System.Reflection.MethodBase.GetCurrentMethod, UpdateDBErrors, False)
                    End If
                  Else
                    If Not (mobjDiag Is Nothing) Then
                      With mobjDiag
                        If .IsTraceOn Then
                          .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft Call to mobjFTWin32.ExecuteSQLStatement() -> SUCCEEDED!", 0, 0, False, genmTraceLineColor.gintTraceLineColorError, True, False, -1)
                        End If
                      End With
                    End If
                  End If
                End If
              End If

            Else
              ' DBase, not SQL Capable, use DAO

              If blnShowProgress = True Then
                ' On the Jet route the table is rebuilt as TEMP with the extra columns, every
                ' record is copied, and TEMP then replaces the original. The TableDef here is
                ' looked up by strFileName, which is the ISAM table name.
                RaiseEvent WaitMsgLoad("Modifying '" & strFileName.ToUpper() & "'", 1, intRecordCount, False, False)
              End If

              odbTempTableDef = objInputDatabase.TableDefs(strFileName)
              intFldCount = odbTempTableDef.Fields.Count

              If mblnMgrDatabase = True Then
                ' The array holds the original fields plus the added ones. The copy loop leaves
                ' intFieldCounter at intFldCount, and each added field pre-increments it, so
                ' additions land at intFldCount+1 onward. With 5 original fields, three additions
                ' use indexes 6, 7 and 8, which is the upper bound intFldCount+3. A fourth
                ' addition for mblnMgrDatabase needs intFldCount+4.
                ReDim tempDAOFields(intFldCount + 4)

                For intFieldCtr = 0 To intFldCount + 4
                  tempDAOFields(intFieldCtr) = New Microsoft.Office.Interop.Access.Dao.Field
                Next
              Else
                ReDim tempDAOFields(intFldCount + 3)

                For intFieldCtr = 0 To intFldCount + 3

                  tempDAOFields(intFieldCtr) = New Microsoft.Office.Interop.Access.Dao.Field

                Next

              End If

              Dim odbNewTableDef As Microsoft.Office.Interop.Access.Dao.TableDef = New Microsoft.Office.Interop.Access.Dao.TableDef

              On Error Resume Next

              ' A TEMP table left from an earlier run is dropped first; the error raised when none
              ' exists is ignored.
              objInputDatabase.TableDefs.Delete("TEMP")

              On Error GoTo Error_Handler

              ' For dBASE-style sources the TEMP table is a file in strFilePath. That is why the
              ' other source types rename "TEMP" & strFileExt on disk.
              odbNewTableDef.Name = "TEMP"


              ' Add all original fields to the temp file.

              For intFieldCounter = 0 To intFldCount - 1

                tempDAOFields(intFieldCounter).Name = odbTempTableDef.Fields(intFieldCounter).Name

                ' Types are converted only when strConnect was switched to dBASE III while the
                ' source's own format is something else. Numeric DAO types become the numeric
                ' code, text and char become the character code, and all other types are copied
                ' unchanged.
                If strConnect = "dBASE III;" Then
                  If strDbaseConnectionStr <> "dBASE III;" Then
                    Select Case odbTempTableDef.Fields(intFieldCounter).Type
                      Case Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbInteger, _
                           Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbLong, _
                           Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbCurrency, _
                           Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbSingle, _
                           Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbDouble, _
                           Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbLongBinary, _
                           Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbBigInt, _
                           Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbNumeric, _
                           Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbDecimal, _
                           Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbFloat
                        tempDAOFields(intFieldCounter).Type = genmDAO_Type.gintTypeNumeric
                      Case Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbText, _
                           Microsoft.Office.Interop.Access.Dao.DataTypeEnum.dbChar
                        tempDAOFields(intFieldCounter).Type = genmDAO_Type.gintTypeCharacter
                      Case Else
                        tempDAOFields(intFieldCounter).Type = odbTempTableDef.Fields(intFieldCounter).Type
                    End Select
                  Else
                    tempDAOFields(intFieldCounter).Type = odbTempTableDef.Fields(intFieldCounter).Type
                  End If
                Else
                  tempDAOFields(intFieldCounter).Type = odbTempTableDef.Fields(intFieldCounter).Type
                End If

                ' Size is copied as is, and each field is marked updatable so the copy loop can
                ' write to it.
                tempDAOFields(intFieldCounter).Size = odbTempTableDef.Fields(intFieldCounter).Size
                tempDAOFields(intFieldCounter).Attributes = Microsoft.Office.Interop.Access.Dao.FieldAttributeEnum.dbUpdatableField

                odbNewTableDef.Fields.Append(tempDAOFields(intFieldCounter))

                ' A field that still reports it is not updatable after being appended ends the
                ' method before TEMP is created in the database.
                If tempDAOFields(intFieldCounter).DataUpdatable = False Then
                  If blnIgnoreErrorObj = True Then
                    RaiseEvent FTError("Database Load error: " & tempDAOFields(intFieldCounter).Name & " is not updateable.", "Warning", 0, MsgBoxStyle.Exclamation)
                  Else
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.gintActionErrorDialogNoCancel, System.Reflection.MethodBase.GetCurrentMethod, "Database Load error: " & tempDAOFields(intFieldCounter).Name & " is not updateable.", False)
                  End If
                  GoTo CleanUp
                End If
              Next

              ' Add new 'Logtext' field to the temp file
              If blnLegalLogtextExists = False Then
                intFieldCounter = intFieldCounter + 1
                tempDAOFields(intFieldCounter).Name = "LOGTEXT"
                tempDAOFields(intFieldCounter).Size = 30
                tempDAOFields(intFieldCounter).Type = genmDAO_Type.gintTypeCharacter

                odbNewTableDef.Fields.Append(tempDAOFields(intFieldCounter))
              End If

              If mblnMgrDatabase = True Then
                If blnLegalRptResultExists = False Then
                  intFieldCounter = intFieldCounter + 1
                  tempDAOFields(intFieldCounter).Name = "RPA_RESULT"
                  tempDAOFields(intFieldCounter).Size = 254
                  tempDAOFields(intFieldCounter).Type = genmDAO_Type.gintTypeCharacter

                  odbNewTableDef.Fields.Append(tempDAOFields(intFieldCounter))
                End If
              End If

              ' Add new 'Added' field to the temp file
              If blnLegalFieldExists = False Then
                intFieldCounter = intFieldCounter + 1

                tempDAOFields(intFieldCounter).Name = "ADDED"
                tempDAOFields(intFieldCounter).Size = 1
                tempDAOFields(intFieldCounter).Type = genmDAO_Type.gintTypeCharacter
                odbNewTableDef.Fields.Append(tempDAOFields(intFieldCounter))
              End If

              ' New columns are appended after every original field in the order LOGTEXT,
              ' RPA_RESULT, ADDED, RECORDNMBR.
              If blnLegalRecNumbrExists = False Then
                ' RecordNmbr field doesn't exist, so we add it

                intFieldCounter = intFieldCounter + 1
                tempDAOFields(intFieldCounter).Name = "RECORDNMBR"
                tempDAOFields(intFieldCounter).Size = 8
                tempDAOFields(intFieldCounter).Type = genmDAO_Type.gintTypeCharacter
                odbNewTableDef.Fields.Append(tempDAOFields(intFieldCounter))
              End If

              ' Release the TableDef
              If Not (odbTempTableDef Is Nothing) Then
                odbTempTableDef = Nothing
              End If

              ' Copy new temp table to the orginal database file

              objTempWorkspace = mobjDBEngine.CreateWorkspace("Temp", "ADMIN", "", Microsoft.Office.Interop.Access.Dao.WorkspaceTypeEnum.dbUseJet)

              ' The temp database is opened on the same folder with strConnect, so TEMP is written
              ' in that format, which is dBASE III when the source was read-only.
              objTempDatabase = objTempWorkspace.OpenDatabase(strFilePath, False, False, strConnect)

              ' Add the new table to the existing database file
              Dim objTableDefs As Microsoft.Office.Interop.Access.Dao.TableDefs = objTempDatabase.TableDefs
              ' Appending the TableDef creates TEMP in the database; Refresh makes it visible to
              ' the OpenRecordset call that follows.
              objTableDefs.Append(odbNewTableDef)
              objTableDefs.Refresh()
              objTableDefs = Nothing

              ' A fresh input recordset is opened because the earlier one may have been left at
              ' EOF by the counting walk.
              objInputRecordset = objInputDatabase.OpenRecordset(strTableName, intRecCount, , )

              ' Set input and output recordset

              objTempRecordset = objTempDatabase.OpenRecordset("TEMP", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)

              ' The count is taken again on the new recordset with errors ignored. Only 0 is
              ' treated as empty here; -1 is not rechecked.
              On Error Resume Next
              objInputRecordset.MoveLast()
              intRecordCount = objInputRecordset.RecordCount
              objInputRecordset.MoveFirst()
              If intRecordCount = 0 Then
                If blnIgnoreErrorObj = True Then
                  RaiseEvent FTError("There are no records to import.", "Warning", 0, MsgBoxStyle.Exclamation)
                Else
                  mobjRunSettings.Error_Action.SetError(genmActionErrorType.gintActionErrorDialogNoCancel, System.Reflection.MethodBase.GetCurrentMethod, "There are no records to import.", False)
                End If
                GoTo CleanUp
              End If

              On Error GoTo Error_Handler

              ' intAPIRC now numbers the copied records from 1.
              intAPIRC = 0


              ' Each input record becomes one TEMP record. The original fields are copied first,
              ' then the working columns are filled.
              Do While Not objInputRecordset.EOF

                ' Add the new record
                objTempRecordset.AddNew()

                ' Copy fields from input recordset

                For intFieldCtr = 0 To objInputRecordset.Fields.Count - 1
                  ' A non-updatable target field is reported, but the copy carries on with it.
                  If objTempRecordset.Fields(intFieldCtr).DataUpdatable = False Then
                    If blnIgnoreErrorObj = True Then
                      RaiseEvent FTError(objTempRecordset.Fields(intFieldCtr).Name & " is not updateable and cannot be used in Foxtrot.", "Warning", 0, MsgBoxStyle.Exclamation)
                    Else
                      mobjRunSettings.Error_Action.SetError(genmActionErrorType.gintActionErrorDialogNoCancel, System.Reflection.MethodBase.GetCurrentMethod, objTempRecordset.Fields(intFieldCtr).Name & " is not updateable and cannot be used in Foxtrot.", False)
                    End If
                  End If

                  ' Source and target fields are paired by index. This works because TEMP's first
                  ' fields are the originals in their original order.
                  Call LegalizeFieldValue(objInputRecordset.Fields(intFieldCtr), objTempRecordset.Fields(intFieldCtr))

                Next

                'add new Recordnmbr field contents

                intAPIRC = intAPIRC + 1
                ' RECORDNMBR is overwritten with the running count on every copied record, even if
                ' the source already had a value; the third record copied gets "3".
                objTempRecordset.Fields("RECORDNMBR").Value = CStr(intAPIRC).Trim

                'add new Added field contents
                If IsDBNull(objTempRecordset.Fields("ADDED").Value) Then
                  ' Existing values in ADDED, LOGTEXT and RPA_RESULT are kept; only nulls are
                  ' replaced with a single space.
                  objTempRecordset.Fields("ADDED").Value = " "
                End If

                'add new LogText field contents

                If IsDBNull(objTempRecordset.Fields("LOGTEXT").Value) Then
                  objTempRecordset.Fields("LOGTEXT").Value = " "
                End If

                If mblnMgrDatabase = True Then

                  If IsDBNull(objTempRecordset.Fields("RPA_RESULT").Value) Then
                    objTempRecordset.Fields("RPA_RESULT").Value = " "
                  End If

                End If

                objTempRecordset.Update(, False)

                ' An abort during the copy closes all six DAO objects before leaving. TEMP then
                ' stays in the database and the original table is not replaced.
                If ABORT Then
                  If objInputRecordset Is Nothing = False Then
                    objInputRecordset.Close()
                    objInputRecordset = Nothing
                  End If

                  If objTempRecordset Is Nothing = False Then
                    objTempRecordset.Close()
                    objTempRecordset = Nothing
                  End If

                  If objInputDatabase Is Nothing = False Then
                    objInputDatabase.Close()
                    objInputDatabase = Nothing
                  End If

                  If objTempDatabase Is Nothing = False Then
                    objTempDatabase.Close()
                    objTempDatabase = Nothing
                  End If

                  If objInputWorkspace Is Nothing = False Then
                    objInputWorkspace.Close()
                    objInputWorkspace = Nothing
                  End If

                  If objTempWorkspace Is Nothing = False Then
                    objTempWorkspace.Close()
                    objTempWorkspace = Nothing
                  End If
                  RaiseEvent WaitMsgClose()
                  GoTo CleanUp
                End If

                RaiseEvent WaitMsgRecProcessed(intAPIRC, intRecordCount)

                objInputRecordset.MoveNext()

                ' In DemoMode the copy stops after the 50th record, so TEMP, and the table that
                ' replaces the original, hold at most 50 records.
                If mobjSessionSettings.DemoMode = True Then
                  If intAPIRC = 50 Then
                    Exit Do
                  End If
                End If

              Loop

              ' Everything is closed before the swap, so no handle keeps either table open while
              ' it is deleted or renamed.
              If objInputRecordset Is Nothing = False Then
                objInputRecordset.Close()
                objInputRecordset = Nothing
              End If

              If objInputDatabase Is Nothing = False Then
                objInputDatabase.Close()
                objInputDatabase = Nothing
              End If

              If objInputWorkspace Is Nothing = False Then
                objInputWorkspace.Close()
                objInputWorkspace = Nothing
              End If

              If objTempRecordset Is Nothing = False Then
                objTempRecordset.Close()
                objTempRecordset = Nothing
              End If

              If objTempDatabase Is Nothing = False Then
                objTempDatabase.Close()
                objTempDatabase = Nothing
              End If

              If objTempWorkspace Is Nothing = False Then
                objTempWorkspace.Close()
                objTempWorkspace = Nothing
              End If

              ' Dispose of the old dBASE file.  We are doing this because
              ' we are not really sure the database engine will allow us to
              ' overwrite it.  Because the JetEngine sometimes throws us
              ' some strange errors in this case.

              ' Initialize new Workspace object and new DAO database object

              objInputWorkspace = mobjDBEngine.CreateWorkspace("temp", "admin", "", enmFormatRecordsetType)

              ' The database is opened through the engine object itself, in exclusive mode and
              ' with the source's own connect string, rather than through the workspace created
              ' just above.
              objInputDatabase = mobjDBEngine.OpenDatabase(strFilePath, True, False, strDbaseConnectionStr)
              ' Refresh makes TEMP, which was created through another workspace, visible in this
              ' TableDefs collection.
              objInputDatabase.TableDefs.Refresh()

              ' An updatable original is deleted; a read-only one is renamed to "Old" plus its
              ' name, so "SALES" becomes "OldSALES".
              If objInputDatabase.TableDefs.Item(strFileName).Updatable Then
                objInputDatabase.TableDefs.Delete(strFileName)
              Else
                objInputDatabase.TableDefs.Item(strFileName).Name = "Old" & strFileName
              End If
              ' For the first group, TEMP is renamed at TableDef level to the original name. For
              ' the other types the file on disk is renamed instead, which needs the database
              ' closed first.
              Select Case venmConnectionType
                Case genmDataSourceType.gintCONNECTION_DBASE, _
                     genmDataSourceType.gintCONNECTION_PARADOX_3X To genmDataSourceType.gintCONNECTION_LOTUS_WK4, _
                     genmDataSourceType.gintCONNECTION_SPREADSHEET_SINGLE, _
                     genmDataSourceType.gintCONNECTION_ODBC_DBASE, _
                     genmDataSourceType.gintCONNECTION_ODBC_MSACCESS

                  'Rename Temp to Dbasename
                  objInputDatabase.TableDefs.Item("TEMP").Name = strFileName
                  objInputDatabase.Close()

                Case Else

                  ' Need to leave, because the final database name will not be the same as the 
                  ' original database name.  strDbaseName is referenced as table name with Dbase III files.
                  ' We can't have two different Access 97 database files open at the same time.

                  If objInputDatabase Is Nothing = False Then
                    objInputDatabase.Close()
                    objInputDatabase = Nothing
                  End If

                  ' RenameFile takes a bare new name, not a path. "C:\data\TEMP.dbf" becomes
                  ' "C:\data\sales.dbf". The database is closed just before this so the file is
                  ' not held open.
                  My.Computer.FileSystem.RenameFile(strFilePath & "TEMP" & strFileExt, strFileName & strFileExt)

              End Select

              objInputDatabase = Nothing
              objInputRecordset = Nothing

            End If

            ' From here the ODBC route, the Jet route and the unmodified case all close the input
            ' objects and reopen the table to renumber it.
            objInputRecordset = Nothing
            objInputDatabase = Nothing
          End If

          If objInputRecordset Is Nothing = False Then
            objInputRecordset.Close()
            objInputRecordset = Nothing
          End If

          If objInputDatabase Is Nothing = False Then
            objInputDatabase.Close()
            objInputDatabase = Nothing
          End If

          objTempRecordset = Nothing
          objTempDatabase = Nothing
          objTempWorkspace = Nothing

          ' In cases where we aren't going to be modifying the table we have to open it here.

          If strDSNConnect <> "" AndAlso enmOriginRecordsetType = Microsoft.Office.Interop.Access.Dao.WorkspaceTypeEnum.dbUseODBC Then

            ' The reopen uses objInputWorkspace. On the ODBC route this is still the workspace
            ' created before the ALTER TABLE step.
            objInputDatabase = objInputWorkspace.OpenDatabase("Test", Microsoft.Office.Interop.Access.Dao.DriverPromptEnum.dbDriverCompleteRequired, False, "ODBC;DSN=" & strDSN & ";DBQ=" & strFilePath & strFileName & strFileExt & ";DriverId=25;FIL=" & strDSN & ";MaxBufferSize=2048;PageTimeout=5;UID=admin;")

            ' DemoMode limits the ODBC recordset to 50 rows, so only those are renumbered, while
            ' intRecordCount still holds the full count.
            If mobjSessionSettings.DemoMode = True Then
              objInputRecordset = objInputDatabase.OpenRecordset("SELECT TOP 50 * FROM [" & strTableName & "]", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset, 0, Microsoft.Office.Interop.Access.Dao.LockTypeEnum.dbPessimistic)
            Else
              objInputRecordset = objInputDatabase.OpenRecordset("SELECT * FROM [" & strTableName & "]", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset, 0, Microsoft.Office.Interop.Access.Dao.LockTypeEnum.dbPessimistic)
            End If

          Else
            ' The Jet route reopens with strDbaseConnectionStr, the source's own format, even when
            ' strConnect was switched to dBASE III.
            objInputDatabase = objInputWorkspace.OpenDatabase(strFilePath, False, False, strDbaseConnectionStr)
            objInputRecordset = objInputDatabase.OpenRecordset(strTableName, Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset, 0, Microsoft.Office.Interop.Access.Dao.LockTypeEnum.dbPessimistic)
          End If

          If blnShowProgress = True Then
            RaiseEvent WaitMsgLoad("Verifying '" & strTableName.ToUpper() & "'", 1, intRecordCount, False, False)
          End If

          objInputRecordset.MoveFirst()

          ' Renumber the database

          intAPIRC = 0
          With objInputRecordset

            ' Give user a msg that the rec #s are being updated
            .MoveLast(0)
            ' Moving to the last record and back fully populates the recordset before renumbering
            ' begins.
            .MoveFirst()

            If blnShowProgress = True Then
              RaiseEvent WaitMsgLoad("Renumbering '" & strTableName.ToUpper() & "'", 1, intRecordCount, False, False)
            End If

            ' Renumbering runs on every open that gets this far, modified or not, so after a
            ' completed pass RECORDNMBR holds 1 to N in recordset order.
            Do While Not objInputRecordset.EOF
              If ABORT Then
                If objInputRecordset Is Nothing = False Then
                  objInputRecordset.Close()
                  objInputRecordset = Nothing
                End If
                If objInputDatabase Is Nothing = False Then
                  objInputDatabase.Close()
                  objInputDatabase = Nothing
                End If

                If objInputWorkspace Is Nothing = False Then
                  objInputWorkspace.Close()
                  objInputWorkspace = Nothing
                End If
                RaiseEvent WaitMsgClose()
                GoTo CleanUp
              End If

              intAPIRC = intAPIRC + 1


              ' Updating record numbers as we go may cause a problem with very large databases
              If intRecordCount > 25000 AndAlso intAPIRC < intRecordCount Then
                ' For tables over 25000 records, progress is sent only on multiples of 100, where
                ' integer and floating division agree, plus on the last record. With 30000 records
                ' that gives 100, 200, ..., 29900 and 30000; smaller tables report every record.
                If intAPIRC \ 100 = intAPIRC / 100 Then
                  RaiseEvent WaitMsgRecProcessed(intAPIRC, intRecordCount)
                End If
              Else
                RaiseEvent WaitMsgRecProcessed(intAPIRC, intRecordCount)
              End If

              With objInputRecordset
                .Edit()
                .Fields("RECORDNMBR").Value = CStr(intAPIRC)
                .Update(, False)
                .MoveNext()
              End With

              ' DoEvents lets pending window messages run between records, so the wait message
              ' keeps updating during long renumbering.
              System.Windows.Forms.Application.DoEvents()

            Loop
          End With

          objInputRecordset.MoveFirst()

          If objInputRecordset Is Nothing = False Then
            objInputRecordset.Close()
          End If

          If objInputDatabase Is Nothing = False Then
            objInputDatabase.Close()
          End If

          If objInputWorkspace Is Nothing = False Then
            objInputWorkspace.Close()
          End If
          objInputWorkspace = Nothing
          objInputDatabase = Nothing
          objInputRecordset = Nothing

          RaiseEvent WaitMsgClose()

          ' Both routes store the same fields except mstrTableName: the ODBC route keeps the SQL
          ' table name, the Jet route keeps the file name that names the ISAM table.
          If strDSNConnect <> "" AndAlso enmOriginRecordsetType = Microsoft.Office.Interop.Access.Dao.WorkspaceTypeEnum.dbUseODBC Then
            mstrRecSource = strTableName
            mstrDBFullPath = strFilePath
            mstrTableName = strTableName
            mstrDbaseName = strFileName & strFileExt
            mstrInputFilePath = strFullFilePath
          Else
            mstrRecSource = strTableName
            mstrDBFullPath = strFilePath
            mstrTableName = strFileName
            mstrDbaseName = strFileName & strFileExt
            mstrInputFilePath = strFullFilePath
          End If

          ' Open workspace
          If strDSNConnect <> "" AndAlso enmOriginRecordsetType = Microsoft.Office.Interop.Access.Dao.WorkspaceTypeEnum.dbUseODBC Then
            ' The module objects are opened the same way as the verification reopen, with
            ' DefaultDir added to the ODBC string. Unlike the local objects, they stay open after
            ' the method returns.
            mobjWorkspace = mobjDBEngine.CreateWorkspace("DataEngine", "admin", "", enmOriginRecordsetType)
            mobjDatabase = mobjWorkspace.OpenDatabase("Test", Microsoft.Office.Interop.Access.Dao.DriverPromptEnum.dbDriverCompleteRequired, False, "ODBC;DSN=" & strDSN & ";DBQ=" & strFilePath & strFileName & strFileExt & ";DefaultDir=C:\;DriverId=25;FIL=" & strDSN & ";MaxBufferSize=2048;PageTimeout=5;UID=admin;")
            mobjRecordset = mobjDatabase.OpenRecordset("SELECT * FROM [" & strTableName & "]", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset, 0, Microsoft.Office.Interop.Access.Dao.LockTypeEnum.dbPessimistic)
          Else
            ' The Jet route opens with strConnect, which is "dBASE III;" when the source was found
            ' read-only, unlike the verification reopen above.
            mobjWorkspace = mobjDBEngine.CreateWorkspace("DataEngine", "ADMIN", "", Microsoft.Office.Interop.Access.Dao.WorkspaceTypeEnum.dbUseJet)
            mobjDatabase = mobjWorkspace.OpenDatabase(strFilePath, False, False, strConnect)
            mobjRecordset = mobjDatabase.OpenRecordset(strTableName, Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset, 0, Microsoft.Office.Interop.Access.Dao.LockTypeEnum.dbPessimistic)
          End If

          ' A Nothing recordset leaves the database marked closed. Otherwise the flags and connect
          ' string are stored, and the count and position are refreshed before AfterOpenDatabase
          ' fires.
          If mobjRecordset Is Nothing Then
            mblnIsDatabaseOpen = False
          Else
            mblnAdjustRunMode = blnAdjustRunMode
            mblnOpenedViaAutomation = blnOpenedViaAutomation
            mblnIsDatabaseOpen = True
            mstrConnect = strConnect

            Call GetRecordCount(False)
            Call MoveFirst(False)

            RaiseEvent AfterOpenDatabase(mstrRecSource)

            ' A history entry is logged only when DatabaseName is not empty.
            If DatabaseName <> "" Then
              RaiseEvent LogHistory(genmHistoryEventID.gintHistTXTDatabaseOpen, "", "", "", DatabasePath, "", "", "", "", "", False, "")
            End If

            Ready = True

          End If

        End If

    End Select

' CleanUp runs after success and after every failure except the eight-character check, with errors
' ignored. Closing objects that are already closed, or that never opened, therefore cannot raise
' again.
CleanUp:
    On Error Resume Next

    If Not mobjDiag Is Nothing Then
      With mobjDiag
        If .IsTraceOn = True Then
          .AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Entering CleanUp routine.", 0, 0, False, genmTraceLineColor.gintTraceLineColorNormal, True, False, -1)
        End If
      End With
    End If

    ' mblnAdjustRunMode is reset to True on every pass through here, including success, so the
    ' value stored during the open does not outlive the call.
    mblnAdjustRunMode = True

    ' If database dropped, we close it here, to take care of cases where
    ' something other than Foxtrot was the aborting party.
    odbTempTableDef = Nothing

    ' * Close Dbase tables
    If objInputRecordset Is Nothing = False Then
      ' Only the local DAO objects are closed; the module objects opened on success are left open.
      objInputRecordset.Close()
      objInputRecordset = Nothing
    End If

    If objInputDatabase Is Nothing = False Then
      objInputDatabase.Close()
      objInputDatabase = Nothing
    End If

    If objInputWorkspace Is Nothing = False Then
      objInputWorkspace.Close()
      objInputWorkspace = Nothing
    End If

    If objTempRecordset Is Nothing = False Then
      objTempRecordset.Close()
      objTempRecordset = Nothing
    End If

    If objTempDatabase Is Nothing = False Then
      objTempDatabase.Close()
      objTempDatabase = Nothing
    End If

    If objTempWorkspace Is Nothing = False Then
      objTempWorkspace.Close()
      objTempWorkspace = Nothing
    End If

    ' ====================================================================================================================================

    If Not mobjDiag Is Nothing Then
      With mobjDiag
        If .IsTraceOn = True Then
          .AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.gintTraceLineColorNormal, -1)
        End If
      End With
    End If

    Exit Sub

' The handler maps DAO/Jet error numbers either to retries and skips or to messages for the user,
' followed by CleanUp.
Error_Handler:

    Dim intErrNumber As Integer
    Dim strErrDescription As String

    ' Number and description are copied first because the trace and print calls below may change
    ' Err.
    intErrNumber = Err.Number
    strErrDescription = Err.Description

    If Not mobjDiag Is Nothing Then
      With mobjDiag
        If .IsTraceOn = True Then
          .AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.gintTraceLineColorException, -1)
        End If
      End With
    End If

    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)

    Select Case intErrNumber


      ' 429 reports the engine failure and then continues with the statement after the one that
      ' failed.
      Case 429
        '429		FEATURE MISSING	The program abruptly terminates
        If blnIgnoreErrorObj = True Then
          RaiseEvent FTError("The database engine has failed to initialize. Please call technical support.", System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, MsgBoxStyle.Exclamation)
        Else
          mobjRunSettings.Error_Action.SetError(genmActionErrorType.gintActionErrorDialogNoCancel, System.Reflection.MethodBase.GetCurrentMethod, "The database engine has failed to initialize. Please call technical support.", False)
        End If
        Resume Next


      ' 3017 means the engine could not read the file format; it is reported and the method ends.
      Case 3017  'intNoDBAO
        '3017	DAO CANNOT SEE THE DATABASE	This error only occurs with DAO.  It has failed to recognize the database

        ' The user has tried to open an incompatible file format.  DAO 3.6 or earlier.  Must be
        ' 97 compatible and be able to recognize a recordset, at the very least. Tell them our
        ' known incompatibility.

        If blnIgnoreErrorObj = True Then
          RaiseEvent FTError("This file is not in a format Foxtrot can import. Try exporting it to a 'dbf' format from the application that created it.", System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, MsgBoxStyle.Exclamation)
        Else
          mobjRunSettings.Error_Action.SetError(genmActionErrorType.gintActionErrorDialogNoCancel, System.Reflection.MethodBase.GetCurrentMethod, "This file is not in a format Foxtrot can import. Try exporting it to a 'dbf' format from the application that created it.", False)
        End If
        GoTo CleanUp

      ' 3043 is retried once with the table name set to the file name plus ".DBF". "SALES" becomes
      ' "SALES.DBF" and the failing statement runs again; a second 3043 with that name is
      ' reported.
      Case 3043	'intDBCorrupt
        'Data type files from Dbase III cannot be used for more than 10 characters
        If strTableName <> strFileName & ".DBF" Then
          strTableName = strFileName & ".DBF"
          Resume
        End If
        If blnIgnoreErrorObj = True Then
          RaiseEvent FTError("Error " & intErrNumber & ": " & strErrDescription, System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
        Else
          mobjRunSettings.Error_Action.SetUnexpectedError(intErrNumber, strErrDescription, System.Reflection.MethodBase.GetCurrentMethod)
        End If
        RaiseEvent WaitMsgClose()
        GoTo CleanUp

      ' 3059 ends the method without any message.
      Case 3059
        GoTo CleanUp

      Case 3016 'record size too large
        If blnIgnoreErrorObj = True Then
          RaiseEvent FTError("The record size is too large for the database engine to load. Please reduce the number or size of your fields and try again. (The widths of all fields combined must be less than 2,048).", System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, MsgBoxStyle.Exclamation)
        Else
          mobjRunSettings.Error_Action.SetError(genmActionErrorType.gintActionErrorDialogNoCancel, System.Reflection.MethodBase.GetCurrentMethod, "The record size is too large for the database engine to load. Please reduce the number or size of your fields and try again. (The widths of all fields combined must be less than 2,048).", False)
        End If
        RaiseEvent WaitMsgClose()
        GoTo CleanUp

      ' 3021, no current record, skips the statement at EOF. Otherwise it moves to the next record
      ' and retries, so the unreadable position is stepped over.
      Case 3021 'intNoTblDefAcc97
        If objInputRecordset.EOF Then
          Resume Next
        End If
        objInputRecordset.MoveNext()
        Resume

      ' 3011 retries once with the file name in upper case, "Sales" becoming "SALES". If the name
      ' was already upper case, it is reported as unusable.
      Case 3011 'intNoTable97
        If strFileName <> strFileName.ToUpper Then
          strFileName = strFileName.ToUpper
          Resume
        End If
        If blnIgnoreErrorObj = True Then
          RaiseEvent FTError("The selected table or spreadsheet has a name the database engine cannot accommodate. Please rename it with an 8-character name and try again. Database names can include numbers and underscore characters [ _ ] but can't include punctuation or spaces." & vbNewLine & vbNewLine & "(You can rename databases by right-clicking on the file in the Load Database dialog)", System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, MsgBoxStyle.Exclamation)
        Else
          mobjRunSettings.Error_Action.SetError(genmActionErrorType.gintActionErrorDialogNoCancel, System.Reflection.MethodBase.GetCurrentMethod, "The selected table or spreadsheet has a name the database engine cannot accommodate. Please rename it with an 8-character name and try again. Database names can include numbers and underscore characters [ _ ] but can't include punctuation or spaces." & vbNewLine & vbNewLine & "(You can rename databases by right-clicking on the file in the Load Database dialog)", False)
        End If
        GoTo CleanUp

      ' For Excel connect strings, 3265 retries with the table name cut to eight upper-case
      ' characters, "QuarterlySales" becoming "QUARTERL". If the name already has that form, the
      ' statement is skipped instead. Other connect strings report the error.
      Case 3265 'item not found in collection
        If Left(strDbaseConnectionStr, 5) = "Excel" Then
          If strTableName = Left(strTableName, 8).ToUpper Then Resume Next
          strTableName = Left(strTableName, 8).ToUpper
          Resume
        End If
        If blnIgnoreErrorObj = True Then
          RaiseEvent FTError("Error " & intErrNumber & ": " & Err.Description, System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
        Else
          mobjRunSettings.Error_Action.SetUnexpectedError(intErrNumber, strErrDescription, System.Reflection.MethodBase.GetCurrentMethod)
        End If
        RaiseEvent WaitMsgClose()
        GoTo CleanUp
      Case 3281 ' Index or Relationship error
        If blnIgnoreErrorObj = True Then
          RaiseEvent FTError("The selected table has indexes or is used in table relations. Please remove the index or relation and try again.", System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, MsgBoxStyle.Exclamation)
        Else
          mobjRunSettings.Error_Action.SetError(genmActionErrorType.gintActionErrorDialogNoCancel, System.Reflection.MethodBase.GetCurrentMethod, "The selected table has indexes or is used in table relations. Please remove the index or relation and try again.", False)
        End If
        GoTo CleanUp

      ' 3315 skips the failing statement and continues with the next one.
      Case 3315 ' for cases where there are spaces in the column headers, resume
        Resume Next

      ' 3219 walks the recordset types 2, 1, 4, 8 by changing intRecCount and retrying the same
      ' statement. After type 8 also fails, the error is reported.
      Case 3219  'Wrong workspace format (old error from old versions of DAO when trying to open a dbAsianVersion Eng95)
        ' Try some differently formatted databases (semi-supported ones) for both workspace and database engine.
        'Make the program try different versions of databases in succession, while hopefully a user with a supported WORKPLACE can still work.
        If intRecCount = 2 Then
          intRecCount = 1
          Resume
        End If
        If intRecCount = 1 Then
          intRecCount = 4
          Resume
        End If
        If intRecCount = 4 Then
          intRecCount = 8
          Resume
        End If

        If blnIgnoreErrorObj = True Then
          RaiseEvent FTError("Foxtrot has encountered a problem opening the database. Please confirm that the file isn't open in an application and the correct database type has been selected and try again.", System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, MsgBoxStyle.Exclamation)
        Else
          mobjRunSettings.Error_Action.SetError(genmActionErrorType.gintActionErrorDialogNoCancel, System.Reflection.MethodBase.GetCurrentMethod, "Foxtrot has encountered a problem opening the database. Please confirm that the file isn't open in an application and the correct database type has been selected and try again.", False)
        End If
        RaiseEvent WaitMsgClose()
        GoTo CleanUp
      ' 3166 reports unsupported memo fields and sets ABORT to True before ending the method.
      Case 3166  ' recordset is not updateable
        If blnIgnoreErrorObj = True Then
          RaiseEvent FTError("The table includes Memo Fields, which Foxtrot does not support. Please modify your table structure and try again.", System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, MsgBoxStyle.Exclamation)
        Else
          mobjRunSettings.Error_Action.SetError(genmActionErrorType.gintActionErrorDialogNoCancel, System.Reflection.MethodBase.GetCurrentMethod, "The table includes Memo Fields, which Foxtrot does not support. Please modify your table structure and try again.", False)
        End If
        RaiseEvent WaitMsgClose()
        ABORT = True
        GoTo CleanUp
      ' 3274 with a dBASE III connect string retries the whole open as ODBC Excel through a nested
      ' call. That call gets only the path and type, so its optional flags take their defaults,
      ' including blnIgnoreErrorObj False. This outer call then closes the wait message and cleans
      ' up its own objects.
      Case 3274
        If strDbaseConnectionStr = "dBASE III;" Then
          venmConnectionType = genmDataSourceType.gintCONNECTION_ODBC_MSEXCEL
          Call GetDatabase(strFullFilePath, venmConnectionType)
          RaiseEvent WaitMsgClose()
          GoTo CleanUp
        Else
          If blnIgnoreErrorObj = True Then
            RaiseEvent FTError("Error " & intErrNumber & ": " & Err.Description, System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
          Else
            mobjRunSettings.Error_Action.SetUnexpectedError(intErrNumber, strErrDescription, System.Reflection.MethodBase.GetCurrentMethod)
          End If
          RaiseEvent WaitMsgClose()
          GoTo CleanUp
        End If

      ' 3420 continues with the statement after the one that failed.
      Case 3420
        '3420 INVALIDS OBJECT	You tried to open a Dbase III file from a DSN connection. FoxTrot instead attempted
        '                       to open the file from the DSN driver in Access 2000 or higher. It failed. The file
        '                       might or might not be a valid dBase file.
        Resume Next


      ' Any other error is reported with its number and description, and the method ends.
      Case Else
        If blnIgnoreErrorObj = True Then
          RaiseEvent FTError("Error " & intErrNumber & ": " & strErrDescription & vbNewLine & vbNewLine & "Error occurred in " & System.Reflection.MethodBase.GetCurrentMethod.ToString & ".", "Warning", 0, MsgBoxStyle.Exclamation)
        Else
          mobjRunSettings.Error_Action.SetUnexpectedError(intErrNumber, strErrDescription, System.Reflection.MethodBase.GetCurrentMethod)
        End If
        RaiseEvent WaitMsgClose()
        GoTo CleanUp


    End Select
  End Sub

End Class
