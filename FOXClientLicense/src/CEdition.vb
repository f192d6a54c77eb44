''' <summary>An edition of a product and the features it licenses.</summary>
Public Class CEdition
    Implements IDisposable

    ''' <summary>
    ''' The collection is created once and only refilled by Copy, so a reference taken from Features
    ''' stays tied to this edition, and changes made through it change the edition.
    ''' </summary>
    Private mobjFeatures As New CFeatures

    Public Property Diag As FOXDiag.CDiag
    Public Property EditionID As Integer
    Public Property ProductID As Integer
    Public Property PublicName As String = ""
    Public Property InternalName As String = ""
    Public Property InternalDescription As String = ""
    Public Property Enabled As Boolean

    ''' <summary>
    ''' Each feature read before anything sets it comes back with Value 0, the restricted default.
    ''' </summary>
    Public Sub New()
        mobjFeatures.InitializeFeatures_RestrictAllFeatures()
    End Sub

    Public ReadOnly Property Features As CFeatures
        Get
            Return mobjFeatures
        End Get
    End Property

    ''' <summary>
    ''' Diag is not copied. Features are copied into this edition's own collection as new CFeature
    ''' objects, so later changes to the source's features do not reach this edition.
    ''' </summary>
    Public Sub Copy(ByVal objSource As CEdition)
        If objSource Is Nothing Then Exit Sub
        EditionID = objSource.EditionID
        ProductID = objSource.ProductID
        PublicName = objSource.PublicName
        InternalName = objSource.InternalName
        InternalDescription = objSource.InternalDescription
        Enabled = objSource.Enabled
        mobjFeatures.Copy(objSource.Features)
    End Sub

    ''' <summary>The text that tells the user a feature is not licensed in this edition.</summary>
    Public Function GetBlockedFeatureMsg(ByVal venmFeature As FOXEnum.genmBlockableFeatures, Optional ByVal strDetail As String = "") As String
        ' With PublicName "Pro" and strDetail "Export failed", the text is "Export failed", a
        ' blank line, "This feature is not licensed in your edition (Pro).", a blank line, then
        ' the contact sentence. The venmFeature argument does not enter the text.
        Dim strMsg As String = "This feature is not licensed in your edition"
        If PublicName <> "" Then strMsg &= " (" & PublicName & ")"
        strMsg &= "." & vbCrLf & vbCrLf & "Please contact your Foxtrot Administrator to update your licenses."
        If strDetail <> "" Then strMsg = strDetail & vbCrLf & vbCrLf & strMsg
        Return strMsg
    End Function

    Public Sub ShowBlockedFeatureMsg(ByVal venmFeature As FOXEnum.genmBlockableFeatures, Optional ByVal strDetail As String = "")
        ' Shows the same text as GetBlockedFeatureMsg in a modal box, so the calling thread waits
        ' until the user closes it.
        MsgBox(GetBlockedFeatureMsg(venmFeature, strDetail), MsgBoxStyle.Exclamation)
    End Sub

    ''' <summary>
    ''' Only the Diag reference is dropped, so the edition's values and features stay readable after
    ''' Dispose.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Diag = Nothing
    End Sub

End Class

''' <summary>The editions the licence server knows, indexed from 1.</summary>
Public Class CEditions
    Private mlstEditions As New List(Of CEdition)

    Default Public ReadOnly Property Item(ByVal intIndex As Integer) As CEdition
        Get
            ' Index 1 reads list element 0, and 0 or Count + 1 raises ArgumentOutOfRangeException.
            Return mlstEditions(intIndex - 1)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return mlstEditions.Count
        End Get
    End Property

    ''' <summary>
    ''' Appends without checking for Nothing or for an EditionID already in the list.
    ''' </summary>
    Public Sub Add(ByVal objEdition As CEdition)
        mlstEditions.Add(objEdition)
    End Sub
End Class
