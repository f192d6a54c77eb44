Imports FOXEnum

''' <summary>FOXCollection's keyed collections, through the project's own collections that jobs rest on.</summary>
Public Class CGeneric_CollectionTests

    ''' <summary>The variables a token names: found by name in any case, listed in name order from position 1.</summary>
    <Fact>
    Public Sub VariablesAreFoundInAnyCaseAndListedByName()
        Dim colVariables As New FOXCore.CVariables With {.Dirty = New FOXCore.CDirty, .Publish = New FOXCore.CPublish}
        For Each strName As String In {"m", "B", "z", "c"}
            Assert.True(colVariables.AddVariableByName(strName, genmVariableDataType.enmText, genmLanguage.English, strName.ToLower & "1"))
        Next

        Assert.Equal({"B", "c", "m", "z"}, Enumerable.Range(1, colVariables.Count).Select(Function(i) CType(colVariables.ItemByIndex(i), FOXCore.CVariable).Name))
        Assert.Equal("z1", CStr(colVariables.RetrieveVariableValue("Z")))
        Assert.Equal("b1", CStr(colVariables.RetrieveVariableValue("b")))
    End Sub

    ''' <summary>A connection takes one free letter, A to Z (the connection popup's Add takes the next free one); an edit to a taken letter changes nothing.</summary>
    <Fact>
    Public Sub ConnectionsTakeOneFreeLetter()
        Dim colConnections As New FOXTechFTP.CFtpConnections With {.Dirty = New FOXCore.CDirty}
        Assert.True(colConnections.AddFtpConnectionByObject(New FOXTechFTP.CFtpConnection With {.Letter = " a ", .Host = "one"}))
        Assert.True(colConnections.AddFtpConnectionByObject(New FOXTechFTP.CFtpConnection With {.Letter = "B"}))
        Assert.False(colConnections.AddFtpConnectionByObject(New FOXTechFTP.CFtpConnection With {.Letter = "b"}))
        Assert.False(colConnections.AddFtpConnectionByObject(New FOXTechFTP.CFtpConnection With {.Letter = "AB"}))
        Dim strLetter As String = ""
        Assert.True(colConnections.GetNextAvailableLetter(strLetter, "c"))
        Assert.Equal("D", strLetter)

        colConnections.UpdateFtpConnection("a", "B", "two", "21", 0, "", "")
        Assert.Equal("one", colConnections.FtpConnection("A").Host)
        Assert.Equal(2, colConnections.Count)
    End Sub

End Class
