Imports FOXEnum

''' <summary>
''' The colours the forms and controls paint with. SwitchTheme fills them for a theme; the forms
''' re-read them when ThemeChanged is raised.
''' </summary>
Public Class CTheme

    ''' <summary>
    ''' Raised at the end of SwitchTheme when blnRaiseEvent is True, and by TriggerThemedChanged.
    ''' The constructor's own switch raises nothing, so a handler only learns of later changes.
    ''' </summary>
    Public Event ThemeChanged()

    ''' <summary>
    ''' Holds the enum's default value until the constructor passes it to SwitchTheme, so the first
    ''' fill uses whichever theme that default names. After that, SwitchTheme sets it before any
    ''' colour is filled.
    ''' </summary>
    Private menmThemeType As genmAppThemes
    ''' <summary>
    ''' True only for genmAppThemes.Dark. Every other theme, the report theme included, is filled
    ''' with the light base colours.
    ''' </summary>
    Private mblnIsThemeDark As Boolean = False

#Region "Theme colours"
    ''' <summary>
    ''' Each colour in this region except DisplayBreadCrumbs is overwritten by FillColors on every
    ''' SwitchTheme. A value a caller sets by hand lasts only until the next switch.
    ''' </summary>
    Public Property FormBackcolor As Color
    Public Property BackgroundColor_Enabled As Color
    Public Property BackgroundColor_Disabled As Color
    Public Property TextboxBackcolor_Enabled As Color
    Public Property TextboxForecolor_Enabled As Color
    Public Property LabelForecolor As Color
    Public Property MenuForecolor As Color
    Public Property ItemForecolor_Disabled As Color
    Public Property WorkspaceBackcolor As Color
    Public Property WorkspaceItemBackcolor_MouseOver As Color
    Public Property WorkspaceItemBackcolor_MouseDown As Color
    Public Property PrimaryHeaderBackcolor As Color
    Public Property PrimaryHeaderForecolor As Color
    Public Property SecondaryHeaderBackcolor As Color
    Public Property SecondaryHeaderForecolor As Color
    Public Property SecondaryHeaderHighlightColor As Color
    Public Property SecondaryHeaderLineColor As Color
    Public Property SecondaryHeaderButtonForecolor As Color
    Public Property SecondaryHeaderButtonBackcolorHovered As Color
    Public Property SecondaryHeaderButtonBackcolorDown As Color
    Public Property SideBarBackcolor As Color
    Public Property SideBarForecolor_Enabled As Color
    Public Property SideBarLineColor As Color
    Public Property SideBarItemBackcolor_Selected As Color
    Public Property SideBarItemBackcolor_InactiveHover As Color
    Public Property ProjectBarCountBoxBackcolor_Selected As Color
    Public Property ProjectBarCountBoxBackcolor_Unselected As Color
    Public Property BlackoutColor As Color
    Public Property AboutBoxBackcolor As Color
    Public Property AboutBoxPrimaryForecolor As Color
    Public Property AboutBoxSecondaryForecolor As Color
    Public Property ButtonBarBackcolor As Color
    Public Property ToolbarBackcolor As Color
    Public Property ToolbarForecolor As Color
    Public Property DiagToolbarBackcolor As Color
    Public Property DiagToolbarLineColor As Color
    Public Property DiagToolbarLabelDimmedForecolor As Color
    Public Property DiagToolbarBackcolorHovered As Color
    Public Property DiagToolbarBackcolorExpanded As Color
    Public Property DiagToolbarForecolorExpanded As Color
    Public Property DiagMenuBackcolor As Color
    Public Property DiagMenuForecolor As Color
    Public Property DiagMenuBackcolorHovered As Color
    Public Property DiagMenuForecolorHovered As Color
    Public Property DiagMenuLineColor As Color
    Public Property MainDividerBackcolor As Color
    Public Property GridColHeaderDividerColor As Color
    Public Property GutterBackcolor As Color
    Public Property FoxHubSplashBackcolor As Color
    ''' <summary>
    ''' FillColors never touches this flag, so it keeps True or whatever a caller set across every
    ''' theme switch.
    ''' </summary>
    Public Property DisplayBreadCrumbs As Boolean = True
#End Region

#Region "Action colours (the same in every theme)"
    ''' <summary>
    ''' These are set once by their initializers and never by SwitchTheme, so light and dark themes
    ''' share the same values.
    ''' </summary>
    Public ReadOnly Property ActionColor_DarkRed As Color = Color.FromArgb(139, 0, 0)
    Public ReadOnly Property ActionColor_Red As Color = Color.FromArgb(220, 20, 60)
    Public ReadOnly Property ActionColor_LightRed As Color = Color.FromArgb(255, 160, 160)
    Public ReadOnly Property ActionColor_DarkPurple As Color = Color.FromArgb(75, 0, 130)
    Public ReadOnly Property ActionColor_Purple As Color = Color.FromArgb(128, 0, 128)
    Public ReadOnly Property ActionColor_LightPurple As Color = Color.FromArgb(200, 162, 200)
    Public ReadOnly Property ActionColor_DarkBlue As Color = Color.FromArgb(0, 0, 139)
    Public ReadOnly Property ActionColor_Blue As Color = Color.FromArgb(30, 100, 230)
    Public ReadOnly Property ActionColor_LightBlue As Color = Color.FromArgb(173, 216, 230)
    Public ReadOnly Property ActionColor_DarkCyan As Color = Color.FromArgb(0, 139, 139)
    Public ReadOnly Property ActionColor_Cyan As Color = Color.FromArgb(0, 200, 200)
    Public ReadOnly Property ActionColor_LightCyan As Color = Color.FromArgb(180, 240, 240)
    Public ReadOnly Property ActionColor_DarkGreen As Color = Color.FromArgb(0, 100, 0)
    Public ReadOnly Property ActionColor_Green As Color = Color.FromArgb(0, 160, 0)
    Public ReadOnly Property ActionColor_LightGreen As Color = Color.FromArgb(144, 238, 144)
    Public ReadOnly Property ActionColor_DarkLime As Color = Color.FromArgb(100, 160, 0)
    Public ReadOnly Property ActionColor_Lime As Color = Color.FromArgb(160, 220, 0)
    Public ReadOnly Property ActionColor_LightLime As Color = Color.FromArgb(210, 250, 130)
    Public ReadOnly Property ActionColor_DarkYellow As Color = Color.FromArgb(180, 150, 0)
    Public ReadOnly Property ActionColor_Yellow As Color = Color.FromArgb(240, 210, 0)
    Public ReadOnly Property ActionColor_LightYellow As Color = Color.FromArgb(255, 245, 160)
    Public ReadOnly Property ActionColor_DarkOrange As Color = Color.FromArgb(200, 90, 0)
    Public ReadOnly Property ActionColor_Orange As Color = Color.FromArgb(255, 140, 0)
    Public ReadOnly Property ActionColor_LightOrange As Color = Color.FromArgb(255, 200, 140)
    Public ReadOnly Property ActionColor_DarkSilver As Color = Color.FromArgb(110, 110, 110)
    Public ReadOnly Property ActionColor_Silver As Color = Color.FromArgb(170, 170, 170)
    Public ReadOnly Property ActionColor_LightSilver As Color = Color.FromArgb(215, 215, 215)
#End Region

    ''' <summary>
    ''' Property initializers run before this body, so the theme colours are filled here after them.
    ''' No event is raised because no handler can be attached before construction ends.
    ''' </summary>
    Public Sub New()
        SwitchTheme(menmThemeType, False)
    End Sub

    Public ReadOnly Property ThemeType As genmAppThemes
        Get
            Return menmThemeType
        End Get
    End Property

    Public ReadOnly Property IsThemeDark As Boolean
        Get
            Return mblnIsThemeDark
        End Get
    End Property

    ''' <summary>
    ''' Fills the colours of venmTheme. Only Dark is a dark theme; the others are light and differ
    ''' in their accent colour. With blnRaiseEvent False no ThemeChanged is raised, so a handler
    ''' of ThemeChanged or a report can switch without repainting every form.
    ''' </summary>
    Public Sub SwitchTheme(venmTheme As genmAppThemes, Optional blnRaiseEvent As Boolean = True)
        ' Dark falls to Case Else, so it gets the same blue accent (0, 114, 198) as the default
        ' light theme.
        Dim colAccent As Color

        ' Both fields are set before the fill and before the event, so a ThemeChanged handler
        ' reading ThemeType or IsThemeDark sees the new theme.
        menmThemeType = venmTheme
        mblnIsThemeDark = (venmTheme = genmAppThemes.Dark)

        Select Case venmTheme
            Case genmAppThemes.Raspberry
                colAccent = Color.FromArgb(179, 27, 91)
            ' The report theme is light with a dark grey accent. Its hover shades are therefore
            ' grey tints rather than coloured ones.
            Case genmAppThemes.gintTHEME_REPORT
                colAccent = Color.FromArgb(64, 64, 64)
            Case Else
                colAccent = Color.FromArgb(0, 114, 198)
        End Select

        ' The arguments are, in order: panel, workspace, header, text, dimmed and accent. In the
        ' dark set the workspace is darker than the panel and the header is lighter; the text is
        ' near-white.
        If mblnIsThemeDark Then
            FillColors(Color.FromArgb(45, 45, 48), Color.FromArgb(30, 30, 30), Color.FromArgb(62, 62, 66), Color.FromArgb(230, 230, 230), Color.FromArgb(120, 120, 120), colAccent)
        Else
            ' In the light set the panel is white, the workspace and header are progressively
            ' greyer, and the text is near-black.
            FillColors(Color.White, Color.FromArgb(243, 243, 243), Color.FromArgb(228, 228, 228), Color.FromArgb(40, 40, 40), Color.FromArgb(150, 150, 150), colAccent)
        End If

        ' The event is raised only after every colour is filled, so handlers always repaint from a
        ' complete set.
        If blnRaiseEvent Then RaiseEvent ThemeChanged()
    End Sub

    ''' <summary>
    ''' Raises ThemeChanged without switching, so the forms repaint (after a language change).
    ''' </summary>
    Public Sub TriggerThemedChanged()
        ' No colour or field changes here; forms simply re-read the current values.
        RaiseEvent ThemeChanged()
    End Sub

    ''' <summary>
    ''' Maps six base colours onto every theme colour. Plain elements copy a base colour, while
    ''' hover, pressed and selected shades mix the accent into their background through Blend. Each
    ''' pressed shade takes twice the hovered share: 0.15 then 0.3 on the workspace, 0.2 then 0.4 on
    ''' the header.
    ''' </summary>
    Private Sub FillColors(colPanel As Color, colWorkspace As Color, colHeader As Color, colText As Color, colDimmed As Color, colAccent As Color)
        FormBackcolor = colPanel
        BackgroundColor_Enabled = colPanel
        BackgroundColor_Disabled = colHeader
        TextboxBackcolor_Enabled = colPanel
        TextboxForecolor_Enabled = colText
        LabelForecolor = colText
        MenuForecolor = colText
        ItemForecolor_Disabled = colDimmed
        WorkspaceBackcolor = colWorkspace
        WorkspaceItemBackcolor_MouseOver = Blend(colWorkspace, colAccent, 0.15)
        WorkspaceItemBackcolor_MouseDown = Blend(colWorkspace, colAccent, 0.3)
        ' The header background is shifted 10% toward the text colour. In the light set, red is
        ' 228 + (40 − 228) × 0.1 = 209.2, which rounds to 209.
        PrimaryHeaderBackcolor = Blend(colHeader, colText, 0.1)
        ' The panel colour is used as the text on the primary header, so it contrasts with the
        ' header background in both base sets.
        PrimaryHeaderForecolor = colPanel
        SecondaryHeaderBackcolor = colHeader
        SecondaryHeaderForecolor = colText
        SecondaryHeaderHighlightColor = colAccent
        SecondaryHeaderLineColor = colDimmed
        SecondaryHeaderButtonForecolor = colText
        SecondaryHeaderButtonBackcolorHovered = Blend(colHeader, colAccent, 0.2)
        SecondaryHeaderButtonBackcolorDown = Blend(colHeader, colAccent, 0.4)
        SideBarBackcolor = colWorkspace
        SideBarForecolor_Enabled = colText
        SideBarLineColor = colDimmed
        SideBarItemBackcolor_Selected = Blend(colWorkspace, colAccent, 0.3)
        SideBarItemBackcolor_InactiveHover = Blend(colWorkspace, colAccent, 0.12)
        ProjectBarCountBoxBackcolor_Selected = colAccent
        ProjectBarCountBoxBackcolor_Unselected = colDimmed
        ' The only translucent theme colour is this black with alpha 128, the same in every theme.
        ' Blend always returns opaque colours.
        BlackoutColor = Color.FromArgb(128, Color.Black)
        AboutBoxBackcolor = colPanel
        AboutBoxPrimaryForecolor = colText
        AboutBoxSecondaryForecolor = colDimmed
        ButtonBarBackcolor = colHeader
        ToolbarBackcolor = colHeader
        ToolbarForecolor = colText
        DiagToolbarBackcolor = colHeader
        DiagToolbarLineColor = colDimmed
        DiagToolbarLabelDimmedForecolor = colDimmed
        DiagToolbarBackcolorHovered = Blend(colHeader, colAccent, 0.2)
        DiagToolbarBackcolorExpanded = colPanel
        DiagToolbarForecolorExpanded = colText
        DiagMenuBackcolor = colPanel
        DiagMenuForecolor = colText
        DiagMenuBackcolorHovered = Blend(colPanel, colAccent, 0.2)
        DiagMenuForecolorHovered = colText
        DiagMenuLineColor = colHeader
        MainDividerBackcolor = colHeader
        GridColHeaderDividerColor = colHeader
        GutterBackcolor = colWorkspace
        FoxHubSplashBackcolor = colAccent
    End Sub

    ''' <summary>
    ''' Moves each channel linearly from colFrom toward colTo: a part of 0 gives colFrom and 1 gives
    ''' colTo. CInt(colTo.R) makes the difference an Integer so it can be negative. The final CInt
    ''' rounds to the nearest whole value. For example, light workspace (243, 243, 243) with the
    ''' blue accent at 0.15 gives R = 243 − 36.45 = 206.55 → 207, G = 223.65 → 224, B = 236.25 →
    ''' 236. Alpha is not passed, so the result is opaque. Every caller uses a part between 0.1 and
    ''' 0.4, which keeps each channel within 0 to 255.
    ''' </summary>
    Private Shared Function Blend(colFrom As Color, colTo As Color, sngPart As Single) As Color
        Return Color.FromArgb(CInt(colFrom.R + (CInt(colTo.R) - colFrom.R) * sngPart),
                              CInt(colFrom.G + (CInt(colTo.G) - colFrom.G) * sngPart),
                              CInt(colFrom.B + (CInt(colTo.B) - colFrom.B) * sngPart))
    End Function

End Class
