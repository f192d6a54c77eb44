''' <summary>
''' One saved PDF connection of a project: a letter (A-Z) naming a PDF document; the PDF actions
''' address it by PDF_LETTER.
''' </summary>
<Serializable()>
Public Class CPdfConnection

    Public Property Letter As String = String.Empty
    Public Property PdfName As String = String.Empty
    Public Property Note As String = String.Empty
    ''' <summary>
    ''' Set while only actions not yet kept use the connection.
    ''' </summary>
    Public Property TempConnection As Boolean
    Public Property LinkedToProject As Boolean
    Public Property LinkedProject As String = String.Empty

    Public Function CopyFromPdfConnectionObject(ByVal objSource As CPdfConnection) As Boolean
        If objSource Is Nothing Then Return False
        With objSource
            Letter = .Letter
            PdfName = .PdfName
            Note = .Note
            TempConnection = .TempConnection
            LinkedToProject = .LinkedToProject
            LinkedProject = .LinkedProject
        End With
        Return True
    End Function

End Class
