Imports System.IO

Public Class FileTests
    <Fact>
    Public Sub ZipThenUnzip_GivesBackTheFolder()
        Dim objSession = NewSession()
        Dim strFolder As String = NewFolder()
        Dim strSource As String = Path.Combine(strFolder, "in")
        Directory.CreateDirectory(Path.Combine(strSource, "sub"))
        File.WriteAllText(Path.Combine(strSource, "a.txt"), "alpha")
        File.WriteAllText(Path.Combine(strSource, "sub", "b.txt"), "beta")
        ' Dir holds the folder, and the action paths use [%Dir], so they are resolved through
        ' variable translation.
        AddVariable(objSession, "Dir", strFolder)
        Dim strZip As String = Path.Combine(strFolder, "out.zip")

        ' The source has one file at its top and one in a sub folder, so the round trip checks
        ' that nesting is kept.
        Assert.True(objSession.Target.Target_None.Execute_Zip(NewAction("modConst_ActionPropNames_ZIP", "[%Dir]/in",
            "modConst_ActionPropNames_ZIPFILE", "[%Dir]/out.zip", "modConst_ActionPropNames_BACKUPSPECIFIEDFILES", 2,
            "modConst_ActionPropNames_ZIPDUPLICATESMODE", 0)))
        Assert.True(File.Exists(strZip))

        Dim strTarget As String = Path.Combine(strFolder, "back")
        Assert.True(objSession.Target.Target_None.Execute_Unzip(NewAction("const_ActionProperty_FileName", strZip,
            "const_ActionProperty_ExportPath", strTarget, "const_ActionProperty_DuplicateModeEx_NoIntDelay", 0)))
        Assert.False(objSession.Run.RunSettings.Error_Action.ErrorOccurred, objSession.Run.RunSettings.Error_Action.ErrorDesc)
        ' Texts from all .txt files under the target, nested ones included, are sorted, so the
        ' order in which the archive returns them does not matter.
        Dim lstFiles = Directory.GetFiles(strTarget, "*.txt", SearchOption.AllDirectories).Select(Function(f) File.ReadAllText(f)).OrderBy(Function(s) s)
        Assert.Equal({"alpha", "beta"}, lstFiles)
    End Sub

    <Fact>
    Public Sub DriveExists_WritesTheAnswerToTheVariable()
        Dim objSession = NewSession()
        AddVariable(objSession, "Root")
        AddVariable(objSession, "Nowhere")

        ' "/" is the root on this system and exists. The answer goes to the variable named by
        ' DRIVEEXISTS_SENDRESULTO.
        objSession.Target.Target_None.Execute_DriveExists(NewAction("DRIVEEXISTS_LETTER", "/", "DRIVEEXISTS_SENDRESULTO", "[%Root]"))
        objSession.Target.Target_None.Execute_DriveExists(NewAction("DRIVEEXISTS_LETTER", "/no-such-drive", "DRIVEEXISTS_SENDRESULTO", "[%Nowhere]"))

        ' The answer is stored as the text "True" or "False".
        Assert.Equal("True", Value(objSession, "Root"))
        Assert.Equal("False", Value(objSession, "Nowhere"))
    End Sub

    <Fact>
    Public Sub MapDriveThenUnmapDrive_BothReportSuccess()
        Dim objSession = NewSession()
        Dim objNone = objSession.Target.Target_None

        ' Q: is mapped to a new empty folder and then unmapped. Both calls must return True with
        ' no error recorded.
        Assert.True(objNone.Execute_MapDrive(NewAction("MAPDRIVELETTER", "Q:", "MAPDRIVEFOLDER", NewFolder())))
        Assert.True(objNone.Execute_UnmapDrive(NewAction("UNMAPDRIVELETTER", "Q:")))
        Assert.False(objSession.Run.RunSettings.Error_Action.ErrorOccurred, objSession.Run.RunSettings.Error_Action.ErrorDesc)
    End Sub
End Class

Public Class ClearDataFileTests
    <Fact>
    Public Sub ClearDataFile_ATemplateThatCannotBeFoundAfterOneClearedReturnsFalse()
        Dim objSession = NewSession()
        Dim strFile As String = Path.Combine(NewFolder(), "log.txt")
        File.WriteAllText(strFile, "old entry")
        objSession.FileTemplates.AddFileTemplateByObject(New FOXCore.CFileTemplate With {.Name = "Log", .FilePath = strFile})

        ' The names are split on the semicolon. Log is found and cleared and Missing is not found,
        ' so the action returns False while Log's file stays emptied.
        Assert.False(objSession.Target.Target_None.Execute_ClearDataFile(NewAction("FileTemplateNames", "Log;Missing")))
        Assert.Equal("", File.ReadAllText(strFile))
    End Sub
End Class
