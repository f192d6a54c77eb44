Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The Excel instances running now, each with its open workbooks, as found by the last
''' RefreshExcelAppsAndWorkbooks.
''' </summary>
Public Class CExcelApps
    Inherits FOXCollection.CGeneric_Collection

    Public Property Diag As FOXDiag.CDiag

    Default Public ReadOnly Property ExcelApp(ByVal intPositionIndex As Integer) As CExcelApp
        Get
            Return CType(MyBase.ItemByIndex(intPositionIndex), CExcelApp)
        End Get
    End Property

    Public Sub RefreshExcelAppsAndWorkbooks()
        On Error GoTo ErrorHandler

        MyBase.Clear()
        For Each objApplication As Excel.Application In Excel.Application.GetRunningApplications()
            Dim objExcelApp As New CExcelApp With {.ExcelApplication = objApplication}
            objExcelApp.RefreshWorkbooks()
            MyBase.Add(objExcelApp)
        Next

        Exit Sub

ErrorHandler:
        If Diag IsNot Nothing AndAlso Diag.IsTraceOn Then Diag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

End Class

''' <summary>
''' One running Excel and its open workbooks.
''' </summary>
Public Class CExcelApp

    Public Property ExcelApplication As Excel.Application
    Public ReadOnly Property ExcelWorkbooks As New List(Of CExcelWorkbook)

    Public Sub RefreshWorkbooks()
        ExcelWorkbooks.Clear()
        If ExcelApplication Is Nothing Then Exit Sub
        For Each objWorkbook As Excel.Workbook In ExcelApplication.Workbooks
            ExcelWorkbooks.Add(New CExcelWorkbook With {.ExcelWorkbook = objWorkbook})
        Next
    End Sub

End Class

''' <summary>
''' One open workbook of a running Excel.
''' </summary>
Public Class CExcelWorkbook

    Public Property ExcelWorkbook As Excel.Workbook

End Class
