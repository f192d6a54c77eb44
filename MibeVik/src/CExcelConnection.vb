Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' One saved Excel connection of a project: a letter (A-Z) naming a workbook, and the open
''' workbook bound to it while Excel has it open.
''' </summary>
Public Class CExcelConnection

    Public Property Diag As FOXDiag.CDiag
    Public Property Letter As String = String.Empty
    ''' <summary>
    ''' The workbook's name or full path; it may hold tokens, translated through CCore.
    ''' </summary>
    Public Property WorkbookName As String = String.Empty
    Public Property Note As String = String.Empty
    Public Property LiveExcelWorkbook As Excel.Workbook
    Public Property LastTargeted As Boolean
    ''' <summary>
    ''' Set while only actions not yet kept use the connection; such a connection is not saved.
    ''' </summary>
    Public Property TempConnection As Boolean
    Public Property LinkedToProject As Boolean
    Public Property LinkedProject As String = String.Empty

    ''' <summary>
    ''' Copies the saved settings; the live workbook and the last-targeted flag are not copied.
    ''' </summary>
    Public Sub CopyFromExcelConnectionObject(ByVal objSource As CExcelConnection)
        If objSource Is Nothing Then Exit Sub
        With objSource
            Diag = .Diag
            Letter = .Letter
            WorkbookName = .WorkbookName
            Note = .Note
            TempConnection = .TempConnection
            LinkedToProject = .LinkedToProject
            LinkedProject = .LinkedProject
        End With
    End Sub

End Class
