''' <summary>
''' The special items (hub job, queue item, trigger facts) a run can name in its tokens. The
''' callers only create it and hand it on.
''' </summary>
Public Class CSpecialItems
End Class

''' <summary>
''' The options of one expression builder request, handed from the session to its window.
''' </summary>
Public Class CExpBldrArgs
End Class
