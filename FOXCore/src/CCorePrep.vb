Imports System.IO
Imports Mono.Data.Sqlite

''' <summary>
''' Makes the core databases before their first use: each one that does not exist yet is created
''' (an SQLite file, as the DAO stand-in keeps Access databases) from the schema FOXCore ships for
''' it (Schemas\*.sql, embedded).
''' </summary>
Public Class CCorePrep
    Private mobjHistoryLogger As CHistoryLogger

    Public Property HistoryLogger As CHistoryLogger
        Get
            Return mobjHistoryLogger
        End Get
        Set(ByVal value As CHistoryLogger)
            mobjHistoryLogger = value
        End Set
    End Property

    ''' <summary>
    ''' Prepares the configuration, globals, system (history log) and manager databases. The
    ''' manager database has no schema here; the hub ships its own. Returns False when one could
    ''' not be made.
    ''' </summary>
    Public Function PrepAllCoreFiles(ByVal strConfigurationFile As String, ByVal strGlobalsFile As String, ByVal strSystemFile As String,
                                     ByVal strManagerFile As String, Optional ByVal blnFlag1 As Boolean = False, Optional ByVal blnFlag2 As Boolean = False) As Boolean
        Dim blnResult As Boolean = True
        blnResult = PrepCoreFile(strConfigurationFile, "FTConfiguration.sql") And blnResult
        blnResult = PrepCoreFile(strGlobalsFile, "FTGlobals.sql") And blnResult
        blnResult = PrepCoreFile(strSystemFile, "FTSystem.sql") And blnResult
        Return blnResult
    End Function

    ''' <summary>
    ''' Creates strDatabaseFile from the embedded schema strSchemaName unless the file exists.
    ''' </summary>
    Public Shared Function PrepCoreFile(ByVal strDatabaseFile As String, ByVal strSchemaName As String) As Boolean
        Dim strPath As String
        Dim strSQL As String
        Try
            If String.IsNullOrEmpty(strDatabaseFile) Then Return False
            strPath = strDatabaseFile
            If Path.DirectorySeparatorChar = "/"c Then strPath = strPath.Replace("\"c, "/"c)
            If File.Exists(strPath) Then Return True
            If Path.GetDirectoryName(Path.GetFullPath(strPath)) <> "" Then Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(strPath)))
            Using objStream As Stream = GetType(CCorePrep).Assembly.GetManifestResourceStream("FOXCore." & strSchemaName)
                Using objReader As New StreamReader(objStream)
                    strSQL = objReader.ReadToEnd()
                End Using
            End Using
            RunSQL(strPath, strSQL)
            Return True
        Catch ex As Exception
            FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, ex.Message & " (" & strDatabaseFile & ")")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Creates an empty database file (an SQLite file, as the DAO stand-in keeps Access databases).
    ''' </summary>
    Public Shared Sub CreateEmptyDatabase(ByVal strDatabaseFile As String)
        RunSQL(strDatabaseFile.Replace("\"c, Path.DirectorySeparatorChar), "PRAGMA user_version = 0")
    End Sub

    Private Shared Sub RunSQL(ByVal strPath As String, ByVal strSQL As String)
        Using objConnection As New SqliteConnection("Data Source=" & strPath & ";Version=3")
            objConnection.Open()
            Using objCommand As SqliteCommand = objConnection.CreateCommand()
                objCommand.CommandText = strSQL
                objCommand.ExecuteNonQuery()
            End Using
        End Using
    End Sub
End Class
