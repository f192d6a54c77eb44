''' <summary>
''' Values the programs open their files with.
''' </summary>
Public Module modTokens
    ''' <summary>
    ''' The password FTManager.mdb is opened with (the one its other opens give).
    ''' </summary>
    Public Const ftmanager_token As String = "FTManager.mdb"
End Module
