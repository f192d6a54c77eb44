''' <summary>
''' What the session's diagnostic view reads: the run, the session and the targets it reports on.
''' </summary>
Public Class CDiagnosticView : Implements IDisposable
    Public Property RunSettings As FOXCore.CRunSettings
    Public Property SessionSettings As FOXCore.CSessionSettings
    Public Property Target_Browser As FOXTargetTech.CTarget_Browser
    Public Property Target_ExcelApps As MibeVik.CExcelApps
    Public Property Target_HLLAPI As CTarget_HLLAPI
    Public Property Target_PDFConnections As FOXTechPDF.CPdfConnections
    Public Property Target_PDFDocs As FOXTechPDF.CPdfDocs
    Public Property FTWin32Helper As FOXWin32.CWin32Helper
    Public Property Diag As FOXDiag.CDiag
    Public Property Target As CTarget
    Public Property Engine_Encryption As FOXEncryptionHelper.CEngine_Encryption

    ''' <summary>Lets go of everything the view was given.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        RunSettings = Nothing
        SessionSettings = Nothing
        Target_Browser = Nothing
        Target_ExcelApps = Nothing
        Target_HLLAPI = Nothing
        Target_PDFConnections = Nothing
        Target_PDFDocs = Nothing
        FTWin32Helper = Nothing
        Diag = Nothing
        Target = Nothing
        Engine_Encryption = Nothing
    End Sub
End Class
