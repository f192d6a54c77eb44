''' <summary>
''' One column of a ucGrid: header text, widths and the key the callers find it by.
''' </summary>
Public Class CGridCol
    Public Enum menmTextAlignment
        Left = 0
        eAlignLeft = 0
        ccTextAlignLeft = 0
        gsTextAlignLeft = 0
        Center = 1
        Centre = 1
        Right = 2
    End Enum

    Public Property Text As String = String.Empty
    Public Property Width As Integer
    Public Property MinWidth As Integer
    Public Property Resizeable As Boolean
    Public Property Sortable As Boolean
    Public Property Selectable As Boolean
    Public Property IconCount As Integer
    Public Property Tag As Object
    Public Property TextAlignment As menmTextAlignment
    Public Property SortType As FOXEnum.genmSortListComparisonType
End Class
