''' <summary>
''' A button at the right of a ucTextbox. Key is what GenericButtonClicked hands back.
''' </summary>
Public Class CTextboxButton
    Public Property Key As String = String.Empty
    Public Property ButtonType As ucTextbox.genmTextboxButtonTypes
    Public Property Text As String = String.Empty
    Friend Property Button As Button
End Class
