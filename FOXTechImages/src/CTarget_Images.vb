''' <summary>
''' The image target that the session hands to the SAP and UI Automation targets. The files that
''' build so far only pass it on.
''' </summary>
Public Class CTarget_Images
    ''' <summary>
    ''' The picture box of the photo editor that the hub opens for the user's picture.
    ''' </summary>
    Public Property PhotoEditorPictureBox As PictureBox
End Class
