''' <summary>
''' Opens the data of a job before its records are reset; a database that cannot be opened raises
''' SessionError with its path.
''' </summary>
Public Class CImport
    Public Event SessionError(strMsg As String, ByRef strMsgTitle As String, intErrNum As Integer, intFlags As Integer)

    Public Property ControlCore As Object
    Public Property CurrentUser As Object
    ''' <summary>The job's database engine (FOXCore's CEngine_Database).</summary>
    Public Property DataEng As Object
    Public Property DataImport As Object
    Public Property EngineTokens As Object
    Public Property DemoMode As Boolean
    Public Property FormOwenerProduct As Object

    ''' <summary>True when strDatabasePath is a file that can be read.</summary>
    Public Function OpenDatabase(strDatabasePath As String, Optional objOwner As Object = Nothing) As Boolean
        Dim strTitle As String = "Open Database"
        Try
            Using objStream As IO.FileStream = IO.File.OpenRead(strDatabasePath)
            End Using
            Return True
        Catch ex As Exception
            RaiseEvent SessionError("The database '" & strDatabasePath & "' cannot be opened: " & ex.Message, strTitle, 53, 0)
            Return False
        End Try
    End Function
End Class

''' <summary>What a diagnostics view of a running bot shows.</summary>
Public Enum genmDiagControlMode
    None = 0
End Enum

''' <summary>A notification of the hub.</summary>
Public Class CNotification
End Class

''' <summary>One place a builder search found: the task and the row.</summary>
Public Class CSearchResult
End Class

''' <summary>The places a builder search found.</summary>
Public Class CSearchResults
    Inherits List(Of CSearchResult)
End Class
