Imports System.IO
Imports FOXCore
Imports FOXEnum
Imports Microsoft.Office.Interop.Access.Dao

Public Class HistoryTests

    Private Shared Function NewFolder() As String
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "foxcore-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strFolder)
        Return strFolder
    End Function

    Private Shared Function Rows(ByVal strFile As String, ByVal strSQL As String) As List(Of Object())
        Dim lstRows As New List(Of Object())
        Dim objDB As Database = New DBEngine().OpenDatabase(strFile)
        Dim rst As Recordset = objDB.OpenRecordset(strSQL, RecordsetTypeEnum.dbOpenDynaset)
        Do While Not rst.EOF
            Dim aryRow(rst.Fields.Count - 1) As Object
            For intField As Integer = 0 To rst.Fields.Count - 1
                aryRow(intField) = rst.Fields(intField).Value
            Next
            lstRows.Add(aryRow)
            rst.MoveNext()
        Loop
        rst.Close()
        objDB.Close()
        Return lstRows
    End Function

    <Fact>
    Public Sub PurgeHistoryByAgeKeepsRecentEvents()
        Dim strLog As String = Path.Combine(NewFolder(), "FTSystem.mdb")
        CCorePrep.PrepCoreFile(strLog, "FTSystem.sql")
        Dim objOld As New CHistoryLogger
        objOld.StartSessionHistoryRecord(strLog, "Foxtrot", "1", "0", genmLicenseType.GENM_LICENSETYPE_FOXTROT)
        objOld.LogHistory(genmHistoryEventID.eCloseDatabase)
        objOld.LogHistory(genmHistoryEventID.eCloseDatabase, blnLegacyItem:=True, strLegacyTimestamp:=Now.AddDays(-40).ToString(), intLegacySessionHistoryID:=objOld.SessionHistoryID)
        Dim objCurrent As New CHistoryLogger
        objCurrent.StartSessionHistoryRecord(strLog, "Foxtrot", "1", "0", genmLicenseType.GENM_LICENSETYPE_FOXTROT)

        Assert.True(objCurrent.PurgeHistory(30, False, False))

        Assert.Single(Rows(strLog, "SELECT HistoryID FROM History"))
        Assert.Equal(2, Rows(strLog, "SELECT SessionHistoryID FROM SessionHistory").Count)
    End Sub
End Class
