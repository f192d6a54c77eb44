' Converts data-source types into DAO connect-string prefixes and copies outside data into dBASE
' III tables. ConvertODBC reads a table through an ODBC workspace, and ConvertSpreadsheet reads a
' sheet through a Jet ISAM connection. Both build a new TableDef from the source's columns, append
' the bookkeeping columns when the source lacks them, and then copy row by row while numbering
' RECORDNMBR from 1. Each public method takes blnIgnoreErrorObj: when True, failures are raised as
' the FTError event, otherwise they are recorded on mobjRunSettings.Error_Action. The spreadsheet
' path also drives the WaitMsg events for progress and polls ABORT so the run can be stopped
' partway.
Option Strict Off
Option Explicit On

Imports FOXWin32
Imports FOXEnum
Imports FOXDiag

Partial Public Class CEngine_Database
#Region "Variables/Properties"

#End Region

#Region "Events"
#End Region

#Region "Convert Types"
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns a string containing the connection type for the passed database type.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function ConTypeToConStr(ByVal intConType As genmDataSourceType,
            Optional ByVal blnIgnoreErrorObj As Boolean = False) As String

        ' Any runtime error jumps to Err_, which only ends the function, so the result is whatever
        ' was assigned before the fault and nothing is reported.
        On Error GoTo Err_

        ' Maps each source type to the type prefix of a DAO connect string, such as "dBASE III;",
        ' used as the Connect argument of OpenDatabase; ConvertSpreadsheet opens its output with
        ' the same "dBASE III;" text.
        Select Case intConType
            ' Directory and printer sources need no ISAM prefix, so an empty string is returned.
            Case genmDataSourceType.dstLocalOrPrinter,
                    genmDataSourceType.dstLocalDirectory,
                    genmDataSourceType.dstConnectedDirectory
                ConTypeToConStr = ""
            Case genmDataSourceType.dstDBASE3
                ConTypeToConStr = "dBASE III;"
            Case genmDataSourceType.dstDBASE4
                ConTypeToConStr = "dBASE IV;"
            Case genmDataSourceType.dstDBASE5
                ConTypeToConStr = "dBASE 5;"
            ' Report tables reuse the prefix of their base format, so a dBASE report table opens
            ' as dBASE III.
            Case genmDataSourceType.dstDBASEReportTable
                ConTypeToConStr = "dBASE III;"
            Case genmDataSourceType.dstParadox3
                ConTypeToConStr = "Paradox 3.x;"
            Case genmDataSourceType.dstParadox4
                ConTypeToConStr = "Paradox 4.x;"
            Case genmDataSourceType.dstParadox5
                ConTypeToConStr = "Paradox 5.x;"
            Case genmDataSourceType.dstFoxPro30
                ConTypeToConStr = "FoxPro 3.0;"
            Case genmDataSourceType.dstExcel30
                ConTypeToConStr = "Excel 3.0;"
            Case genmDataSourceType.dstExcel40
                ConTypeToConStr = "Excel 4.0;"
            Case genmDataSourceType.dstExcel50
                ConTypeToConStr = "Excel 5.0;"
            ' Both the Excel 9.0 type and the Excel report table map to the "Excel 8.0;" prefix.
            Case genmDataSourceType.dstExcel90,
                    genmDataSourceType.dstExcelReportTable
                ConTypeToConStr = "Excel 8.0;"
            Case genmDataSourceType.dstLotus1
                ConTypeToConStr = "Lotus WK1;"
            Case genmDataSourceType.dstLotus3
                ConTypeToConStr = "Lotus WK3;"
            Case genmDataSourceType.dstLotus4
                ConTypeToConStr = "Lotus WK4;"
            ' Plain text, text report tables and text reports all share the "Text;" prefix.
            Case genmDataSourceType.dstText,
                    genmDataSourceType.dstTextReportTable
                ConTypeToConStr = "Text;"
            Case genmDataSourceType.dstTextReport
                ConTypeToConStr = "Text;"
            ' Unknown types return a message instead of a prefix, so the result is not always a
            ' usable connect prefix.
            Case Else
                ConTypeToConStr = "Unsupported Database Type."
                ' With blnIgnoreErrorObj True the problem goes to listeners of FTError; otherwise
                ' it is recorded as an error on the run settings' Error_Action.
                If blnIgnoreErrorObj Then
                    RaiseEvent FTError("Unsupported Database Type.",
                        System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
                Else
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.aetError, System.Reflection.MethodBase.GetCurrentMethod, "Unsupported Database Type.", False)
                End If
        End Select

        ' Leaves before the empty handler on the normal path.
        Exit Function

Err_:
    End Function
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Returns the user message for missing fields.
    ''' </summary>
    ''' <remarks>
    ''' 3265 is the DAO error for missing fields.
    ''' </remarks>
    Public Function ConstructErr3265MsgString(ByVal strMissingFieldName As String,
            Optional ByVal blnIgnoreErrorObj As Boolean = False) As String

        Dim lngNumber As Integer
        Dim strDescription As String = String.Empty

        On Error GoTo Err_

        ' Cleared first so the function returns an empty string if building the message fails.
        ConstructErr3265MsgString = ""

        ' Replace starts at position 1 with count -1, so every "%1" is replaced, matched
        ' case-insensitively; for "CUSTNO" the result is "The field 'CUSTNO' does not exist in the
        ' current database." followed by CRLF and the reload hint.
        ConstructErr3265MsgString = Replace("The field '%1' does not exist in the current database.", "%1", strMissingFieldName, 1, -1, CompareMethod.Text) &
            ControlChars.CrLf & "Please load the correct database and try again."

        Exit Function

Err_:
        ' Err is copied before anything else runs, since later calls can reset it.
        lngNumber = Err.Number
        strDescription = Err.Description
        ' The failure is always logged through MyPrintErr, then routed by blnIgnoreErrorObj to the
        ' FTError event or to SetUnexpectedError.
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngNumber, strDescription)
        If blnIgnoreErrorObj Then
            RaiseEvent FTError(strDescription, System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
        Else
            mobjRunSettings.Error_Action.SetUnexpectedError(lngNumber, strDescription, System.Reflection.MethodBase.GetCurrentMethod)
        End If
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' 	<summary>
    '''     Purpose   : This Function Converts an ODBC file to a .DBF file.
    ''' 	</summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Function ConvertODBC(ByVal strShortDSN As String,
            ByVal DBQ As String,
            ByVal DFPath As String,
            ByVal inFileName As String,
            ByVal OutFile As String,
            Optional ByVal blnIgnoreErrorObj As Boolean = False) As Boolean

        ' The Local objects read the ODBC source; the Temp objects write the dBASE III output.
        Dim wsLocal As Microsoft.Office.Interop.Access.Dao.Workspace
        Dim dbLocal As Microsoft.Office.Interop.Access.Dao.Database
        Dim rsLocal As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim wsTemp As Microsoft.Office.Interop.Access.Dao.Workspace
        Dim dbTemp As Microsoft.Office.Interop.Access.Dao.Database
        Dim rsTemp As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim NewTable As Microsoft.Office.Interop.Access.Dao.TableDef
        Dim newfield As Microsoft.Office.Interop.Access.Dao.Field
        Dim FullFile As String
        Dim lngNum As Integer
        Dim i As Integer, k As Integer
        Dim lngNumber As Integer
        Dim strDescription As String
        Dim strPath As String = String.Empty
        Dim strName As String = String.Empty
        Dim strExtension As String = String.Empty
        Dim strUserField As String

        ' These flags record whether the source already has ADDED, LOGTEXT and RECORDNMBR, so each
        ' is appended only when absent.
        Dim blnAdded As Boolean
        Dim blnLogtext As Boolean
        Dim blnRecordnmbr As Boolean

        On Error GoTo Err_

        ' Stays False unless the copy runs to the end.
        ConvertODBC = False

        ' This workspace uses ODBC rather than Jet, so the database below is opened straight
        ' through the driver.
        wsLocal = mobjDBEngine.CreateWorkspace("new",
            "admin", "", DAO.WorkspaceTypeEnum.dbUseODBC)
        ' The connect string joins the DSN, the DBQ path and the default directory;
        ' dbDriverCompleteRequired lets the driver prompt only for values it still lacks.
        dbLocal = wsLocal.OpenDatabase("Test",
                            DAO.DriverPromptEnum.dbDriverCompleteRequired,
                            False, "ODBC;DSN=" & strShortDSN & ";DBQ=" & DBQ &
                            ";DefaultDir=" & DFPath & " ;DriverId=25;FIL=" & strShortDSN &
                            ";MaxBufferSize=2048;PageTimeout=5;UID=admin;")

        ' inFileName names the source table; a dynaset allows moving through every row.
        rsLocal = dbLocal.OpenRecordset(inFileName,
            DAO.RecordsetTypeEnum.dbOpenDynaset)
        ' When the recordset comes back as Nothing, the error is recorded on Error_Action whatever
        ' blnIgnoreErrorObj says, and the function returns False.
        If rsLocal Is Nothing Then
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.aetError, System.Reflection.MethodBase.GetCurrentMethod,
                "ODBC error: Failure to connect to" & DFPath, False)
            wsLocal = Nothing
            dbLocal = Nothing
            rsLocal = Nothing
            Exit Function
        End If

        NewTable = New Microsoft.Office.Interop.Access.Dao.TableDef

        ' The source field count fixes how many columns are copied per row; appended columns sit
        ' at indices from lngNum onward.
        lngNum = rsLocal.Fields.Count

        blnAdded = False
        blnLogtext = False
        blnRecordnmbr = False
        ' Only the folder and bare name of OutFile are used: the folder is opened as the dBASE
        ' database, and the name becomes the table, and so the file, name.
        mobjFTWin32.GetPathElements(OutFile, strPath, strName, strExtension, "", False)

        NewTable.Name = strName

        For i = 0 To (lngNum - 1)
            newfield = New Microsoft.Office.Interop.Access.Dao.Field
            ' Each column is copied under a legalized name, with a type legalized as for a local
            ' directory and a size capped at 255, so a 300-character source column becomes 255.
            newfield.Name = mobjFTWin32.LegalizeName(rsLocal.Fields(i).Name) 'legalize the field name
            newfield.Type = LegalizeFieldType(genmDataSourceType.dstLocalOrPrinter, rsLocal.Fields(i).Type) 'Legalize the field type
            newfield.Size = Math.Min(rsLocal.Fields(i).Size, 255)

            ' Upper-casing makes the check case-insensitive, so "Added" and "added" both count as
            ' present.
            strUserField = rsLocal.Fields(i).Name.ToUpper
            Select Case strUserField
                Case "ADDED"
                    blnAdded = True
                Case "LOGTEXT"
                    blnLogtext = True
                Case "RECORDNMBR"
                    blnRecordnmbr = True
            End Select

            NewTable.Fields.Append(newfield) 'append each field to the tabledef
            ' newfield is released after Append so each pass starts from a new Field.
            If Not newfield Is Nothing Then newfield = Nothing
        Next i
        ' Missing bookkeeping columns go after the source columns, leaving source indices
        ' unchanged for the copy loop: ADDED is 1 character, LOGTEXT 30 and Recordnmbr 8, all
        ' text.
        If Not blnAdded Then
            newfield = New Microsoft.Office.Interop.Access.Dao.Field
            newfield.Name = "Added"
            newfield.Size = 1
            newfield.Type = DAO.DataTypeEnum.dbText
            NewTable.Fields.Append(newfield)
            If Not newfield Is Nothing Then newfield = Nothing

        End If
        If Not blnLogtext Then
            newfield = New Microsoft.Office.Interop.Access.Dao.Field
            newfield.Name = "LOGTEXT"
            newfield.Size = 30
            newfield.Type = DAO.DataTypeEnum.dbText
            NewTable.Fields.Append(newfield)
            If Not newfield Is Nothing Then newfield = Nothing
        End If
        If Not blnRecordnmbr Then
            newfield = New Microsoft.Office.Interop.Access.Dao.Field
            newfield.Name = "Recordnmbr"
            newfield.Size = 8
            newfield.Type = DAO.DataTypeEnum.dbText
            NewTable.Fields.Append(newfield)
            If Not newfield Is Nothing Then newfield = Nothing
        End If

        ' FullFile is the output folder, since a dBASE III database in DAO is a directory of .DBF
        ' files.
        FullFile = strPath.Trim()
        ' The second workspace uses Jet, which supplies the dBASE III ISAM for the output.
        wsTemp = mobjDBEngine.CreateWorkspace("new1", "admin", "",
            DAO.WorkspaceTypeEnum.dbUseJet) ' Create a temporary workspace.
        dbTemp = wsTemp.OpenDatabase(FullFile, False, False, "dBASE III;")
        ' Appending the TableDef creates the output table in that folder.
        dbTemp.TableDefs.Append(NewTable)
        If Not NewTable Is Nothing Then NewTable = Nothing
        ' The new table is opened by the name just given to it, so added rows go into it.
        rsTemp = dbTemp.OpenRecordset(strName, DAO.RecordsetTypeEnum.dbOpenDynaset,
            0, DAO.LockTypeEnum.dbPessimistic)

        ' With an empty source, MoveFirst raises and control passes to Err_.
        rsLocal.MoveFirst() 'Move to the First Record.

        ' k numbers the output rows from 1, so the third row read gets "3".
        k = 1
        While Not rsLocal.EOF
            ' include the user entered fields
            rsTemp.AddNew()
            ' assuming order of user entered fields is same as ODBC source file.
            For i = 0 To (lngNum - 1)
                ' Copies by position, relying on output columns 0 to lngNum-1 matching the source
                ' order; each source field is passed with its matching target field to
                ' LegalizeFieldValue.
                LegalizeFieldValue(rsLocal.Fields(i), rsTemp.Fields(i))
            Next i
            ' Written after the column copy, so a RECORDNMBR value taken from the source is
            ' overwritten by the counter.
            rsTemp.Fields("RECORDNMBR").Value = CStr(k)
            ' Update commits the row begun by AddNew; moving on without it would drop the row.
            rsTemp.Update(DAO.UpdateCriteriaEnum.dbUpdateRegular)

            k = k + 1
            rsLocal.MoveNext()
        End While

        ' The source objects are closed first, then the output ones, each recordset before its
        ' database and workspace.
        If Not rsLocal Is Nothing Then
            rsLocal.Close()
            rsLocal = Nothing
        End If

        If Not dbLocal Is Nothing Then
            dbLocal.Close()
            dbLocal = Nothing
        End If

        If Not wsLocal Is Nothing Then
            wsLocal.Close()
            wsLocal = Nothing
        End If

        If Not rsTemp Is Nothing Then
            rsTemp.Close()
            rsTemp = Nothing
        End If

        If Not dbTemp Is Nothing Then
            dbTemp.Close()
            dbTemp = Nothing
        End If

        If Not wsTemp Is Nothing Then
            wsTemp.Close()
            wsTemp = Nothing
        End If

        ConvertODBC = True

        Exit Function

Err_:
        ' Err is saved before On Error Resume Next, because that statement clears it.
        lngNumber = Err.Number
        strDescription = Err.Description
        ' Resume Next lets every close be tried even when one fails or an object was never opened.
        On Error Resume Next
        If Not rsLocal Is Nothing Then rsLocal.Close()
        If Not dbLocal Is Nothing Then dbLocal.Close()
        If Not wsLocal Is Nothing Then wsLocal.Close()
        If Not rsTemp Is Nothing Then rsTemp.Close()
        If Not dbTemp Is Nothing Then dbTemp.Close()
        If Not wsTemp Is Nothing Then wsTemp.Close()
        NewTable = Nothing
        wsLocal = Nothing
        dbLocal = Nothing
        rsLocal = Nothing
        wsTemp = Nothing
        dbTemp = Nothing
        rsTemp = Nothing
        ' Reports failure whatever step broke.
        ConvertODBC = False

        ' Logged through MyPrintErr, then routed by blnIgnoreErrorObj as in the other methods.
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngNumber, strDescription)
        If blnIgnoreErrorObj Then
            RaiseEvent FTError(strDescription, System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
        Else
            mobjRunSettings.Error_Action.SetUnexpectedError(lngNumber, strDescription, System.Reflection.MethodBase.GetCurrentMethod)
        End If
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' 	<summary>
    ''' 		The function that deals with the copying of a spreadsheet to a .dbf file.
    ''' 	</summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Function ConvertSpreadsheet(ByVal SourcePath As String,
            ByVal SheetName As String,
            ByVal strOutputFileName As String,
            ByVal Connect As String,
            ByVal TrimFields As Boolean, ByVal strOutputPath As String,
            Optional ByVal blnIgnoreErrorObj As Boolean = False) As Boolean

        ' tempSize holds the running record number as text from Str$; see the copy loop.
        Dim tempSize As String
        Dim RcdCnt As Integer
        Dim lngCount As Integer
        Dim blnModifyDB As Boolean
        Dim blnAddField As Boolean
        Dim blnNoLogtext As Boolean
        Dim blnNoAdded As Boolean
        Dim lngLength As Integer
        Dim lngNumOutputTable As Integer

        ' aryFields holds every output Field: the sheet columns first, then any appended
        ' bookkeeping columns.
        Dim aryFields() As DAO.Field
        Dim OWorkspace As DAO.Workspace
        Dim DataB As DAO.Database
        Dim rsSheet As DAO.Recordset
        Dim outWSpace As DAO.Workspace
        Dim outDB As DAO.Database
        Dim outrs As DAO.Recordset
        Dim objSheetTableDef As DAO.TableDef
        Dim objDBEngine As DAO.DBEngine

        Dim lngNumber As Integer
        Dim strDescription As String
        Dim strExtension As String = String.Empty
        Dim strPath As String = String.Empty
        Dim strName As String = String.Empty
        Dim strFieldName As String
        Dim strProcess As String

        On Error GoTo Err_

        ' Only strName is used later, in the progress message for large imports.
        mobjFTWin32.GetPathElements(SourcePath, strPath, strName, strExtension, "", False)

        ' strProcess names the current phase and prefixes the overflow message in Err_.
        strProcess = "Initializing - "

        ConvertSpreadsheet = False
        ' A DBEngine of its own is created here instead of using mobjDBEngine.
        objDBEngine = New DAO.DBEngine
        SheetName = SheetName.Trim()
        strOutputFileName = strOutputFileName.Trim()
        OWorkspace = objDBEngine.CreateWorkspace("Temp", "ADMIN", "")
        ' Connect is the ISAM prefix, as ConTypeToConStr returns it, which tells Jet how to read
        ' SourcePath.
        DataB = OWorkspace.OpenDatabase(SourcePath, False, False, Connect)
        rsSheet = DataB.OpenRecordset(SheetName, DAO.RecordsetTypeEnum.dbOpenDynaset)
        ' The TableDef supplies column names, types and sizes, while the recordset supplies the
        ' data.
        objSheetTableDef = DataB.TableDefs(SheetName)
        outWSpace = objDBEngine.CreateWorkspace("Temp", "ADMIN", "")
        ' The output is opened as a dBASE III folder at strOutputPath.
        outDB = OWorkspace.OpenDatabase(strOutputPath, False, False, "dBASE III;")
        'Note: dao seems to have a problem with the "+" operator. Thus the odd use below.
        lngNumOutputTable = objSheetTableDef.Fields.Count

        ' ReDim gives indices 0 to lngNumOutputTable, one more than the column count, so 5 columns
        ' give slots 0 to 5.
        ReDim aryFields(lngNumOutputTable)

        For lngCount = 0 To lngNumOutputTable
            aryFields(lngCount) = New DAO.Field
        Next

        Dim objOutTableDef As New DAO.TableDef

        'Processing Table Existence Question
        For lngCount = 0 To outDB.TableDefs.Count - 1
            ' Compares against the first eight characters of the output name, upper-cased with "$"
            ' removed: "Customers$" becomes "CUSTOMERS" and then "CUSTOMER", matching a table of
            ' that name.
            If outDB.TableDefs(lngCount).Name.ToUpper = Left$(strOutputFileName.Replace("$", "").ToUpper, 8) Then
                ' The prompt defaults to No.
                If MsgBox("'" & strOutputFileName & "' already exists. Do you want to replace it?",
                        CType(MsgBoxStyle.YesNo +
                         MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, MsgBoxStyle),
                        "Warning") = MsgBoxResult.Yes Then
                    ' Yes deletes the existing .DBF so the new table can take its place.
                    Kill(mobjFTWin32.FinishPath(strOutputPath, outDB.TableDefs(lngCount).Name + ".DBF"))
                    Exit For
                Else
                    ' No keeps the existing file, returns True as if the import were done, and
                    ' closes without converting.
                    ConvertSpreadsheet = True
                    rsSheet.Close()
                    DataB.Close()
                    outDB.Close()
                    OWorkspace.Close()
                    outWSpace.Close()
                    Exit Function
                End If
            End If

        Next lngCount

        objOutTableDef.Name = strOutputFileName


        ' Trimming reads every row once more, so the step count includes RecordCount; MoveLast
        ' comes first because a dynaset only counts the rows it has visited.
        If TrimFields Then
            rsSheet.MoveLast(0)
            rsSheet.MoveFirst()
            RaiseEvent WaitMsgLoad("Defining fields.", 1, rsSheet.RecordCount + lngNumOutputTable + 1, True, True)
        Else
            RaiseEvent WaitMsgLoad("Defining fields.", 1, lngNumOutputTable + 1, True, True)
        End If
        ' DoEvents lets the wait window paint before the long loops.
        System.Windows.Forms.Application.DoEvents()

        ' Each flag starts True, meaning the column is absent, and the loop clears it when the
        ' sheet has that column; blnAddField covers RECORDNMBR and blnModifyDB covers RPA_RESULT.
        blnAddField = True
        blnModifyDB = True
        blnNoLogtext = True
        blnNoAdded = True
        RcdCnt = 1
        strProcess = "Defining Fields - "
        For lngCount = 0 To lngNumOutputTable - 1
            RaiseEvent WaitMsgProgress()
            ' Names are cut to 10 characters, the dBASE limit, so "RECORDNMBR" still matches, but
            ' "RECORDNUMBER" becomes "RECORDNUMB" and does not count.
            aryFields(lngCount).Name = Left$(objSheetTableDef.Fields(lngCount).Name, 10)
            ' strFieldName follows the current column so Err_ can name it.
            strFieldName = aryFields(lngCount).Name
            Select Case aryFields(lngCount).Name.ToUpper
                Case "ADDED"
                    blnNoAdded = False
                Case "LOGTEXT"
                    blnNoLogtext = False
                Case "RECORDNMBR"
                    blnAddField = False
                Case "RPA_RESULT"
                    blnModifyDB = False
            End Select
            ' With trimming, text columns start at size 1 and are widened in the sizing pass;
            ' otherwise they keep the sheet's size.
            If objSheetTableDef.Fields(lngCount).Type = DAO.DataTypeEnum.dbText Then
                ' With Option Strict Off the Boolean True converts to -1, so this test is the same
                ' as If TrimFields.
                If TrimFields <> 0 Then
                    aryFields(lngCount).Size = 1
                Else
                    aryFields(lngCount).Size = objSheetTableDef.Fields(lngCount).Size
                End If
            Else
                aryFields(lngCount).Size = objSheetTableDef.Fields(lngCount).Size
            End If
            aryFields(lngCount).Type = objSheetTableDef.Fields(lngCount).Type
            objOutTableDef.Fields.Append(aryFields(lngCount))
            ' ABORT is polled after each column; stopping here returns False before any table is
            ' created.
            If ABORT = True Then
                If Not rsSheet Is Nothing Then
                    rsSheet.Close()
                    rsSheet = Nothing
                End If
                If Not outrs Is Nothing Then
                    outrs.Close()
                    outrs = Nothing
                End If
                If Not DataB Is Nothing Then
                    DataB.Close()
                    DataB = Nothing
                End If
                outDB.Close()
                OWorkspace.Close()
                outWSpace.Close()
                RaiseEvent WaitMsgClose()
                Exit Function
            End If
        Next lngCount

        ' The sizing pass widens each text column to the longest trimmed value in it, skipping
        ' Null cells; values "AB " and "XYZW" give size 4.
        If TrimFields Then
            rsSheet.MoveFirst()
            strProcess = "Sizing Fields - "
            RcdCnt = 0
            ' The body runs before EOF is tested.
            Do
                RcdCnt = RcdCnt + 1
                RaiseEvent WaitMsgProgress()
                For lngCount = 0 To lngNumOutputTable - 1
                    strFieldName = objOutTableDef.Fields(lngCount).Name
                    ' rsSheet and objOutTableDef share field order because both come from the same
                    ' sheet, so one index refers to the same column in each.
                    If rsSheet.Fields(lngCount).Type = DAO.DataTypeEnum.dbText Then
                        If Not (IsDBNull(rsSheet.Fields(lngCount).Value)) Then
                            lngLength = CStr(rsSheet.Fields(lngCount).Value()).Trim.Length
                            If lngLength > (objOutTableDef.Fields(lngCount).Size) Then
                                objOutTableDef.Fields(lngCount).Size = lngLength
                            End If
                        End If
                    End If
                Next lngCount
                rsSheet.MoveNext()
            Loop Until rsSheet.EOF
        End If
        '***** at this point objOutTableDef contains the target field definitions

        ' Spreadsheet imports will not have a recordnumber location, therefore adding this
        ' field is mandatory so that the deletedrecords command will work.

        ' field will be added if not included in the import table
        If blnNoLogtext Then
            ' After the column loops lngCount equals lngNumOutputTable, so each extra column goes
            ' one index further and ReDim Preserve grows aryFields; with 5 columns, LOGTEXT lands
            ' at index 6.
            lngCount = lngCount + 1
            ReDim Preserve aryFields(lngCount)
            aryFields(lngCount) = New DAO.Field
            aryFields(lngCount).Name = "LOGTEXT"
            aryFields(lngCount).Size = 30
            aryFields(lngCount).Type = DAO.DataTypeEnum.dbText
            objOutTableDef.Fields.Append(aryFields(lngCount))
        End If


        ' RPA_RESULT, 254 characters of text, is added only when mblnMgrDatabase is set and the
        ' sheet lacks that column.
        If mblnMgrDatabase Then
            If blnModifyDB Then
                lngCount = lngCount + 1
                ReDim Preserve aryFields(lngCount)
                aryFields(lngCount) = New DAO.Field
                aryFields(lngCount).Name = "RPA_RESULT"
                aryFields(lngCount).Size = 254
                aryFields(lngCount).Type = DAO.DataTypeEnum.dbText
                objOutTableDef.Fields.Append(aryFields(lngCount))
            End If
        End If

        ' The extra columns land in the order LOGTEXT, RPA_RESULT, ADDED, RECORDNMBR, after every
        ' sheet column, so the copy loop can index both tables alike.
        If blnNoAdded Then
            lngCount = lngCount + 1
            ReDim Preserve aryFields(lngCount)
            aryFields(lngCount) = New DAO.Field
            aryFields(lngCount).Name = "ADDED"
            aryFields(lngCount).Size = 1
            aryFields(lngCount).Type = DAO.DataTypeEnum.dbText
            objOutTableDef.Fields.Append(aryFields(lngCount))
        End If

        If blnAddField Then
            lngCount = lngCount + 1
            ReDim Preserve aryFields(lngCount)
            aryFields(lngCount) = New DAO.Field
            aryFields(lngCount).Name = "RECORDNMBR"
            aryFields(lngCount).Size = 8
            ' The record number field must exist and it must be a string otherwise different DBF
            ' output may cause the application to fail.
            aryFields(lngCount).Type = DAO.DataTypeEnum.dbText
            objOutTableDef.Fields.Append(aryFields(lngCount))
        End If

        ' Appending creates the output table from the finished definitions.
        outDB.TableDefs.Append(objOutTableDef)

        ' A fresh recordset replaces the earlier one, which the sizing pass may have left at EOF.
        rsSheet = DataB.OpenRecordset(SheetName)
        outrs = outDB.OpenRecordset(strOutputFileName)
        ' Resume Next covers the count: if MoveLast fails, RcdCnt takes whatever RecordCount
        ' gives, and a count of 0 ends the import with "No records to import!".
        On Error Resume Next
        rsSheet.MoveLast(0)
        RcdCnt = rsSheet.RecordCount
        rsSheet.MoveFirst()
        ' The result stays False, though the empty output table has already been created.
        If RcdCnt = 0 Then
            rsSheet.Close()
            outrs.Close()
            DataB.Close()
            outDB.Close()
            OWorkspace.Close()
            outWSpace.Close()
            RaiseEvent WaitMsgClose()
            If blnIgnoreErrorObj Then
                RaiseEvent FTError("No records to import!", System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
                Exit Function
            Else
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.aetError, System.Reflection.MethodBase.GetCurrentMethod, "No records to import!", False)
                Exit Function
            End If
        End If
        ' Progress for the copy is shown only above 1000 rows.
        If RcdCnt > 1000 Then
            RaiseEvent WaitMsgLoad("Importing records from '" & strName & "'.", 1, RcdCnt + 1, True, False)
        End If

        On Error GoTo Err_

        tempSize = "0"
        strProcess = "Populating Records - "
        Do
            lngCount = CInt(Val(tempSize)) + 1
            If RcdCnt > 1000 Then
                RaiseEvent WaitMsgProgress()
            End If
            ' This is where the data is populated into the database from the spreadsheet table.
            outrs.AddNew()
            ' Copies by position: sheet column i lands in output column i because the extra
            ' columns were appended at the end.
            For lngCount = 0 To rsSheet.Fields.Count - 1
                strFieldName = rsSheet.Fields(lngCount).Name
                outrs.Fields(lngCount).Value = rsSheet.Fields(lngCount)
            Next lngCount
            ' Str$ gives a leading space for non-negative numbers, so Mid(..., 2) drops it: "0"
            ' becomes " 1", then "1", stored as 1, and the next pass gives " 2".
            tempSize = Str$(Val(tempSize) + 1)
            ' The integer is stored in the text RECORDNMBR column.
            outrs.Fields("RECORDNMBR").Value = CInt(Mid(tempSize, 2))
            outrs.Update(DAO.UpdateCriteriaEnum.dbUpdateRegular)
            'This allows the process to exit whilst processing data.
            If ABORT Then
                If Not rsSheet Is Nothing Then
                    rsSheet.Close()
                    rsSheet = Nothing
                End If
                If Not outrs Is Nothing Then
                    outrs.Close()
                    outrs = Nothing
                End If
                If Not DataB Is Nothing Then
                    DataB.Close()
                    DataB = Nothing
                End If
                If Not outDB Is Nothing Then
                    outDB.Close()
                    outDB = Nothing
                End If
                RaiseEvent WaitMsgClose()
                Exit Function
            End If
            rsSheet.MoveNext()
        Loop Until rsSheet.EOF

        ' Normal end: every object is closed before the result is set True.
        If Not rsSheet Is Nothing Then
            rsSheet.Close()
            rsSheet = Nothing
        End If

        If Not outrs Is Nothing Then
            outrs.Close()
            outrs = Nothing
        End If

        If Not DataB Is Nothing Then
            DataB.Close()
            DataB = Nothing
        End If

        If Not outDB Is Nothing Then
            outDB.Close()
            outDB = Nothing
        End If

        If Not OWorkspace Is Nothing Then
            OWorkspace.Close()
            OWorkspace = Nothing
        End If

        If Not outWSpace Is Nothing Then
            outWSpace.Close()
            outWSpace = Nothing
        End If

        ConvertSpreadsheet = True
        RaiseEvent WaitMsgClose()

        Exit Function

Err_:

        ' Number and text are saved before the trace and log calls.
        lngNumber = Err.Number
        strDescription = Err.Description
        ' Writes a red trace line only when diagnostics exist and tracing is on.
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngNumber, strDescription, 0, genmTraceLineColor.tlcRed, -1)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngNumber, strDescription)

        ' Known codes get user messages; strFieldName and strProcess still hold the column and
        ' phase in progress when the error hit, so the text can name them.
        Select Case lngNumber
            ' The 3017 message points to the Trim Text Fields option, which sizes each text column
            ' to its longest value.
            Case 3017
                If blnIgnoreErrorObj Then
                    RaiseEvent FTError("This file is not in a format Foxtrot can import. " &
                        "Try importing it using the 'Trim Text Fields' option or exporting it " &
                        "to a 'dbf' format from the application that created it.",
                        System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
                Else
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.aetError, System.Reflection.MethodBase.GetCurrentMethod,
                        "This file is not in a format Foxtrot can import. " &
                        "Try importing it using the 'Trim Text Fields' option or exporting it " &
                        "to a 'dbf' format from the application that created it.", False)
                End If


            ' 3010 is reported the same way as Case Else.
            Case 3010
                If blnIgnoreErrorObj Then
                    RaiseEvent FTError("Error " & lngNumber & ": " & strDescription,
                        System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
                Else
                    mobjRunSettings.Error_Action.SetUnexpectedError(lngNumber, strDescription, System.Reflection.MethodBase.GetCurrentMethod)
                End If

            Case 3163
                If blnIgnoreErrorObj Then
                    RaiseEvent FTError("Error Number: " & lngNumber &
                        ControlChars.CrLf & "The field '" & strFieldName &
                        "' is too small for the data it contains. " &
                        "Modify the column width of your spreadsheet and try again",
                        System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
                Else
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.aetError, System.Reflection.MethodBase.GetCurrentMethod,
                        "Error Number: " & lngNumber & ControlChars.CrLf &
                        "The field '" & strFieldName & "' is too small for the data it contains. " &
                        "Modify the column width of your spreadsheet and try again",
                        False)
                End If

            Case 3349
                If blnIgnoreErrorObj Then
                    RaiseEvent FTError(strProcess & " Error Number: " & lngNumber & ControlChars.CrLf &
                        "Numeric Field overflow on field '" & strFieldName & "'.",
                        System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
                Else
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.aetError, System.Reflection.MethodBase.GetCurrentMethod,
                        strProcess & " Error Number: " & lngNumber & ControlChars.CrLf &
                        "Numeric Field overflow on field '" & strFieldName & "'.",
                        False)
                End If

            Case Else
                If blnIgnoreErrorObj Then
                    RaiseEvent FTError("Error " & lngNumber & ": " & strDescription,
                        System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
                Else
                    mobjRunSettings.Error_Action.SetUnexpectedError(lngNumber, strDescription, System.Reflection.MethodBase.GetCurrentMethod)
                End If

        End Select

        ' Cleanup after reporting: Resume Next lets every close run, and WaitMsgClose hides the
        ' wait window whatever phase failed.
        On Error Resume Next
        If Not rsSheet Is Nothing Then rsSheet.Close()
        If Not outrs Is Nothing Then outrs.Close()
        If Not DataB Is Nothing Then DataB.Close()
        If Not outDB Is Nothing Then outDB.Close()
        If Not OWorkspace Is Nothing Then OWorkspace.Close()
        If Not outWSpace Is Nothing Then outWSpace.Close()
        rsSheet = Nothing
        DataB = Nothing
        OWorkspace = Nothing
        outrs = Nothing
        outDB = Nothing
        outWSpace = Nothing
        RaiseEvent WaitMsgClose()

    End Function
#End Region

End Class
