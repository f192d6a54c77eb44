Imports FOXEnum

''' <summary>
''' The trace lines in the order they were added, indexed from 1. Each line made here is numbered
''' with its position and stamped with the time (Add keeps a copied line as it is); the longest module and procedure names are kept for
''' the column widths of WriteDiagnosticTrace.
''' </summary>
<Serializable()> _
Public Class CDiagTraceItems : Implements IEnumerable, IDisposable

    ''' <summary>
    ''' The list is zero-based while the collection is indexed from 1, so Item reads
    ''' mlstItems(intIndex - 1).
    ''' </summary>
    Private mlstItems As New List(Of CDiagTraceItem)

    ''' <summary>
    ''' This width only grows. Add raises it whenever a longer module name arrives, and neither
    ''' ClearCollection nor Dispose resets it, so after a clear it still reflects earlier lines.
    ''' </summary>
    Public Property MaxModuleNameLen As Integer
    Public Property MaxProcedureNameLen As Integer

    Public ReadOnly Property Count As Integer
        Get
            Return mlstItems.Count
        End Get
    End Property

    ''' <summary>
    ''' Nothing for an index outside 1..Count.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal intIndex As Integer) As CDiagTraceItem
        Get
            ' An index of 0 or below, or past Count, returns Nothing instead of throwing. For
            ' example, with 3 lines Item(3) is mlstItems(2) and Item(4) is Nothing.
            If intIndex < 1 OrElse intIndex > mlstItems.Count Then Return Nothing
            Return mlstItems(intIndex - 1)
        End Get
    End Property

    ''' <summary>
    ''' The item is appended first and the widths are updated from it afterwards. Items built by
    ''' NewItem never have Nothing names, so the Length reads always have a string.
    ''' </summary>
    Public Sub Add(ByVal objTraceItem As CDiagTraceItem)
        mlstItems.Add(objTraceItem)
        If objTraceItem.ModuleName.Length > MaxModuleNameLen Then MaxModuleNameLen = objTraceItem.ModuleName.Length
        If objTraceItem.ProcedureName.Length > MaxProcedureNameLen Then MaxProcedureNameLen = objTraceItem.ProcedureName.Length
    End Sub

    ''' <summary>
    ''' The module column gets the declaring type's short Name, without its namespace. A Nothing
    ''' MethodBase, or a method with no declaring type, leaves the names blank instead of failing.
    ''' </summary>
    Public Sub AddTraceItem(ByVal objMethodBase As System.Reflection.MethodBase, ByVal strDetail As String, ByVal intIndentLev As Integer, ByVal blnIsError As Boolean, ByVal venmColor As genmTraceLineColor, ByVal intThreadID As Integer)
        Dim strModuleName As String = String.Empty
        Dim strProcedureName As String = String.Empty
        If objMethodBase IsNot Nothing Then
            If objMethodBase.DeclaringType IsNot Nothing Then strModuleName = objMethodBase.DeclaringType.Name
            strProcedureName = objMethodBase.Name
        End If
        Me.Add(NewItem(strModuleName, strProcedureName, strDetail, intIndentLev, blnIsError, venmColor, intThreadID))
    End Sub

    ''' <summary>
    ''' Names arrive as plain text. The thread ID is taken from the calling thread, so this must be
    ''' called on the thread the line describes.
    ''' </summary>
    Public Sub AddTraceItem_Legacy(ByVal strModuleName As String, ByVal strProcedureName As String, ByVal strDetail As String, ByVal intIndentLev As Integer, ByVal blnIsError As Boolean, ByVal venmColor As genmTraceLineColor)
        Me.Add(NewItem(strModuleName, strProcedureName, strDetail, intIndentLev, blnIsError, venmColor, System.Threading.Thread.CurrentThread.ManagedThreadId))
    End Sub

    ''' <summary>
    ''' A header line has blank module and procedure names, so it never widens those columns.
    ''' IsHeaderLine is set before Add so the stored item is already marked.
    ''' </summary>
    Public Sub AddTraceHeaderLine(ByVal strText As String, ByVal intIndentLevel As Integer, ByVal venmColor As genmTraceLineColor)
        Dim objTraceItem As CDiagTraceItem = NewItem("", "", strText, intIndentLevel, False, venmColor, System.Threading.Thread.CurrentThread.ManagedThreadId)
        objTraceItem.IsHeaderLine = True
        Me.Add(objTraceItem)
    End Sub

    ''' <summary>
    ''' Clear keeps the list's capacity, and TrimExcess also frees it when blnReleaseItems is set.
    ''' Because NewItem numbers lines from the list's Count, numbering starts again at 1 after a
    ''' clear.
    ''' </summary>
    Public Sub ClearCollection(ByVal blnReleaseItems As Boolean)
        mlstItems.Clear()
        If blnReleaseItems Then mlstItems.TrimExcess()
    End Sub

    ''' <summary>
    ''' This hands out the list's own enumerator, so adding a line during a For Each over the
    ''' collection makes the enumerator throw InvalidOperationException.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mlstItems.GetEnumerator()
    End Function

    ''' <summary>
    ''' Only the lines are dropped. The object stays usable and keeps its column widths.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        mlstItems.Clear()
    End Sub

    ''' <summary>
    ''' Count is read before the item is added, so LineNumber equals the position the item will
    ''' take: with 4 lines already held, the new one gets 5. Nothing strings become "" so Add's
    ''' Length checks always have a string to measure.
    ''' </summary>
    Private Function NewItem(ByVal strModuleName As String, ByVal strProcedureName As String, ByVal strDetail As String, ByVal intIndentLev As Integer, ByVal blnIsError As Boolean, ByVal venmColor As genmTraceLineColor, ByVal intThreadID As Integer) As CDiagTraceItem
        Dim objTraceItem As New CDiagTraceItem
        With objTraceItem
            .LineNumber = mlstItems.Count + 1
            ' This is local clock time to the millisecond, in a fixed-width year-first format, so
            ' the stamps sort correctly as text.
            .TimeStampString = Now.ToString("yyyy-MM-dd HH:mm:ss.fff")
            .ThreadID = intThreadID
            .ModuleName = If(strModuleName, String.Empty)
            .ProcedureName = If(strProcedureName, String.Empty)
            .Detail = If(strDetail, String.Empty)
            .IndentLev = intIndentLev
            .IsError = blnIsError
            .Color = venmColor
        End With
        Return objTraceItem
    End Function

End Class
