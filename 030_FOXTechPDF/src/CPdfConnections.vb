Imports FOXCore
Imports FOXCollection

''' <summary>
''' The project's PDF connections, keyed by their letter (A to Z).
''' </summary>
Public Class CPdfConnections
    Inherits CGeneric_Collection

    Public Property Core As CCore
    Public Property Dirty As CDirty
    Public Property Publish As CPublish
    Public Property PdfDocs As CPdfDocs

    ''' <summary>
    ''' Nothing when no connection has that letter.
    ''' </summary>
    Public ReadOnly Property PdfConnection(ByVal strLetter As String) As CPdfConnection
        Get
            Return DirectCast(MyBase.ItemByKey(strLetter), CPdfConnection)
        End Get
    End Property

    ''' <summary>
    ''' False when the connection's letter is not a single letter A to Z or is already taken.
    ''' </summary>
    Public Function AddPdfConnectionByObject(ByVal objPdfConnection As CPdfConnection) As Boolean
        If objPdfConnection Is Nothing OrElse Not LetterIsAvailable(objPdfConnection.Letter) Then Return False
        objPdfConnection.Letter = objPdfConnection.Letter.Trim.ToUpper
        MyBase.Add(objPdfConnection, objPdfConnection.Letter)
        SetChanged()
        Return True
    End Function

    Public Sub DeletePDFConnection(ByVal strLetter As String)
        If Not MyBase.ItemExists(strLetter) Then Exit Sub
        MyBase.Remove(strLetter)
        SetChanged()
    End Sub

    Public Function GetConnectionFromLetter(ByVal strLetter As String) As CPdfConnection
        Return PdfConnection(strLetter)
    End Function

    Public Function LetterIsAvailable(ByVal strLetter As String) As Boolean
        If strLetter Is Nothing Then Return False
        strLetter = strLetter.Trim.ToUpper
        If strLetter.Length <> 1 OrElse strLetter < "A" OrElse strLetter > "Z" Then Return False
        Return Not MyBase.ItemExists(strLetter)
    End Function

    ''' <summary>
    ''' Changes the connection under strOrigLetter and moves it to strNewLetter when that differs;
    ''' nothing changes when strNewLetter is taken by another connection.
    ''' </summary>
    Public Sub UpdatePDFConnection(ByVal strOrigLetter As String, ByVal strNewLetter As String, ByVal strPdfName As String,
                                   ByVal strNote As String, Optional ByVal blnUpdateNote As Boolean = True)
        Dim objPdfConnection As CPdfConnection = PdfConnection(strOrigLetter)
        If objPdfConnection Is Nothing Then Exit Sub
        strNewLetter = strNewLetter.Trim.ToUpper
        Dim blnNewLetter As Boolean = Not String.Equals(objPdfConnection.Letter, strNewLetter, StringComparison.OrdinalIgnoreCase)
        If blnNewLetter AndAlso Not LetterIsAvailable(strNewLetter) Then Exit Sub
        objPdfConnection.PdfName = strPdfName
        If blnUpdateNote Then objPdfConnection.Note = strNote
        If blnNewLetter Then
            MyBase.Remove(strOrigLetter)
            objPdfConnection.Letter = strNewLetter
            MyBase.Add(objPdfConnection, strNewLetter)
        End If
        SetChanged()
    End Sub

    Private Sub SetChanged()
        If Dirty IsNot Nothing Then Dirty.Dirty = True
        If Publish IsNot Nothing Then Publish.RequiresPublishing = True
    End Sub

End Class
