''' <summary>
''' Checks that Set Variable translates tokens in the value into the destination variable, and that
''' it fails and sets the error flag when the destination names no variable.
''' </summary>
Public Class VariableTests
    <Fact>
    Public Sub SetVariable_TranslatesTokensIntoTheDestinationVariable()
        Dim objSession = NewSession()
        AddVariable(objSession, "Name", "World")
        AddVariable(objSession, "Greeting")
        Dim objAction = NewAction("genmConstSetVariableDestination", "[%Greeting]", "genmConstSetVariableValue", "Hello [%Name]!")

        Assert.True(objSession.Target.Target_None.Execute_SetVariable(objAction))
        Assert.Equal("Hello World!", Value(objSession, "Greeting"))
    End Sub

    <Fact>
    Public Sub SetVariable_UnknownDestinationIsAnError()
        Dim objSession = NewSession()
        ' Missing is never added, so the destination token resolves to no variable.
        Dim objAction = NewAction("genmConstSetVariableDestination", "[%Missing]", "genmConstSetVariableValue", "x")

        Assert.False(objSession.Target.Target_None.Execute_SetVariable(objAction))
        Assert.True(objSession.Run.RunSettings.Error_Action.ErrorOccurred)
    End Sub
End Class
