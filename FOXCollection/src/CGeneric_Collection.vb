''' <summary>
''' Base of the project's collections: items in order at positions 1 to Count, each with an
''' optional key. Keys ignore case, as in a VB Collection; a key may be used once. A missing
''' position or key reads as Nothing; removing one raises an error.
''' </summary>
Public Class CGeneric_Collection
    Implements IEnumerable

    Private ReadOnly mlstItems As New List(Of Object)
    Private ReadOnly mlstKeys As New List(Of String)

    Public Overridable ReadOnly Property Count As Integer
        Get
            Return mlstItems.Count
        End Get
    End Property

    Public Overridable Function ItemExists(ByVal intPositionIndex As Integer) As Boolean
        Return intPositionIndex >= 1 AndAlso intPositionIndex <= mlstItems.Count
    End Function

    Public Overridable Function ItemExists(ByVal strKey As String) As Boolean
        Return IndexOfKey(strKey) >= 0
    End Function

    Public Function ItemByIndex(ByVal intPositionIndex As Integer) As Object
        If intPositionIndex < 1 OrElse intPositionIndex > mlstItems.Count Then Return Nothing
        Return mlstItems(intPositionIndex - 1)
    End Function

    Public Function ItemByKey(ByVal strKey As String) As Object
        Dim intIndex As Integer = IndexOfKey(strKey)
        If intIndex < 0 Then Return Nothing
        Return mlstItems(intIndex)
    End Function

    ' The C# subclasses call the lookups by these names as well.
    Public Function get_ItemByIndex(ByVal intPositionIndex As Integer) As Object
        Return ItemByIndex(intPositionIndex)
    End Function

    Public Function get_ItemByKey(ByVal strKey As String) As Object
        Return ItemByKey(strKey)
    End Function

    Public Overridable Sub Add(ByVal objObject As Object)
        InsertItem(mlstItems.Count, objObject, Nothing)
    End Sub

    Public Sub Add(ByVal objObject As Object, ByVal strKey As String)
        InsertItem(mlstItems.Count, objObject, strKey)
    End Sub

    ''' <summary>
    ''' Adds the item before the first item whose key sorts after strKey, so keys added this way
    ''' stay in alphabetical order.
    ''' </summary>
    Public Sub AddAlpha(ByVal objObject As Object, ByVal strKey As String)
        Dim intIndex As Integer = mlstKeys.FindIndex(Function(s) s IsNot Nothing AndAlso String.Compare(s, strKey, True) > 0)
        InsertItem(If(intIndex < 0, mlstItems.Count, intIndex), objObject, strKey)
    End Sub

    Public Sub Remove(ByVal strKey As String)
        Dim intIndex As Integer = IndexOfKey(strKey)
        If intIndex < 0 Then Throw New ArgumentException("Key '" & strKey & "' is not in the collection.")
        mlstItems.RemoveAt(intIndex)
        mlstKeys.RemoveAt(intIndex)
    End Sub

    Public Sub RemoveAt(ByVal intPositionIndex As Integer)
        mlstItems.RemoveAt(intPositionIndex - 1)
        mlstKeys.RemoveAt(intPositionIndex - 1)
    End Sub

    Public Overridable Sub Clear()
        mlstItems.Clear()
        mlstKeys.Clear()
    End Sub

    ''' <summary>
    ''' The items in order, in an array of the given element type.
    ''' </summary>
    Protected Function BaseGetAllValues(ByVal objType As Type) As Object()
        Dim aryValues As Object() = CType(Array.CreateInstance(objType, mlstItems.Count), Object())
        mlstItems.CopyTo(aryValues)
        Return aryValues
    End Function

    ''' <summary>
    ''' Enumerates a copy, so a loop may add or remove items as it goes.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mlstItems.ToArray().GetEnumerator()
    End Function

    Private Function IndexOfKey(ByVal strKey As String) As Integer
        If strKey Is Nothing Then Return -1
        Return mlstKeys.FindIndex(Function(s) String.Equals(s, strKey, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Sub InsertItem(ByVal intIndex As Integer, ByVal objObject As Object, ByVal strKey As String)
        If IndexOfKey(strKey) >= 0 Then Throw New ArgumentException("Key '" & strKey & "' is already in the collection.")
        mlstItems.Insert(intIndex, objObject)
        mlstKeys.Insert(intIndex, strKey)
    End Sub

End Class
