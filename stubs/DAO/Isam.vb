' Part of the DAO stand-in: reads and writes the files of a dBASE III or Text ISAM folder, one table a file.
Imports System.IO
Imports System.Text
Imports Mono.Data.Sqlite

Namespace Microsoft.Office.Interop.Access.Dao

  ''' <summary>
  ''' Loads a dBASE III file or a comma-separated text file into a new SQLite table through the
  ''' Database connection, and writes such a table back out in the same format. Field layouts read
  ''' from a dBASE header are kept in mdicDbfFields, so that a later SaveDbf keeps the original
  ''' kinds, lengths and decimals. Columns without a kept layout get a layout chosen from their DAO
  ''' type.
  ''' </summary>
  Friend Class CDbfField
    Public Name As String
    Public Kind As Char
    Public Length As Integer
    Public Decimals As Integer
  End Class

  Friend Class CIsam
    Private Shared ReadOnly mobjCulture As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

    Private Shared Function DbfEncoding() As Encoding
      Try
        Return Encoding.GetEncoding(1252)
      Catch ex As Exception
        Return Encoding.GetEncoding(28591)
      End Try
    End Function

    Private Shared Sub Insert(ByVal objDatabase As Database, ByVal strTable As String, ByVal lstNames As List(Of String), ByVal lstRows As List(Of Object()))
      Dim strSQL As String = "INSERT INTO [" & strTable & "] (" & String.Join(", ", lstNames.Select(Function(s) "[" & s & "]")) & ") VALUES (" &
                             String.Join(", ", Enumerable.Range(0, lstNames.Count).Select(Function(i) "@p" & i)) & ")"
      Using objTransaction As SqliteTransaction = objDatabase.mobjConnection.BeginTransaction()
        For Each objRow As Object() In lstRows
          objDatabase.NonQuery(strSQL, objRow)
        Next
        objTransaction.Commit()
      End Using
    End Sub

    Friend Shared Sub LoadDbf(ByVal objDatabase As Database, ByVal strTable As String, ByVal strFile As String)
      Dim bytData As Byte() = File.ReadAllBytes(strFile)
      If bytData.Length < 33 Then Return
      Dim objEncoding As Encoding = DbfEncoding()
      Dim intRecords As Integer = BitConverter.ToInt32(bytData, 4)
      Dim intHeader As Integer = BitConverter.ToUInt16(bytData, 8)
      Dim intRecordLength As Integer = BitConverter.ToUInt16(bytData, 10)
      Dim lstFields As New List(Of CDbfField)
      Dim intPos As Integer = 32
      While intPos + 32 <= bytData.Length AndAlso bytData(intPos) <> &HD
        Dim strName As String = objEncoding.GetString(bytData, intPos, 11)
        If strName.IndexOf(ChrW(0)) >= 0 Then strName = strName.Substring(0, strName.IndexOf(ChrW(0)))
        lstFields.Add(New CDbfField With {.Name = strName.Trim(), .Kind = Char.ToUpperInvariant(ChrW(bytData(intPos + 11))), .Length = bytData(intPos + 16), .Decimals = bytData(intPos + 17)})
        intPos += 32
      End While
      Dim lstDecl As New List(Of String)
      For Each objField As CDbfField In lstFields
        Dim strDecl As String
        Select Case objField.Kind
          Case "N"c, "F"c : strDecl = If(objField.Decimals = 0 AndAlso objField.Length < 10, "INTEGER", "DOUBLE")
          Case "L"c : strDecl = "BIT"
          Case "D"c : strDecl = "DATETIME"
          Case "M"c : strDecl = "LONGTEXT"
          Case Else : strDecl = "VARCHAR(" & objField.Length & ")"
        End Select
        lstDecl.Add("[" & objField.Name & "] " & strDecl)
      Next
      objDatabase.NonQuery("CREATE TABLE [" & strTable & "] (" & String.Join(", ", lstDecl) & ")")
      objDatabase.mdicDbfFields(strTable) = lstFields
      Dim lstRows As New List(Of Object())
      For intRecord As Integer = 0 To intRecords - 1
        Dim intStart As Integer = intHeader + intRecord * intRecordLength
        If intStart + intRecordLength > bytData.Length Then Exit For
        If bytData(intStart) = AscW("*"c) Then Continue For
        Dim objRow(lstFields.Count - 1) As Object
        Dim intAt As Integer = intStart + 1
        For intIndex As Integer = 0 To lstFields.Count - 1
          Dim objField As CDbfField = lstFields(intIndex)
          Dim strText As String = objEncoding.GetString(bytData, intAt, objField.Length)
          intAt += objField.Length
          Dim objValue As Object = DBNull.Value
          Select Case objField.Kind
            Case "N"c, "F"c
              Dim dblValue As Double
              If Double.TryParse(strText.Trim(), Globalization.NumberStyles.Float, mobjCulture, dblValue) Then objValue = If(objField.Decimals = 0 AndAlso objField.Length < 10, CObj(CLng(dblValue)), CObj(dblValue))
            Case "L"c
              If "TtYy".IndexOf(strText(0)) >= 0 Then objValue = -1 Else If "FfNn".IndexOf(strText(0)) >= 0 Then objValue = 0
            Case "D"c
              Dim datValue As DateTime
              If DateTime.TryParseExact(strText.Trim(), "yyyyMMdd", mobjCulture, Globalization.DateTimeStyles.None, datValue) Then objValue = Database.StoreValue(datValue)
            Case "M"c
            Case Else
              objValue = strText.TrimEnd(" "c, ChrW(0))
          End Select
          objRow(intIndex) = objValue
        Next
        lstRows.Add(objRow)
      Next
      Insert(objDatabase, strTable, lstFields.Select(Function(f) f.Name).ToList(), lstRows)
    End Sub

    Friend Shared Sub SaveDbf(ByVal objDatabase As Database, ByVal strTable As String, ByVal strFile As String)
      Dim objEncoding As Encoding = DbfEncoding()
      Dim lstKnown As List(Of CDbfField) = Nothing
      objDatabase.mdicDbfFields.TryGetValue(strTable, lstKnown)
      Dim lstColumns As List(Of CColumn) = objDatabase.Columns(strTable)
      Dim lstFields As New List(Of CDbfField)
      For Each objColumn As CColumn In lstColumns
        Dim objField As CDbfField = If(lstKnown Is Nothing, Nothing, lstKnown.FirstOrDefault(Function(f) String.Equals(f.Name, objColumn.Name, StringComparison.OrdinalIgnoreCase)))
        If objField Is Nothing Then
          objField = New CDbfField With {.Name = objColumn.Name}
          Select Case objColumn.Type
            Case DataTypeEnum.dbBoolean : objField.Kind = "L"c : objField.Length = 1
            Case DataTypeEnum.dbDate : objField.Kind = "D"c : objField.Length = 8
            Case DataTypeEnum.dbByte : objField.Kind = "N"c : objField.Length = 3
            Case DataTypeEnum.dbInteger : objField.Kind = "N"c : objField.Length = 6
            Case DataTypeEnum.dbLong : objField.Kind = "N"c : objField.Length = 9
            Case DataTypeEnum.dbBigInt : objField.Kind = "N"c : objField.Length = 19
            Case DataTypeEnum.dbSingle, DataTypeEnum.dbDouble, DataTypeEnum.dbCurrency, DataTypeEnum.dbDecimal
              objField.Kind = "N"c : objField.Length = 20 : objField.Decimals = 4
            Case Else : objField.Kind = "C"c : objField.Length = Math.Min(If(objColumn.Size > 0, objColumn.Size, 254), 254)
          End Select
        End If
        lstFields.Add(objField)
      Next
      objDatabase.mdicDbfFields(strTable) = lstFields
      Dim intRecordLength As Integer = 1 + lstFields.Sum(Function(f) f.Length)
      Dim lstRecords As New List(Of Byte())
      Using objCommand As New SqliteCommand("SELECT * FROM [" & strTable & "]", objDatabase.mobjConnection)
        Using objReader As SqliteDataReader = objCommand.ExecuteReader()
          While objReader.Read()
            Dim sbRecord As New StringBuilder(" ")
            For intIndex As Integer = 0 To lstFields.Count - 1
              Dim objField As CDbfField = lstFields(intIndex)
              Dim objValue As Object
              Try
                objValue = objReader.GetValue(intIndex)
              Catch ex As Exception
                objValue = objReader.GetString(intIndex)
              End Try
              Dim strText As String = ""
              If Not IsDBNull(objValue) Then
                Select Case objField.Kind
                  Case "N"c, "F"c
                    Dim objNumber As Object = Database.ReadValue(objValue, DataTypeEnum.dbDouble)
                    If TypeOf objNumber Is Double Then strText = CDbl(objNumber).ToString("F" & objField.Decimals, mobjCulture).PadLeft(objField.Length)
                  Case "L"c
                    strText = If(CBool(Database.ReadValue(objValue, DataTypeEnum.dbBoolean)), "T", "F")
                  Case "D"c
                    Dim objDate As Object = Database.ReadValue(objValue, DataTypeEnum.dbDate)
                    If TypeOf objDate Is DateTime Then strText = CDate(objDate).ToString("yyyyMMdd", mobjCulture)
                  Case "M"c
                  Case Else
                    strText = CStr(Database.ReadValue(objValue, DataTypeEnum.dbText))
                End Select
              End If
              If strText.Length > objField.Length Then strText = strText.Substring(0, objField.Length)
              sbRecord.Append(strText.PadRight(objField.Length))
            Next
            lstRecords.Add(objEncoding.GetBytes(sbRecord.ToString()))
          End While
        End Using
      End Using
      Using objStream As New FileStream(strFile, FileMode.Create, FileAccess.Write)
        Dim intHeader As Integer = 32 + 32 * lstFields.Count + 1
        Dim bytHeader(31) As Byte
        bytHeader(0) = 3
        bytHeader(1) = CByte(DateTime.Today.Year Mod 100) : bytHeader(2) = CByte(DateTime.Today.Month) : bytHeader(3) = CByte(DateTime.Today.Day)
        BitConverter.GetBytes(lstRecords.Count).CopyTo(bytHeader, 4)
        BitConverter.GetBytes(CUShort(intHeader)).CopyTo(bytHeader, 8)
        BitConverter.GetBytes(CUShort(intRecordLength)).CopyTo(bytHeader, 10)
        objStream.Write(bytHeader, 0, 32)
        For Each objField As CDbfField In lstFields
          Dim bytField(31) As Byte
          Dim bytName As Byte() = objEncoding.GetBytes(objField.Name)
          Array.Copy(bytName, bytField, Math.Min(bytName.Length, 10))
          bytField(11) = CByte(AscW(objField.Kind))
          bytField(16) = CByte(objField.Length)
          bytField(17) = CByte(objField.Decimals)
          objStream.Write(bytField, 0, 32)
        Next
        objStream.WriteByte(&HD)
        For Each bytRecord As Byte() In lstRecords
          objStream.Write(bytRecord, 0, intRecordLength)
        Next
        objStream.WriteByte(&H1A)
      End Using
    End Sub

    ''' <summary>
    ''' No Schema.ini is consulted here: the first record always supplies the column names, and
    ''' commas always separate the values. The Jet Text driver takes the header setting, the
    ''' delimiter and the column types from Schema.ini when that file is present.
    ''' </summary>
    Friend Shared Sub LoadText(ByVal objDatabase As Database, ByVal strTable As String, ByVal strFile As String)
      Dim lstRecords As List(Of List(Of String)) = ParseCsv(File.ReadAllText(strFile))
      If lstRecords.Count = 0 Then lstRecords.Add(New List(Of String) From {"F1"})
      Dim lstNames As List(Of String) = lstRecords(0).Select(Function(s, i) If(s.Trim() = "", "F" & (i + 1), s.Trim())).ToList()
      ' Every column is created as VARCHAR(255), so numbers and dates in a text file come back as
      ' text. The Jet Text driver instead guesses each column's type by scanning its rows.
      objDatabase.NonQuery("CREATE TABLE [" & strTable & "] (" & String.Join(", ", lstNames.Select(Function(s) "[" & s & "] VARCHAR(255)")) & ")")
      Dim lstRows As New List(Of Object())
      For Each lstRecord As List(Of String) In lstRecords.Skip(1)
        lstRows.Add(Enumerable.Range(0, lstNames.Count).Select(Function(i) If(i < lstRecord.Count AndAlso lstRecord(i) <> "", CObj(lstRecord(i)), DBNull.Value)).ToArray())
      Next
      Insert(objDatabase, strTable, lstNames, lstRows)
    End Sub

    Private Shared Function ParseCsv(ByVal strText As String) As List(Of List(Of String))
      Dim lstRecords As New List(Of List(Of String))
      Dim lstRecord As New List(Of String)
      Dim sbField As New StringBuilder
      Dim blnQuoted As Boolean = False
      Dim blnAny As Boolean = False
      Dim intPos As Integer = 0
      While intPos < strText.Length
        Dim chrNow As Char = strText(intPos)
        If blnQuoted Then
          If chrNow = """"c Then
            If intPos + 1 < strText.Length AndAlso strText(intPos + 1) = """"c Then sbField.Append(""""c) : intPos += 1 Else blnQuoted = False
          Else
            sbField.Append(chrNow)
          End If
        ElseIf chrNow = """"c Then
          blnQuoted = True : blnAny = True
        ElseIf chrNow = ","c Then
          lstRecord.Add(sbField.ToString()) : sbField.Clear() : blnAny = True
        ElseIf chrNow = ControlChars.Cr OrElse chrNow = ControlChars.Lf Then
          If chrNow = ControlChars.Cr AndAlso intPos + 1 < strText.Length AndAlso strText(intPos + 1) = ControlChars.Lf Then intPos += 1
          If blnAny OrElse sbField.Length > 0 Then
            lstRecord.Add(sbField.ToString()) : lstRecords.Add(lstRecord)
          End If
          lstRecord = New List(Of String) : sbField.Clear() : blnAny = False
        Else
          sbField.Append(chrNow) : blnAny = True
        End If
        intPos += 1
      End While
      If blnAny OrElse sbField.Length > 0 Then
        lstRecord.Add(sbField.ToString()) : lstRecords.Add(lstRecord)
      End If
      Return lstRecords
    End Function

    Friend Shared Sub SaveText(ByVal objDatabase As Database, ByVal strTable As String, ByVal strFile As String)
      Dim sbText As New StringBuilder
      Using objCommand As New SqliteCommand("SELECT * FROM [" & strTable & "]", objDatabase.mobjConnection)
        Using objReader As SqliteDataReader = objCommand.ExecuteReader()
          sbText.Append(String.Join(",", Enumerable.Range(0, objReader.FieldCount).Select(Function(i) CsvText(objReader.GetName(i))))).Append(ControlChars.CrLf)
          While objReader.Read()
            Dim lstValues As New List(Of String)
            For intIndex As Integer = 0 To objReader.FieldCount - 1
              Dim objValue As Object
              Try
                objValue = objReader.GetValue(intIndex)
              Catch ex As Exception
                objValue = objReader.GetString(intIndex)
              End Try
              lstValues.Add(If(IsDBNull(objValue), "", CsvText(CStr(Database.ReadValue(objValue, DataTypeEnum.dbText)))))
            Next
            sbText.Append(String.Join(",", lstValues)).Append(ControlChars.CrLf)
          End While
        End Using
      End Using
      File.WriteAllText(strFile, sbText.ToString())
    End Sub

    Private Shared Function CsvText(ByVal strValue As String) As String
      If strValue.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) < 0 Then Return strValue
      Return """" & strValue.Replace("""", """""") & """"
    End Function
  End Class
End Namespace
