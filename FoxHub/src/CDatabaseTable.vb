''' <summary>
''' A table of a job's database; DoCmd_RunJob declares one and sets none.
''' </summary>
Public Class CDatabaseTable
End Class
