Imports FOXCore
Imports FOXCollection

''' <summary>
''' The project's PDF connections, keyed by their letter (A to Z).
''' </summary>
Public Class CPdfConnections
    Inherits CLetterConnections(Of CPdfConnection)

    ''' <summary>
    ''' No member here reads Core or PdfDocs. Dirty and Publish may be Nothing, and SetChanged skips
    ''' whichever one is missing.
    ''' </summary>
    Public Property Core As CCore
    Public Property Dirty As CDirty
    Public Property Publish As CPublish
    Public Property PdfDocs As CPdfDocs

    Public Sub New()
        ' Letter serves as the key for lookup and is the value rewritten when a connection's
        ' letter changes.
        MyBase.New(Function(o) o.Letter, Sub(o, s) o.Letter = s)
    End Sub

    ''' <summary>
    ''' Nothing when no connection has that letter.
    ''' </summary>
    Public ReadOnly Property PdfConnection(ByVal strLetter As String) As CPdfConnection
        Get
            Return DirectCast(MyBase.ItemByKey(strLetter), CPdfConnection)
        End Get
    End Property

    Public Function AddPdfConnectionByObject(ByVal objPdfConnection As CPdfConnection) As Boolean
        Return AddConnection(objPdfConnection)
    End Function

    Public Sub DeletePDFConnection(ByVal strLetter As String)
        DeleteConnection(strLetter)
    End Sub

    Public Function GetConnectionFromLetter(ByVal strLetter As String) As CPdfConnection
        ' Uses the same lookup as PdfConnection, so an unknown letter returns Nothing here as
        ' well.
        Return PdfConnection(strLetter)
    End Function

    Public Sub UpdatePDFConnection(ByVal strOrigLetter As String, ByVal strNewLetter As String, ByVal strPdfName As String,
                                   ByVal strNote As String, Optional ByVal blnUpdateNote As Boolean = True)
        ' Only the PDF name is written, plus the note unless blnUpdateNote is False. No publish
        ' flag is passed, unlike in the emulator update.
        UpdateConnection(strOrigLetter, strNewLetter, Sub(o)
                                                          o.PdfName = strPdfName
                                                          If blnUpdateNote Then o.Note = strNote
                                                      End Sub)
    End Sub

    ''' <summary>
    ''' Dirty is set whenever it is present. RequiresPublishing is set only when the caller asks for
    ''' it and Publish is present.
    ''' </summary>
    Protected Overrides Sub SetChanged(ByVal blnRequiresPublishing As Boolean)
        If Dirty IsNot Nothing Then Dirty.Dirty = True
        If blnRequiresPublishing AndAlso Publish IsNot Nothing Then Publish.RequiresPublishing = True
    End Sub

End Class
