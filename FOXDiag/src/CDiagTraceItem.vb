Imports FOXEnum

''' <summary>
''' One line of the diagnostic trace.
''' </summary>
<Serializable()> _
Public Class CDiagTraceItem

    Public Property LineNumber As Integer
    Public Property TimeStampString As String = String.Empty
    Public Property ThreadID As Integer
    Public Property ModuleName As String = String.Empty
    Public Property ProcedureName As String = String.Empty
    Public Property IndentLev As Integer
    Public Property Detail As String = String.Empty
    Public Property IsError As Boolean
    Public Property IsHeaderLine As Boolean
    Public Property Color As genmTraceLineColor

    ''' <summary>
    ''' Copies all ten properties one by one, so this item ends up matching objSource. Nothing is
    ''' shared afterwards that one item's setters could change in the other. objSource must not be
    ''' Nothing, since every line reads from it.
    ''' </summary>
    Public Sub Copy(ByVal objSource As CDiagTraceItem)
        ' The With block reads each property of objSource once and writes it to the matching
        ' property of Me.
        With objSource
            Me.LineNumber = .LineNumber
            Me.TimeStampString = .TimeStampString
            Me.ThreadID = .ThreadID
            Me.ModuleName = .ModuleName
            Me.ProcedureName = .ProcedureName
            Me.IndentLev = .IndentLev
            Me.Detail = .Detail
            Me.IsError = .IsError
            Me.IsHeaderLine = .IsHeaderLine
            Me.Color = .Color
        End With
    End Sub

End Class
