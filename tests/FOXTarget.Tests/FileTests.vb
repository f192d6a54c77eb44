Imports System.IO

Public Class FileTests
    <Fact>
    Public Sub ZipThenUnzip_GivesBackTheFolder()
        Dim objSession As New CSessionLike
        Dim strSource As String = Path.Combine(objSession.Folder, "in")
        Directory.CreateDirectory(Path.Combine(strSource, "sub"))
        File.WriteAllText(Path.Combine(strSource, "a.txt"), "alpha")
        File.WriteAllText(Path.Combine(strSource, "sub", "b.txt"), "beta")
        objSession.AddVariable("Dir", objSession.Folder)
        Dim strZip As String = Path.Combine(objSession.Folder, "out.zip")

        Assert.True(objSession.Target.Target_None.Execute_Zip(objSession.NewAction("modConst_ActionPropNames_ZIP", "[%Dir]/in",
            "modConst_ActionPropNames_ZIPFILE", "[%Dir]/out.zip", "modConst_ActionPropNames_BACKUPSPECIFIEDFILES", 2,
            "modConst_ActionPropNames_ZIPDUPLICATESMODE", 0)))
        Assert.True(File.Exists(strZip))

        Dim strTarget As String = Path.Combine(objSession.Folder, "back")
        Assert.True(objSession.Target.Target_None.Execute_Unzip(objSession.NewAction("const_ActionProperty_FileName", strZip,
            "const_ActionProperty_ExportPath", strTarget, "const_ActionProperty_DuplicateModeEx_NoIntDelay", 0)))
        Assert.False(objSession.RunSettings.Error_Action.ErrorOccurred, objSession.RunSettings.Error_Action.ErrorDesc)
        Dim lstFiles = Directory.GetFiles(strTarget, "*.txt", SearchOption.AllDirectories).Select(Function(f) File.ReadAllText(f)).OrderBy(Function(s) s)
        Assert.Equal({"alpha", "beta"}, lstFiles)
    End Sub

    <Fact>
    Public Sub DriveExists_WritesTheAnswerToTheVariable()
        Dim objSession As New CSessionLike
        objSession.AddVariable("Root")
        objSession.AddVariable("Nowhere")

        objSession.Target.Target_None.Execute_DriveExists(objSession.NewAction("DRIVEEXISTS_LETTER", "/", "DRIVEEXISTS_SENDRESULTO", "[%Root]"))
        objSession.Target.Target_None.Execute_DriveExists(objSession.NewAction("DRIVEEXISTS_LETTER", "/no-such-drive", "DRIVEEXISTS_SENDRESULTO", "[%Nowhere]"))

        Assert.Equal("True", objSession.Value("Root"))
        Assert.Equal("False", objSession.Value("Nowhere"))
    End Sub
End Class
