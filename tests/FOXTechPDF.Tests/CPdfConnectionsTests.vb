Imports FOXTechPDF

Public Class CPdfConnectionsTests

    <Fact>
    Public Sub EditSetsTheDocumentAndKeepsTheNoteWhenAsked()
        Dim objConnections As New CPdfConnections With {.Publish = New FOXCore.CPublish}
        objConnections.AddPdfConnectionByObject(New CPdfConnection With {.Letter = "A", .PdfName = "one.pdf", .Note = "old"})

        objConnections.UpdatePDFConnection("A", "C", "invoice.pdf", "new", False)
        Assert.Equal("invoice.pdf", objConnections.GetConnectionFromLetter("C").PdfName)
        Assert.Equal("old", objConnections.PdfConnection("C").Note)
        Assert.True(objConnections.Publish.RequiresPublishing)
    End Sub

End Class
