Public Module modConstants
    Public Const gstrEMPTY_STRING As String = ""

    ''' <summary>
    ''' Component name that the database engine gives the history log.
    ''' </summary>
    Public Const gstrCOMPONENT_DATABASE As String = "Database"

    ''' <summary>
    ''' Err.Number of "Invalid procedure call or argument", raised when a minimized window is resized.
    ''' </summary>
    Public Const gclngERR_BTWMIN As Long = 5
End Module
