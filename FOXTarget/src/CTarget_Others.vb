Imports FOXProject

''' <summary>
''' The targets whose actions are not in this part: each holds what the session hands it and
''' answers what the session asks of it. This machine runs no terminal emulator and no PDF viewer:
''' emulator connections are linked to definitions only, and a PDF connection's document counts as
''' open while its file exists.
''' </summary>
Public Class CTarget_Excel
    Public Property ExcelConnections As New MibeVik.CExcelConnections
    Public Property ExcelApps As New MibeVik.CExcelApps
    Public Property SessionSettings As FOXCore.CSessionSettings
    Public Property Stack As CStack
    Public Property RunSettings As FOXCore.CRunSettings
    Public Property Abort As FOXCore.CAbort
    Public Property Project As CProject
    Public Property Engine_Tokens As FOXTokens.CEngine_Tokens

    ''' <summary>The connections look for their workbooks among the running Excel instances this target lists.</summary>
    Public Sub New()
        ExcelConnections.ExcelApps = ExcelApps
    End Sub

    ''' <summary>A column number as its letters ("1" is "A", "28" is "AB"); anything else as it is.</summary>
    Public Function ConvertColumnNumberToLetter(ByVal strColumn As String) As String
        Dim intColumn As Integer
        If Not Integer.TryParse(Trim(strColumn), intColumn) OrElse intColumn < 1 Then Return strColumn
        Dim strLetters As String = String.Empty
        While intColumn > 0
            strLetters = Chr(65 + (intColumn - 1) Mod 26) & strLetters
            intColumn = (intColumn - 1) \ 26
        End While
        Return strLetters
    End Function
End Class

Public Class CTarget_HLLAPI
    Public Property EmulatorConnections As New FOXTechHllapi.CEmulatorConnections
    Public Property EmulatorDefs As New FOXTechHllapi.CEmulatorDefs
    Public Property Engine_Tokens As FOXTokens.CEngine_Tokens
    Public Property TargetInfoDefs As CTargetInfoDefs
    Public Property RunSettings As FOXCore.CRunSettings

    ''' <summary>Reads the emulator definitions again.</summary>
    Public Sub RefreshEmulatorCollection()
        EmulatorDefs.RefreshEmulatorDefs()
    End Sub

    ''' <summary>
    ''' Links the connections to the emulator definitions read last, and names each connection
    ''' whose emulator has no definition (in a message too with blnShowErrors). No terminal
    ''' emulator runs here, so no connection is linked to a running emulator session.
    ''' </summary>
    Public Sub RefreshEmulatorConnectionLinksToEmulators(ByVal blnShowErrors As Boolean)
        EmulatorConnections.EmulatorDefs = EmulatorDefs
        For Each objConnection As FOXTechHllapi.CEmulatorConnection In EmulatorConnections
            If EmulatorDefs.GetEmulatorDefFromEmulatorType(objConnection.EmulatorType) Is Nothing Then
                Dim strMsg As String = "Emulator connection " & objConnection.Letter & ": no emulator definition for " & objConnection.EmulatorType.ToString
                FOXDiag.MyPrintMsg(System.Reflection.MethodBase.GetCurrentMethod, strMsg)
                If blnShowErrors Then MsgBox(strMsg, MsgBoxStyle.Exclamation)
            End If
        Next
    End Sub
End Class

Public Class CTarget_PDF
    Public Property PdfConnections As New FOXTechPDF.CPdfConnections
    Public Property PdfDocs As New FOXTechPDF.CPdfDocs
    Public Property Abort As FOXCore.CAbort
    Public Property RunSettings As FOXCore.CRunSettings
    Public Property Engine_Tokens As FOXTokens.CEngine_Tokens
    Public Property ActionDefs As CActionDefs
    Public Property Project As CProject
    Public Property RunStack As CStack

    ''' <summary>
    ''' Lists the connections' documents that are open now, each under its connection's letter,
    ''' and hands the list to the connections. No PDF viewer runs here whose windows could be read,
    ''' so a connection's document counts as open while its file (tokens translated) exists.
    ''' </summary>
    Public Sub RefreshPdfDocs()
        PdfDocs.Clear()
        PdfConnections.PdfDocs = PdfDocs
        For Each objConnection As FOXTechPDF.CPdfConnection In PdfConnections
            Dim strFile As String = If(Engine_Tokens Is Nothing, objConnection.PdfName, Engine_Tokens.TranslateEntireString(objConnection.PdfName, False, False))
            If IO.File.Exists(strFile) Then PdfDocs.Add(strFile, objConnection.Letter)
        Next
    End Sub
End Class

Public Class CTarget_FTP
    Public Property FtpConnections As New FOXTechFTP.CFtpConnections
    Public Property ActionDefs As CActionDefs
    Public Property Project As CProject
End Class

Public Class CTarget_Email
    Public Property Globals As FOXCore.CGlobals
    Public Property Stack As CStack
    Public Property RunSettings As FOXCore.CRunSettings
    Public Property Project As CProject
    Public Property Engine_Tokens As FOXTokens.CEngine_Tokens
End Class

Public Class CTarget_Slack
    Public Property RunSettings As FOXCore.CRunSettings
    Public Property SlackConnections As FOXTechSlack.CSlackConnections
    Public Property Project As CProject
End Class

Public Class CTarget_Python
    Public Property Globals As FOXCore.CGlobals
    Public Property Abort As FOXCore.CAbort
    Public Property RunSettings As FOXCore.CRunSettings
    Public Property Project As CProject
    Public Property RunStack As CStack
    Public Property ActionDefs As CActionDefs
    Public Property FileTemplates As FOXCore.CFileTemplates
    Public Property Engine_Tokens As FOXTokens.CEngine_Tokens
    Public Property DataImport As FOXCore.CDataImport
End Class

Public Class CTarget_Windows
    Public Property SessionSettings As FOXCore.CSessionSettings
    Public Property RunSettings As FOXCore.CRunSettings
    Public Property Abort As FOXCore.CAbort
    Public Property Engine_Tokens As FOXTokens.CEngine_Tokens
    Public Property TargetHelper As FOXTargetTech.CTarget_Helper
    Public Property ActionDefs As CActionDefs
    Public Property Target_Images As FOXTechImages.CTarget_Images
    Public Property RunStack As CStack
End Class

Public Class CTarget_WindowsMenus
    Public Property Stack As CStack
    Public Property Abort As FOXCore.CAbort
    Public Property RunSettings As FOXCore.CRunSettings
End Class

Public Class CTarget_File
    Public Property SessionSettings As FOXCore.CSessionSettings
    Public Property Project As CProject
    Public Property Engine_Tokens As FOXTokens.CEngine_Tokens
    Public Property Variables As FOXCore.CVariables
End Class

Public Class CTarget_Loops
    Public Property RunSettings As FOXCore.CRunSettings
    Public Property LoopTrackers As CLoopTrackers
    Public Property Project As CProject
    Public Property Engine_Tokens As FOXTokens.CEngine_Tokens
End Class

Public Class CTargetInfo
    Public Property Theme As FOXThemes.CTheme
End Class
