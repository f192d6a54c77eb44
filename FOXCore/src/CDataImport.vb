Imports System.IO
Imports FOXEnum

''' <summary>
''' Converts what an import template reads into the output database it names: an Access table
''' (named after the output file) or a fixed-width text file, with the template's enabled
''' creation definitions as its fields.
''' </summary>
Public Class CDataImport
    Implements IDisposable

    Private mobjDiag As FOXDiag.CDiag

    Public Event FTError(ByRef strMsg As String, ByRef strMsgTitle As String, ByVal intErrNum As Integer, ByVal intFlags As Integer)
    Public Event FTNotify(ByRef strMsg As String)
    Public Event FTQuery(ByRef strMsg As String, ByRef strMsgTitle As String, ByRef btnResponse As genmMsgBoxResult, ByVal btnDefault As genmMsgBoxResult)

    Public Property Diag As FOXDiag.CDiag
        Get
            Return mobjDiag
        End Get
        Set(ByVal value As FOXDiag.CDiag)
            mobjDiag = value
        End Set
    End Property

    ''' <summary>
    ''' A table name Access takes: letters, digits and underscores, not starting with a digit.
    ''' </summary>
    Public Function LegalizeTableName(ByVal strName As String) As String
        ' Example: "9 Sales-Q1" becomes "9_Sales_Q1" and then, because it starts with a digit,
        ' "T9_Sales_Q1". Nothing or an empty name gives "T". Letters outside A–Z, such as accented
        ' ones, become underscores.
        Dim strLegal As String = System.Text.RegularExpressions.Regex.Replace(If(strName, ""), "[^A-Za-z0-9_]", "_")
        If strLegal = "" OrElse Char.IsDigit(strLegal(0)) Then strLegal = "T" & strLegal
        Return strLegal
    End Function

    ''' <summary>
    ''' Reads the template's data and writes it to its DatabaseOutfile. An existing output file is
    ''' replaced only when blnOverwrite is set.
    ''' </summary>
    Public Function Convert(ByVal objTemplate As CImportTemplate, ByVal blnOverwrite As Boolean) As genmConvertErrorCode
        Dim strOutFile As String
        Dim lstFields As New List(Of Integer)
        Try
            ' Backslashes are turned into the platform separator, so a template path written with
            ' backslashes still resolves where the separator is "/".
            strOutFile = If(objTemplate.DatabaseOutfile, "").Replace("\"c, Path.DirectorySeparatorChar)
            If strOutFile.Trim = "" Then Return genmConvertErrorCode.InvalidOutputFilename
            If objTemplate.CreationDefinitions Is Nothing OrElse objTemplate.CreationDefinitions.Count = 0 Then Return genmConvertErrorCode.CreationDefs_NoFieldsDefined
            ' lstFields holds the indexes of the enabled definitions, in definition order. The
            ' writers use each index both as the definition and as the record set column, so
            ' definitions must line up with the columns.
            For intField As Integer = 0 To objTemplate.CreationDefinitions.Count - 1
                If objTemplate.CreationDefinitions(intField).Enabled Then lstFields.Add(intField)
            Next
            If lstFields.Count = 0 Then Return genmConvertErrorCode.CreationDefs_NoFieldsEnabled
            ' Names are compared case-blind, so enabled fields "Name" and "NAME" fail here.
            ' Disabled definitions are not counted.
            If lstFields.Select(Function(intField) objTemplate.CreationDefinitions(intField).Name.ToUpperInvariant).Distinct.Count <> lstFields.Count Then
                Return genmConvertErrorCode.ConvertFail_DuplicateNames
            End If
            ' This check comes before any data is read, so a declined overwrite costs no read. The
            ' old file is deleted before reading, though, so a later failure leaves no output
            ' file.
            If File.Exists(strOutFile) Then
                If Not blnOverwrite Then Return genmConvertErrorCode.OverwriteDeclined
                Try
                    File.Delete(strOutFile)
                Catch ex As Exception
                    Return genmConvertErrorCode.ConvertFail_FailedOverwriteDelete
                End Try
            End If

            ' For CSV and SDF input, the fetched OutData has to be parsed into RecordSet before
            ' RecordSet is tested. For other input types, RecordSet is tested as GetData left it.
            objTemplate.GetData(False)
            If objTemplate.InputDatabaseType = genmDataSourceType.dstCSV OrElse objTemplate.InputDatabaseType = genmDataSourceType.dstSDF Then
                If Not objTemplate.ParseData(objTemplate.OutData) Then Return genmConvertErrorCode.ConvertFail_Generic
            End If
            If objTemplate.RecordSet Is Nothing Then Return genmConvertErrorCode.ConvertFail_Generic

            ' An output type other than Access or fixed width fails here, after any existing
            ' output file has already been deleted.
            Select Case objTemplate.OutputDatabaseType
                Case genmOutputDatabaseType.odtAccess
                    WriteAccess(objTemplate, lstFields, strOutFile)
                Case genmOutputDatabaseType.genmFixed
                    WriteFixed(objTemplate, lstFields, strOutFile)
                Case Else
                    Return genmConvertErrorCode.ConvertFail_Generic
            End Select
            Return genmConvertErrorCode.Success
        Catch ex As Exception
            ' Any exception is both printed and raised as FTError with the title "Import" and
            ' flags 0, and then reported to the caller as a generic failure.
            FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, ex.Message)
            Dim strMsg As String = ex.Message
            Dim strTitle As String = "Import"
            RaiseEvent FTError(strMsg, strTitle, Err.Number, 0)
            Return genmConvertErrorCode.ConvertFail_Generic
        End Try
    End Function

    Private Sub WriteAccess(ByVal objTemplate As CImportTemplate, ByVal lstFields As List(Of Integer), ByVal strOutFile As String)
        ' The table takes the output file's base name, so "out\my data.mdb" gives the table
        ' "my_data".
        Dim strTable As String = LegalizeTableName(Path.GetFileNameWithoutExtension(strOutFile))
        ' The empty database file must exist before DAO can open it.
        CCorePrep.CreateEmptyDatabase(strOutFile)
        Dim objDB As DAO.Database = New DAO.DBEngine().OpenDatabase(strOutFile)
        Try
            Dim objTableDef As DAO.TableDef = objDB.CreateTableDef(strTable)
            For Each intField As Integer In lstFields
                With objTemplate.CreationDefinitions(intField)
                    ' Sizes from 1 to 255 are used as given, and any other length becomes 255. For
                    ' example, a text definition of length 300 becomes a memo field created with
                    ' size 255.
                    objTableDef.Fields.Append(objTableDef.CreateField(.Name, DAOType(.Type, .Length), If(.Length > 0 AndAlso .Length <= 255, .Length, 255)))
                End With
            Next
            objDB.TableDefs.Append(objTableDef)
            Dim rst As DAO.Recordset = objDB.OpenRecordset(strTable, DAO.RecordsetTypeEnum.dbOpenTable)
            For Each objRow As DataRow In objTemplate.RecordSet.Rows
                rst.AddNew()
                For intOut As Integer = 0 To lstFields.Count - 1
                    ' Output field intOut is filled from record set column lstFields(intOut). A
                    ' row too short for that index gives "". Values are trimmed, and empty ones
                    ' are not written, so the field keeps its default.
                    Dim strValue As String = If(lstFields(intOut) < objRow.ItemArray.Length, CStr(objRow(lstFields(intOut)) & "").Trim, "")
                    If strValue <> "" Then rst.Fields(intOut).Value = strValue
                Next
                rst.Update()
            Next
            rst.Close()
        Finally
            ' Closing in Finally releases the database even when table creation or a row write
            ' throws.
            objDB.Close()
        End Try
    End Sub

    Private Shared Function DAOType(ByVal venmType As genmFTDataTypes, ByVal intLength As Integer) As Short
        Select Case venmType
            Case genmFTDataTypes.ftdInteger, genmFTDataTypes.ftdLong : Return DAO.DataTypeEnum.dbLong
            Case genmFTDataTypes.ftdNumber, genmFTDataTypes.ftdDouble, genmFTDataTypes.ftdDecimal : Return DAO.DataTypeEnum.dbDouble
            Case genmFTDataTypes.ftdCurrency : Return DAO.DataTypeEnum.dbCurrency
            Case genmFTDataTypes.ftdDate : Return DAO.DataTypeEnum.dbDate
            Case genmFTDataTypes.ftdBoolean : Return DAO.DataTypeEnum.dbBoolean
            Case genmFTDataTypes.ftdMemo : Return DAO.DataTypeEnum.dbMemo
            ' Any type not listed above becomes text when its length is 255 or less and memo when
            ' it is longer. For example, length 50 gives text and length 300 gives memo.
            Case Else : Return If(intLength > 255, DAO.DataTypeEnum.dbMemo, DAO.DataTypeEnum.dbText)
        End Select
    End Function

    Private Shared Sub WriteFixed(ByVal objTemplate As CImportTemplate, ByVal lstFields As List(Of Integer), ByVal strOutFile As String)
        Dim objLines As New List(Of String)
        For Each objRow As DataRow In objTemplate.RecordSet.Rows
            Dim objLine As New System.Text.StringBuilder
            For Each intField As Integer In lstFields
                ' A length of 0 or less still yields a one-character column. Left cuts and
                ' PadRight fills with spaces, so with width 5, "Smithson" becomes "Smith" and "Al"
                ' becomes "Al" followed by three spaces. Unlike the Access path, values are not
                ' trimmed.
                Dim intLength As Integer = Math.Max(1, objTemplate.CreationDefinitions(intField).Length)
                Dim strValue As String = If(intField < objRow.ItemArray.Length, CStr(objRow(intField) & ""), "")
                objLine.Append(Left(strValue, intLength).PadRight(intLength))
            Next
            objLines.Add(objLine.ToString)
        Next
        ' An empty record set still produces an output file, with no lines in it.
        File.WriteAllLines(strOutFile, objLines)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only the diagnostics reference is dropped; there is nothing else to release.
        mobjDiag = Nothing
    End Sub
End Class
