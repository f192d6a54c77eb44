Imports FOXCore
Imports FOXDiag.modDiag

''' <summary>
''' The records that bots handed back to the hub unresolved (BotUnresolvedRecords in FTManager.mdb
''' under ConfigPath), as ReadDelegatedRecords last read them.
''' </summary>
Public Class CDelegatedRecords

    ''' <summary>
    ''' One row of BotUnresolvedRecords; the string fields start empty rather than Nothing.
    ''' </summary>
    Public Class CDelegatedRecord
        Public Property JobID As String = String.Empty
        Public Property RecordNumber As Integer
        Public Property ProjectID As String = String.Empty
    End Class

    Public Property ConfigPath As String = String.Empty
    Public ReadOnly Property DelegatedRecordsList As New List(Of CDelegatedRecord)

    ''' <summary>
    ''' Reads every delegated record anew; False when FTManager.mdb cannot be read.
    ''' </summary>
    Public Function ReadDelegatedRecords() As Boolean
        Dim dbManager As DAO.Database = Nothing
        ' The list is cleared before any check, so an empty ConfigPath or a failed read leaves it
        ' empty and never holds the previous read.
        DelegatedRecordsList.Clear()
        If ConfigPath = "" Then Return False
        Try
            ' Backslashes become this system's separator before the name is joined: "C:\Cfg" where
            ' the separator is "/" gives "C:/Cfg/FTManager.mdb".
            dbManager = New CGeneric_AccessDatabase().OpenAccessDatabase(IO.Path.Combine(ConfigPath.Replace("\"c, IO.Path.DirectorySeparatorChar), "FTManager.mdb"), False, False, "", True)
            If dbManager Is Nothing Then Return False
            Dim rsRecords As DAO.Recordset = dbManager.OpenRecordset("BotUnresolvedRecords", DAO.RecordsetTypeEnum.dbOpenDynaset)
            Do Until rsRecords.EOF
                ' Appending "" turns a null JobID or ProjectID into an empty string. A null
                ' RecordNumber makes CInt throw, so the Catch returns False with the rows read so
                ' far still in the list.
                DelegatedRecordsList.Add(New CDelegatedRecord With {.JobID = rsRecords.Fields("JobID").Value & "",
                                                                     .RecordNumber = CInt(rsRecords.Fields("RecordNumber").Value),
                                                                     .ProjectID = rsRecords.Fields("ProjectID").Value & ""})
                rsRecords.MoveNext()
            Loop
            rsRecords.Close()
            Return True
        Catch ex As Exception
            MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, ex.Message)
            Return False
        Finally
            ' The database is closed on success and failure alike; the recordset is closed only on
            ' the normal path.
            If dbManager IsNot Nothing Then dbManager.Close()
        End Try
    End Function

End Class
