' Imports one data source into an editable import template: a delimited or fixed-width text file,
' an Excel worksheet, an XML file, or a table or query reached over ADO or a MySQL connection. The
' result has three parts: parsing definitions (column start offsets for fixed-width slicing),
' creation definitions (output field name, type, length, enabled) and a DataTable in RecordSet.
' GetData dispatches on InputDatabaseType. The text readers fill RawData and a padded fixed-width
' OutData, which ParseData later slices using GetStartRow and GetEndRow. The Excel, XML and SQL
' readers fill RecordSet and creation definitions directly and infer types as they go.
' ReadTemplate and WriteTemplate keep these settings in profile files, BeginValidate infers
' parsing-definition types on a worker thread, and most errors are logged through MyPrintErr
' before execution resumes at the next statement.
Imports System.Data
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports FOXEnum
Imports FOXDiag
Public Class CImportTemplate
    Implements IDisposable
    ''' <summary>
    ''' Kind of source being imported. GetData dispatches on it, the FieldNamesProvided setter uses
    ''' it to choose the CSV or fixed-width rebuild, and ReadTemplate compares a template's stored
    ''' type against it. The CSV, Excel, XML and SQL readers set it again after a successful read.
    ''' </summary>
    Private mvenmDatabaseType As genmDataSourceType
    ''' <summary>
    ''' Column boundaries for fixed-width slicing, kept in ascending Start order. Start is a
    ''' zero-based character offset. A column runs from its Start to the next definition's Start,
    ''' and the last one runs to mintLineWidth. For example, Starts 0, 4 and 9 with a width of 14
    ''' give columns of 4, 5 and 5 characters.
    ''' </summary>
    Private mlstParsingDefinitions As New List(Of CParsingDefinition)
    ''' <summary>
    ''' Output field descriptions. In the Excel, XML and SQL readers the list index matches the
    ''' RecordSet column index, and type and length inference writes back into these objects while
    ''' rows are read.
    ''' </summary>
    Private mlstCreationDefinitions As New List(Of CFieldDefinition)
    Private mvenmOutputDatabaseType As genmOutputDatabaseType
    ''' <summary>
    ''' Resolved output path used for the import. mstrDatabaseOutputToken holds the Output text
    ''' exactly as read from a template, and WriteTemplate stores that token whenever the two
    ''' differ.
    ''' </summary>
    Private mstrDatabaseOutput As String
    Private mstrDatabaseOutputToken As String

    Private mblnValidated As Boolean = False
    ''' <summary>
    ''' Worker thread started by BeginValidate, kept so AbortValidate can stop it.
    ''' </summary>
    Private mobjValidationThread As System.Threading.Thread
    Private mobjDiag As FOXDiag.CDiag
    Private mobjRunSettings As CRunSettings
    Private mobjLanguage As FOXLanguage.CLanguage

    Private mobjSessionSettings As CSessionSettings

    ''' <summary>
    ''' Dotted version text handed to AllowExcelTypeChange. When it is empty or not in three numeric
    ''' parts, an Excel column whose cells disagree on type falls back to Text.
    ''' </summary>
    Private mstrCurrentActionVersion As String = String.Empty


    ''' <summary>
    ''' Events are raised on whichever thread runs the raising code. Validate's progress and
    ''' completion events come from the worker thread; the others come from the thread that called
    ''' the reader methods.
    ''' </summary>
    Public Event DelimiterChanged()
    Public Event FieldNamesProvidedChanged()
    Public Event UpdateValidationPercentage(intPercentComplete As Integer)
    Public Event ValidationComplete()
    Public Event NoRecords()
    ''' <summary>
    ''' Carries the uppercased field name and the source type text. Both SQL readers stop loading
    ''' right after raising it.
    ''' </summary>
    Public Event UnsupportedDataType(ByVal strFieldName As String, ByVal strDataType As String)
    Public Event SQlError(ByVal strErr As String)
    ''' <summary>
    ''' Passes the size of the row window being loaded and the 1-based position just added. The
    ''' Excel and XML readers raise it only when blnRaiseEvents is set.
    ''' </summary>
    Public Event UpdateRecordsReady(ByVal intTotalRecords As Integer, ByVal intCurrentRecord As Integer)
    Public Event FileOpen()

    ''' <summary>
    ''' Row range settings. The Value strings are 1-based numbers entered by the user; GetStartRow
    ''' and GetEndRow turn them into zero-based indexes and fall back to 0 when they do not parse as
    ''' integers.
    ''' </summary>
    Private venmStartRowType As genmOpenDataStartAt
    Private strStartRowValue As String
    Private venmEndRowType As genmOpenDataStopAt
    Private strEndRowValue As String

    ''' <summary>
    ''' True when the first line or row carries field names. It makes GetStartRow skip one row and
    ''' CalculateRecordCount subtract one. ReadTemplate writes this field directly, so loading a
    ''' template neither rebuilds OutData nor raises FieldNamesProvidedChanged.
    ''' </summary>
    Private blnFieldNamesProvided As Boolean

    ''' <summary>
    ''' Delimiter for CSV input. ReadTemplate also writes this field directly, so DelimiterChanged
    ''' is raised only through the property setter.
    ''' </summary>
    Private strDelimiter As String = ","

    Private strSheetName As String = ""
    Private strXMLTable As String = ""

    ''' <summary>
    ''' Width in characters of one fixed-width output line. GetSDFData sets it to the longest data
    ''' line, and CreateCSVFieldDefinitions grows it while widening columns. The last parsing column
    ''' is always measured against it.
    ''' </summary>
    Private mintLineWidth As Integer
    Private mstrInputFile As String
    ''' <summary>
    ''' Highest zero-based record index, not a count: three lines read give 2. For text files the
    ''' header line is included, since it sits in the same array as the data.
    ''' </summary>
    Private mintTotalRecords As Integer


    ''' <summary>
    ''' maryRawData holds the lines as read. maryOutData holds the same lines padded, or built, into
    ''' the fixed-width form that the column slicing works on.
    ''' </summary>
    Private maryRawData() As String
    Private maryOutData() As String
    Private mobjRecordSet As DataTable

    Private mblnDisposedValue As Boolean
    ''' <summary>
    ''' Polled once per row by the Excel and XML readers; when True they clear RecordSet, set it to
    ''' Nothing and stop.
    ''' </summary>
    Private mblnCancelLoad As Boolean = False

    ''' <summary>
    ''' Query settings for SQL sources. qtUndefined, the starting value, makes GetSQLData and
    ''' GetMySqlData return False without running anything.
    ''' </summary>
    Private mvenmSQLQueryType As genmQueryType = genmQueryType.qtUndefined
    Private mstrSQLDatabaseName As String = String.Empty
    Private mstrSQLRecordSource As String = String.Empty

    Private mobjDataImportFromDB As CDataImportDBServices = Nothing
    ''' <summary>
    ''' ADO connection opened by InitializeSQLConnection and passed to GetSQLData by GetData for
    ''' dstSQLDB sources; Dispose closes it.
    ''' </summary>
    Private mobjDBConnection As ADODB.Connection = Nothing

    ''' <summary>
    ''' Connection settings copied into CDataImportDBServices by InitializeSQLConnection.
    ''' mintSQLTimeout goes into the connection string, while mintSQLTimeoutExecute is the command
    ''' timeout applied to each query in both SQL readers.
    ''' </summary>
    Private mstrSQLServerName As String = String.Empty
    Private mblnSQLAuthenticationRequired As Boolean = False
    Private mstrSQLUserName As String = String.Empty
    Private mstrSQLPassword As String = String.Empty
    Private mintSQLPort As Integer = 0
    Private mintSQLTimeout As Integer = 0
    Private mintSQLTimeoutExecute As Integer = 0


    ''' <summary>
    ''' Shared helper for splitting and legalizing paths, turning delimited lines into token arrays,
    ''' and reading and writing profile-file keys.
    ''' </summary>
    Private objWin32Helper As New FOXWin32.CWin32Helper()

    ''' <summary>
    ''' Meant to be changed from outside while a load runs; the readers call DoEvents when
    ''' RunSettings is set, which lets UI code flip it. The readers never reset it, so it stays True
    ''' until cleared, and a load started while it is True stops after its first row.
    ''' </summary>
    Public Property CancelLoad As Boolean
        Get
            Return mblnCancelLoad
        End Get
        Set(ByVal value As Boolean)
            mblnCancelLoad = value
        End Set
    End Property
    Public Property CurrentActionVersion As String
        Get
            Return mstrCurrentActionVersion
        End Get
        Set(ByVal value As String)
            mstrCurrentActionVersion = value
        End Set
    End Property


    ''' <summary>
    ''' Several readers and ReadTemplate assign a new list to the field rather than clearing the old
    ''' one. A list taken from this getter before a reload therefore no longer belongs to the
    ''' template afterwards.
    ''' </summary>
    Public Property CreationDefinitions As List(Of CFieldDefinition)
        Get
            Return mlstCreationDefinitions
        End Get
        Set(ByVal value As List(Of CFieldDefinition))
            mlstCreationDefinitions = value
        End Set
    End Property
    ''' <summary>
    ''' An empty value makes the CSV, fixed-width, Excel and XML readers derive an .accdb path from
    ''' the input file and switch the output type to Access.
    ''' </summary>
    Public Property DatabaseOutfile As String
        Get
            Return mstrDatabaseOutput
        End Get
        Set(ByVal value As String)
            mstrDatabaseOutput = value
        End Set
    End Property
    Public Property DatabaseOutfileToken As String
        Get
            Return mstrDatabaseOutputToken
        End Get
        Set(ByVal value As String)
            mstrDatabaseOutputToken = value
        End Set
    End Property
    ''' <summary>
    ''' DelimiterChanged is raised only when the text actually changes. The setter does not rebuild
    ''' OutData itself; listeners or callers have to reload.
    ''' </summary>
    Public Property Delimiter As String
        Get
            Return strDelimiter
        End Get
        Set(ByVal value As String)
            If Not (strDelimiter = value) Then
                strDelimiter = value
                RaiseEvent DelimiterChanged()
            End If
        End Set
    End Property
    Public Property Diag As FOXDiag.CDiag
        Get
            Return mobjDiag
        End Get
        Set(ByVal value As FOXDiag.CDiag)
            mobjDiag = value
        End Set
    End Property
    ''' <summary>
    ''' Must be set before InitializeSQLConnection or GetMySqlData run, since both read its
    ''' DLLChecker.
    ''' </summary>
    Public WriteOnly Property SessionSettings As CSessionSettings
        Set(value As CSessionSettings)
            mobjSessionSettings = value
        End Set
    End Property
    ''' <summary>
    ''' Counts creation definitions with Enabled set; disabled ones, such as the gap fillers
    ''' ReadTemplate adds for .FFD files, are left out.
    ''' </summary>
    Public ReadOnly Property EnabledCreationDefinitions As Integer
        Get
            Dim intCount As Integer = 0

            For Each defn In mlstCreationDefinitions
                If defn.Enabled Then
                    intCount += 1
                End If
            Next


            Return intCount
        End Get
    End Property
    Public Property EndRowType As genmOpenDataStopAt
        Get
            Return venmEndRowType
        End Get
        Set(ByVal value As genmOpenDataStopAt)
            venmEndRowType = value
        End Set
    End Property
    Public Property EndRowValue As String
        Get
            Return strEndRowValue
        End Get
        Set(ByVal value As String)
            strEndRowValue = value
        End Set
    End Property
    Public Property FieldNamesProvided As Boolean
        Get
            Return blnFieldNamesProvided
        End Get
        Set(ByVal value As Boolean)
            If Not (blnFieldNamesProvided = value) Then
                blnFieldNamesProvided = value

                ' When raw lines are already loaded, the fixed-width view is rebuilt with parse
                ' definitions recreated (True is passed), so column splits made earlier are
                ' replaced. The rebuild reuses mintTotalRecords from the last load. Excel and XML
                ' sources are not rebuilt here; their next GetData call applies the new setting.
                If Not RawData Is Nothing Then
                    Select Case InputDatabaseType
                        Case genmDataSourceType.dstCSV
                            CreateCSVFieldDefinitions(RawData, True)
                        Case genmDataSourceType.dstSDF
                            CreateSDFFieldDefinitions(RawData, True)
                    End Select
                End If


                RaiseEvent FieldNamesProvidedChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Setting this reloads nothing; GetData reads it to choose a reader.
    ''' </summary>
    Public Property InputDatabaseType As genmDataSourceType
        Get
            Return mvenmDatabaseType
        End Get
        Set(ByVal value As genmDataSourceType)
            mvenmDatabaseType = value
        End Set
    End Property
    Public Property InputFile As String
        Get
            Return mstrInputFile
        End Get
        Set(ByVal value As String)
            mstrInputFile = value
        End Set
    End Property
    Public Property LanguageEngine As FOXLanguage.CLanguage
        Get
            Return mobjLanguage
        End Get
        Set(ByVal value As FOXLanguage.CLanguage)
            mobjLanguage = value
        End Set
    End Property
    Public Property LineWidth As Integer
        Get
            Return mintLineWidth
        End Get
        Set(ByVal value As Integer)
            mintLineWidth = value
        End Set
    End Property
    Public Property OutData() As String()
        Get
            Return maryOutData
        End Get
        Set(ByVal value() As String)
            maryOutData = value
        End Set
    End Property
    Public Property OutputDatabaseType As genmOutputDatabaseType
        Get
            Return mvenmOutputDatabaseType
        End Get
        Set(ByVal value As genmOutputDatabaseType)
            mvenmOutputDatabaseType = value
        End Set
    End Property
    Public Property ParsingDefinitions As List(Of CParsingDefinition)
        Get
            Return mlstParsingDefinitions
        End Get
        Set(ByVal value As List(Of CParsingDefinition))
            mlstParsingDefinitions = value
        End Set
    End Property
    Public Property RawData() As String()
        Get
            Return maryRawData
        End Get
        Set(ByVal value() As String)
            maryRawData = value
        End Set
    End Property
    ''' <summary>
    ''' Replaced wholesale by ParseData and by the Excel, XML and SQL readers, and set to Nothing
    ''' when a load is cancelled.
    ''' </summary>
    Public Property RecordSet() As DataTable
        Get
            Return mobjRecordSet
        End Get
        Set(ByVal value As DataTable)
            mobjRecordSet = value
        End Set
    End Property
    ''' <summary>
    ''' Sums Length over enabled Text definitions only. Enabled text fields of 10 and 25 plus an
    ''' enabled number field of 12 give 35.
    ''' </summary>
    Public ReadOnly Property RecordCharacterCount() As Integer
        Get
            Dim intCount As Integer = 0
            For Each lpDef In mlstCreationDefinitions
                If lpDef.Enabled = True Then
                    If lpDef.Type = genmFTDataTypes.ftdText Then
                        intCount = intCount + lpDef.Length
                    End If
                End If
            Next
            Return intCount
        End Get
    End Property
    Public Property RunSettings As CRunSettings
        Get
            Return mobjRunSettings
        End Get
        Set(ByVal value As CRunSettings)
            mobjRunSettings = value
        End Set
    End Property
    Public Property SheetName As String
        Get
            Return strSheetName
        End Get
        Set(ByVal value As String)
            strSheetName = value
        End Set
    End Property
    Public Property StartRowType As genmOpenDataStartAt
        Get
            Return venmStartRowType
        End Get
        Set(ByVal value As genmOpenDataStartAt)
            venmStartRowType = value
        End Set
    End Property
    Public Property StartRowValue As String
        Get
            Return strStartRowValue
        End Get
        Set(ByVal value As String)
            strStartRowValue = value
        End Set
    End Property
    Public Property SQLAuthReq As Boolean
        Get
            Return mblnSQLAuthenticationRequired
        End Get
        Set(ByVal value As Boolean)
            mblnSQLAuthenticationRequired = value
        End Set
    End Property
    Public Property SQLDatabase As String
        Get
            Return mstrSQLDatabaseName
        End Get
        Set(ByVal value As String)
            mstrSQLDatabaseName = value
        End Set
    End Property
    Public Property SQLPassword As String
        Get
            Return mstrSQLPassword
        End Get
        Set(ByVal value As String)
            mstrSQLPassword = value
        End Set
    End Property
    Public Property SQLPort As Integer
        Get
            Return mintSQLPort
        End Get
        Set(ByVal value As Integer)
            mintSQLPort = value
        End Set
    End Property
    Public Property SQLQueryType As genmQueryType
        Get
            Return mvenmSQLQueryType
        End Get
        Set(ByVal value As genmQueryType)
            mvenmSQLQueryType = value
        End Set
    End Property
    Public Property SQLRecordSource As String
        Get
            Return mstrSQLRecordSource
        End Get
        Set(ByVal value As String)
            mstrSQLRecordSource = value
        End Set
    End Property
    Public Property SQLServerName As String
        Get
            Return mstrSQLServerName
        End Get
        Set(ByVal value As String)
            mstrSQLServerName = value
        End Set
    End Property
    Public Property SQLTimeout As Integer
        Get
            Return mintSQLTimeout
        End Get
        Set(ByVal value As Integer)
            mintSQLTimeout = value
        End Set
    End Property
    Public Property SQLTimeoutExecute As Integer
        Get
            Return mintSQLTimeoutExecute
        End Get
        Set(ByVal value As Integer)
            mintSQLTimeoutExecute = value
        End Set
    End Property
    Public Property SQLUsername As String
        Get
            Return mstrSQLUserName
        End Get
        Set(ByVal value As String)
            mstrSQLUserName = value
        End Set
    End Property
    Public Property TotalRecords() As Integer
        Get
            Return mintTotalRecords
        End Get
        Set(ByVal value As Integer)
            mintTotalRecords = value
        End Set
    End Property
    Public Property Validated As Boolean
        Get
            Return mblnValidated
        End Get
        Set(ByVal value As Boolean)
            mblnValidated = value
        End Set
    End Property
    Public Property XMLTable As String
        Get
            Return strXMLTable
        End Get
        Set(ByVal value As String)
            strXMLTable = value
        End Set
    End Property
    ''' <summary>
    ''' Leaves exactly one parsing definition at Start 0, so slicing and splitter editing always
    ''' have a first column to work from.
    ''' </summary>
    Public Sub New()
        On Error GoTo Err_
        ResetParsingDefinitions()
        On Error Resume Next
        Exit Sub


Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next

    End Sub

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal blnDisposing As Boolean)
        ' The SQL connection is closed here; otherwise only references are dropped.
        On Error GoTo Err_
        If Not Me.mblnDisposedValue Then
            If Not mobjDBConnection Is Nothing Then
                ' Close is only called on a connection that is not already closed, and the
                ' reference is dropped either way.
                If mobjDBConnection.State <> ADODB.ObjectStateEnum.adStateClosed Then mobjDBConnection.Close()
                mobjDBConnection = Nothing
            End If
            mobjRecordSet = Nothing
            mobjValidationThread = Nothing
            mobjDiag = Nothing
            mobjSessionSettings = Nothing
        End If
        ' The flag is set outside the check, so a second Dispose call does nothing further.
        Me.mblnDisposedValue = True
        On Error Resume Next
        Exit Sub


Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Decides from a version text in major.minor.build form whether an Excel column keeps its
    ''' first inferred type when later cells disagree (True) or is forced to Text (False). It
    ''' returns True only for versions above 15.0.1: a major part over 15, or major 15 with minor
    ''' over 0, or 15.0 with build over 1. Examples: 16.0.0 and 15.0.2 give True; 15.0.1, 14.9.9 and
    ''' 15.1 (only two parts) give False, as does any non-numeric part reached along the way.
    ''' </summary>
    Private Function AllowExcelTypeChange(ByVal strActionVersion As String) As Boolean
        Dim lngThreadID As Integer = Threading.Thread.CurrentThread.ManagedThreadId
        Dim arrayStr As String() = Nothing
        On Error GoTo Err_
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(Reflection.MethodBase.GetCurrentMethod(), 0,, lngThreadID)
            End If
        End If

        AllowExcelTypeChange = False
        arrayStr = Split(strActionVersion, ".")
        ' The double negative is true only for exactly three parts. An empty string splits into
        ' one part and so returns False.
        If Not arrayStr.Count <> 3 Then
            If IsNumeric(arrayStr(0)) Then

                If CInt(arrayStr(0)) < 15 Then
                    GoTo Exit_FunctionOnly
                Else
                    If CInt(arrayStr(0)) > 15 Then
                        AllowExcelTypeChange = True
                    Else
                        If IsNumeric(arrayStr(1)) Then
                            If CInt(arrayStr(1)) < 0 Then
                                GoTo Exit_FunctionOnly
                            Else
                                If CInt(arrayStr(1)) > 0 Then
                                    AllowExcelTypeChange = True
                                Else
                                    If IsNumeric(arrayStr(2)) Then
                                        If CInt(arrayStr(2)) > 1 Then
                                            AllowExcelTypeChange = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

' The early GoTo jumps land here so the trace exit is still written when tracing is on.
Exit_FunctionOnly:
        On Error Resume Next
        If mobjDiag Is Nothing Then
            Exit Function
        Else
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(Reflection.MethodBase.GetCurrentMethod(), 0,, lngThreadID)
            End If
        End If
        Exit Function
Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
            End If
        End If

        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Function
    ''' <summary>
    ''' Counts records without loading them into the template. Text files count lines, Excel counts
    ''' the used rows of SheetName, and XML counts the rows of strXMLTable; SQL sources fall through
    ''' with 0. A header row is then subtracted, so a 101-line CSV with field names gives 100 and an
    ''' SQL source gives -1. When SheetName or strXMLTable is blank, the first sheet or table is
    ''' used and its name is stored back for later reads.
    ''' </summary>
    Public Function CalculateRecordCount() As Integer
        Dim intRecCount As Integer = 0

        On Error GoTo Err_
        Select Case InputDatabaseType
            Case genmDataSourceType.dstCSV, genmDataSourceType.dstSDF
                Dim intFNum As Integer
                Dim strFileName As String
                Dim strRecord As String
                Dim intLineCount As Integer = 0

                intFNum = FreeFile()
                ' FreeFile picks an unused file number for the VB file functions used below.
                FileSystem.FileOpen(intFNum, InputFile, OpenMode.Input)
                Do
                    strRecord = LineInput(intFNum)
                    intLineCount = intLineCount + 1
                Loop Until EOF(intFNum)
                FileClose(intFNum)

                intRecCount = intLineCount

            Case genmDataSourceType.dstEXL ' Excel Spreadsheet
                Dim objApp As Excel.Application
                Dim objWB As Excel.Workbook
                Dim objUsedRange As Excel.Range

                objApp = New Excel.Application
                objWB = objApp.Workbooks.Open(InputFile, True)
                ' The sheet name is filled in only when blank, and that name then stays in
                ' SheetName, which GetExcelData reads without defaulting it.
                If String.IsNullOrWhiteSpace(SheetName) Then SheetName = CType(objWB.Worksheets(1), Excel.Worksheet).Name
                objUsedRange = CType(objWB.Worksheets(SheetName), Excel.Worksheet).UsedRange
                intRecCount = objUsedRange.Rows.Count

                objWB.Close()

                objUsedRange = Nothing
                objWB = Nothing
                objApp = Nothing
            Case genmDataSourceType.dstXML
                Dim objReader As System.Xml.XmlReader
                Dim objDataTable As DataTable
                Dim objDataSet As DataSet


                ' The whole XML document is loaded into a DataSet just to count the rows of one
                ' table.
                objReader = System.Xml.XmlReader.Create(mstrInputFile, New System.Xml.XmlReaderSettings)
                objDataSet = New DataSet
                objDataSet.ReadXml(objReader)
                ' A blank table name is replaced by the first table's name and kept, so GetXMLData
                ' will look for that same table.
                If strXMLTable = String.Empty Then
                    strXMLTable = objDataSet.Tables(0).TableName
                End If

                objDataTable = Nothing
                For Each objDataTable In objDataSet.Tables
                    If objDataTable.TableName = strXMLTable Then
                        Exit For
                    End If
                Next

                intRecCount = objDataTable.Rows.Count

                objReader.Close()

                objDataTable = Nothing
                objDataSet = Nothing
                objReader = Nothing

        End Select
        ' The header adjustment is applied for every source type, not only text files.
        If FieldNamesProvided Then
            intRecCount = intRecCount - 1
        End If
        On Error Resume Next
        Return intRecCount

Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        ' Error 75 additionally raises FileOpen. Every error resumes at the next statement, so the
        ' function still returns whatever count was reached.
        If lngErrNum = 75 Then
            RaiseEvent FileOpen()
        End If
        Resume Next
    End Function

    ''' <summary>
    ''' Fills the template from InputFile or the SQL settings according to InputDatabaseType. The
    ''' CSV and fixed-width readers use only blnCreateDefns and build RawData and OutData. The Excel
    ''' and XML readers use all three flags and build RecordSet directly. The SQL branch ignores the
    ''' flags and passes the stored ADO connection, so InitializeSQLConnection must have run first.
    ''' </summary>
    Public Sub GetData(Optional ByVal blnCreateDefns As Boolean = True, Optional ByVal blnRaiseEvents As Boolean = False, Optional ByVal blnCreateRecordSet As Boolean = True)
        On Error GoTo Err_
        Select Case InputDatabaseType
            Case genmDataSourceType.dstCSV
                GetCSVData(blnCreateDefns)
            Case genmDataSourceType.dstSDF
                GetSDFData(blnCreateDefns)
            Case genmDataSourceType.dstEXL
                GetExcelData(blnCreateDefns, blnRaiseEvents, blnCreateRecordSet)
            Case genmDataSourceType.dstXML
                GetXMLData(blnCreateDefns, blnRaiseEvents, blnCreateRecordSet)
            Case genmDataSourceType.dstSQLDB
                GetSQLData(mobjDBConnection, mvenmSQLQueryType, mstrSQLDatabaseName, mstrSQLRecordSource)
        End Select
        On Error Resume Next
        Exit Sub
Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Reads a delimited file line by line into RawData, cleans the header line when field names
    ''' are provided, records the last line index in mintTotalRecords, and hands the lines to
    ''' CreateCSVFieldDefinitions for the fixed-width conversion.
    ''' </summary>
    Private Sub GetCSVData(Optional ByVal blnCreateParseDefns As Boolean = True)
        On Error GoTo Err_
        Dim intFNum As Integer
        Dim strFileName As String
        Dim strRecord As String
        Dim intLineCount As Integer
        Dim arrayData() As String
        Dim strDrive As String = String.Empty
        Dim strPath As String = String.Empty
        Dim strFile As String = String.Empty
        Dim strDatabaseName As String = String.Empty


        objWin32Helper.GetPathElements(mstrInputFile, strDrive, strPath, strFile)
        ' When no output file is set, one is derived from the input's drive and its legalized path
        ' element with an .accdb extension, and the output type becomes Access. The fixed-width,
        ' Excel and XML readers apply the same default.
        If DatabaseOutfile = "" Then
            DatabaseOutfile = objWin32Helper.FinishPath(strDrive, objWin32Helper.LegalizeFileName(strPath) & ".accdb")
            OutputDatabaseType = genmOutputDatabaseType.odtAccess
        End If

        intFNum = FreeFile()
        FileSystem.FileOpen(intFNum, mstrInputFile, OpenMode.Input)
        ' Starting at -1 makes the first line index 0 and leaves the counter at the last index
        ' afterwards: a three-line file ends with 2, which is what mintTotalRecords stores.
        intLineCount = -1
        Do
            strRecord = LineInput(intFNum)
            intLineCount = intLineCount + 1
            ReDim Preserve arrayData(intLineCount)
            If intLineCount = 0 Then
                If FieldNamesProvided Then
                    ' The header is legalized in place (ByRef), so RawData and every later step
                    ' see the cleaned names. A failure only writes a trace line and keeps the
                    ' original text.
                    If Not LegalizeACCDBFieldNamesForCSV(strRecord) Then
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "The attempt to legalize the field names Failed -> [" & strRecord.ToString & "]")
                            End If
                        End If
                    End If
                End If
            End If
            arrayData(intLineCount) = strRecord
        Loop Until EOF(intFNum)
        FileClose(intFNum)

        mintTotalRecords = intLineCount
        ' Setting the type here lets the FieldNamesProvided setter rebuild through the CSV path
        ' later.
        InputDatabaseType = genmDataSourceType.dstCSV
        RawData = arrayData
        ' blnCreateParseDefns passes straight through; False keeps splits already defined, such as
        ' those restored from a template.
        CreateCSVFieldDefinitions(arrayData, blnCreateParseDefns)
        On Error Resume Next
        Exit Sub
Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        ' The sub returns here without resuming, so RawData, OutData and mintTotalRecords keep
        ' their earlier values.
        If lngErrNum = 52 Then
            'Dont raise missing file for csv
            Exit Sub
        End If
        Resume Next

    End Sub

    ''' <summary>
    ''' Turns delimited lines into fixed-width lines. Each column's width becomes the longest token
    ''' seen in it (header excluded), parsing definition Starts are moved to match, and every row is
    ''' padded or cut to those widths into OutData. Trace for rows ab,c and abcd,ef without a
    ''' header: Starts go from 0,0 to 0,2 and then 0,4, LineWidth ends at 6, and the output lines
    ''' are 'ab  c ' and 'abcdef'.
    ''' </summary>
    Public Sub CreateCSVFieldDefinitions(ByVal aryCSV() As String, Optional ByVal blnCreateParseDefns As Boolean = True)
        On Error GoTo Err_
        Dim intColTotal As Integer
        Dim intIndex As Integer
        Dim aryTokens() As String = Nothing
        Dim objChar As Char
        Dim enmDelimCode As genmOpenData_Delimiter
        Dim intFieldWidth As Integer

        intColTotal = 0
        ' The delimiter text is mapped to the helper's code. Anything other than the five listed
        ' characters is passed as odlmOtherChar together with the text itself.
        Select Case Delimiter
            Case ","
                enmDelimCode = genmOpenData_Delimiter.odlmComma
            Case "|"
                enmDelimCode = genmOpenData_Delimiter.odlmPipe
            Case ";"
                enmDelimCode = genmOpenData_Delimiter.odlmSemiColon
            Case " "
                enmDelimCode = genmOpenData_Delimiter.odlmSpace
            Case vbTab
                enmDelimCode = genmOpenData_Delimiter.odlmTab
            Case Else
                enmDelimCode = genmOpenData_Delimiter.odlmOtherChar
        End Select

        Dim intFileWidth As Integer
        Dim objArrayList As List(Of String)
        Dim intColCount As Integer
        Dim strNewRecord As String

        'After legalizing field names for CSV records set the aryTokens to the parsed array.
        intColTotal = objWin32Helper.DelimitedtoFixed(aryCSV(0), aryTokens, enmDelimCode, Delimiter)

        ' With blnCreateParseDefns, every column gets a fresh enabled definition at Start 0,
        ' discarding earlier splits. Otherwise existing definitions are kept and only columns
        ' beyond them are added, disabled. In both cases the first line decides the column count.
        If blnCreateParseDefns Then
            ParsingDefinitions.Clear()
            For intFileWidth = 1 To intColTotal
                Dim objParsingDefinition As New CParsingDefinition

                With objParsingDefinition
                    .Enabled = True
                    .Start = 0
                End With
                'Add the parse definition to the list.
                ParsingDefinitions.Add(objParsingDefinition)
            Next
        Else
            For intFileWidth = 1 To intColTotal
                ' A column beyond the kept definitions gets a disabled definition at Start 0; the
                ' widening pass below then moves it past its neighbour.
                If intFileWidth > ParsingDefinitions.Count Then
                    Dim objParsingDefinition As New CParsingDefinition
                    With objParsingDefinition
                        .Enabled = False
                        .Start = 0
                    End With
                    ParsingDefinitions.Add(objParsingDefinition)
                End If
            Next
        End If

        ' One slot per row 0..mintTotalRecords and per definition, so mintTotalRecords must
        ' already equal the last index of aryCSV. GetCSVData sets it just before calling, and the
        ' FieldNamesProvided setter relies on the value left by that load.
        Dim aryTempData(mintTotalRecords, ParsingDefinitions.Count - 1) As String
        objArrayList = New List(Of String)
        'Used to keep track of the line width of the file
        LineWidth = 0

        ' LineWidth restarts at 0 and is rebuilt purely from the tokens below.
        Dim intStartIndex As Integer = 0
        ' With a header, row 0 is copied into the table but does not widen columns, so a header
        ' name longer than its column's data is cut to the column width in OutData.
        If FieldNamesProvided Then intStartIndex = 1

        For intRow = 0 To mintTotalRecords
            'After legalizing field names for CSV records set the aryTokens to the parsed array.
            objWin32Helper.DelimitedtoFixed(aryCSV(intRow), aryTokens, enmDelimCode, Delimiter)
            'Append to the array empty elements for columns if needed.
            ReDim Preserve aryTokens(ParsingDefinitions.Count)

            ' The ReDim above pads short rows with empty trailing tokens and drops tokens beyond
            ' the definition count. Tokens are read from index 1 upward, so index 0 is never used
            ' as a column.
            For intCol = 1 To ParsingDefinitions.Count
                aryTempData(intRow, intCol - 1) = aryTokens(intCol)
                'Used to track the record Lengths to be used later in detail.
                If intRow < intStartIndex Then Continue For

                ' For every column except the last, width is the next Start minus this Start. A
                ' longer token moves the next Start to this Start plus the token length and shifts
                ' all later Starts by the same increase, and LineWidth grows by that increase too.
                ' The last column only raises LineWidth to its Start plus the token length.
                If intCol < ParsingDefinitions.Count Then
                    'Check to see if the Data is Smaller or bigger.
                    If ParsingDefinitions(intCol).Start - ParsingDefinitions(intCol - 1).Start < Len(aryTokens(intCol)) Then
                        'Increasing the Size of the Original Data Column
                        Dim intOriginalLength As Integer = ParsingDefinitions(intCol).Start - ParsingDefinitions(intCol - 1).Start
                        Dim intAddLength As Integer = 0

                        intAddLength = Len(aryTokens(intCol)) - intOriginalLength


                        ' Example: Starts 0, 2, 5 and a 4-character token in column 1 give an
                        ' increase of 2, so Start 2 becomes 4 and Start 5 becomes 7.
                        ParsingDefinitions(intCol).Start = Len(aryTokens(intCol)) + ParsingDefinitions(intCol - 1).Start
                        'Increment the start of the parsing definitions after to account for the increase in col length
                        For intAdjustParseDef As Integer = (intCol + 1) To ParsingDefinitions.Count - 1
                            ParsingDefinitions(intAdjustParseDef).Start += intAddLength
                        Next

                        'Used to track the record Lengths to be used later in detail.
                        LineWidth = LineWidth + intAddLength
                    End If
                Else
                    'Check for last column or Parsing Definition
                    If LineWidth < Len(aryTokens(intCol)) + ParsingDefinitions(ParsingDefinitions.Count - 1).Start Then
                        'Used to track the record Lengths to be used later in detail.
                        LineWidth = Len(aryTokens(intCol)) + ParsingDefinitions(ParsingDefinitions.Count - 1).Start
                    End If
                End If
            Next
        Next

        ' Second pass builds OutData. Each value is padded with spaces and cut to its column
        ' width, with the last column cut to LineWidth minus its Start, and the pieces are joined
        ' into one line.
        For intRow = 0 To mintTotalRecords
            Dim strLineData As String = ""
            Dim strColumnData As String = ""
            Dim intLENS As Integer

            For intColumn = 1 To ParsingDefinitions.Count
                ' Space(255) supplies the padding that Left then trims; 'c' in a 2-wide column
                ' becomes 'c '.
                strColumnData = aryTempData(intRow, intColumn - 1) & Space(255)
                If intColumn < ParsingDefinitions.Count Then
                    intLENS = ParsingDefinitions(intColumn).Start - ParsingDefinitions(intColumn - 1).Start
                    strColumnData = Left(strColumnData, intLENS)
                Else
                    intLENS = LineWidth - ParsingDefinitions(intColumn - 1).Start
                    strColumnData = Left(strColumnData, intLENS)
                End If

                strLineData = strLineData & strColumnData
            Next

            objArrayList.Add(strLineData)
        Next

        ' OutData gets mintTotalRecords + 1 lines, with the header line included when there is
        ' one.
        OutData = objArrayList.ToArray

        On Error Resume Next
        Exit Sub
Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Loads the chosen worksheet into RecordSet through Excel automation and infers a type and
    ''' maximum length for each column. Column names come from row 1 when field names are provided,
    ''' otherwise from the localized field label plus the column number; each name is legalized and
    ''' made unique against columns already added. Rows are read from GetStartRow to GetEndRow,
    ''' where zero-based index r maps to sheet row r + 1. The loop can be stopped by CancelLoad, the
    ''' run state or the break button.
    ''' </summary>
    Private Sub GetExcelData(Optional ByVal blnCreateDefns As Boolean = True, Optional ByVal blnRaiseEvents As Boolean = False, Optional ByVal blnCreateRecordSet As Boolean = True)
        On Error GoTo Err_
        Dim strFileName As String = String.Empty
        Dim strDrive As String = String.Empty
        Dim strPath As String = String.Empty
        Dim strFile As String = String.Empty
        Dim strDatabaseName As String = String.Empty


        Dim objApp As Excel.Application = Nothing
        Dim objWB As Excel.Workbook = Nothing
        Dim objUsedRange As Excel.Range = Nothing
        Dim lngTotalRecords As Integer = 0
        Dim lngCount As Integer = 0

        Dim strFieldName As String = String.Empty
        Dim enmDataType As genmFTDataTypes
        Dim strDataValue As String = String.Empty
        Dim objFieldDefinition As CFieldDefinition = Nothing
        Dim lngColumnLoopIndex As Integer = 0

        objWin32Helper.GetPathElements(mstrInputFile, strDrive, strPath, strFile)
        If DatabaseOutfile = "" Then
            DatabaseOutfile = objWin32Helper.FinishPath(strDrive, objWin32Helper.LegalizeFileName(strPath) & ".accdb")
            OutputDatabaseType = genmOutputDatabaseType.odtAccess
        End If

        ' Alerts, screen updates, the status bar and events are switched off while reading and
        ' switched back on at Exit_Here.
        objApp = New Excel.Application
        With objApp
            .DisplayAlerts = False
            .ScreenUpdating = False
            .DisplayStatusBar = False
            .EnableEvents = False
        End With

        objWB = objApp.Workbooks.Open(mstrInputFile, True)
        ' strSheetName must already name a sheet; unlike CalculateRecordCount, this reader does
        ' not default it.
        objUsedRange = CType(objWB.Worksheets(strSheetName), Excel.Worksheet).UsedRange

        ' Creation definitions are rebuilt only when blnCreateDefns is set. Otherwise the existing
        ' list must line up with the sheet's columns by index, because type inference below writes
        ' into it by column number.
        If blnCreateDefns Then
            mlstCreationDefinitions = New List(Of CFieldDefinition)
        End If

        mobjRecordSet = New DataTable
        For lngColumnLoopIndex = 1 To objUsedRange.Columns.Count
            If blnFieldNamesProvided Then
                strFieldName = objUsedRange.Cells(1, lngColumnLoopIndex).Value
                If String.IsNullOrWhiteSpace(strFieldName) Then
                    ' A blank header cell gets the localized field label and its column number; a
                    ' blank third cell becomes the label followed by ' 3'.
                    strFieldName = mobjLanguage.Lang("IMPORTTEMPLATE_FIELD") & " " & _
                        lngColumnLoopIndex.ToString
                Else
                    If Not LegalizeACCDBFieldNames(strFieldName) Then
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "LegalizeACCDBFieldNames(" & strFieldName & ") FAILED!",,, True)
                            End If
                        End If
                    End If
                End If
            Else
                strFieldName = mobjLanguage.Lang("IMPORTTEMPLATE_FIELD") & " " & _
                        lngColumnLoopIndex.ToString
            End If

            'Changed to avoid column names that already exist in the record set.
            If Not CorrectDuplicateFieldNames(strFieldName) Then
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "The field name '" & strFieldName & "' failed to be adjusted for duplicate names ",,, True)
                    End If
                End If
            End If
            ' A DataColumn created with only a name holds strings, so every cell value is
            ' converted to text when stored in RecordSet.
            mobjRecordSet.Columns.Add(New DataColumn(strFieldName))
            If blnCreateDefns Then
                'Default Length
                objFieldDefinition = New CFieldDefinition
                With objFieldDefinition
                    .Length = 0
                    .Name = strFieldName
                    .Type = genmFTDataTypes.ftdUndefined
                    .Enabled = True
                End With
                mlstCreationDefinitions.Add(objFieldDefinition)
            End If
        Next

        ' When a loaded template has more creation definitions than the sheet has columns, the
        ' extra definitions still get RecordSet columns, named from the definitions, so indexes
        ' keep lining up.
        If mlstCreationDefinitions.Count > mobjRecordSet.Columns.Count Then
            For lngColumnLoopIndex = mobjRecordSet.Columns.Count To mlstCreationDefinitions.Count - 1
                If blnFieldNamesProvided Then
                    'Change to read the fieldname from the creationdefinition rather,
                    'than the cell in the excel file.
                    strFieldName = mlstCreationDefinitions(lngColumnLoopIndex).Name
                    If String.IsNullOrWhiteSpace(strFieldName) Then
                        strFieldName = mobjLanguage.Lang("IMPORTTEMPLATE_FIELD") & " " & _
                            lngColumnLoopIndex.ToString
                    Else
                        If Not LegalizeACCDBFieldNames(strFieldName) Then
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn Then
                                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "LegalizeACCDBFieldNames(" & strFieldName & ") FAILED!",,, True)
                                End If
                            End If
                        End If
                    End If
                Else
                    strFieldName = mobjLanguage.Lang("IMPORTTEMPLATE_FIELD") & " " & _
                            lngColumnLoopIndex.ToString
                End If

                'Changed to avoid column names that already exist in the record set.
                If Not CorrectDuplicateFieldNames(strFieldName) Then
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "The field name '" & strFieldName & "' failed to be adjusted for duplicate names ",,, True)
                        End If
                    End If
                End If
                mobjRecordSet.Columns.Add(New DataColumn(strFieldName))
            Next
        End If

        If blnCreateRecordSet Then
            ' Worked example: 11 used rows with a header and first/last settings give
            ' mintTotalRecords 10, start 1 and end GetEndRow(11) = 10, so sheet rows 2 to 11 are
            ' read. lngTotalRecords is 9, and the status shows 'of 10'.
            mintTotalRecords = objUsedRange.Rows.Count - 1
            lngTotalRecords = GetEndRow(mintTotalRecords + 1) - GetStartRow()
            Dim drDataRow As DataRow
            Dim lngStartRow As Integer = GetStartRow()
            Dim lngEndRow As Integer = GetEndRow(mintTotalRecords + 1)

            For lngRowIndex As Integer = lngStartRow To lngEndRow
                drDataRow = mobjRecordSet.NewRow()
                lngCount += 1

                For lngColumnLoopIndex = 1 To mobjRecordSet.Columns.Count
                    ' Excel cells are 1-based, hence row lngRowIndex + 1 and a column loop that
                    ' starts at 1.
                    drDataRow(lngColumnLoopIndex - 1) = objUsedRange.Cells(lngRowIndex + 1, lngColumnLoopIndex).Value
                Next

                mobjRecordSet.Rows.Add(drDataRow)
                For intColumn As Integer = 0 To mobjRecordSet.Columns.Count - 1
                    ' Length tracks the longest text seen in the column so far, measured on the
                    ' value as stored in the row.
                    With mlstCreationDefinitions(intColumn)
                        'Set the Field Length based on the Largest Found Value
                        .Length = Math.Max(drDataRow(intColumn).ToString.Length, .Length)

                        'Set Field Types for creation defns
                        Dim objValue As Object = (objUsedRange.Cells(lngRowIndex + 1, intColumn + 1))

                        ' The cell's number format gives the first guess (see GetExcelType), which
                        ' the cell's value then confirms or overrides below.
                        enmDataType = GetExcelType(objValue.NumberFormat.ToString)
                        strDataValue = objUsedRange.Cells(lngRowIndex + 1, intColumn + 1).Value
                        If strDataValue Is Nothing Then
                            strDataValue = String.Empty
                        End If

                        objValue = Nothing

                        ' Once a column is Text it stays Text; date-like values are written back
                        ' into the new row as the string held in strDataValue.
                        If .Type = genmFTDataTypes.ftdText Then

                            If IsDate(strDataValue) Then
                                mobjRecordSet.Rows(mobjRecordSet.Rows.Count - 1).Item(intColumn) = strDataValue
                            End If

                        Else
                            ' Format guesses are checked against the value. Text-formatted TRUE or
                            ' FALSE becomes Boolean. A number format with a non-numeric value
                            ' becomes Text. A date format becomes Text unless the value is a date
                            ' or starts with '/'. A boolean format with anything other than TRUE,
                            ' FALSE or blank becomes Text.
                            If enmDataType = genmFTDataTypes.ftdText Then
                                If (strDataValue.ToUpper = "FALSE") OrElse (strDataValue.ToUpper = "TRUE") Then
                                    enmDataType = genmFTDataTypes.ftdBoolean
                                End If
                            ElseIf enmDataType = genmFTDataTypes.ftdNumeric OrElse enmDataType = genmFTDataTypes.ftdNumber Then
                                If Not IsNumeric(strDataValue) Then
                                    enmDataType = genmFTDataTypes.ftdText
                                End If
                            ElseIf enmDataType = genmFTDataTypes.ftdDate Then
                                If IsDate(strDataValue) Then
                                    mobjRecordSet.Rows(mobjRecordSet.Rows.Count - 1).Item(intColumn) = strDataValue
                                End If
                                ' A leading '/' keeps a date-formatted value as Date even though
                                ' IsDate rejects it.
                                If IsDate(strDataValue) = False And Left(strDataValue.Trim, 1) <> "/" Then
                                    enmDataType = genmFTDataTypes.ftdText
                                End If
                            ElseIf enmDataType = genmFTDataTypes.ftdBoolean Then
                                If strDataValue.ToUpper <> "TRUE" AndAlso strDataValue.ToUpper <> "FALSE" AndAlso _
                                Not strDataValue.Trim = "" Then
                                    enmDataType = genmFTDataTypes.ftdText
                                End If
                            End If

                            ' The first decided type is kept. A later disagreeing cell makes the
                            ' column Text unless AllowExcelTypeChange accepts
                            ' CurrentActionVersion, in which case the first type stays. Example:
                            ' Number and then Date with an empty version gives Text.
                            If .Type = genmFTDataTypes.ftdUndefined Then
                                .Type = enmDataType
                            ElseIf .Type <> enmDataType Then
                                If Not AllowExcelTypeChange(mstrCurrentActionVersion) Then
                                    .Type = genmFTDataTypes.ftdText
                                End If
                            End If
                        End If
                    End With
                Next
                If Not mobjRunSettings Is Nothing Then
                    ' Without a language engine, the diagnostics object's engine is borrowed, so
                    ' mobjDiag must be set in that case.
                    If mobjLanguage Is Nothing Then
                        mobjLanguage = mobjDiag.LanguageEngine
                    End If
                    ' Status text shows the 1-based row count against lngTotalRecords + 1, the
                    ' size of the window being read.
                    mobjRunSettings.UpdateExecutionStatus(mobjLanguage.Lang("IMPORTTEMPLATE_PREPARINGRECORD") & ": " & lngCount.ToString & " " & mobjLanguage.Lang("IMPORTTEMPLATE_OF") & " " & CStr(lngTotalRecords + 1))
                End If
                If blnRaiseEvents Then
                    RaiseEvent UpdateRecordsReady(lngTotalRecords + 1, lngCount)
                End If
                ' Cancelling jumps past the InputDatabaseType assignment and leaves RecordSet as
                ' Nothing.
                If Me.mblnCancelLoad = True Then
                    mobjRecordSet.Clear()
                    mobjRecordSet = Nothing
                    GoTo Exit_Here
                End If
                If Not mobjRunSettings Is Nothing Then
                    ' DoEvents lets pending UI messages run, so the run state and the break button
                    ' can change mid-load. AndAlso binds tighter than OrElse: loading stops when
                    ' the state is neither run nor import-pause, or when break was clicked.
                    Application.DoEvents()
                    If mobjRunSettings.RunState <> genmRunState.rsRun AndAlso mobjRunSettings.RunState <> genmRunState.rsImportPause _
                    OrElse mobjRunSettings.BreakButtonClicked = True Then
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "ABORT: Excel Record Processing Halted by User",,, True, genmTraceLineColor.tlcError)
                            End If
                        End If
                        GoTo Exit_Here
                    End If
                End If
            Next
        End If

        ' Reached only after a full pass, or when blnCreateRecordSet is False; the cancel and
        ' abort paths skip it.
        InputDatabaseType = genmDataSourceType.dstEXL

Exit_Here:
        On Error Resume Next

        ' Cleanup runs on every exit path, and On Error Resume Next keeps one failing step from
        ' skipping the rest.
        objFieldDefinition = Nothing
        If Not objWB Is Nothing Then
            objWB.Close()
        End If
        If Not objApp Is Nothing Then
            With objApp
                .DisplayAlerts = True
                .ScreenUpdating = True
                .DisplayStatusBar = True
                .EnableEvents = True
            End With
            objApp = Nothing
        End If

        ' Status is reset to ready on every exit, which needs a language engine at that point.
        If Not mobjRunSettings Is Nothing Then
            mobjRunSettings.UpdateExecutionStatus(mobjLanguage.Lang("INFOPANEL_STATUS_READY"))
        End If
        Exit Sub
Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Maps an Excel NumberFormat string to a field type by its first meaningful character. General
    ''' (any case) and @ give Text. A leading [$...] block is dropped up to the first ']'. Then #,
    ''' 0, _ or $ give Number, and D, M, H or [ give Date; anything else stays Text. Examples:
    ''' '0.00' gives Number, '[$abc]mmm' becomes 'mmm' and gives Date, '[h]:mm' gives Date, and
    ''' 'yyyy-mm-dd' gives Text.
    ''' </summary>
    Public Function GetExcelType(ByVal strType As String) As genmFTDataTypes
        Dim strCleanType As String = String.Empty
        On Error GoTo Err_
        GetExcelType = genmFTDataTypes.ftdText

        Select Case strType.ToUpper()
            Case "GENERAL"
                Exit Function
            Case Else
                If Not strType = "@" Then
                    If strType.Length > 1 Then
                        strCleanType = strType.Trim.Substring(0, 2).ToUpper()

                        ' Only the first two characters after trimming decide whether a [$...]
                        ' block is stripped. The rest after the first ']' is taken untrimmed and
                        ' trimmed just below, and a one-character format is used as it is.
                        If strCleanType = "[$" Then ' See if we enter here first.
                            strCleanType = Right(strType, strType.Length - InStr(1, strType, "]"))
                        End If
                    Else
                        strCleanType = strType
                    End If

                    strCleanType = Left(strCleanType.Trim, 1).ToUpper

                    Select Case strCleanType
                        Case "#", "0", "_", "$"
                            GetExcelType = genmFTDataTypes.ftdNumber
                        Case "D", "M", "H", "[" ' enter here first with [, http://www.wikihow.com/Format-Date-Field-in-Excel
                            GetExcelType = genmFTDataTypes.ftdDate
                    End Select
                End If
        End Select
        Exit Function
Err_:
        Dim lngErrNo As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNo, strErrDesc)
        Resume Next
    End Function
    ''' <summary>
    ''' Reads a fixed-width file in one go, decoding it with the encoding GetEncoding detects, keeps
    ''' the lines in RawData and sets LineWidth to the longest data line. A header line, when
    ''' present, is legalized in place but does not count toward the width, so a header longer than
    ''' the data is cut in OutData. On error this sub logs and leaves without resuming.
    ''' </summary>
    Private Sub GetSDFData(ByVal blnCreateParseDefns As Boolean)
        On Error GoTo Err_
        Dim intFNum As Integer
        Dim strRecord As String
        Dim intLineCount As Integer
        Dim arrayData() As String = Nothing
        Dim intMaxRecordLength As Integer = 0
        Dim strDrive As String = String.Empty
        Dim strPath As String = String.Empty
        Dim strFile As String = String.Empty
        Dim strDatabaseName As String

        objWin32Helper.GetPathElements(mstrInputFile, strDrive, strPath, strFile)
        If DatabaseOutfile = "" Then
            DatabaseOutfile = objWin32Helper.FinishPath(strDrive, objWin32Helper.LegalizeFileName(strPath) & ".accdb")
            OutputDatabaseType = genmOutputDatabaseType.odtAccess
        End If

        Dim arrayAllFileData() As String
        ' ReadAllLines splits the text into lines and decodes it with the detected encoding.
        arrayAllFileData = System.IO.File.ReadAllLines(mstrInputFile, GetEncoding(mstrInputFile))
        intLineCount = -1
        intMaxRecordLength = 0

        For Each strRecord In arrayAllFileData
            intLineCount = intLineCount + 1
            ReDim Preserve arrayData(intLineCount)

            If Len(strRecord) > intMaxRecordLength Then
                ' At index 0 the maximum is still 0, so any non-empty header enters this branch
                ' and is legalized rather than measured.
                If FieldNamesProvided Then
                    If intLineCount > 0 Then
                        intMaxRecordLength = Len(strRecord)
                    Else
                        'Legalize field names here if on header record
                        If Not LegalizeACCDBFieldNamesForSDF(strRecord) Then
                            'Make a note that couldn't legalize the fieldnames to the trace.
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn Then
                                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Failed to Legalize the field names for the current record -> [" & strRecord & "]",,, False)
                                End If
                            End If
                        End If
                    End If
                Else
                    intMaxRecordLength = Len(strRecord)
                End If
            End If
            arrayData(intLineCount) = strRecord
        Next

        mintTotalRecords = intLineCount
        RawData = arrayData
        ' LineWidth drives both the header scan and the line padding in CreateSDFFieldDefinitions.
        LineWidth = intMaxRecordLength
        ' InputDatabaseType is not changed here; GetData reaches this reader only when it is
        ' already dstSDF.
        CreateSDFFieldDefinitions(arrayData, blnCreateParseDefns)


        On Error Resume Next
        Exit Sub


Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
    End Sub

    ''' <summary>
    ''' Picks a text encoding from the file's leading bytes, defaulting to ASCII. Each check
    ''' compares the first two or three bytes with one byte-order mark, and a later match overrides
    ''' an earlier one. The whole file is read to get those bytes, so GetSDFData reads the file
    ''' twice in total.
    ''' </summary>
    Public Function GetEncoding(ByVal strFileName As String) As System.Text.Encoding
        Dim aryBytes() As Byte = Nothing
        Dim objDefaultEncoding As Text.Encoding

        objDefaultEncoding = System.Text.Encoding.ASCII
        GetEncoding = System.Text.Encoding.ASCII

        On Error GoTo Err_
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(Reflection.MethodBase.GetCurrentMethod())
            End If
        End If

        aryBytes = System.IO.File.ReadAllBytes(strFileName)

        If aryBytes(0) = 43 AndAlso aryBytes(1) = 47 AndAlso aryBytes(2) = 118 Then
            objDefaultEncoding = System.Text.Encoding.UTF7
        End If

        If aryBytes(0) = 239 AndAlso aryBytes(1) = 187 AndAlso aryBytes(2) = 191 Then
            objDefaultEncoding = System.Text.Encoding.UTF8
        End If

        If aryBytes(0) = 255 AndAlso aryBytes(1) = 254 Then
            objDefaultEncoding = System.Text.Encoding.Unicode
        End If

        If aryBytes(0) = 254 AndAlso aryBytes(1) = 255 Then
            objDefaultEncoding = System.Text.Encoding.BigEndianUnicode
        End If

        If aryBytes(0) = 0 AndAlso aryBytes(1) = 0 AndAlso aryBytes(2) = 255 Then ' UTF-32 requires a byte order mark
            objDefaultEncoding = System.Text.Encoding.UTF32
        End If

        GetEncoding = objDefaultEncoding
        On Error Resume Next
        If mobjDiag Is Nothing Then
            Exit Function
        Else
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "File " & strFileName.ToString & " has an encoding of ->" & objDefaultEncoding.ToString)
                mobjDiag.AddTraceExit(Reflection.MethodBase.GetCurrentMethod())
            End If
        End If
        Exit Function
Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
            End If
        End If

        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Builds OutData from fixed-width lines. When field names are provided and blnCreateParseDefns
    ''' is set, it also derives column Starts from the header: each non-space header character that
    ''' follows one or more spaces starts a new column at its zero-based position, so 'ID  NAME
    ''' CITY' gives Starts 0, 4 and 9. Without a header the existing parsing definitions are left
    ''' alone.
    ''' </summary>
    Public Sub CreateSDFFieldDefinitions(ByVal aryFileDataStrings() As String, Optional ByVal blnCreateParseDefns As Boolean = True)
        On Error GoTo Err_
        Dim intIndex As Integer
        Dim strCharacter As String
        Dim blnLastCharWasSpace As Boolean = True
        Dim blnLastCharWasData As Boolean = False
        Dim objParsingDefinition As CParsingDefinition = Nothing
        Dim objArrayList As List(Of String)
        Dim intWidth As Integer = LineWidth

        If FieldNamesProvided Then
            If blnCreateParseDefns Then
                ResetParsingDefinitions()
                For intIndex = 1 To intWidth
                    strCharacter = Mid(aryFileDataStrings(0), intIndex, 1)
                    ' A new column starts only after at least one space has been seen since the
                    ' last start. The scan stops at LineWidth, so header text beyond the longest
                    ' data line is ignored.
                    If strCharacter <> " " Then
                        If blnLastCharWasData AndAlso blnLastCharWasSpace = True Then
                            'New Field Start.
                            objParsingDefinition = New CParsingDefinition
                            With objParsingDefinition
                                ' Mid is 1-based, so the zero-based Start is intIndex - 1.
                                .Start = intIndex - 1
                                .Enabled = True
                            End With
                            ParsingDefinitions.Add(objParsingDefinition)
                            blnLastCharWasSpace = True
                            blnLastCharWasData = False
                        Else
                            'Continuing Field
                            If Not blnLastCharWasSpace Then
                                blnLastCharWasSpace = True
                                blnLastCharWasData = False
                            End If
                        End If
                    Else
                        'Space Character
                        If Not blnLastCharWasData Then
                            blnLastCharWasData = True
                        End If
                    End If
                Next
            End If

            'Used to track the record Lengths to be used later in detail.
            objArrayList = New List(Of String)
            ' Lines shorter than LineWidth are padded with spaces up to it; longer ones are kept
            ' whole. Indexes past the end of the array are skipped.
            For intRow = 0 To Me.mintTotalRecords
                If intRow <= UBound(aryFileDataStrings) Then
                    If Len(aryFileDataStrings(intRow)) < intWidth Then
                        ' Space(1024) followed by Mid to intWidth pads a short line: 'AB' with
                        ' width 5 becomes 'AB   '.
                        objArrayList.Add(Mid(aryFileDataStrings(intRow) & Space(1024), 1, intWidth))
                    Else
                        objArrayList.Add(aryFileDataStrings(intRow))
                    End If
                End If
            Next

        Else
            ' Without a header, every line from index 0 is padded the same way.
            objArrayList = New List(Of String)
            'Used to track the record Lengths to be used later in detail.
            For intRow = 0 To Me.mintTotalRecords
                If Len(aryFileDataStrings(intRow)) < intWidth Then
                    objArrayList.Add(Mid(aryFileDataStrings(intRow) & Space(1024), 1, intWidth))
                Else
                    objArrayList.Add(aryFileDataStrings(intRow))
                End If
            Next
        End If

        OutData = objArrayList.ToArray

        On Error Resume Next
        Exit Sub


Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub


    ''' <summary>
    ''' Returns the zero-based index of the first row to import. odrFirst gives 0, odrSpecified
    ''' gives the 1-based value minus one, and text that is not an integer gives 0; a header then
    ''' adds one. Example: specified '5' with a header gives 5, the fifth data row when the header
    ''' sits at index 0.
    ''' </summary>
    Public Function GetStartRow() As Integer
        Dim lngStartRow As Integer = 0
        Dim intRowCount As Integer = 0

        Select Case StartRowType
            Case genmOpenDataStartAt.odrFirst
                lngStartRow = 0
            Case genmOpenDataStartAt.odrSpecified
                ' TryParse with Nothing only tests the text; the value is then converted again
                ' with CInt.
                If Integer.TryParse(StartRowValue, Nothing) Then
                    lngStartRow = CInt(StartRowValue) - 1 'Limits are 1 or greater
                Else
                    lngStartRow = 0
                End If
        End Select

        If FieldNamesProvided Then
            lngStartRow = lngStartRow + 1
        End If

        On Error Resume Next
        Return lngStartRow
        Exit Function
Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next

    End Function

    ''' <summary>
    ''' Returns the zero-based index of the last row to import, measured against intRowCount or,
    ''' when that is -1, the current RecordSet row count (0 if RecordSet is Nothing). odeLast gives
    ''' count - 1, odeSpecified the 1-based value minus one, and odeLastMinus count - 1 - value;
    ''' unparsable values give 0. Example: 100 rows with odeLastMinus '3' give 96. Unlike
    ''' GetStartRow, no header adjustment is made.
    ''' </summary>
    Public Function GetEndRow(Optional ByVal intRowCount As Integer = -1) As Integer
        On Error GoTo Err_
        Dim lngEndRow As Integer = 0
        Dim lngRowCount As Integer = 0

        If intRowCount <> -1 Then
            lngRowCount = intRowCount
        Else
            If Not mobjRecordSet Is Nothing Then
                lngRowCount = mobjRecordSet.Rows.Count
            End If
        End If

        Select Case EndRowType
            Case genmOpenDataStopAt.odeLast
                lngEndRow = lngRowCount - 1
            Case genmOpenDataStopAt.odeSpecified
                If Integer.TryParse(EndRowValue, Nothing) Then
                    lngEndRow = CInt(EndRowValue) - 1 'Limits are 1 or greater
                Else
                    lngEndRow = 0
                End If
            Case genmOpenDataStopAt.odeLastMinus
                'Safeguard for invalid values and decimal cases
                If Integer.TryParse(EndRowValue, Nothing) Then
                    lngEndRow = lngRowCount - 1 - CInt(EndRowValue)
                Else
                    lngEndRow = 0
                End If
        End Select

        On Error Resume Next
        Return lngEndRow
        Exit Function
Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Loads an XML file into a DataSet and copies the table named strXMLTable into RecordSet as
    ''' strings, inferring a type and maximum length per column. Column names come from the XML
    ''' columns, legalized and made unique, with 'Field n' for blank names. FieldNamesProvided is
    ''' not used for names but still makes GetStartRow skip the first row. Type inference runs
    ''' GetXMLType on the uppercased value, and any disagreement between rows makes the column Text.
    ''' </summary>
    Private Sub GetXMLData(Optional ByVal blnCreateDefns As Boolean = True, Optional ByVal blnRaiseEvents As Boolean = False, Optional ByVal blnCreateRecordSet As Boolean = True)
        Dim strFileName As String = String.Empty
        Dim strDrive As String = String.Empty
        Dim strPath As String = String.Empty
        Dim strFile As String = String.Empty
        Dim strDatabaseName As String = String.Empty
        Dim objReader As System.Xml.XmlReader
        Dim objDataTable As DataTable
        Dim objDataSet As DataSet

        Dim lngTotalRecords As Integer = 0
        Dim lngCount As Integer = 0
        Dim strFieldName As String = String.Empty
        Dim lngColumnLoopIndex As Integer = 0
        Dim strOutputFileExt As String

        On Error GoTo Err_

        ' Same default output rule as the text and Excel readers.
        objWin32Helper.GetPathElements(mstrInputFile, strDrive, strPath, strFile)
        If DatabaseOutfile = "" Then
            DatabaseOutfile = objWin32Helper.FinishPath(strDrive, objWin32Helper.LegalizeFileName(strPath) & ".accdb")
            OutputDatabaseType = genmOutputDatabaseType.odtAccess
        End If

        ' The reader uses default settings, and ReadXml infers tables and columns from the
        ' document itself.
        objReader = System.Xml.XmlReader.Create(mstrInputFile, New System.Xml.XmlReaderSettings)
        objDataSet = New DataSet
        objDataSet.ReadXml(objReader)
        objDataTable = Nothing
        For Each objDataTable In objDataSet.Tables
            If objDataTable.TableName = strXMLTable Then
                Exit For
            End If
        Next

        ' When no table ends up in objDataTable, the sub goes straight to cleanup, and RecordSet
        ' and the definitions stay as they were.
        If objDataTable Is Nothing Then
            GoTo Exit_Here
        End If

        If blnCreateDefns Then
            mlstCreationDefinitions = New List(Of CFieldDefinition)
        End If

        mobjRecordSet = New DataTable
        For lngColumnLoopIndex = 0 To objDataTable.Columns.Count - 1
            strFieldName = objDataTable.Columns(lngColumnLoopIndex).ColumnName
            If String.IsNullOrWhiteSpace(strFieldName) Then
                ' Str adds a leading space for positive numbers, which Trim$ removes, so column 0
                ' becomes 'Field 1'. This label is fixed text, not the localized one used for
                ' Excel.
                strFieldName = "Field " & Trim$(Str(lngColumnLoopIndex + 1))
            Else
                If Not LegalizeACCDBFieldNames(strFieldName) Then
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "LegalizeACCDBFieldNames(" & strFieldName & ") FAILED!",,, True)
                        End If
                    End If
                End If
            End If

            'Changed to avoid column names that already exist in the record set.
            If Not CorrectDuplicateFieldNames(strFieldName) Then
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "The field name '" & strFieldName & "' failed to be adjusted for duplicate names ",,, True)
                    End If
                End If
            End If
            mobjRecordSet.Columns.Add(New DataColumn(strFieldName))

            If blnCreateDefns Then
                'Default Length
                Dim objFieldDefinition As New CFieldDefinition
                With objFieldDefinition
                    .Length = 0
                    .Name = strFieldName
                    .Type = genmFTDataTypes.ftdUndefined
                    .Enabled = True
                End With
                mlstCreationDefinitions.Add(objFieldDefinition)
            End If
        Next
        ' Extra creation definitions from a template again get their own RecordSet columns, named
        ' from the definitions.
        If mlstCreationDefinitions.Count > mobjRecordSet.Columns.Count Then
            For lngColumnLoopIndex = mobjRecordSet.Columns.Count To mlstCreationDefinitions.Count - 1
                strFieldName = mlstCreationDefinitions(lngColumnLoopIndex).Name
                If String.IsNullOrWhiteSpace(strFieldName) Then
                    strFieldName = "Field " & Trim$(Str(lngColumnLoopIndex + 1))
                Else
                    If Not LegalizeACCDBFieldNames(strFieldName) Then
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "LegalizeACCDBFieldNames(" & strFieldName & ") FAILED!",,, True)
                            End If
                        End If
                    End If
                End If
                'Changed to avoid column names that already exist in the record set.
                If Not CorrectDuplicateFieldNames(strFieldName) Then
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "The field name '" & strFieldName & "' failed to be adjusted for duplicate names ",,, True)
                        End If
                    End If
                End If
                mobjRecordSet.Columns.Add(New DataColumn(strFieldName))
            Next
        End If

        If blnCreateRecordSet Then
            ' Same row window as the Excel reader, but lngRowIndex indexes the DataTable directly,
            ' with no + 1.
            mintTotalRecords = objDataTable.Rows.Count - 1
            lngTotalRecords = GetEndRow(mintTotalRecords + 1) - GetStartRow()
            Dim drDataRow As DataRow
            Dim lngStartRow As Integer = GetStartRow()
            Dim lngEndRow As Integer = GetEndRow(mintTotalRecords + 1)



            For lngRowIndex As Integer = lngStartRow To lngEndRow
                drDataRow = mobjRecordSet.NewRow()
                lngCount += 1
                For lngColumnLoopIndex = 0 To mobjRecordSet.Columns.Count - 1
                    ' Every value is stored as its ToString form.
                    drDataRow(lngColumnLoopIndex) = objDataTable.Rows(lngRowIndex)(lngColumnLoopIndex).ToString
                Next

                mobjRecordSet.Rows.Add(drDataRow)

                For lngColumnLoopIndex = 0 To mobjRecordSet.Columns.Count - 1
                    With mlstCreationDefinitions(lngColumnLoopIndex)
                        .Length = Math.Max(drDataRow(lngColumnLoopIndex).ToString.Length, .Length)
                        ' Text is final. Otherwise the first result is kept and any later
                        ' different result turns the column to Text: values 12, 7 and ABC give
                        ' Number, Number and then Text.
                        If .Type <> genmFTDataTypes.ftdText Then
                            Dim enmXMLDataType As genmFTDataTypes
                            Dim strXMLFieldValue As String = objDataTable.Rows(lngRowIndex)(lngColumnLoopIndex).ToString.ToUpper
                            enmXMLDataType = GetXMLType(strXMLFieldValue)
                            If .Type = genmFTDataTypes.ftdUndefined Then
                                .Type = enmXMLDataType
                            Else
                                If .Type <> enmXMLDataType Then
                                    .Type = genmFTDataTypes.ftdText
                                End If
                            End If
                        End If
                    End With
                Next
                ' Unlike the Excel reader, this one does not borrow a language engine from
                ' mobjDiag when none is set.
                If Not mobjRunSettings Is Nothing Then
                    mobjRunSettings.UpdateExecutionStatus(mobjLanguage.Lang("IMPORTTEMPLATE_PREPARINGRECORD") & ": " & lngCount.ToString & " " & mobjLanguage.Lang("IMPORTTEMPLATE_OF") & " " & CStr(lngTotalRecords + 1))
                End If

                If blnRaiseEvents Then
                    RaiseEvent UpdateRecordsReady(lngTotalRecords + 1, lngCount)
                End If

                If Me.mblnCancelLoad = True Then
                    mobjRecordSet.Clear()
                    mobjRecordSet = Nothing
                    GoTo Exit_Here
                End If
                If Not mobjRunSettings Is Nothing Then
                    Application.DoEvents()
                    If mobjRunSettings.RunState <> genmRunState.rsRun AndAlso mobjRunSettings.RunState <> genmRunState.rsImportPause _
                        OrElse mobjRunSettings.BreakButtonClicked = True Then
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "ABORT: Excel Record Processing Halted by User",,, True, genmTraceLineColor.tlcError)
                            End If
                        End If
                        GoTo Exit_Here
                    End If
                End If
            Next
        End If
        ' Set only after a full pass; the cancel and abort jumps skip it.
        InputDatabaseType = genmDataSourceType.dstXML

        'Clean up
Exit_Here:
        On Error Resume Next
        objReader.Close()
        objReader = Nothing
        objDataSet = Nothing
        objDataTable = Nothing
        If Not mobjRunSettings Is Nothing Then
            mobjRunSettings.UpdateExecutionStatus(mobjLanguage.Lang("INFOPANEL_STATUS_READY"))
        End If
        Exit Sub
Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Expects an uppercased value. Checks run in this order: Boolean (exactly TRUE or FALSE),
    ''' number, date, then length, where text over 255 characters is Memo and everything else is
    ''' Text. An empty string fails every test and gives Text, and '1' gives Number rather than
    ''' Boolean.
    ''' </summary>
    Public Function GetXMLType(ByVal strValue As String) As genmFTDataTypes
        On Error GoTo Err_
        Dim enmDataType As genmFTDataTypes

        enmDataType = genmFTDataTypes.ftdText
        If strValue = "TRUE" OrElse strValue = "FALSE" Then
            enmDataType = genmFTDataTypes.ftdBoolean
        ElseIf IsNumeric(strValue) Then
            enmDataType = genmFTDataTypes.ftdNumber
        ElseIf IsDate(strValue) Then
            enmDataType = genmFTDataTypes.ftdDate
        Else
            If strValue.Length > 255 Then
                enmDataType = genmFTDataTypes.ftdMemo
            End If
        End If
        Return enmDataType
        Exit Function
Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Opens the ADO connection GetData uses for SQL sources. Any open connection is closed first
    ''' and a new one is created. The connection string is then built by CDataImportDBServices from
    ''' the server, authentication, user, password, port and connect-timeout settings, with
    ''' InputDatabaseType passed along and an empty database argument. Errors are logged and
    ''' execution resumes, so a failed open leaves a connection that is not open.
    ''' </summary>
    Public Sub InitializeSQLConnection()
        On Error GoTo Err_
        mobjDataImportFromDB = New CDataImportDBServices(mobjSessionSettings.DLLChecker)
        If Not mobjDBConnection Is Nothing Then
            If mobjDBConnection.State <> ADODB.ObjectStateEnum.adStateClosed Then mobjDBConnection.Close()
        End If
        mobjDBConnection = New ADODB.Connection
        With mobjDataImportFromDB
            .ServerName = mstrSQLServerName
            .IsAuthenticationRequired = mblnSQLAuthenticationRequired
            .UserID = mstrSQLUserName
            .password = mstrSQLPassword
            .PortNo = mintSQLPort
            .Timeout = mintSQLTimeout
            .ConnectionString = .Create_ConnectionString(.ServerName, .IsAuthenticationRequired, _
                                                         InputDatabaseType, .UserID, .password, .PortNo, "", _
                                                         .Timeout)
            mobjDBConnection.Open(.ConnectionString)
        End With
        On Error GoTo 0
        Exit Sub
Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Slices fixed-width lines into a new RecordSet, with one string column per parsing
    ''' definition, enabled or not. The row settings are checked first: an unparsable start or end
    ''' value, a start below 0 or past the last line, an end past the last line or below 0, or an
    ''' end before the start each return False, with a message only when blnShowMessages is set.
    ''' RecordSet is replaced before these checks, so a failed call still leaves an empty table with
    ''' the columns.
    ''' </summary>
    Public Function ParseData(ByVal aryData() As String, Optional ByVal blnShowMessages As Boolean = False) As Boolean
        On Error GoTo Err_
        Dim intStartRowIndex As Integer = 0
        Dim intEndRowIndex As Integer = 0
        'Used to get the amount of the string to be parsed for the record.
        Dim objPDef As CParsingDefinition
        Dim intLineWidth As Integer

        Dim intValue As Integer = 0
        ParseData = False

        mobjRecordSet = New DataTable

        'Add the columns to the data set based on the number of parsing definitions.
        For intColIndex = 0 To ParsingDefinitions.Count - 1
            objPDef = ParsingDefinitions(intColIndex)
            ' Columns.Add() with no arguments gives default names (Column1, Column2, and so on),
            ' so these names do not come from the creation definitions.
            mobjRecordSet.Columns.Add()
        Next

        'Check for the start and end row values as valid.
        If StartRowType = genmOpenDataStartAt.odrSpecified Then
            If Integer.TryParse(StartRowValue, intValue) = False Then
                If blnShowMessages Then
                    MsgBox(mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_INVALIDSTARTROW"), MsgBoxStyle.Exclamation, mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                End If
                Exit Function
            End If
        End If

        ' odeSpecified and odeLastMinus need an integer EndRowValue; odeLast needs none.
        If EndRowType = genmOpenDataStopAt.odeSpecified OrElse EndRowType = genmOpenDataStopAt.odeLastMinus Then
            If Integer.TryParse(EndRowValue, intValue) = False Then
                If blnShowMessages Then
                    MsgBox(mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_INVALIDENDROW"), MsgBoxStyle.Exclamation, mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                End If
                Exit Function
            End If
        End If

        intStartRowIndex = Me.GetStartRow
        intEndRowIndex = Me.GetEndRow(aryData.Count)

        'Added checks for validity.
        If intStartRowIndex < 0 Then 'Can't have a starting row less than 0.
            If blnShowMessages Then
                MsgBox(mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_STARTROWTOOSMALL"), MsgBoxStyle.Exclamation, mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
            End If

            'Can't have a starting row greater than the amount of total records available.
        ElseIf intStartRowIndex >= aryData.Count Then
            If blnShowMessages Then
                MsgBox(mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_STARTROWTOOLARGE"), MsgBoxStyle.Exclamation, mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
            End If

            'Can't have an end row after the total amount of records.
        ElseIf intEndRowIndex >= aryData.Count Then
            If blnShowMessages Then
                MsgBox(mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_ENDROWTOOLARGE"), MsgBoxStyle.Exclamation, mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
            End If

            'Cant have an end row less than 0.
        ElseIf intEndRowIndex < 0 Then
            If blnShowMessages Then
                MsgBox(mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_ENDROWTOOSMALL"), MsgBoxStyle.Exclamation, mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
            End If

            'Cant have an end row less than the starting row
        ElseIf intEndRowIndex < intStartRowIndex Then
            If blnShowMessages Then
                MsgBox(mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_ENDLESSTHANSTART"), MsgBoxStyle.Exclamation, mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
            End If

        Else 'We are good to go
            Dim strCurrentLine As String = String.Empty
            Dim drDataRow As DataRow
            Dim intLineLength As Integer = 0


            ' Only rows inside the window are added, so a RecordSet row index is the position
            ' within the window, not the line index.
            For intRowIndex = intStartRowIndex To intEndRowIndex
                strCurrentLine = aryData(intRowIndex)

                'Create up the new row in the parse table.
                drDataRow = mobjRecordSet.NewRow()

                'Build the columns from the Parse Definitions
                For intColIndex = 0 To mobjRecordSet.Columns.Count - 1
                    drDataRow(intColIndex) = ParseStringByParseDefnColIndex(strCurrentLine, intColIndex)
                Next

                mobjRecordSet.Rows.Add(drDataRow)
            Next
            ParseData = True
        End If

Exit_Here:
        On Error Resume Next
        Exit Function

Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Cuts one column out of a line and trims it. Width is the next definition's Start minus this
    ''' Start, or mintLineWidth minus Start for the last column, capped at what is left of the line.
    ''' Example: Starts 0, 4, 9, LineWidth 14 and the 13-character line 'ID  NAME CITY' give column
    ''' 2 a width of 5, capped to 4, and return 'CITY'. An index outside the list returns an empty
    ''' string.
    ''' </summary>
    Public Function ParseStringByParseDefnColIndex(ByVal strLine As String, ByVal intColIndex As Integer) As String
        On Error GoTo Err_
        Dim intColLoopIndex As Integer = 0
        'Used to get the amount of the string to be parsed for the record.

        ParseStringByParseDefnColIndex = "" 'Used to set the char size
        For Each colFldDefn In mlstParsingDefinitions
            If intColLoopIndex = intColIndex Then
                'Parse the info from the strline based on the start and size of the value
                Dim intColLength As Integer = -1

                If intColIndex < mlstParsingDefinitions.Count - 1 Then
                    intColLength = mlstParsingDefinitions(intColIndex + 1).Start - colFldDefn.Start
                Else 'Handle last record if this is the last segement
                    intColLength = Me.mintLineWidth - colFldDefn.Start
                End If

                ' A line shorter than the column's Start makes the length negative; Substring then
                ' raises, the error is logged, and the value stays empty.
                intColLength = Math.Min(intColLength, strLine.Count - colFldDefn.Start)

                ParseStringByParseDefnColIndex = strLine.Substring(colFldDefn.Start, intColLength).Trim


                Exit For
            End If
            intColLoopIndex = intColLoopIndex + 1
        Next

Exit_Here:
        On Error Resume Next
        Exit Function
Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Leaves a single enabled definition at Start 0, the state the constructor and fixed-width
    ''' header detection start from.
    ''' </summary>
    Public Sub ResetParsingDefinitions()
        On Error GoTo Err_
        Dim objSDFParsing As CParsingDefinition

        ParsingDefinitions.Clear()
        objSDFParsing = New CParsingDefinition
        With objSDFParsing
            .Start = 0
            .Enabled = True
        End With
        ParsingDefinitions.Add(objSDFParsing)
        On Error Resume Next
        Exit Sub


Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub


    ''' <summary>
    ''' Rebuilds creation definitions from the parsing definitions for CSV input; for any other
    ''' input type the list is left empty. Each length is the gap between consecutive Starts, and
    ''' the last one is LineWidth minus its Start, so Starts 0 and 4 with LineWidth 6 give lengths 4
    ''' and 2. Names come from strFieldNamesRow split by the delimiter when field names are
    ''' provided. Types and Enabled are copied from the parsing definition, and disabled ones are
    ''' typed Text.
    ''' </summary>
    Public Sub GenerateCreationDefinitions(Optional ByVal strFieldNamesRow As String = "")
        On Error GoTo Err_
        Dim intDelimIndex As Integer
        Dim enmDelim As genmOpenData_Delimiter
        Dim aryDelim() As String = Nothing
        Dim objCreationDefn As CFieldDefinition

        mlstCreationDefinitions = New List(Of CFieldDefinition)
        If InputDatabaseType = genmDataSourceType.dstCSV Then
            Dim objWin32Helper As New FOXWin32.CWin32Helper()
            Select Case Delimiter
                Case ","
                    enmDelim = genmOpenData_Delimiter.odlmComma
                Case "|"
                    enmDelim = genmOpenData_Delimiter.odlmPipe
                Case ";"
                    enmDelim = genmOpenData_Delimiter.odlmSemiColon
                Case " "
                    enmDelim = genmOpenData_Delimiter.odlmSpace
                Case vbTab
                    enmDelim = genmOpenData_Delimiter.odlmTab
                Case Else
                    enmDelim = genmOpenData_Delimiter.odlmOtherChar
            End Select
            objWin32Helper.DelimitedtoFixed(strFieldNamesRow, aryDelim, enmDelim, Delimiter)
        End If

        For intDefnLoop As Integer = 0 To ParsingDefinitions.Count - 1
            Dim objDefn As CParsingDefinition = ParsingDefinitions(intDefnLoop)
            If InputDatabaseType = genmDataSourceType.dstCSV Then
                Dim intDefnLength As Integer = -1


                If intDefnLoop < ParsingDefinitions.Count - 1 Then
                    intDefnLength = ParsingDefinitions(intDefnLoop + 1).Start - objDefn.Start
                Else
                    intDefnLength = mintLineWidth - objDefn.Start
                End If

                objCreationDefn = New CFieldDefinition

                With objCreationDefn
                    .Length = intDefnLength

                    If FieldNamesProvided Then
                        Select Case InputDatabaseType
                            Case genmDataSourceType.dstCSV
                                ' Tokens start at index 1, as in CreateCSVFieldDefinitions, hence
                                ' intDefnLoop + 1.
                                .Name = aryDelim(intDefnLoop + 1)
                            Case genmDataSourceType.dstSDF
                                If objDefn.Start + intDefnLength > strFieldNamesRow.Length Then
                                    intDefnLength = strFieldNamesRow.Length - objDefn.Start
                                End If
                                .Name = strFieldNamesRow.Substring(objDefn.Start, intDefnLength)
                        End Select
                    Else
                        ' Without header names, fields are numbered by their position in the new
                        ' list: the uppercased label followed by 1, 2, 3 and so on.
                        .Name = mobjLanguage.Lang("IMPORTTEMPLATE_FIELD").ToUpper & CStr(mlstCreationDefinitions.Count + 1)
                    End If

                    If objDefn.Enabled Then
                        .Type = objDefn.Type
                    Else
                        .Type = genmFTDataTypes.ftdText
                    End If

                End With

                If InputDatabaseType = genmDataSourceType.dstCSV Then
                    objCreationDefn.Enabled = objDefn.Enabled
                Else
                    objCreationDefn.Enabled = True
                End If

                mlstCreationDefinitions.Add(objCreationDefn)
            End If
        Next


        On Error Resume Next
        Exit Sub
Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Imports a MySQL table or query into RecordSet and creation definitions. Table modes read
    ''' column names and types from INFORMATION_SCHEMA.COLUMNS. Query mode creates an empty
    ''' temporary table from the query (limit 0) and reads its DESCRIBE output, so the column layout
    ''' is known without fetching rows. Each column type gets a length and a field type, and an
    ''' unrecognized type raises UnsupportedDataType and ends the call with False. The query is then
    ''' run and its rows copied, with text trimmed and nulls stored as empty strings.
    ''' </summary>
    Public Function GetMySqlData(ByVal objMySqlConnection As Object, ByVal venmQueryType As genmQueryType, ByVal strDatabasename As String, ByVal strRecordSource As String) As Boolean
        ' The MySQL readiness check sits before On Error GoTo, so an error here reaches the caller
        ' rather than the handler.
        If mobjSessionSettings.DLLChecker.MySQLReady = False Then
            Return False
        End If
        Dim objSQL As MySql.Data.MySqlClient.MySqlConnection


        objSQL = CType(objMySqlConnection, MySql.Data.MySqlClient.MySqlConnection)

        Dim objCommand As MySql.Data.MySqlClient.MySqlCommand
        Dim strSearchField As String = String.Empty
        Dim strCriteriaField As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim objDbCommand As MySql.Data.MySqlClient.MySqlCommand = Nothing
        Dim rsResults As MySql.Data.MySqlClient.MySqlDataReader = Nothing
        Dim ObjDataReader As MySql.Data.MySqlClient.MySqlDataReader = Nothing
        Dim strFieldName As String = String.Empty
        Dim strTempTypes As String = String.Empty
        Dim AryTemp() As String = Nothing
        Dim objGuid As New Guid
        Dim objFieldDefinition As CFieldDefinition
        Dim strtype As String = String.Empty
        Dim strTempTable As String = String.Empty
        On Error GoTo Err_
        GetMySqlData = False
        ' Argument rules: table modes need both database and record source, and query mode needs
        ' the record source. Otherwise False is returned before anything runs.
        If venmQueryType = genmQueryType.qtUndefined Then


            GetMySqlData = False

        ElseIf (venmQueryType = genmQueryType.qtSelectSpecificRecords OrElse venmQueryType = genmQueryType.qtUseQueryBuilder) AndAlso _
            (Trim(strDatabasename) = "" OrElse Trim(strRecordSource) = "") Then 'Invalid options specified
            GetMySqlData = False
        ElseIf venmQueryType = genmQueryType.qtSelectFromQuery AndAlso Trim(strRecordSource) = "" Then
            GetMySqlData = False
        Else


            If venmQueryType = genmQueryType.qtSelectSpecificRecords OrElse venmQueryType = genmQueryType.qtUseQueryBuilder Then
                ' Backticks inside names are doubled, so each name stays one quoted identifier: a
                ' table a`b becomes `a``b`.
                strSQL = "SELECT * FROM `" & strDatabasename.Replace("`", "``") & "`.`" & strRecordSource.Replace("`", "``") & "`"
            Else
                strSQL = Trim(strRecordSource)
            End If
            ' The accepted arguments are stored back into the SQL settings.
            mvenmSQLQueryType = venmQueryType
            mstrSQLDatabaseName = strDatabasename
            mstrSQLRecordSource = strRecordSource
            ' Output type becomes Access whenever the arguments pass.
            Me.OutputDatabaseType = genmOutputDatabaseType.odtAccess
            'Create the Creation Definitions for the Fields
            mlstCreationDefinitions = New List(Of CFieldDefinition)

            mobjRecordSet = New DataTable
            If venmQueryType = genmQueryType.qtSelectSpecificRecords OrElse venmQueryType = genmQueryType.qtUseQueryBuilder Then
                objCommand = New MySql.Data.MySqlClient.MySqlCommand
                With objCommand
                    .CommandType = CommandType.Text
                    .CommandText = "SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_SCHEMA = @TableSchema " & _
                        " And TABLE_NAME = @TableName"
                    .Parameters.AddWithValue("@TableSchema", strDatabasename)
                    .Parameters.AddWithValue("@TableName", strRecordSource)
                    .CommandTimeout = SQLTimeoutExecute
                    .Connection = objSQL
                End With
            Else

                objGuid = Guid.NewGuid

                ' A GUID without hyphens gives a table name unique to this call.
                strTempTable = "temp" & objGuid.ToString.Replace("-", "")
                objCommand = New MySql.Data.MySqlClient.MySqlCommand
                With objCommand
                    .CommandType = CommandType.Text
                    ' The statements run as one batch: select the database, drop any leftover
                    ' table of that name, create it from the query with limit 0, and describe it.
                    ' The DESCRIBE rows are what the loop below reads.
                    .CommandText = "use `" & strDatabasename.Replace("`", "``") & "`;" & _
                        "DROP TABLE IF EXISTS `" & strTempTable & "`;" & _
                        "CREATE TEMPORARY TABLE `" & strTempTable & "` " & strSQL & " limit 0;" & _
                        "Describe `" & strTempTable & "`;"
                    .CommandTimeout = SQLTimeoutExecute
                    .Connection = objSQL

                End With
            End If

            ' The same reader variable serves both modes, but the columns differ: COLUMN_NAME,
            ' DATA_TYPE and CHARACTER_MAXIMUM_LENGTH for the schema query, and Field and Type for
            ' DESCRIBE.
            ObjDataReader = objCommand.ExecuteReader


            If ObjDataReader.HasRows Then

                Do While ObjDataReader.Read

                    If venmQueryType = genmQueryType.qtSelectSpecificRecords OrElse venmQueryType = genmQueryType.qtUseQueryBuilder Then
                        mobjRecordSet.Columns.Add(New DataColumn(ObjDataReader.Item("COLUMN_NAME")))

                        objFieldDefinition = New CFieldDefinition
                        With objFieldDefinition
                            ' Types without a character length get fixed lengths: 12 for the
                            ' integer types and BIT, 25 for DECIMAL, FLOAT, DOUBLE and TIMESTAMP,
                            ' 10 for DATE and DATETIME, and 255 for TINYTEXT.
                            strtype = CStr(ObjDataReader.Item("DATA_TYPE")).ToUpper
                            If IsDBNull(ObjDataReader("CHARACTER_MAXIMUM_LENGTH")) Then
                                Select Case strtype
                                    Case "TINYINT", "BIT"
                                        .Length = 12
                                    Case "SMALLINT"
                                        .Length = 12
                                    Case "MEDIUMINT"
                                        .Length = 12
                                    Case "INT"
                                        .Length = 12
                                    Case "BIGINT"
                                        .Length = 12
                                    Case "DECIMAL"
                                        .Length = 25
                                    Case "FLOAT"
                                        .Length = 25
                                    Case "DOUBLE"
                                        .Length = 25
                                    Case "DATE"
                                        .Length = 10
                                    Case "DATETIME"
                                        .Length = 10
                                    Case "TIMESTAMP"
                                        .Length = 25
                                    Case "TINYTEXT"
                                        .Length = 255
                                    Case Else
                                        MyPrintMsg(Reflection.MethodBase.GetCurrentMethod(), "Unable to import Field Name " & objFieldDefinition.Name.ToUpper & ", due to inability to determine field length for  (" & strtype & ").")
                                        RaiseEvent UnsupportedDataType(objFieldDefinition.Name.ToUpper, strtype)

                                        GoTo Exit_Here
                                End Select

                            Else
                                .Length = CInt(ObjDataReader("CHARACTER_MAXIMUM_LENGTH"))
                            End If
                            .Name = ObjDataReader("COLUMN_NAME")
                            ' The type mapping is the same in both modes: SMALLINT and TINYINT map
                            ' to ftdLong, while INT, MEDIUMINT and BIGINT map to ftdInteger.
                            Select Case strtype
                                Case "VARCHAR", "CHAR", "NCHAR", "NVARCHAR", "LONGTEXT", "MEDIUMTEXT", "TEXT", "TINYTEXT", "TIMESTAMP"
                                    .Type = genmFTDataTypes.ftdText
                                Case "BIGINT", "INT", "MEDIUMINT"
                                    .Type = genmFTDataTypes.ftdInteger
                                Case "DATE", "DATETIME"
                                    .Type = genmFTDataTypes.ftdDate
                                Case "DOUBLE", "DECIMAL"
                                    .Type = genmFTDataTypes.ftdNumber
                                Case "SMALLINT", "TINYINT"
                                    .Type = genmFTDataTypes.ftdLong
                                Case "FLOAT" '?
                                    .Type = genmFTDataTypes.ftdNumber
                                Case "BIT"
                                    .Type = genmFTDataTypes.ftdBoolean
                                Case "SINGLE"
                                    .Type = genmFTDataTypes.ftdDouble
                                Case Else
                                    MyPrintMsg(Reflection.MethodBase.GetCurrentMethod(), "Unable to import Field Name " & objFieldDefinition.Name.ToUpper & ", due to unsupported Data Type (" & strtype.ToUpper & ").")
                                    RaiseEvent UnsupportedDataType(objFieldDefinition.Name.ToUpper, strtype)

                                    GoTo Exit_Here
                            End Select
                            .Enabled = True
                        End With

                        mlstCreationDefinitions.Add(objFieldDefinition)
                    Else
                        mobjRecordSet.Columns.Add(New DataColumn(ObjDataReader("Field")))
                        objFieldDefinition = New CFieldDefinition
                        With objFieldDefinition
                            .Name = ObjDataReader("Field")
                            .Enabled = True
                            strTempTypes = ObjDataReader("Type").ToString
                            ' DESCRIBE types carry a size in parentheses: int(11) gives INT with
                            ' length 11 and varchar(50) gives 50. Any DECIMAL, such as
                            ' decimal(10,2), gets 25 instead of a parsed size.
                            If strTempTypes.Contains("(") Then
                                AryTemp = strTempTypes.Split(New Char() {"("c})
                                strtype = AryTemp(0).ToUpper
                                If strtype = "DECIMAL" Then
                                    .Length = 25
                                Else
                                    .Length = CInt(AryTemp(1).Replace(")", ""))
                                End If

                            Else
                                strtype = strTempTypes.ToUpper

                                Select Case strtype
                                    Case "TINYINT", "BIT"
                                        .Length = 12
                                    Case "SMALLINT"
                                        .Length = 12
                                    Case "MEDIUMINT"
                                        .Length = 12
                                    Case "INT"
                                        .Length = 12
                                    Case "BIGINT"
                                        .Length = 12
                                    Case "DECIMAL"
                                        .Length = 25
                                    Case "FLOAT"
                                        .Length = 25
                                    Case "DOUBLE"
                                        .Length = 25
                                    Case "DATE"
                                        .Length = 10
                                    Case "DATETIME"
                                        .Length = 10
                                    Case "TIMESTAMP"
                                        .Length = 25
                                    Case "TINYTEXT"
                                        .Length = 255
                                    Case Else
                                        MyPrintMsg(Reflection.MethodBase.GetCurrentMethod(), "Unable to import Field Name " & objFieldDefinition.Name.ToUpper & ", due to inability to determine field length for  (" & strtype & ").")
                                        RaiseEvent UnsupportedDataType(objFieldDefinition.Name.ToUpper, strtype)

                                        GoTo Exit_Here
                                End Select
                            End If
                            Select Case strtype
                                Case "VARCHAR", "CHAR", "NCHAR", "NVARCHAR", "LONGTEXT", "MEDIUMTEXT", "TEXT", "TINYTEXT", "TIMESTAMP"
                                    .Type = genmFTDataTypes.ftdText
                                Case "BIGINT", "INT", "MEDIUMINT"
                                    .Type = genmFTDataTypes.ftdInteger
                                Case "DATE", "DATETIME"
                                    .Type = genmFTDataTypes.ftdDate
                                Case "DOUBLE", "DECIMAL"
                                    .Type = genmFTDataTypes.ftdNumber
                                Case "SMALLINT", "TINYINT"
                                    .Type = genmFTDataTypes.ftdLong
                                Case "FLOAT" '?
                                    .Type = genmFTDataTypes.ftdNumber
                                Case "BIT"
                                    .Type = genmFTDataTypes.ftdBoolean
                                Case "SINGLE"
                                    .Type = genmFTDataTypes.ftdDouble
                                Case Else
                                    MyPrintMsg(Reflection.MethodBase.GetCurrentMethod(), "Unable to import Field Name " & objFieldDefinition.Name.ToUpper & ", due to unsupported Data Type (" & strtype.ToUpper & ").")
                                    RaiseEvent UnsupportedDataType(objFieldDefinition.Name.ToUpper, strtype)
                                    GoTo Exit_Here
                            End Select
                        End With
                        mlstCreationDefinitions.Add(objFieldDefinition)
                    End If
                Loop

            End If
            ObjDataReader.Close()
            ' Only query mode creates a temporary table, so the non-empty name limits this drop to
            ' that mode. Exit_Here repeats the drop on every exit in query mode.
            If venmQueryType <> genmQueryType.qtSelectSpecificRecords AndAlso strTempTable <> String.Empty Then
                'Drop Temp table if existing
                objCommand = New MySql.Data.MySqlClient.MySqlCommand("use " & strDatabasename & ";" & _
                            "DROP TABLE IF EXISTS `" & strTempTable & "`;", objSQL)
                objCommand.ExecuteNonQuery()

            End If
            ' The schema reader has already been closed, because a MySQL connection serves one
            ' open reader at a time.
            objDbCommand = New MySql.Data.MySqlClient.MySqlCommand(strSQL, objSQL)
            rsResults = objDbCommand.ExecuteReader


            On Error GoTo Err_
            Dim intColumn As Integer = 0
            Dim lngCurrentRecord As Integer = 0
            Dim strFieldValue As String = String.Empty
            Dim drDataRow As DataRow
            With rsResults
                ' An empty result raises NoRecords and returns False, leaving RecordSet with its
                ' columns but no rows.
                If Not .HasRows Then
                    MyPrintMsg(Reflection.MethodBase.GetCurrentMethod(), "There are no records to import.")
                    .Close()
                    rsResults = Nothing
                    RaiseEvent NoRecords()
                    GoTo Exit_Here
                End If

                Do While .Read
                    drDataRow = mobjRecordSet.NewRow
                    lngCurrentRecord += 1

                    For intColumn = 0 To rsResults.FieldCount - 1
                        'Added check if type is text trim empty spaces from
                        'each end of the string
                        If IsDBNull(rsResults(mlstCreationDefinitions(intColumn).Name)) Then
                            strFieldValue = ""
                        Else
                            strFieldValue = rsResults(mlstCreationDefinitions(intColumn).Name)
                        End If

                        ' Only Text fields are trimmed; other values keep their string form.
                        If mlstCreationDefinitions(intColumn).Type = genmFTDataTypes.ftdText Then
                            drDataRow(intColumn) = Trim(strFieldValue)
                        Else
                            drDataRow(intColumn) = strFieldValue
                        End If
                    Next

                    mobjRecordSet.Rows.Add(drDataRow)

                Loop
            End With


            ' Stores the last zero-based index, so 5 rows give 4.
            mintTotalRecords = lngCurrentRecord - 1
            InputDatabaseType = genmDataSourceType.dstSQLDB
            GetMySqlData = True
        End If



' Every exit, including errors and unsupported types, drops the query-mode temporary table and
' closes both readers.
Exit_Here:
        On Error Resume Next
        If venmQueryType = genmQueryType.qtSelectFromQuery AndAlso strTempTable <> String.Empty Then
            'Drop Temp table if existing
            objCommand = New MySql.Data.MySqlClient.MySqlCommand("use " & strDatabasename & ";" & _
                            "DROP TABLE IF EXISTS `" & strTempTable & "`;", objSQL)
            objCommand.ExecuteNonQuery()
        End If

        'Close the results reader
        If Not rsResults Is Nothing Then
            If Not rsResults.IsClosed Then
                rsResults.Close()
            End If
            rsResults = Nothing
        End If
        If Not ObjDataReader Is Nothing Then
            If Not ObjDataReader.IsClosed Then
                ObjDataReader.Close()
            End If
            ObjDataReader = Nothing
        End If
        objCommand = Nothing
        objDbCommand = Nothing
        Exit Function

Err_:

        Dim lngerrnum As Integer = Err.Number
        Dim strerr As String = Err.Description
        ' If the error text contains the generated 'limit 0;Describe' tail with the temporary
        ' table name, that tail is removed before the message is logged and passed to SQlError.
        If strerr.Contains("limit 0;Describe `" & strTempTable & "`") Then
            strerr = strerr.Replace("limit 0;Describe `" & strTempTable & "`", "")
        End If

        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngerrnum, strerr)

        RaiseEvent SQlError(strerr)

        ' The handler jumps to cleanup instead of resuming, so any error ends the call with False.
        GoTo Exit_Here


    End Function
    ''' <summary>
    ''' Imports a table or query over an ADO connection into RecordSet and creation definitions. In
    ''' table modes the first attempt names the table as [database].[dbo].[table]; if the recordset
    ''' comes back closed, a second attempt uses just [table]. A recordset that is still closed, or
    ''' one at BOF, means no rows and raises NoRecords. Field types map from the ADO data type, and
    ''' binary or unlisted types raise UnsupportedDataType and end the call with False.
    ''' </summary>
    Public Function GetSQLData(ByVal objConnection As ADODB.Connection, venmQueryType As genmQueryType, _
                               ByVal strDatabasename As String, ByVal strRecordSource As String) _
        As Boolean

        Dim rs As ADODB.Recordset = Nothing
        Dim intCount As Integer = 0
        Dim strSQL As String = String.Empty
        Dim objCmd As ADODB.Command = Nothing

        On Error GoTo Err_

        Dim lngTotalRecords As Integer = 0
        Dim lngCount As Integer = 0
        Dim strFieldName As String = String.Empty
        Dim lngColumnLoopIndex As Integer = 0
        Dim strOutputFileExt As String


        GetSQLData = False
        ' The empty branches are the invalid cases; they leave the result False and skip to the
        ' end.
        If venmQueryType = genmQueryType.qtUndefined Then
        ElseIf (venmQueryType = genmQueryType.qtSelectSpecificRecords OrElse venmQueryType = genmQueryType.qtUseQueryBuilder) AndAlso _
            (String.Compare(Trim(strDatabasename), "") = 0 OrElse Trim(strRecordSource) = "") Then 'Invalid options specified
        ElseIf venmQueryType = genmQueryType.qtSelectFromQuery AndAlso String.Compare(Trim(strRecordSource), "") = 0 Then
        Else
            'get All records from SQL source
            On Error Resume Next
            If venmQueryType = genmQueryType.qtSelectSpecificRecords OrElse venmQueryType = genmQueryType.qtUseQueryBuilder Then


                ' Doubling ']' keeps each name one bracketed identifier.
                strSQL = "SELECT * FROM [" & strDatabasename.Replace("]", "]]") & "].[dbo].[" & strRecordSource.Replace("]", "]]") & "]"

            Else
                strSQL = Trim(strRecordSource)
            End If

            objCmd = New ADODB.Command
            rs = New ADODB.Recordset
            With objCmd
                .CommandText = strSQL
                .CommandType = ADODB.CommandTypeEnum.adCmdText
                .CommandTimeout = SQLTimeoutExecute
                .ActiveConnection = objConnection
            End With

            ' Errors are suppressed around this Execute, so a failed command leaves rs as the
            ' closed Recordset created above; the State check below then tries again.
            rs = objCmd.Execute
            On Error GoTo Err_
            If rs.State = ADODB.ObjectStateEnum.adStateClosed Then
                If venmQueryType = genmQueryType.qtSelectSpecificRecords OrElse venmQueryType = genmQueryType.qtUseQueryBuilder Then
                    ' The retry uses the record source unqualified, bracket-quoted as above. Query
                    ' mode retries the same text.
                    strSQL = "SELECT * FROM [" & strRecordSource.Replace("]", "]]") & "]"
                End If
                objCmd = New ADODB.Command
                rs = New ADODB.Recordset
                With objCmd
                    .CommandText = strSQL
                    .CommandType = ADODB.CommandTypeEnum.adCmdText
                    .CommandTimeout = SQLTimeoutExecute
                    .ActiveConnection = objConnection
                End With
                rs = objCmd.Execute


            End If

            If rs.State = ADODB.ObjectStateEnum.adStateClosed Then
                MyPrintMsg(Reflection.MethodBase.GetCurrentMethod(), "There are no records to import.")
                rs = Nothing
                RaiseEvent NoRecords()
                GoTo Exit_Here
            End If
            ' BOF on a freshly opened recordset means it holds no rows.
            If rs.BOF Then
                MyPrintMsg(Reflection.MethodBase.GetCurrentMethod(), "There are no records to import.")
                rs = Nothing
                RaiseEvent NoRecords()
                GoTo Exit_Here
            End If
            ' The settings are saved only once rows are known to exist.
            mvenmSQLQueryType = venmQueryType
            mstrSQLDatabaseName = strDatabasename
            mstrSQLRecordSource = strRecordSource
            Me.OutputDatabaseType = genmOutputDatabaseType.odtAccess
            'Create the Creation Definitions for the Fields
            mlstCreationDefinitions = New List(Of CFieldDefinition)
            mobjRecordSet = New DataTable
            For lngColumnLoopIndex = 0 To rs.Fields.Count - 1
                mobjRecordSet.Columns.Add(New DataColumn(rs.Fields(lngColumnLoopIndex).Name))
                Dim objFieldDefinition As New CFieldDefinition

                With objFieldDefinition
                    .Length = rs.Fields(lngColumnLoopIndex).DefinedSize
                    .Name = rs.Fields(lngColumnLoopIndex).Name

                    ' Binary columns and any unlisted type stop the import with
                    ' UnsupportedDataType. adSingle maps to ftdDouble, and adNumeric and adDouble
                    ' both map to ftdNumber.
                    Select Case rs.Fields(lngColumnLoopIndex).Type
                        Case ADODB.DataTypeEnum.adBinary, ADODB.DataTypeEnum.adVarBinary, ADODB.DataTypeEnum.adLongVarBinary
                            MyPrintMsg(Reflection.MethodBase.GetCurrentMethod(), "Unable to import Field Name " & rs.Fields(lngColumnLoopIndex).Name.ToUpper & ", due to unsupported Data Type(Binary).")
                            RaiseEvent UnsupportedDataType(rs.Fields(lngColumnLoopIndex).Name.ToUpper, rs.Fields(lngColumnLoopIndex).Type.ToString)
                            GoTo Exit_Here
                        Case ADODB.DataTypeEnum.adBoolean
                            .Type = genmFTDataTypes.ftdBoolean
                        Case ADODB.DataTypeEnum.adVariant, ADODB.DataTypeEnum.adChar, ADODB.DataTypeEnum.adWChar, ADODB.DataTypeEnum.adVarChar, ADODB.DataTypeEnum.adLongVarChar, _
                             ADODB.DataTypeEnum.adVarWChar, ADODB.DataTypeEnum.adLongVarWChar
                            .Type = genmFTDataTypes.ftdText
                        Case ADODB.DataTypeEnum.adCurrency
                            .Type = genmFTDataTypes.ftdCurrency
                        Case ADODB.DataTypeEnum.adDate, ADODB.DataTypeEnum.adDBTimeStamp
                            .Type = genmFTDataTypes.ftdDate
                        Case ADODB.DataTypeEnum.adDecimal
                            .Type = genmFTDataTypes.ftdDecimal
                        Case ADODB.DataTypeEnum.adDouble
                            .Type = genmFTDataTypes.ftdNumber
                        Case ADODB.DataTypeEnum.adSmallInt, ADODB.DataTypeEnum.adInteger, ADODB.DataTypeEnum.adTinyInt, ADODB.DataTypeEnum.adUnsignedTinyInt, ADODB.DataTypeEnum.adBigInt
                            .Type = genmFTDataTypes.ftdInteger
                        Case ADODB.DataTypeEnum.adGUID
                            .Type = genmFTDataTypes.ftdGUID
                        Case ADODB.DataTypeEnum.adNumeric
                            .Type = genmFTDataTypes.ftdNumber
                        Case ADODB.DataTypeEnum.adSingle
                            .Type = genmFTDataTypes.ftdDouble
                        Case Else
                            MyPrintMsg(Reflection.MethodBase.GetCurrentMethod(), "Unable to import Field Name " & rs.Fields(lngColumnLoopIndex).Name.ToUpper & ", due to unsupported Data Type (" & _
                            rs.Fields(lngColumnLoopIndex).Type.ToString & ").")

                            RaiseEvent UnsupportedDataType(rs.Fields(lngColumnLoopIndex).Name.ToUpper, rs.Fields(lngColumnLoopIndex).Type.ToString)

                            GoTo Exit_Here
                    End Select
                    .Enabled = True
                End With
                mlstCreationDefinitions.Add(objFieldDefinition)


            Next

            With rs
                If Not .BOF Then
                    .MoveFirst()
                End If
                Do While Not rs.EOF
                    Dim drDataRow As DataRow = mobjRecordSet.NewRow
                    intCount += 1

                    For lngColumnLoopIndex = 0 To mobjRecordSet.Columns.Count - 1
                        ' Nulls become empty strings and text is trimmed. Other values are stored
                        ' as ADO returns them and converted to text by the string column.
                        If IsDBNull(rs(mlstCreationDefinitions(lngColumnLoopIndex).Name).Value) Then
                            drDataRow(lngColumnLoopIndex) = ""
                        ElseIf mlstCreationDefinitions(lngColumnLoopIndex).Type = genmFTDataTypes.ftdText Then
                            drDataRow(lngColumnLoopIndex) = Trim(CStr(rs(mlstCreationDefinitions(lngColumnLoopIndex).Name).Value))
                        Else
                            drDataRow(lngColumnLoopIndex) = rs(mlstCreationDefinitions(lngColumnLoopIndex).Name).Value
                        End If
                    Next

                    mobjRecordSet.Rows.Add(drDataRow)
                    .MoveNext()
                Loop
            End With

            mintTotalRecords = intCount - 1
            InputDatabaseType = genmDataSourceType.dstSQLDB
            GetSQLData = True
        End If

        'Clean up
Exit_Here:
        On Error Resume Next
        If Not rs Is Nothing Then
            rs.Close()
            rs = Nothing
        End If

        Exit Function
Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        RaiseEvent SQlError(strErrDesc)
        GoTo Exit_Here
    End Function

    ''' <summary>
    ''' Loads template settings from a profile file in one of two layouts. A .FFD file (any case)
    ''' has a General section with Type, Output, NamesInHeader and Count, plus F1..Fn field
    ''' sections. Any other extension is read as the layout WriteTemplate produces, with InType,
    ''' OutType, row settings and P and C sections. In both layouts, a template whose source type
    ''' does not match InputDatabaseType shows a warning when asked and returns False. Conversion
    ''' errors are logged, and reading continues with the next statement.
    ''' </summary>
    Public Function ReadTemplate(ByVal strTemplateFilepath As String, Optional ByVal blnShowNotifyMsgs As Boolean = False) As Boolean
        Dim intFieldCount As Integer
        Dim intParseCount As Integer
        Dim objParsingDefn As CParsingDefinition
        Dim objFieldDefinition As CFieldDefinition
        Dim intIndex As Integer
        Dim strDrive As String = ""
        Dim strPath As String = ""
        Dim strFile As String = ""
        Dim strDBOutput As String = ""
        Dim strLegalOutput As String = ""

        On Error GoTo Err_

        ReadTemplate = False

        'Do we have something to work with?
        If Not objWin32Helper.FileExists(strTemplateFilepath, True) Then
            ReadTemplate = False
            Exit Function
        End If

        ' Comparing with > "" is true for any non-empty path.
        If strTemplateFilepath > "" Then
            If Path.GetExtension(strTemplateFilepath).ToUpper = ".FFD" Then
                mvenmOutputDatabaseType = genmOutputDatabaseType.odtUnknown

                ' Type 1 must match CSV, 2 fixed-width and 12 Excel; other values are accepted
                ' whatever the current source.
                Select Case CInt(objWin32Helper.GetPrivateProfileString("General", "Type", "", strTemplateFilepath))
                    Case 1
                        If Not Me.mvenmDatabaseType = genmDataSourceType.dstCSV Then
                            If blnShowNotifyMsgs Then
                                MsgBox(mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_CSV").Replace("~#1", strTemplateFilepath) & vbCrLf & vbCrLf & _
                                   mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_SPECIFYANOTHERFFD") & ", '" & mstrInputFile & "'.", _
                                   MsgBoxStyle.Exclamation, mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                            End If
                            GoTo Exit_Here

                        End If
                    Case 2
                        If Not Me.mvenmDatabaseType = genmDataSourceType.dstSDF Then
                            If blnShowNotifyMsgs Then
                                MsgBox(mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_FIXEDWIDTH").Replace("~#1", strTemplateFilepath) & vbCrLf & vbCrLf & _
                                   mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_SPECIFYANOTHERFFD") & ", '" & mstrInputFile & "'.", _
                                   MsgBoxStyle.Exclamation, mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                            End If
                            GoTo Exit_Here

                        End If
                    Case 12
                        If Not Me.mvenmDatabaseType = genmDataSourceType.dstEXL Then
                            If blnShowNotifyMsgs Then
                                MsgBox(mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_EXCEL").Replace("~#1", strTemplateFilepath) & vbCrLf & vbCrLf & _
                                   mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_SPECIFYANOTHERFFD") & ", '" & mstrInputFile & "'.", _
                                   MsgBoxStyle.Exclamation, mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                            End If
                            GoTo Exit_Here
                        End If
                End Select

                ' The path element returned by GetPathElements is legalized as a file name. When
                ' that changes it and notifications are on, the user is shown both forms. The
                ' stored output is then rebuilt from the drive, the legal element and the file
                ' part.
                strDBOutput = objWin32Helper.GetPrivateProfileString("General", "Output", "", strTemplateFilepath)
                If strDBOutput > "" Then
                    objWin32Helper.GetPathElements(strDBOutput, strDrive, strPath, strFile)
                    strLegalOutput = objWin32Helper.LegalizeFileName(strPath)
                    If blnShowNotifyMsgs AndAlso strLegalOutput.ToUpper <> strPath.ToUpper Then
                        MsgBox(mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_OUTPUTTABLENAME").Replace("~#1", strPath).Replace("~#2", strLegalOutput), MsgBoxStyle.Exclamation, mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                    End If
                    mstrDatabaseOutput = objWin32Helper.FinishPath(strDrive, strLegalOutput & strFile)
                Else
                    mstrDatabaseOutput = ""
                End If

                ' This layout is not read for a row range, so start and end are reset to first and
                ' last.
                Me.StartRowType = genmOpenDataStartAt.odrFirst
                Me.EndRowType = genmOpenDataStopAt.odeLast
                ' The profile text is converted to Boolean by assignment and written straight to
                ' the field, bypassing the setter and its rebuild.
                Me.blnFieldNamesProvided = objWin32Helper.GetPrivateProfileString("General", "NamesInHeader", "", strTemplateFilepath)
                If Me.mvenmDatabaseType = genmDataSourceType.dstCSV Then
                    Me.strDelimiter = ","
                End If

                Me.mlstParsingDefinitions = New List(Of CParsingDefinition)
                Me.mlstCreationDefinitions = New List(Of CFieldDefinition)
                ' Count is the number of F sections to read.
                intFieldCount = CInt(objWin32Helper.GetPrivateProfileString("General", "Count", "0", strTemplateFilepath))

                For intIndex = 1 To intFieldCount
                    If (Me.mvenmDatabaseType = genmDataSourceType.dstCSV) OrElse _
                    (Me.mvenmDatabaseType = genmDataSourceType.dstEXL) Then
                        Dim objCSVParsingDefn As New CParsingDefinition
                        Dim objCSVFieldDefn As CFieldDefinition
                        Dim intCount As Integer
                        Dim intCSVIndex As Integer

                        ' For CSV and Excel, F<n>/Start is a 1-based column position. Gaps are
                        ' filled with disabled definitions so each field lands at list index Start
                        ' - 1: fields at Starts 1 and 3 give enabled, disabled, enabled in both
                        ' lists.
                        intParseCount = CInt(objWin32Helper.GetPrivateProfileString("F" & CStr(intIndex), "Start", "", strTemplateFilepath))

                        If intParseCount > Me.mlstParsingDefinitions.Count + 1 Then
                            intCount = intParseCount - (Me.mlstParsingDefinitions.Count + 1)
                            For intCSVIndex = 1 To intCount
                                With objCSVParsingDefn
                                    .Start = 0
                                    .Enabled = False
                                End With

                                ' Each filler object is added and a fresh one is created for the
                                ' next slot, so every list entry is its own object.
                                mlstParsingDefinitions.Add(objCSVParsingDefn)
                                objCSVParsingDefn = New CParsingDefinition
                            Next
                        End If

                        With objCSVParsingDefn
                            .Start = 0
                            .Enabled = True
                        End With

                        Me.mlstParsingDefinitions.Add(objCSVParsingDefn)

                        objCSVFieldDefn = New CFieldDefinition

                        intParseCount = CInt(objWin32Helper.GetPrivateProfileString("F" & CStr(intIndex), "Start", "", strTemplateFilepath))

                        'Just in case there is extra definition information in the FFD file
                        If intParseCount > Me.mlstCreationDefinitions.Count + 1 Then
                            intCount = intParseCount - (Me.mlstCreationDefinitions.Count + 1)
                            For intCSVIndex = 1 To intCount
                                With objCSVFieldDefn
                                    .Enabled = False
                                End With

                                mlstCreationDefinitions.Add(objCSVFieldDefn)
                                objCSVFieldDefn = New CFieldDefinition
                            Next
                        End If
                        With objCSVFieldDefn
                            .Name = objWin32Helper.GetPrivateProfileString("F" & CStr(intIndex), "Name", "", strTemplateFilepath)
                            .Length = CInt(objWin32Helper.GetPrivateProfileString("F" & CStr(intIndex), "Width", "", strTemplateFilepath))
                            .Type = CInt(objWin32Helper.GetPrivateProfileString("F" & CStr(intIndex), "Type", "", strTemplateFilepath))
                            .Enabled = True
                        End With

                        Me.mlstCreationDefinitions.Add(objCSVFieldDefn)

                    ElseIf Me.mvenmDatabaseType = genmDataSourceType.dstSDF Then
                        Dim objSDFParsingDefn As New CParsingDefinition
                        Dim objSDFFieldDefn As CFieldDefinition

                        With objSDFParsingDefn
                            ' For fixed-width files, Start is a 1-based character position and is
                            ' stored zero-based.
                            .Start = CInt(objWin32Helper.GetPrivateProfileString("F" & CStr(intIndex), "Start", "", strTemplateFilepath)) - 1
                            .Enabled = True
                        End With

                        Me.mlstParsingDefinitions.Add(objSDFParsingDefn)

                        objSDFFieldDefn = New CFieldDefinition

                        With objSDFFieldDefn
                            .Name = objWin32Helper.GetPrivateProfileString("F" & CStr(intIndex), "Name", "", strTemplateFilepath)
                            .Length = CInt(objWin32Helper.GetPrivateProfileString("F" & CStr(intIndex), "Width", "", strTemplateFilepath))
                            .Type = CInt(objWin32Helper.GetPrivateProfileString("F" & CStr(intIndex), "Type", "", strTemplateFilepath))
                            .Enabled = True
                        End With

                        Me.mlstCreationDefinitions.Add(objSDFFieldDefn)
                    End If
                Next
            Else
                Dim enmFileType As genmDataSourceType

                ' This layout stores the source type as a number. A mismatch with one of the four
                ' file types warns and returns False, while a mismatch with any other value
                ' carries on loading.
                enmFileType = CInt(objWin32Helper.GetPrivateProfileString("General", "InType", "", strTemplateFilepath))
                If Not Me.mvenmDatabaseType = enmFileType Then
                    Select Case enmFileType
                        Case genmDataSourceType.dstCSV
                            If blnShowNotifyMsgs Then
                                MsgBox(mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_CSV").Replace("~#1", strTemplateFilepath) & vbCrLf & vbCrLf & _
                                       mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_SPECIFYANOTHERFOXDATA") & ", '" & mstrInputFile & "'.", _
                                       MsgBoxStyle.Exclamation, mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                            End If
                            GoTo Exit_Here
                        Case genmDataSourceType.dstSDF
                            If blnShowNotifyMsgs Then
                                MsgBox(mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_FIXEDWIDTH").Replace("~#1", strTemplateFilepath) & vbCrLf & vbCrLf & _
                                       mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_SPECIFYANOTHERFOXDATA") & ", '" & mstrInputFile & "'.", _
                                       MsgBoxStyle.Exclamation, mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                            End If
                            GoTo Exit_Here

                        Case genmDataSourceType.dstEXL
                            If blnShowNotifyMsgs Then
                                MsgBox(mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_EXCEL").Replace("~#1", strTemplateFilepath) & vbCrLf & vbCrLf & _
                                       mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_SPECIFYANOTHERFOXDATA") & ", '" & mstrInputFile & "'.", _
                                       MsgBoxStyle.Exclamation, mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                            End If
                            GoTo Exit_Here

                        Case genmDataSourceType.dstXML
                            If blnShowNotifyMsgs Then
                                MsgBox(mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_XML").Replace("~#1", strTemplateFilepath) & vbCrLf & vbCrLf & _
                                       mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_SPECIFYANOTHERFOXDATA") & ", '" & mstrInputFile & "'.", _
                                       MsgBoxStyle.Exclamation, mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                            End If
                            GoTo Exit_Here
                    End Select
                End If


                ' OutType is stored as a number and converted to the enum by assignment.
                Me.mvenmOutputDatabaseType = CInt(objWin32Helper.GetPrivateProfileString("General", "OutType", "", strTemplateFilepath))

                strDBOutput = objWin32Helper.GetPrivateProfileString("General", "Output", "", strTemplateFilepath)
                If strDBOutput > "" Then
                    ' The output is legalized only when OutType is unknown; for a known output
                    ' type the stored text is used as it is.
                    If Me.mvenmOutputDatabaseType = genmOutputDatabaseType.odtUnknown Then
                        objWin32Helper.GetPathElements(strDBOutput, strDrive, strPath, strFile)
                        strLegalOutput = objWin32Helper.LegalizeFileName(strPath)
                        If blnShowNotifyMsgs AndAlso strLegalOutput.ToUpper <> strPath.ToUpper Then
                            MsgBox(mobjLanguage.Lang("IMPORTTEMPLATE_WARNING_OUTPUTTABLENAME").Replace("~#1", strPath).Replace("~#2", strLegalOutput), MsgBoxStyle.Exclamation, mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                        End If
                        mstrDatabaseOutput = objWin32Helper.FinishPath(strDrive, strLegalOutput & strFile)
                    Else
                        mstrDatabaseOutput = strDBOutput
                    End If
                Else
                    mstrDatabaseOutput = ""
                End If

                ' These assignments convert profile text to the enum and Boolean types.
                ' FieldNamesProvided, the delimiter, the sheet and the table go straight to their
                ' fields, so no change events fire and OutData is not rebuilt.
                Me.StartRowType = objWin32Helper.GetPrivateProfileString("General", "StartRowType", "", strTemplateFilepath)
                Me.strStartRowValue = objWin32Helper.GetPrivateProfileString("General", "StartRowValue", "", strTemplateFilepath)
                Me.EndRowType = objWin32Helper.GetPrivateProfileString("General", "EndRowType", "", strTemplateFilepath)
                Me.strEndRowValue = objWin32Helper.GetPrivateProfileString("General", "EndRowValue", "", strTemplateFilepath)
                Me.blnFieldNamesProvided = objWin32Helper.GetPrivateProfileString("General", "FieldNamesProvided", "", strTemplateFilepath)
                If Me.mvenmDatabaseType = genmDataSourceType.dstCSV Then
                    Me.strDelimiter = objWin32Helper.GetPrivateProfileString("General", "Delimiter", "", strTemplateFilepath)
                End If
                If Me.mvenmDatabaseType = genmDataSourceType.dstEXL Then
                    Me.strSheetName = objWin32Helper.GetPrivateProfileString("General", "Sheet", "", strTemplateFilepath)
                End If
                If Me.mvenmDatabaseType = genmDataSourceType.dstXML Then
                    Me.strXMLTable = objWin32Helper.GetPrivateProfileString("General", "Table", "", strTemplateFilepath)
                End If

                ' P sections restore parsing definitions in saved order, with Start already
                ' zero-based as WriteTemplate stored it.
                intParseCount = CInt(objWin32Helper.GetPrivateProfileString("General", "ParsingFieldCount", "0", strTemplateFilepath))
                Me.mlstParsingDefinitions = New List(Of CParsingDefinition)
                For intIndex = 1 To intParseCount
                    objParsingDefn = New CParsingDefinition
                    With objParsingDefn
                        .Start = CInt(objWin32Helper.GetPrivateProfileString("P" & CStr(intIndex), "Start", "", strTemplateFilepath))
                        .Enabled = CBool(objWin32Helper.GetPrivateProfileString("P" & CStr(intIndex), "Enabled", "", strTemplateFilepath))
                        .Type = CInt(objWin32Helper.GetPrivateProfileString("P" & CStr(intIndex), "Type", "", strTemplateFilepath))
                    End With
                    Me.mlstParsingDefinitions.Add(objParsingDefn)
                Next

                ' C sections restore creation definitions with name, length, type and enabled
                ' flag.
                intFieldCount = CInt(objWin32Helper.GetPrivateProfileString("General", "CreationFieldCount", "0", strTemplateFilepath))
                For intIndex = 1 To intFieldCount
                    objFieldDefinition = New CFieldDefinition
                    With objFieldDefinition
                        .Name = objWin32Helper.GetPrivateProfileString("C" & CStr(intIndex), "Name", "", strTemplateFilepath)
                        .Length = CInt(objWin32Helper.GetPrivateProfileString("C" & CStr(intIndex), "Length", "", strTemplateFilepath))
                        .Type = CInt(objWin32Helper.GetPrivateProfileString("C" & CStr(intIndex), "Type", "", strTemplateFilepath))
                        .Enabled = CBool(objWin32Helper.GetPrivateProfileString("C" & CStr(intIndex), "Enabled", "", strTemplateFilepath))
                    End With
                    Me.mlstCreationDefinitions.Add(objFieldDefinition)
                Next


            End If
        End If

        ' The output as stored is the user's text: the template saved again keeps it.
        mstrDatabaseOutputToken = strDBOutput
        ReadTemplate = True


Exit_Here:
        On Error Resume Next
        Exit Function


Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Writes the template in the layout ReadTemplate reads for non-.FFD files. A path with no dot
    ''' anywhere gets .foxdata appended; a dot in a folder name counts, so such a path is used as
    ''' given. Booleans are written with CInt, so True is stored as -1, which CBool reads back as
    ''' True. The delimiter, sheet and table are written only for the matching source type, and
    ''' nothing is written for an empty path.
    ''' </summary>
    Public Sub WriteTemplate(ByVal strTemplateFilepath As String)
        Dim intParseCount As Integer
        Dim intCreationCount As Integer
        Dim intIndex As Integer

        On Error GoTo Err_

        If strTemplateFilepath > "" Then
            If InStr(strTemplateFilepath, ".") = 0 Then strTemplateFilepath = strTemplateFilepath & ".foxdata"
            objWin32Helper.WritePrivateProfileString("General", "InType", CInt(Me.mvenmDatabaseType).ToString, strTemplateFilepath)
            objWin32Helper.WritePrivateProfileString("General", "OutType", CInt(Me.mvenmOutputDatabaseType).ToString, strTemplateFilepath)

            If mstrDatabaseOutput <> mstrDatabaseOutputToken Then
                objWin32Helper.WritePrivateProfileString("General", "Output", mstrDatabaseOutputToken, strTemplateFilepath)
            Else
                objWin32Helper.WritePrivateProfileString("General", "Output", mstrDatabaseOutput, strTemplateFilepath)
            End If

            objWin32Helper.WritePrivateProfileString("General", "StartRowType", CInt(Me.venmStartRowType).ToString, strTemplateFilepath)
            objWin32Helper.WritePrivateProfileString("General", "StartRowValue", Me.strStartRowValue, strTemplateFilepath)
            objWin32Helper.WritePrivateProfileString("General", "EndRowType", CInt(Me.venmEndRowType).ToString, strTemplateFilepath)
            objWin32Helper.WritePrivateProfileString("General", "EndRowValue", Me.strEndRowValue, strTemplateFilepath)
            objWin32Helper.WritePrivateProfileString("General", "FieldNamesProvided", CInt(Me.blnFieldNamesProvided).ToString, strTemplateFilepath)
            If Me.mvenmDatabaseType = genmDataSourceType.dstCSV Then
                objWin32Helper.WritePrivateProfileString("General", "Delimiter", Me.strDelimiter, strTemplateFilepath)
            End If
            If Me.mvenmDatabaseType = genmDataSourceType.dstEXL Then
                objWin32Helper.WritePrivateProfileString("General", "Sheet", Me.strSheetName, strTemplateFilepath)
            End If
            If Me.mvenmDatabaseType = genmDataSourceType.dstXML Then
                objWin32Helper.WritePrivateProfileString("General", "Table", Me.strXMLTable, strTemplateFilepath)
            End If
            intParseCount = mlstParsingDefinitions.Count
            objWin32Helper.WritePrivateProfileString("General", "ParsingFieldCount", intParseCount.ToString, strTemplateFilepath)

            intCreationCount = mlstCreationDefinitions.Count
            objWin32Helper.WritePrivateProfileString("General", "CreationFieldCount", intCreationCount.ToString, strTemplateFilepath)

            ' Sections are numbered from 1 while the lists are 0-based, hence intIndex - 1.
            For intIndex = 1 To intParseCount
                objWin32Helper.WritePrivateProfileString("P" & CStr(intIndex), "Start", mlstParsingDefinitions(intIndex - 1).Start.ToString, strTemplateFilepath)
                objWin32Helper.WritePrivateProfileString("P" & CStr(intIndex), "Enabled", CInt(mlstParsingDefinitions(intIndex - 1).Enabled).ToString, strTemplateFilepath)
                objWin32Helper.WritePrivateProfileString("P" & CStr(intIndex), "Type", CInt(mlstParsingDefinitions(intIndex - 1).Type).ToString, strTemplateFilepath)
            Next

            intCreationCount = mlstCreationDefinitions.Count
            For intIndex = 1 To intCreationCount
                objWin32Helper.WritePrivateProfileString("C" & CStr(intIndex), "Name", mlstCreationDefinitions(intIndex - 1).Name, strTemplateFilepath)
                objWin32Helper.WritePrivateProfileString("C" & CStr(intIndex), "Length", mlstCreationDefinitions(intIndex - 1).Length.ToString, strTemplateFilepath)
                objWin32Helper.WritePrivateProfileString("C" & CStr(intIndex), "Type", CInt(mlstCreationDefinitions(intIndex - 1).Type).ToString, strTemplateFilepath)
                objWin32Helper.WritePrivateProfileString("C" & CStr(intIndex), "Enabled", CInt(mlstCreationDefinitions(intIndex - 1).Enabled).ToString, strTemplateFilepath)
            Next
        End If

        Exit Sub
Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub


    ''' <summary>
    ''' Adds a column split at character position intVertIndex while keeping Starts in ascending
    ''' order. The split goes after the first definition whose Start is below it and whose next
    ''' Start is above it, or at the end after the last one. With Starts 0, 4, 9, adding 6 gives 0,
    ''' 4, 6, 9 and adding 12 appends. Adding 4, 0 or anything below 0 changes nothing, as does any
    ''' call on an empty list.
    ''' </summary>
    Public Sub AddVertSplitterByIndex(ByVal intVertIndex As Integer, Optional ByVal blnEnabled As Boolean = False)
        On Error GoTo Err_
        Dim intListPosition As Integer
        Dim objCurrentParse As CParsingDefinition
        Dim objNewParse As New CParsingDefinition

        With objNewParse
            .Start = intVertIndex
            .Enabled = blnEnabled
        End With

        For intListPosition = 0 To mlstParsingDefinitions.Count - 1
            objCurrentParse = mlstParsingDefinitions(intListPosition)
            If intVertIndex > objCurrentParse.Start Then
                If intListPosition < mlstParsingDefinitions.Count - 1 Then
                    If mlstParsingDefinitions(intListPosition + 1).Start > intVertIndex Then
                        Me.mlstParsingDefinitions.Insert(intListPosition + 1, objNewParse)
                        Exit For
                    End If
                Else
                    Me.mlstParsingDefinitions.Add(objNewParse)
                    Exit For
                End If
            End If
            objCurrentParse = Nothing
        Next
        On Error Resume Next
        Exit Sub
Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns the Starts of every definition after the first: Starts 0, 4, 9 give 4 and 9.
    ''' </summary>
    Public Function GetVertSplitterIndexes() As List(Of Integer)
        Dim objVertSplitterIndexes As New List(Of Integer)
        Dim intListPosition As Integer
        Dim objParsingDefinition As CParsingDefinition

        On Error GoTo Err_
        For intListPosition = 1 To mlstParsingDefinitions.Count - 1
            objParsingDefinition = mlstParsingDefinitions(intListPosition)
            objVertSplitterIndexes.Add(objParsingDefinition.Start)
            objParsingDefinition = Nothing
        Next
        On Error Resume Next
        Return objVertSplitterIndexes
        Exit Function

Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Removes only the first definition whose Start equals intVertIndex. Passing 0 removes the
    ''' first column's definition, and a position with no split changes nothing.
    ''' </summary>
    Public Sub DeleteVertSplitter(ByVal intVertIndex As Integer)
        On Error GoTo Err_
        Dim intListPosition As Integer
        Dim objParsingDefinition As CParsingDefinition

        For intListPosition = 0 To mlstParsingDefinitions.Count - 1
            objParsingDefinition = mlstParsingDefinitions(intListPosition)
            If intVertIndex = objParsingDefinition.Start Then
                mlstParsingDefinitions.RemoveAt(intListPosition)
                Exit For
            End If
            objParsingDefinition = Nothing
        Next

        On Error Resume Next
        Exit Sub


Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Runs Validate on a new thread and returns at once. The validation events are raised on that
    ''' worker thread, so UI handlers must marshal to the UI thread. RecordSet must already hold
    ''' parsed rows, for example from ParseData, with a column for each parsing definition.
    ''' </summary>
    Public Sub BeginValidate()
        On Error GoTo Err_
        mobjValidationThread = New Threading.Thread(AddressOf Validate)
        mobjValidationThread.Start()

        On Error Resume Next
        Exit Sub


Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Aborts the worker thread and clears Validated. Without a prior BeginValidate the thread
    ''' field is Nothing; the error is logged and Validated is still set to False.
    ''' </summary>
    Public Sub AbortValidate()
        On Error GoTo Err_
        mobjValidationThread.Abort()
        Me.Validated = False

        On Error Resume Next
        Exit Sub


Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Infers a type for each parsing definition from the matching RecordSet column. A column stays
    ''' Date only if every non-empty value passes Date.TryParse, Number only if every one passes
    ''' IsNumeric, and Boolean only if every one passes Boolean.TryParse. The first surviving type
    ''' in that order wins, otherwise Text. For CSV and fixed-width sources an empty value rules out
    ''' all three. A RecordSet with no rows keeps every flag set, so each field becomes Date.
    ''' </summary>
    Private Sub Validate()
        'Validate that the field data is the same

        Dim intPercentComplete As Integer = 0

        On Error GoTo Err_

        ' The loop count comes from the parsing definitions, and intCounter walks the RecordSet
        ' columns in step with it, so both must be in the same order.
        Dim intFieldCount As Integer = mlstParsingDefinitions.Count

        Dim intCounter As Integer = 0

        For intFieldIndex = 0 To intFieldCount - 1
            Dim blnStillDateType As Boolean = True
            Dim blnStillNumberType As Boolean = True
            Dim blnStillBooleanType As Boolean = True
            For intRow = 0 To mobjRecordSet.Rows.Count - 1
                Dim objValue As Object = Me.mobjRecordSet.Rows(intRow)(intCounter)


                ' For Excel and XML sources, empty values are skipped without affecting any flag.
                If String.IsNullOrEmpty(objValue.ToString) Then
                    'Validate that Empty fields in CSV/SDF are empty fields
                    If mvenmDatabaseType = genmDataSourceType.dstCSV OrElse mvenmDatabaseType = genmDataSourceType.dstSDF Then
                        blnStillDateType = False
                        blnStillNumberType = False
                        blnStillBooleanType = False
                        objValue = ""
                    End If
                Else
                    If blnStillDateType Then
                        Dim dtTest As Date
                        If Not Date.TryParse(objValue.ToString, dtTest) Then
                            blnStillDateType = False
                        End If
                        'IsDate is a lot slower than .TryParse
                    End If

                    If blnStillNumberType Then
                        If Not IsNumeric(objValue.ToString) Then
                            blnStillNumberType = False
                        End If
                    End If

                    If blnStillBooleanType Then
                        Dim blnTest As Boolean
                        If Not Boolean.TryParse(objValue.ToString, blnTest) Then
                            blnStillBooleanType = False
                        End If
                    End If
                End If

            Next
            If blnStillDateType Then
                mlstParsingDefinitions(intFieldIndex).Type = genmFTDataTypes.ftdDate
            ElseIf blnStillNumberType Then
                mlstParsingDefinitions(intFieldIndex).Type = genmFTDataTypes.ftdNumber
            ElseIf blnStillBooleanType Then
                mlstParsingDefinitions(intFieldIndex).Type = genmFTDataTypes.ftdBoolean
            Else
                mlstParsingDefinitions(intFieldIndex).Type = genmFTDataTypes.ftdText
            End If

            ' Progress is reported after each field as its index over the field count: with 4
            ' fields that is 0, 25, 50 and 75, then 100 once the loop ends.
            intPercentComplete = CInt((intFieldIndex / intFieldCount) * 100)
            RaiseEvent UpdateValidationPercentage(intPercentComplete)

            intCounter = intCounter + 1

        Next

        RaiseEvent UpdateValidationPercentage(100)

        ' Validated is set before ValidationComplete is raised, so handlers already see it as
        ' True.
        Me.Validated = True
        RaiseEvent ValidationComplete()


Exit_Here:
        On Error Resume Next
        Exit Sub


Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next

    End Sub


    ''' <summary>
    ''' Cleans a field name in place. Control characters, !, ., [, ], ` and DEL are removed, and
    ''' spaces before the first kept character are dropped; later spaces, including trailing ones,
    ''' stay. ' [Order.No] ' becomes 'OrderNo '. The result is True unless an error occurs.
    ''' </summary>
    Private Function LegalizeACCDBFieldNames(ByRef strFieldName As String) As Boolean
        Dim strLegalFieldName As String = String.Empty
        Dim blnPreviousCharWasLegal As Boolean = False
        On Error GoTo Err_
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(Reflection.MethodBase.GetCurrentMethod())
            End If
        End If

        For Each objchar As Char In strFieldName
            Select Case Asc(objchar)
                Case 0 To 31 'remove all control characters from field names. Tab can be a problem for the SQL's
                    ' Remove completely
                Case 32 'Space
                    ' The flag is set only by a kept non-space character, so removed characters at
                    ' the start do not end the run of leading spaces.
                    If Not blnPreviousCharWasLegal Then
                        'Do Not allow the field name to start with a space
                        Continue For
                    Else
                        strLegalFieldName = strLegalFieldName & objchar
                    End If
                Case 33 'Exlamation REMOVE
                Case 46 'Period REMOVE
                Case 91, 93 '[ or ]  REMOVE
                Case 96 '`  REMOVE
                Case 127 'Delete char REMOVE
                    ' Remove completely
                Case Else
                    ' else Character is OK!
                    strLegalFieldName = strLegalFieldName & objchar
                    blnPreviousCharWasLegal = True
            End Select
        Next

        ' strFieldName is ByRef, so the caller's variable receives the cleaned name.
        strFieldName = strLegalFieldName

        LegalizeACCDBFieldNames = True
        On Error Resume Next
        If mobjDiag Is Nothing Then
            Exit Function
        Else
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(Reflection.MethodBase.GetCurrentMethod())
            End If
        End If
        Exit Function
Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
            End If
        End If

        MyPrintErr(Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Cleans a delimited header line in place. Each name is legalized, then renamed with _n until
    ''' it differs from every name before it, and the names are joined again with the delimiter. The
    ''' suffix counter runs across the whole line: 'Id,Name,Name,Name' becomes
    ''' 'Id,Name,Name_1,Name_2', and 'A,A,B,B' becomes 'A,A_1,B,B_2'. A line without the delimiter,
    ''' an empty line, or more than 1000 renames returns False and leaves the line unchanged.
    ''' </summary>
    Private Function LegalizeACCDBFieldNamesForCSV(ByRef strRecordForFieldNames As String) As Boolean
        Dim strDelimiter As String = String.Empty
        Dim aryRecords() As String = Nothing
        Dim aryRecordsLegalized() As String = Nothing
        Dim lngRecordCount As Integer = 0
        Dim lngCurrentRecordIndex As Integer = 0
        Dim strCurrentFieldName As String = String.Empty
        Dim blnCurrentFieldNameExists As Boolean = False
        Dim lngDupeCounter As Integer = 0
        Dim strAppendValue As String = String.Empty
        Dim strEvaluationFieldName As String = String.Empty
        Dim lngAryLegalizedCount As Integer = 0
        Dim strCreatedRecord As String = String.Empty
        Dim blnFirstSegmentFailed As Boolean = True
        Dim blnRecord As Boolean = False
        On Error GoTo Err_
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(Reflection.MethodBase.GetCurrentMethod())
            End If
        End If
        'Default to false
        LegalizeACCDBFieldNamesForCSV = blnRecord
        'Get the proper delimiter value
        strDelimiter = Me.strDelimiter
        If Len(strRecordForFieldNames) > 0 Then
            If InStr(strRecordForFieldNames, strDelimiter, CompareMethod.Text) > 0 Then
                aryRecords = Split(strRecordForFieldNames, strDelimiter)
                For lngCurrentRecordIndex = 0 To aryRecords.Count - 1
                    strCurrentFieldName = aryRecords(lngCurrentRecordIndex)
                    ReDim Preserve aryRecordsLegalized(lngAryLegalizedCount)
                    If LegalizeACCDBFieldNames(strCurrentFieldName) Then
                        strEvaluationFieldName = strCurrentFieldName
                        Do
                            blnCurrentFieldNameExists = False
                            ' The current slot is still Nothing during this scan, and VB compares
                            ' Nothing equal to an empty string. An empty name therefore always
                            ' matches and becomes Field_n, even when it is the first.
                            For lngRecordCount = 0 To aryRecordsLegalized.Count - 1
                                If aryRecordsLegalized(lngRecordCount) = strEvaluationFieldName Then
                                    'found a match for the current record field name
                                    blnCurrentFieldNameExists = True
                                    'increment the field name dupe counter
                                    lngDupeCounter = lngDupeCounter + 1
                                    'construct the current append value with _ + count.
                                    strAppendValue = "_" & lngDupeCounter.ToString
                                    If strEvaluationFieldName = "" Then
                                        'set empty fieldname
                                        strEvaluationFieldName = "Field" & strAppendValue
                                    Else
                                        'append "_" with the count.
                                        strEvaluationFieldName = strCurrentFieldName & strAppendValue
                                    End If
                                    'Just validate this edge condition.
                                    If lngDupeCounter > 1000 Then
                                        GoTo Exit_Function
                                    Else
                                        'break out of the current dupe seach for this
                                        'evaluation name.
                                        Exit For
                                    End If
                                End If
                            Next
                        Loop While blnCurrentFieldNameExists
                        'If the field has been moved to a different string, then replace the string with the new adjusted field name.
                        aryRecordsLegalized(lngAryLegalizedCount) = strEvaluationFieldName
                    End If
                    'increment the counter which would be the key to the newly sized legalized array
                    lngAryLegalizedCount = lngAryLegalizedCount + 1
                Next
                'recreate the original string record with the legalized fieldnames
                For Each aryField In aryRecordsLegalized
                    ' The first name is added without a leading delimiter and the rest with one.
                    If blnFirstSegmentFailed Then
                        blnFirstSegmentFailed = False
                        strCreatedRecord = strCreatedRecord & aryField
                    Else
                        strCreatedRecord = strCreatedRecord & strDelimiter & aryField
                    End If
                Next
                blnRecord = True
            End If
        End If
Exit_Function:
        On Error Resume Next
        ' The caller's text changes only on success.
        If blnRecord = True Then
            strRecordForFieldNames = strCreatedRecord
        End If
        LegalizeACCDBFieldNamesForCSV = blnRecord
        If mobjDiag Is Nothing Then
            Exit Function
        Else
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(Reflection.MethodBase.GetCurrentMethod())
                mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "LegalizeACCDBFieldNamesForCSV = " & blnRecord.ToString,,, False)
            End If
        End If
        Exit Function
Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
            End If
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Cleans a fixed-width header line in place, using the current parsing definitions to cut it
    ''' into names. Each name is legalized, trimmed and made unique with _n, with the counter
    ''' restarting for each name. When the suffix would not fit the slice width (the last column
    ''' excepted), narrow slices take just the counter digits and wider ones keep the name's last
    ''' characters plus the suffix. The names are laid back at their Starts with space padding. With
    ''' only the default single definition, the whole line is one name.
    ''' </summary>
    Private Function LegalizeACCDBFieldNamesForSDF(ByRef strRecordForFieldNames As String) As Boolean
        Dim aryRecords() As String = Nothing
        Dim aryRecordsLegalized() As String = Nothing
        Dim lngRecordCount As Integer = 0
        Dim lngCurrentRecordIndex As Integer = 0
        Dim strCurrentFieldName As String = String.Empty
        Dim blnCurrentFieldNameExists As Boolean = False
        Dim lngDupeCounter As Integer = 0
        Dim strAppendValue As String = String.Empty
        Dim strEvaluationFieldName As String = String.Empty
        Dim lngAryLegalizedCount As Integer = 0
        Dim strCreatedRecord As String = String.Empty
        Dim blnRecord As Boolean = False
        Dim objPDefCurrent As CParsingDefinition = Nothing
        Dim objPDefNext As CParsingDefinition = Nothing
        Dim intRecordLength As Integer = 0
        Dim lngParseSize As Integer = 0
        Dim objStringBuilder As New System.Text.StringBuilder

        On Error GoTo Err_
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(Reflection.MethodBase.GetCurrentMethod())
            End If
        End If

        'Default to false
        LegalizeACCDBFieldNamesForSDF = blnRecord

        intRecordLength = Len(strRecordForFieldNames)
        ' Nothing is done for an empty line or an empty definition list, and the result stays
        ' False.
        If Len(strRecordForFieldNames) > 0 AndAlso Me.mlstParsingDefinitions.Count > 0 Then
            ReDim aryRecords(Me.mlstParsingDefinitions.Count - 1)
            'Loop through the definitions to create the array of columns
            For lngCurrentRecordIndex = 0 To Me.mlstParsingDefinitions.Count - 1
                objPDefCurrent = mlstParsingDefinitions(lngCurrentRecordIndex)
                If lngCurrentRecordIndex < Me.mlstParsingDefinitions.Count - 1 Then
                    objPDefNext = mlstParsingDefinitions(lngCurrentRecordIndex + 1)
                    lngParseSize = objPDefNext.Start - objPDefCurrent.Start
                    aryRecords(lngCurrentRecordIndex) = Mid(strRecordForFieldNames, objPDefCurrent.Start + 1, lngParseSize)
                Else
                    lngParseSize = intRecordLength - objPDefCurrent.Start
                    aryRecords(lngCurrentRecordIndex) = Mid(strRecordForFieldNames, objPDefCurrent.Start + 1, lngParseSize)
                End If
            Next
            'Legalize all the field names found in the col header record.
            For lngCurrentRecordIndex = 0 To aryRecords.Count - 1
                'Reset for duplicate fieldname
                lngDupeCounter = 0
                strCurrentFieldName = aryRecords(lngCurrentRecordIndex)
                ReDim Preserve aryRecordsLegalized(lngAryLegalizedCount)
                If LegalizeACCDBFieldNames(strCurrentFieldName) Then
                    ' Trimming here means the uniqueness check compares names without their
                    ' padding.
                    strEvaluationFieldName = strCurrentFieldName.Trim
                    strCurrentFieldName = strCurrentFieldName.Trim
                    Do
                        blnCurrentFieldNameExists = False
                        For lngRecordCount = 0 To aryRecordsLegalized.Count - 1
                            If aryRecordsLegalized(lngRecordCount) = strEvaluationFieldName Then
                                'found a match for the current record field name
                                blnCurrentFieldNameExists = True
                                'increment the field name dupe counter
                                lngDupeCounter = lngDupeCounter + 1
                                'construct the current append value with _ + count.
                                strAppendValue = "_" & lngDupeCounter.ToString
                                'The amount of characters used by appending
                                If Len(strCurrentFieldName) + Len(strAppendValue) > Len(aryRecords(lngCurrentRecordIndex)) _
                                AndAlso lngCurrentRecordIndex < aryRecords.Count - 1 Then

                                    ' Narrow slices: a 1-wide slice takes counters 1 to 9 and a
                                    ' 2-wide slice 1 to 19. Beyond that, the header is left
                                    ' unchanged and False is returned.
                                    If Len(aryRecords(lngCurrentRecordIndex)) = 1 Then
                                        strEvaluationFieldName = lngDupeCounter.ToString
                                        If lngDupeCounter > 9 Then
                                            GoTo Exit_Function
                                        Else
                                            Exit For
                                        End If
                                    ElseIf Len(aryRecords(lngCurrentRecordIndex)) = 2 Then
                                        strEvaluationFieldName = lngDupeCounter.ToString
                                        If lngDupeCounter > 19 Then
                                            GoTo Exit_Function
                                        Else
                                            Exit For
                                        End If
                                    Else
                                        If Len(aryRecords(lngCurrentRecordIndex)) - Len(strAppendValue) > 0 Then
                                            ' Example: 'Amount' in a 6-wide slice with suffix _1
                                            ' keeps the characters from position 4 and becomes
                                            ' 'ount_1'.
                                            strEvaluationFieldName = Mid(strCurrentFieldName, Len(strCurrentFieldName) - Len(strAppendValue)) & strAppendValue
                                        Else
                                            GoTo Exit_Function
                                        End If
                                    End If
                                Else
                                    strEvaluationFieldName = strCurrentFieldName & strAppendValue
                                End If

                                'Prohibit Excessive field names
                                If lngDupeCounter > 100 Then
                                    GoTo Exit_Function
                                Else
                                    'break out of the current dupe seach for this
                                    'evaluation name.
                                    Exit For
                                End If
                            End If
                        Next
                    Loop While blnCurrentFieldNameExists
                    'If the field has been moved to a different string, then replace the string with the new adjusted field name.
                    aryRecordsLegalized(lngAryLegalizedCount) = strEvaluationFieldName
                End If
                'increment the counter which would be the key to the newly sized legalized array
                lngAryLegalizedCount = lngAryLegalizedCount + 1
            Next
            'recreate the original string record with the legalized fieldnames
            For lngCurrentRecordIndex = 0 To Me.mlstParsingDefinitions.Count - 1
                ' Each later name starts at its Start, padded with spaces. If the text already
                ' reaches that point, a single space separates the names, so an overlong name
                ' pushes the rest to the right.
                If lngCurrentRecordIndex <> 0 Then
                    If objStringBuilder.Length < Me.mlstParsingDefinitions(lngCurrentRecordIndex).Start Then
                        For intNewPosition = objStringBuilder.Length To Me.mlstParsingDefinitions(lngCurrentRecordIndex).Start - 1
                            objStringBuilder.Append(" ")
                        Next
                    ElseIf objStringBuilder.Length >= Me.mlstParsingDefinitions(lngCurrentRecordIndex).Start Then
                        objStringBuilder.Append(" ")
                    End If
                End If

                objStringBuilder.Append(aryRecordsLegalized(lngCurrentRecordIndex))
            Next
            ' The rebuilt line must be at least as long as the original, and trimming the last
            ' name can shorten it. 'ID  NAME  ' with Starts 0 and 4 rebuilds to 'ID  NAME' (8 <
            ' 10), so False is returned and the line is left unchanged.
            If objStringBuilder.Length >= intRecordLength Then
                blnRecord = True
            End If
        End If
Exit_Function:
        On Error Resume Next
        If blnRecord = True Then
            strRecordForFieldNames = objStringBuilder.ToString
        End If

        LegalizeACCDBFieldNamesForSDF = blnRecord

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(Reflection.MethodBase.GetCurrentMethod())
                mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "LegalizeACCDBFieldNamesForSDF = " & blnRecord.ToString,,, False)
                mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "strRecordForFieldNames = [" & strRecordForFieldNames & "]",,, False)
            End If
        End If
        objStringBuilder = Nothing
        objPDefCurrent = Nothing
        objPDefNext = Nothing
        Exit Function
Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
            End If
        End If

        MyPrintErr(Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Renames strFieldName with _1, _2 and so on until no RecordSet column has that exact name,
    ''' always suffixing the original: with columns Name and Name_1, Name becomes Name_2. With no
    ''' RecordSet or no columns yet, it returns False and leaves the name alone, which makes callers
    ''' write a trace line for the first column. More than 100 tries also returns False with the
    ''' name unchanged.
    ''' </summary>
    Private Function CorrectDuplicateFieldNames(ByRef strFieldName As String) As Boolean
        Dim strCorrectFieldName As String = String.Empty
        Dim blnCurrentFieldNameExists As Boolean = False
        Dim intDupeCounter As Integer = 0
        Dim strAppendValue As String = String.Empty
        On Error GoTo Err_
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(Reflection.MethodBase.GetCurrentMethod())
            End If
        End If
        If mobjRecordSet Is Nothing OrElse mobjRecordSet.Columns.Count = 0 Then
            'nothing to legalize
            GoTo Exit_Function
        Else
            'look for duplicate fieldnames in the current recordset.
            strCorrectFieldName = strFieldName
            Do
                blnCurrentFieldNameExists = False
                For Each objColumn As DataColumn In mobjRecordSet.Columns
                    If objColumn.ColumnName = strCorrectFieldName Then
                        'found a match for the current record field name
                        blnCurrentFieldNameExists = True
                        'increment the field name dupe counter
                        intDupeCounter = intDupeCounter + 1
                        'construct the current append value with _ + count.
                        strAppendValue = "_" & intDupeCounter.ToString
                        'append "_" with the count.
                        strCorrectFieldName = strFieldName & strAppendValue
                        'Just validate this edge condition.
                        If intDupeCounter > 100 Then
                            GoTo Exit_Function
                        Else
                            'break out of the current dupe seach for this
                            'evaluation name.
                            Exit For
                        End If
                    End If
                Next
            Loop While blnCurrentFieldNameExists
            'If the field has been moved to a different string, then replace the string with the new adjusted field name.
            strFieldName = strCorrectFieldName
            CorrectDuplicateFieldNames = True
        End If
Exit_Function:
        On Error Resume Next
        If mobjDiag Is Nothing Then
            Exit Function
        Else
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(Reflection.MethodBase.GetCurrentMethod())
            End If
        End If
        Exit Function
Err_:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
            End If
        End If

        MyPrintErr(Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Function

End Class
