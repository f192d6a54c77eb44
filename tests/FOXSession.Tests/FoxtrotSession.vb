Imports System.IO
Imports System.IO.Compression
Imports FOXEnum
Imports FOXProject
Imports FOXSession

''' <summary>
''' A session made as Foxtrot's frmMain.CreateSession makes it (the tests begin behind the licence
''' check, whose stand-ins refuse); and short ways to add an action, read a variable and write an .xlsx.
''' </summary>
Public Module modFoxtrotSession
    ''' <summary>The session; objStarter hands back its starter, whose Dispose closes the session record.</summary>
    Public Function NewSession(Optional blnBotMode As Boolean = False, Optional ByRef objStarter As CSessionStarter = Nothing) As CSession
        ' No licence activation helper is given to the session; it gets Nothing.
        Dim objLicActivationHelper As FOXClientLicense.CLicenseActivationHelper = Nothing
        Dim objSession As New CSession(objLicActivationHelper)
        ' A plain Form serves as the main form; its Handle becomes FTAppHandle further down.
        Dim frmMain As New Form
        objSession.MainForm = frmMain
        ' The bot run state starts at Starting with no detail, whether or not the session is in
        ' bot mode.
        objSession.BotRunState = New DraroRa.CBotRunState With {.BotRunState = genmBotRunState.Starting, .BotRunState_Detail = genmBotRunState_Detail.None}
        objSession.LanguageEngine = New FOXLanguage.CLanguage
        ' Foxtrot's ilMain holds the icons that the reports draw.
        Dim objImages As New ImageList
        ' Each key gets a blank 16x16 bitmap, so a report that looks up one of these icons finds
        ' it.
        For Each strKey As String In {"REPORTICON_DATE", "REPORTICON_FILE", "START_DARK", "ERRORTASK_DARK", "LOCK", "BOOKMARK", "BREAKPOINT"}
            objImages.Images.Add(strKey, New Bitmap(16, 16))
        Next
        ' objStarter is ByRef, so a caller that passes it gets the starter back and must dispose
        ' it; other callers lose the reference.
        objStarter = New CSessionStarter(objSession, New FOXDiag.CDiag(False), New FOXThemes.CTheme, objImages)
        ' The session uses the starter's encryption engine, so both share one engine.
        objSession.Engine_Encryption = objStarter.EncryptonEngine
        With objStarter
            .FTAppHandle = frmMain.Handle
            .BuildDef = New FOXCore.CBuildDef
            .AppExeName = "Foxtrot.exe"
            .BotMode = blnBotMode
            ' These three calls run in this order, after BuildDef, AppExeName and BotMode are set.
            .InitializePaths()
            .StartSessionHistoryRecord()
            .SetUsers()
        End With
        Return objSession
    End Function

    ''' <summary>Adds an action, with its ExtProp name/value pairs, at the end of the task.</summary>
    Public Function AddAction(objSession As CSession, strTask As String, venmType As genmAction, ParamArray arrNameValues() As Object) As CAction
        Dim objAction As New CAction With {.ActionType = venmType}
        ' The values are read as name/value pairs; with an odd count the last item has no pair and
        ' is skipped. For example, with 5 items intCnt takes the values 0 and 2, so items 0 to 3
        ' are used and item 4 is dropped.
        For intCnt As Integer = 0 To arrNameValues.Length - 2 Step 2
            objAction.ExtProp.SetValue(CStr(arrNameValues(intCnt)), arrNameValues(intCnt + 1))
        Next
        ' The task is looked up by its name.
        Dim objTask As CTask = objSession.Project.Task(strTask, Nothing)
        ' ActionCount + 1 puts the action after all existing ones, so the actions run in the order
        ' they were added.
        objTask.AddAction(objAction, objTask.ActionCount + 1, False)
        Return objAction
    End Function

    Public Function Value(objSession As CSession, strName As String) As String
        ' Gives the variable's current value as text, for example "False" for a Boolean that has
        ' not been set.
        Return objSession.Project.Variables.VariableByName(strName).Value(False).ToString
    End Function

    ''' <summary>An .xlsx whose sheet Orders holds the rows given (text in shared strings, numbers as numbers).</summary>
    Public Function WriteWorkbook(strFile As String, ParamArray arrRows()() As Object) As String
        Const strNS As String = "xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main"""
        ' Creates the target folder, and any missing parent folders, before File.Create needs it.
        Directory.CreateDirectory(Path.GetDirectoryName(strFile))
        Dim lstStrings As New List(Of String)
        Dim objRows As New Text.StringBuilder
        For intRow As Integer = 0 To arrRows.Length - 1
            objRows.Append("<row r=""" & (intRow + 1) & """>")
            For intCol As Integer = 0 To arrRows(intRow).Length - 1
                ' Turns the column index into one letter and adds the 1-based row; for intCol 1
                ' and intRow 0 this gives "B1". Only single-letter columns can be made this way.
                Dim strRef As String = ChrW(AscW("A"c) + intCol) & (intRow + 1)
                ' A string is added to the shared strings, and the cell stores its index there
                ' with t="s".
                If TypeOf arrRows(intRow)(intCol) Is String Then
                    lstStrings.Add(CStr(arrRows(intRow)(intCol)))
                    objRows.Append("<c r=""" & strRef & """ t=""s""><v>" & (lstStrings.Count - 1) & "</v></c>")
                Else
                    ' A number is written with the invariant culture, so 10 becomes "10" and
                    ' decimals always use a point.
                    objRows.Append("<c r=""" & strRef & """><v>" & CDbl(arrRows(intRow)(intCol)).ToString(Globalization.CultureInfo.InvariantCulture) & "</v></c>")
                End If
            Next
            objRows.Append("</row>")
        Next
        ' An .xlsx is a zip package; Create mode writes the entries in order, and disposing the
        ' archive finishes the file.
        Using objZip As New ZipArchive(File.Create(strFile), ZipArchiveMode.Create)
            ' Each entry's writer is closed before the next CreateEntry, because in Create mode a
            ' ZipArchive lets only one entry be open at a time.
            Dim Put = Sub(strEntry As String, strXml As String)
                          Using objWriter As New StreamWriter(objZip.CreateEntry(strEntry).Open())
                              objWriter.Write(strXml)
                          End Using
                      End Sub
            ' The workbook names one sheet, Orders, and links it through rId1 to
            ' worksheets/sheet1.xml in the relationships part.
            Put("xl/workbook.xml", "<workbook " & strNS & " xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships""><sheets><sheet name=""Orders"" sheetId=""1"" r:id=""rId1""/></sheets></workbook>")
            Put("xl/_rels/workbook.xml.rels", "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Target=""worksheets/sheet1.xml""/></Relationships>")
            Put("xl/sharedStrings.xml", "<sst " & strNS & ">" & String.Concat(lstStrings.Select(Function(s) "<si><t>" & s & "</t></si>")) & "</sst>")
            Put("xl/worksheets/sheet1.xml", "<worksheet " & strNS & "><sheetData>" & objRows.ToString & "</sheetData></worksheet>")
        End Using
        Return strFile
    End Function
End Module
