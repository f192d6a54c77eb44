Imports System.IO
Imports FOXCore
Imports FOXEnum

Public Class ListTests

    <Fact>
    Public Sub ListRowsAndColumnsEditAndWriteToCsv()
        Dim objTable As New System.Data.DataTable
        objTable.Columns.Add("Name")
        objTable.Columns.Add("City")
        objTable.Rows.Add("Ann", "Paris")
        objTable.Rows.Add("Bob", "Rome")
        ' Dirty is assigned up front so the edits below have a flag to set; the test checks it
        ' afterwards.
        Dim objLists As New CLookupLists With {.Dirty = New CDirty}
        Assert.True(objLists.CreateAndAddLookupList(objTable, "People", False))
        ' List names are compared without regard to case. A second list whose name differs only in
        ' case is refused, and "people" finds the list further down.
        Assert.False(objLists.CreateAndAddLookupList(objTable, "PEOPLE", False))

        Assert.True(objLists.AddRow("People", 1, ""))
        Assert.True(objLists.AddColumn("People", "Zip", 0, "-"))
        ' AddRow at 1 inserts an empty row before Ann, giving empty, Ann, Bob. AddColumn fills Zip
        ' with "-" in every row. Deleting row 3 then removes Bob, which leaves the two lines
        ' expected in the file.
        Assert.True(objLists.DeleteRow("People", 3, Nothing))
        Assert.True(objLists.Dirty.Dirty)

        Dim strFile As String = Path.Combine(Path.GetTempPath(), "foxcore-" & Guid.NewGuid.ToString("N") & ".csv")
        Assert.True(objLists.LookupList("people").WriteListToFile(genmListWriteType.CSV, strFile, False))
        Assert.Equal({"Item No,Name,City,Zip", "1,,,-", "2,Ann,Paris,-"}, File.ReadAllLines(strFile))
        ' Writing again to the same, now existing, file with False is expected to fail.
        Assert.False(objLists.LookupList("People").WriteListToFile(genmListWriteType.CSV, strFile, False))
    End Sub
End Class
