''' <summary>
''' The special items (hub job, queue item, trigger facts) a run can name in its tokens. The
''' callers create it and hand it on; the hub writes its facts into the editable ones.
''' </summary>
Public Class CSpecialItems
    Implements IEnumerable(Of CSpecialItem)

    Private ReadOnly mlstItems As New List(Of CSpecialItem)

    Public Function GetEnumerator() As IEnumerator(Of CSpecialItem) Implements IEnumerable(Of CSpecialItem).GetEnumerator
        Return mlstItems.GetEnumerator()
    End Function

    Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mlstItems.GetEnumerator()
    End Function
End Class

''' <summary>
''' One special item: which fact it is, whether a run may write it, and its value.
''' </summary>
Public Class CSpecialItem
    Public Property ItemType As FOXEnum.genmSpecialItems
    Public Property Editable As Boolean
    Public Property Value As String = String.Empty
End Class

''' <summary>
''' The options of one expression builder request, handed from the session to its window.
''' </summary>
Public Class CExpBldrArgs
    ''' <summary>The expression's text, handed back edited.</summary>
    Public Property Expression As String = String.Empty
End Class
