''' <summary>
''' Small helpers around DAO for the Access databases the programs keep (configuration, system,
''' manager and unresolved-record files).
''' </summary>
Public Class CGeneric_AccessDatabase
    Private mobjDiag As FOXDiag.CDiag
    Private mobjDBEngine As DAO.DBEngine

    Public Property Diag As FOXDiag.CDiag
        Get
            Return mobjDiag
        End Get
        Set(ByVal value As FOXDiag.CDiag)
            mobjDiag = value
        End Set
    End Property

    ''' <summary>
    ''' Opens the database at strDatabasePath, with the password when blnUsePassword is set.
    ''' Returns Nothing when it cannot be opened; blnReportErrors sends the failure to the error log.
    ''' </summary>
    Public Function OpenAccessDatabase(ByVal strDatabasePath As String, ByVal blnExclusive As Boolean, ByVal blnUsePassword As Boolean,
                                       ByVal strPassword As String, ByVal blnReportErrors As Boolean) As DAO.Database
        Try
            If mobjDBEngine Is Nothing Then mobjDBEngine = New DAO.DBEngine
            If blnUsePassword Then
                Return mobjDBEngine.OpenDatabase(strDatabasePath, blnExclusive, False, ";PWD=" & strPassword)
            End If
            Return mobjDBEngine.OpenDatabase(strDatabasePath, blnExclusive, False)
        Catch ex As Exception
            If blnReportErrors Then FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, ex.Message & " (" & strDatabasePath & ")")
            Return Nothing
        End Try
    End Function

    Public Function TableExists(ByVal objDatabase As DAO.Database, ByVal strTableName As String) As Boolean
        If objDatabase Is Nothing Then Return False
        For Each objTableDef As DAO.TableDef In objDatabase.TableDefs
            If String.Equals(objTableDef.Name, strTableName, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Public Function IsEmptyRecordset(ByVal objRecordset As DAO.Recordset) As Boolean
        If objRecordset Is Nothing Then Return True
        Return objRecordset.BOF AndAlso objRecordset.EOF
    End Function

    ''' <summary>
    ''' Deletes every record of the recordset; False when one could not be deleted.
    ''' </summary>
    Public Function DeleteRecordsetRecords(ByVal objRecordset As DAO.Recordset, ByVal blnReportErrors As Boolean) As Boolean
        Try
            If IsEmptyRecordset(objRecordset) Then Return True
            objRecordset.MoveFirst()
            Do While Not objRecordset.EOF
                objRecordset.Delete()
                objRecordset.MoveNext()
            Loop
            Return True
        Catch ex As Exception
            If blnReportErrors Then FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, ex.Message)
            Return False
        End Try
    End Function
End Class
