Imports FOXEnum
Imports FOXTokens

Public Class CEngine_TokensTests
    Private ReadOnly mobjVariables As New FOXCore.CVariables
    ''' <summary>
    ''' Tokens are resolved against this CVariables, which the constructor fills before each test.
    ''' </summary>
    Private ReadOnly mobjTokens As New CEngine_Tokens With {.Variables = mobjVariables}

    Public Sub New()
        ' Index holds "2", so [%Row[%Index]] becomes [%Row2], whose value is "second".
        mobjVariables.AddVariableByName("Index", genmVariableDataType.enmText, genmLanguage.EnglishUSA, "2")
        mobjVariables.AddVariableByName("Row2", genmVariableDataType.enmText, genmLanguage.EnglishUSA, "second")
    End Sub

    <Fact>
    Public Sub NestedTokensAreTranslatedInnerFirst_UnknownOnesStay()
        ' [%Missing] names no variable, so it is left in the text exactly as written.
        Assert.Equal("Row: second, [%Missing]", mobjTokens.TranslateEntireString("Row: [%Row[%Index]], [%Missing]", False, False))
    End Sub

    <Fact>
    Public Sub DownToLastTokenKeepsTheOuterTokenForItsNameAndType()
        ' Only the inner [%Index] is translated, so the outer token survives as [%Row2].
        Dim strToken As String = mobjTokens.TranslateDownToLastToken("[%Row[%Index]]")
        Dim strName As String = "", strRecord As String = "", strExtended As String = ""
        ' -1 starts enmType outside the enum, so Variable can only come from the call.
        Dim enmType As genmTokenType = CType(-1, genmTokenType)

        Assert.Equal("[%Row2]", strToken)
        Assert.True(mobjTokens.GetInfoFromToken(strToken, strName, strRecord, strExtended, enmType))
        Assert.Equal("Row2", strName)
        Assert.Equal(genmTokenType.Variable, enmType)
        ' Text that is not a token in brackets gives False.
        Assert.False(mobjTokens.GetInfoFromToken("Row2 and more", strName, strRecord, strExtended, enmType))
    End Sub

    <Fact>
    Public Sub AnUnknownTokenRaisesFTErrorOnlyWhenAsked()
        Dim lstErrors As New List(Of String)
        AddHandler mobjTokens.FTError, Sub(strMsg, strTitle, intNum, intFlags) lstErrors.Add(strMsg)

        ' With both flags False the unknown token raises nothing; the call with default arguments
        ' raises FTError once.
        mobjTokens.TranslateEntireString("[%Missing]", False, False)
        Assert.Empty(lstErrors)
        mobjTokens.TranslateEntireString("[%Missing]")
        Assert.Single(lstErrors)
    End Sub
End Class
