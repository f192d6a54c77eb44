Imports System.IO
Imports FOXSession
Imports DAO = Microsoft.Office.Interop.Access.Dao

Public Class SeatTableTests
    ''' <summary>
    ''' The seat table holds one row per suite licence: extra rows are deleted from the end.
    ''' </summary>
    <Fact>
    Public Sub SeatTableIsTrimmedToTheLicenceCount()
        ' A new Access file is built from the FTSystem.sql script, which gives it a Sessions
        ' table.
        Dim strPath As String = Path.Combine(Path.GetTempPath(), "foxseats-" & Guid.NewGuid.ToString("N") & ".mdb")
        Assert.True(FOXCore.CCorePrep.PrepCoreFile(strPath, "FTSystem.sql"))
        Dim objDb As DAO.Database = New DAO.DBEngine().OpenDatabase(strPath)
        Dim rsSeats As DAO.Recordset = objDb.OpenRecordset("Sessions", DAO.RecordsetTypeEnum.dbOpenDynaset)
        ' There are four seats against a licence count of two, so ReInitSessionRecord must remove
        ' two rows.
        For intRow As Integer = 1 To 4
            rsSeats.AddNew()
            rsSeats.Fields("Workstation").Value = "PC" & intRow
            rsSeats.Update()
        Next
        Dim objHelper As New FOXClientLicense.CLicenseActivationHelper With {.TotalSuiteLicenses = 2}
        Using objSession As New CSession(objHelper) With {.BuildDef = New FOXCore.CBuildDef, .Workstation = New FOXCore.CWorkstation With {.LicenseType = FOXEnum.genmLicenseType.genmLicenseType_MultiAdmin}}
            ' ReInitSessionRecord is reached through the ISession interface.
            DirectCast(objSession, ISession).ReInitSessionRecord(rsSeats)
        End Using
        rsSeats.Requery()
        ' MoveLast is needed because a DAO dynaset's RecordCount counts only the rows visited so
        ' far. Requery first reloads the table after the deletions.
        rsSeats.MoveLast()
        Assert.Equal(2, rsSeats.RecordCount)
        objDb.Close()
    End Sub
End Class
