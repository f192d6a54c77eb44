''' <summary>
''' The mouse hook's names that ValraRa's CMouseEvent carries: a move, and each button's press and
''' release, numbered as the system's mouse messages.
''' </summary>
Public Class CMouseHookAPI

    Public Enum genmMouseButtonEvent
        None = 0
        MouseMove = &H200
        LeftButtonDown = &H201
        LeftButtonUp = &H202
        RightButtonDown = &H204
        RightButtonUp = &H205
        MiddleButtonDown = &H207
        MiddleButtonUp = &H208
    End Enum

End Class
