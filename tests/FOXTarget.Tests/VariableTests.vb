Public Class VariableTests
    <Fact>
    Public Sub SetVariable_TranslatesTokensIntoTheDestinationVariable()
        Dim objSession As New CSessionLike
        objSession.AddVariable("Name", "World")
        objSession.AddVariable("Greeting")
        Dim objAction = objSession.NewAction("genmConstSetVariableDestination", "[%Greeting]", "genmConstSetVariableValue", "Hello [%Name]!")

        Assert.True(objSession.Target.Target_None.Execute_SetVariable(objAction))
        Assert.Equal("Hello World!", objSession.Value("Greeting"))
    End Sub

    <Fact>
    Public Sub SetVariable_UnknownDestinationIsAnError()
        Dim objSession As New CSessionLike
        Dim objAction = objSession.NewAction("genmConstSetVariableDestination", "[%Missing]", "genmConstSetVariableValue", "x")

        Assert.False(objSession.Target.Target_None.Execute_SetVariable(objAction))
        Assert.True(objSession.RunSettings.Error_Action.ErrorOccurred)
    End Sub
End Class
