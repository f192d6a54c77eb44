Imports FOXEnum

Partial Public Class CImportTemplate

    ''' <summary>
    ''' The converted output (DatabaseOutfile, an Access file; its table is the file's name legalized as
    ''' Convert writes it, unless the path names one after "!") opened in a new database engine; Nothing when it does not open.
    ''' </summary>
    Public Function GetEngineDatabase() As CEngine_Database
        Dim objDataEng As New CEngine_Database
        Dim strPath As String = DatabaseOutfile
        If InStr(strPath, "!") = 0 Then strPath = strPath & "!" & New CDataImport().LegalizeTableName(IO.Path.GetFileNameWithoutExtension(strPath))
        objDataEng.Diag = mobjDiag
        If mobjSessionSettings IsNot Nothing Then objDataEng.SessionSettings = mobjSessionSettings
        objDataEng.GetDatabase(strPath, genmDataSourceType.MSJetOLEDB, False, True, True)
        If Not objDataEng.IsOpen Then Return Nothing
        Return objDataEng
    End Function

End Class
