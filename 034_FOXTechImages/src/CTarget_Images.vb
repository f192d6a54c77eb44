''' <summary>
''' The image target that the session hands to the SAP and UI Automation targets. The files that
''' build so far only pass it on.
''' </summary>
Public Class CTarget_Images

End Class
