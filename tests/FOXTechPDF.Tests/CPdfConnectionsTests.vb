Imports FOXTechPDF

Public Class CPdfConnectionsTests

    <Fact>
    Public Sub EditMovesTheConnectionToAFreeLetterOnly()
        Dim objConnections As New CPdfConnections With {.Publish = New FOXCore.CPublish}
        objConnections.AddPdfConnectionByObject(New CPdfConnection With {.Letter = "a", .PdfName = "one.pdf"})
        objConnections.AddPdfConnectionByObject(New CPdfConnection With {.Letter = "B", .PdfName = "two.pdf"})

        objConnections.UpdatePDFConnection("A", "C", "invoice.pdf", "kept", False)
        Assert.Null(objConnections.GetConnectionFromLetter("A"))
        Assert.Equal("invoice.pdf", objConnections.GetConnectionFromLetter("C").PdfName)
        Assert.True(objConnections.Publish.RequiresPublishing)

        objConnections.UpdatePDFConnection("C", "B", "other.pdf", "", True)
        Assert.Equal("invoice.pdf", objConnections.PdfConnection("C").PdfName)
    End Sub

End Class
