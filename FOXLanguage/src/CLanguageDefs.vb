Imports FOXEnum

''' <summary>
''' The languages of a CLanguage, looked up by genmLanguage. A language that is not here gives Nothing.
''' </summary>
Public Class CLanguageDefs
    Implements IEnumerable(Of CLanguageDef)

    ''' <summary>
    ''' The definitions are kept in the order Add was called.
    ''' </summary>
    Private ReadOnly mlstDefs As New List(Of CLanguageDef)

    Default Public ReadOnly Property Item(venmLanguage As genmLanguage) As CLanguageDef
        Get
            ' Find scans the list and returns the first match. A value that no definition carries,
            ' such as a "current" value, gives Nothing.
            Return mlstDefs.Find(Function(objDef) objDef.Language = venmLanguage)
        End Get
    End Property

    Public Function Exists(venmLanguage As genmLanguage) As Boolean
        Return Item(venmLanguage) IsNot Nothing
    End Function

    Friend Sub Add(objDef As CLanguageDef)
        mlstDefs.Add(objDef)
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of CLanguageDef) Implements IEnumerable(Of CLanguageDef).GetEnumerator
        Return mlstDefs.GetEnumerator()
    End Function

    ''' <summary>
    ''' This is private because the Implements clause is enough to serve non-generic For Each. It
    ''' returns the same enumerator as the generic version.
    ''' </summary>
    Private Function GetEnumerator_NonGeneric() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mlstDefs.GetEnumerator()
    End Function

End Class
