Imports FOXEnum

Public Class ScriptTests
    <Fact>
    Public Sub CSharp_CompilesAndRunsTheCode_SetVarLinesSetVariables()
        Dim objSession = NewSession()
        AddVariable(objSession, "Answer")
        AddVariable(objSession, "Output")
        ' x is 6 * 7 = 42 and SETVAR stores it in Answer; the expected Output is "hello", not
        ' "hello 42", so the token in the printed text does not pick up the value set during the
        ' run.
        Dim strCode As String = "using System;" & vbLf &
            "class Script { static void Main() { int x = 6 * 7;" & vbLf &
            "RPAENGINE.SETVAR(""Answer"", x);" & vbLf &
            "Console.WriteLine(""hello [%Answer]""); } }"

        ' The return value is not asserted here; success is judged by the error flag and the two
        ' variables.
        objSession.Target.Target_None.Execute_CSharp(NewAction("CSHARPMETHOD", genmCSharpMethod.Code, "CSHARPTIMEOUT", "60",
            "CSHARPCODE", strCode, "CSHARPSAVERESULT", True, "CSHARPSAVERESULTTO", "Output"))

        Assert.False(objSession.Run.RunSettings.Error_Action.ErrorOccurred, objSession.Run.RunSettings.Error_Action.ErrorDesc)
        Assert.Equal("42", Value(objSession, "Answer"))
        Assert.Equal("hello", Value(objSession, "Output"))
    End Sub

    <Fact>
    Public Sub VBNET_CompilesAndRunsTheCode()
        Dim objSession = NewSession()
        AddVariable(objSession, "Output")
        ' Prints "sum " joined with 20 + 22, so the saved output is "sum 42".
        Dim strCode As String = "Module Script" & vbLf & "Sub Main()" & vbLf & "System.Console.WriteLine(""sum "" & (20 + 22))" & vbLf & "End Sub" & vbLf & "End Module"

        Assert.True(objSession.Target.Target_None.Execute_VBNET(NewAction("VBNETMETHOD", 0, "VBNETTIMEOUT", "60",
            "VBNETCODE", strCode, "VBNETSAVERESULT", True, "VBNETSAVERESULTTO", "Output")))

        Assert.False(objSession.Run.RunSettings.Error_Action.ErrorOccurred, objSession.Run.RunSettings.Error_Action.ErrorDesc)
        Assert.Equal("sum 42", Value(objSession, "Output"))
    End Sub

    <Fact>
    Public Sub VBNET_ASetVarLineItCannotReadFailsTheAction()
        Dim objSession = NewSession()
        ' SetVar is given a name but no value, and the action is expected to fail and set the
        ' error flag.
        Dim strCode As String = "Module Script" & vbLf & "Sub Main()" & vbLf & "RPAEngine.SetVar(""x"")" & vbLf & "End Sub" & vbLf & "End Module"

        Assert.False(objSession.Target.Target_None.Execute_VBNET(NewAction("VBNETMETHOD", 0, "VBNETTIMEOUT", "60", "VBNETCODE", strCode)))
        Assert.True(objSession.Run.RunSettings.Error_Action.ErrorOccurred)
    End Sub

    <Fact>
    Public Sub VBNET_ALoadDllLineItCannotReadFailsTheAction()
        Dim objSession = NewSession()
        ' The DLL name is not in quotes, and the action is expected to reject the line and fail.
        Dim strCode As String = "RPAEngine.LoadDll(System.Data.dll)" & vbLf & "Module Script" & vbLf & "Sub Main()" & vbLf & "End Sub" & vbLf & "End Module"

        Assert.False(objSession.Target.Target_None.Execute_VBNET(NewAction("VBNETMETHOD", 0, "VBNETTIMEOUT", "60", "VBNETCODE", strCode)))
        Assert.True(objSession.Run.RunSettings.Error_Action.ErrorOccurred)
    End Sub

    <Fact>
    Public Sub CSharp_AScriptPastItsTimeoutIsStopped()
        Dim objSession = NewSession()
        Dim strLate As String = IO.Path.Combine(NewFolder(), "late.txt")
        ' The script sleeps 3 seconds before writing late.txt, past the 1-second timeout; the test
        ' then waits 4 seconds, long enough for an unstopped script to have written the file.
        Dim strCode As String = "class Script { static void Main() { System.Threading.Thread.Sleep(3000); System.IO.File.WriteAllText(@""" & strLate & """, ""late""); } }"

        objSession.Target.Target_None.Execute_CSharp(NewAction("CSHARPMETHOD", genmCSharpMethod.Code, "CSHARPTIMEOUT", "1", "CSHARPCODE", strCode))
        Threading.Thread.Sleep(4000)

        Assert.True(objSession.Run.RunSettings.Error_Action.ErrorOccurred)
        Assert.False(IO.File.Exists(strLate))
    End Sub

    <Fact>
    Public Sub CSharp_ACompilerWarningLetsTheCodeRun()
        Dim objSession = NewSession()
        AddVariable(objSession, "Output")
        ' The unused local raises only a compiler warning; the run must still succeed and print
        ' "ran".
        Dim strCode As String = "class Script { static void Main() { int unused; System.Console.WriteLine(""ran""); } }"

        Assert.True(objSession.Target.Target_None.Execute_CSharp(NewAction("CSHARPMETHOD", genmCSharpMethod.Code, "CSHARPTIMEOUT", "60",
            "CSHARPCODE", strCode, "CSHARPSAVERESULT", True, "CSHARPSAVERESULTTO", "Output")), objSession.Run.RunSettings.Error_Action.ErrorDesc)
        Assert.Equal("ran", Value(objSession, "Output"))
    End Sub
    <Fact>
    Public Sub VBScript_RunsTheCodeAndReportsItsRuntimeError()
        Dim objSession = NewSession()
        AddVariable(objSession, "Divisor", "0")
        ' The loop adds the even values of i, 2 + 4 = 6, so Err.Raise is skipped and the run
        ' reaches total / 0 once the Divisor token becomes 0, giving the division-by-zero error.
        Dim strCode As String = "Dim total" & vbLf & "For i = 1 To 4" & vbLf & "If i Mod 2 = 0 Then total = total + i" & vbLf & "Next" & vbLf &
            "If total <> 6 Then Err.Raise 5, ""test"", ""loop total "" & total" & vbLf & "x = total / [%Divisor]"

        ' The code is given inline rather than from an external file; the action returns False and
        ' the error text carries the script's runtime message.
        Assert.False(objSession.Target.Target_None.Execute_VBScript(NewAction("VBSCRIPTSEEXTERNALFILE", False, "VBSCRIPTCODE", strCode)))
        Assert.Contains("Division by zero", objSession.Run.RunSettings.Error_Action.ErrorDesc)
    End Sub
End Class


Public Class DOSCommandTests
    <Fact>
    Public Sub DOSCommand_SavesTheCommandsOutputToTheVariable()
        Dim objSession = NewSession()
        AddVariable(objSession, "Word", "fox")
        AddVariable(objSession, "Output")
        ' The Word token turns the command into "echo quick fox", whose output is saved to Output.
        Dim objAction = NewAction("DOSCOMMANDCOMMAND", "echo quick [%Word]", "DOSCOMMANDTIMEOUT", "30",
            "DOSCOMMANDSAVERESULT", True, "DOSCOMMANDSAVERESULTTO", "Output")
        ' The action type is set explicitly before the call, which the DOS command tests do and
        ' most other tests here do not.
        objAction.ActionType = CType(GenmActionType.mintActionType_DOSCommand, genmAction)

        objSession.Target.Target_None.Execute_DOSCommand(objAction)

        Assert.False(objSession.Run.RunSettings.Error_Action.ErrorOccurred, objSession.Run.RunSettings.Error_Action.ErrorDesc)
        Assert.Equal("quick fox", Value(objSession, "Output"))
    End Sub

    <Fact>
    Public Sub DOSCommand_ACommandPastItsTimeoutIsStopped()
        Dim objSession = NewSession()
        Dim strLate As String = IO.Path.Combine(NewFolder(), "late.txt")
        ' The command writes late.txt only after 3 seconds against a 1-second timeout; the
        ' 4-second wait below gives an unstopped command time to write it, so a missing file shows
        ' it was stopped.
        Dim objAction = NewAction("DOSCOMMANDCOMMAND", "sleep 3; echo late > " & strLate, "DOSCOMMANDTIMEOUT", "1")
        objAction.ActionType = CType(GenmActionType.mintActionType_DOSCommand, genmAction)

        objSession.Target.Target_None.Execute_DOSCommand(objAction)
        Threading.Thread.Sleep(4000)

        Assert.True(objSession.Run.RunSettings.Error_Action.ErrorOccurred)
        Assert.False(IO.File.Exists(strLate))
    End Sub
End Class
