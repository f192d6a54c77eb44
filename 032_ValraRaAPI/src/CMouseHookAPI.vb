''' <summary>
''' The mouse hook's names that ValraRa's CMouseEvent carries. The files name only the enum
''' genmMouseButtonEvent and none of its members; VB needs one, so it holds None alone.
''' </summary>
Public Class CMouseHookAPI

    Public Enum genmMouseButtonEvent
        None = 0
    End Enum

End Class
