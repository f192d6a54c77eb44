''' <summary>Reads back the text of the PDFs the reports write; FOXTarget.Tests links this file too.</summary>
Public Module modPdfText
    ''' <summary>The text a PDF's pages draw, string by string.</summary>
    Friend Function PdfText(ByVal strFile As String) As String
        Dim lstText As New List(Of String)
        ' Opened ReadOnly, so the file is only read.
        Dim objDocument = PdfSharp.Pdf.IO.PdfReader.Open(strFile, PdfSharp.Pdf.IO.PdfDocumentOpenMode.ReadOnly)
        For Each objPage As PdfSharp.Pdf.PdfPage In objDocument.Pages
            ' ContentReader parses each page's content stream into an object tree, which
            ' CollectStrings walks.
            CollectStrings(PdfSharp.Pdf.Content.ContentReader.ReadContent(objPage), lstText)
        Next
        ' The strings are joined with "|", so a test can match a whole string by searching for
        ' "|Main|".
        Return String.Join("|", lstText)
    End Function

    Private Sub CollectStrings(ByVal objItem As PdfSharp.Pdf.Content.Objects.CObject, ByVal lstText As List(Of String))
        ' Walks the tree depth-first: strings are collected in document order, an operator's
        ' operands are searched, and a sequence's children are searched; every other object is
        ' skipped.
        If TypeOf objItem Is PdfSharp.Pdf.Content.Objects.CString Then
            lstText.Add(CType(objItem, PdfSharp.Pdf.Content.Objects.CString).Value)
        ElseIf TypeOf objItem Is PdfSharp.Pdf.Content.Objects.COperator Then
            For Each objOperand In CType(objItem, PdfSharp.Pdf.Content.Objects.COperator).Operands
                CollectStrings(objOperand, lstText)
            Next
        ElseIf TypeOf objItem Is PdfSharp.Pdf.Content.Objects.CSequence Then
            For Each objChild In CType(objItem, PdfSharp.Pdf.Content.Objects.CSequence)
                CollectStrings(objChild, lstText)
            Next
        End If
    End Sub
End Module
