Imports FOXThemes

''' <summary>
''' What the panels and bars share: the theme (a switch of it recolors the control), the main image
''' list, tracing, and the blacked-out and redraw flags their hosts set.
''' </summary>
Public Class ucThemed
    Inherits UserControl

    Private WithEvents mobjTheme As CTheme

    Public Property Diag As FOXDiag.CDiag
    Public Property MainImageList As ImageList
    Public Property FoxHub As Boolean
    Public Property BlackedOut As Boolean
    Public Property Redraw As Boolean = True

    Public Property Theme As CTheme
        Get
            Return mobjTheme
        End Get
        Set(value As CTheme)
            mobjTheme = value
            Call ApplyTheme()
        End Set
    End Property

    ''' <summary>The session or control core (Theme, Lang, CurrentUser), late-bound.</summary>
    Public Property ControlCore As Object
        Get
            Return mobjControlCore
        End Get
        Set(value As Object)
            mobjControlCore = value
            Call OnControlCoreChanged()
            If value IsNot Nothing Then
                Try
                    Me.Theme = TryCast(value.Theme, CTheme)
                Catch
                End Try
            End If
        End Set
    End Property
    Private mobjControlCore As Object

    ''' <summary>A control that reads the session (its actions, its project) takes the new one here.</summary>
    Protected Overridable Sub OnControlCoreChanged()
    End Sub

    Private Sub mobjTheme_ThemeChanged() Handles mobjTheme.ThemeChanged
        Call ApplyTheme()
    End Sub

    ''' <summary>Colors the control and its labels and buttons from the theme.</summary>
    Protected Overridable Sub ApplyTheme()
        If mobjTheme Is Nothing Then Exit Sub
        Me.BackColor = mobjTheme.FormBackcolor
        Me.ForeColor = mobjTheme.LabelForecolor
        For Each ctl As Control In Me.Controls
            If TypeOf ctl Is Label OrElse TypeOf ctl Is LinkLabel Then ctl.ForeColor = mobjTheme.LabelForecolor
            If TypeOf ctl Is ValleMex.ccButton Then DirectCast(ctl, ValleMex.ccButton).Theme = mobjTheme
            If TypeOf ctl Is ValleMex.ucTextbox Then
                DirectCast(ctl, ValleMex.ucTextbox).Theme = mobjTheme
                ctl.BackColor = mobjTheme.TextboxBackcolor_Enabled
                ctl.ForeColor = mobjTheme.TextboxForecolor_Enabled
            End If
        Next
        Me.Invalidate()
    End Sub

    ''' <summary>The text of strKey from the control core's strings, or strDefault without one.</summary>
    Protected Function LangText(strKey As String, strDefault As String) As String
        Dim strText As String = Nothing
        If mobjControlCore IsNot Nothing Then
            Try
                strText = CStr(mobjControlCore.Lang(strKey))
            Catch
            End Try
        End If
        If String.IsNullOrEmpty(strText) OrElse strText = strKey Then Return strDefault
        Return strText
    End Function

    Protected Function AddLabel(strText As String, intTop As Integer, Optional sngSize As Single = 10) As Label
        Dim lbl As New Label With {.Text = strText, .AutoSize = False, .Left = 12, .Top = intTop, .Width = Math.Max(200, Me.Width - 24), .Height = CInt(sngSize * 2.6),
                                   .Font = New Font(Me.Font.FontFamily, sngSize), .Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right}
        Me.Controls.Add(lbl)
        Return lbl
    End Function

    Protected Function AddButton(strText As String, intLeft As Integer, intTop As Integer, objClick As EventHandler) As ValleMex.ccButton
        Dim btn As New ValleMex.ccButton With {.Text = strText, .Left = intLeft, .Top = intTop, .Width = 110, .Height = 30}
        AddHandler btn.Click, objClick
        Me.Controls.Add(btn)
        Return btn
    End Function
End Class
