Imports FOXEnum
Imports FOXThemes

Public Class CThemeTests

    <Fact>
    Public Sub SwitchTheme_RecolorsTheFormThroughThemeChanged()
        Dim objTheme As New CTheme
        Dim intRaised As Integer = 0

        ' Passing False switches to FOXTROT without raising ThemeChanged, so the light colour is
        ' read before any handler is attached.
        objTheme.SwitchTheme(genmAppThemes.FOXTROT, False)
        Using frmForm As New Form
            frmForm.BackColor = objTheme.FormBackcolor
            Dim colLight As Color = frmForm.BackColor
            AddHandler objTheme.ThemeChanged, Sub()
                                                  intRaised += 1
                                                  frmForm.BackColor = objTheme.FormBackcolor
                                              End Sub

            ' Called without the second argument, the switch raises ThemeChanged exactly once, and
            ' the handler recolours the form from the new FormBackcolor.
            objTheme.SwitchTheme(genmAppThemes.Dark)

            Assert.Equal(1, intRaised)
            Assert.True(objTheme.IsThemeDark)
            Assert.Equal(genmAppThemes.Dark, objTheme.ThemeType)
            Assert.NotEqual(colLight, frmForm.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub SwitchTheme_WithoutRaise_ChangesColoursSilently()
        Dim objTheme As New CTheme
        Dim intRaised As Integer = 0

        objTheme.SwitchTheme(genmAppThemes.Dark, False)
        Dim colDark As Color = objTheme.FormBackcolor
        AddHandler objTheme.ThemeChanged, Sub() intRaised += 1

        ' The report theme is light and has a different back colour, yet passing False keeps the
        ' handler from running.
        objTheme.SwitchTheme(genmAppThemes.gintTHEME_REPORT, False)

        Assert.Equal(0, intRaised)
        Assert.False(objTheme.IsThemeDark)
        Assert.NotEqual(colDark, objTheme.FormBackcolor)
    End Sub

End Class
