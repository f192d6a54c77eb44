Imports FOXEnum
Imports FOXLanguage

Public Class CLanguageTests

    <Fact>
    Public Sub SetLanguage_ChangesTheStringsAndRaisesLangChanged()
        Dim objLanguage As New CLanguage
        Dim intRaised As Integer = 0
        AddHandler objLanguage.LangChanged, Sub() intRaised += 1

        ' A new CLanguage starts in English, which spells this string differently from Canadian
        ' English.
        Assert.Equal("Canceled", objLanguage.Lang("GRID_INFOBUTTON_CANCELLED"))

        ' The switch is expected to raise LangChanged exactly once and to move Culture to en-CA.
        objLanguage.SetLanguage(genmLanguage.English_Canada)

        Assert.Equal(1, intRaised)
        Assert.Equal("Cancelled", objLanguage.Lang("GRID_INFOBUTTON_CANCELLED"))
        Assert.Equal("OK", objLanguage.Lang("GENERAL_BUTTON_OK"))
        ' Passing a language to Lang reads that language's string, whatever the current language
        ' is.
        Assert.Equal("Canceled", objLanguage.Lang("GRID_INFOBUTTON_CANCELLED", genmLanguage.English))
        Assert.Equal("en-CA", objLanguage.Culture.Name)
    End Sub

    <Fact>
    Public Sub Lang_KeyTheFileLacks_ShowsTheKey()
        Dim objLanguage As New CLanguage

        Assert.Equal("NO_SUCH_KEY", objLanguage.Lang("NO_SUCH_KEY"))
        ' A key with trailing spaces still finds its string, so keys are trimmed before lookup. An
        ' unknown key comes back unchanged.
        Assert.Equal("ID", objLanguage.Lang("UC_QUEUEITEM_BOTVIEW_ID     "))
    End Sub

    <Fact>
    Public Sub SetLanguage_DisabledLanguage_KeepsTheCurrentOne()
        Dim objLanguage As New CLanguage
        Dim intRaised As Integer = 0
        AddHandler objLanguage.LangChanged, Sub() intRaised += 1

        ' Once a language is disabled, SetLanguage leaves the current language as it was and
        ' raises no LangChanged.
        objLanguage.LanguageDefs(genmLanguage.English_Canada).Enabled = False
        objLanguage.SetLanguage(genmLanguage.English_Canada)

        Assert.Equal(genmLanguage.English, objLanguage.CurrentLanguage)
        Assert.Equal(0, intRaised)
    End Sub

    <Fact>
    Public Sub Lang_TestingMarkers_WrapTheText()
        Dim objLanguage As New CLanguage

        objLanguage.Testing = True
        Assert.Equal("[OK]", objLanguage.Lang("GENERAL_BUTTON_OK"))
        objLanguage.TestingNumbered = True
        ' In numbered mode a positive number and a colon are put before the text inside the
        ' brackets.
        Assert.Matches("^\[[1-9][0-9]*:OK\]$", objLanguage.Lang("GENERAL_BUTTON_OK"))
    End Sub

End Class
