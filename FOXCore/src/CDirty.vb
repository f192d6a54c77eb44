''' <summary>
''' The one "unsaved changes" flag that a project shares with all of its collections.
''' </summary>
Public Class CDirty
    Private mblnDirty As Boolean

    Public Property Dirty As Boolean
        Get
            Return mblnDirty
        End Get
        Set(ByVal value As Boolean)
            mblnDirty = value
        End Set
    End Property
End Class
