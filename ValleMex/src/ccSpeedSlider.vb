''' <summary>
''' A slider for a speed setting. IsOptionalControl tells the caller how the stored value maps
''' onto Value.
''' </summary>
Public Class ccSpeedSlider
    Inherits TrackBar

    Public Property IsOptionalControl As Boolean
End Class
