Public Module modConstants
    Public Const gstrEMPTY_STRING As String = ""

    ''' <summary>
    ''' Component name that the database engine gives the history log.
    ''' </summary>
    Public Const gstrCOMPONENT_DATABASE As String = "Database"
End Module
