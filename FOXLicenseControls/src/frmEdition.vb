Imports FOXEnum

''' <summary>
''' One edition: its name and features. Add mode lets the name be typed; View shows it; Edit with
''' ProductKeyView shows the features of a product key (its overridden features where it has them).
''' </summary>
Public Class frmEdition
    Inherits Form

    ''' <summary>
    ''' The name box is locked unless the form opens in Add mode; OnLoad decides this.
    ''' </summary>
    Private mtxtName As New ValleMex.ucTextbox With {.Left = 12, .Top = 34, .Width = 360, .Height = 24}
    Private mlstFeatures As New ListBox With {.Left = 12, .Top = 70, .Width = 360, .Height = 200, .IntegralHeight = False}
    ''' <summary>
    ''' In Add mode, OK writes the typed name straight into this object, so the caller sees the new
    ''' name through its own reference.
    ''' </summary>
    Private mobjEdition As FOXClientLicense.CEdition
    Private mobjTheme As FOXThemes.CTheme

    Public Property Diag As FOXDiag.CDiag
    Public Property FormMode As genmFormMode
    Public Property License As FOXClientLicense.CLicense
    Public Property MainImageList As ImageList
    Public Property LanguageEngine As FOXLanguage.CLanguage
    Public Property ProductKeyView As Boolean
    Public Property ProductKey As String = String.Empty
    ''' <summary>
    ''' These are read only when ProductKeyView is set; otherwise the edition's own features are
    ''' listed.
    ''' </summary>
    Public Property OverriddenFeatures As FOXClientLicense.CFeatures

    Public Sub New()
        Me.Text = "Edition"
        Me.ClientSize = New Size(384, 330)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Controls.Add(New Label With {.Text = "Name:", .Left = 12, .Top = 12, .AutoSize = True})
        Me.Controls.Add(mtxtName)
        Me.Controls.Add(mlstFeatures)
        ' With a width of 90, the buttons at x 182 and 282 end at 272 and 372, which leaves a
        ' 12-pixel margin inside the 384-wide client area.
        AddButton("OK", DialogResult.OK, 182)
        AddButton("Cancel", DialogResult.Cancel, 282)
    End Sub

    Public Property Edition As FOXClientLicense.CEdition
        Get
            Return mobjEdition
        End Get
        Set(value As FOXClientLicense.CEdition)
            mobjEdition = value
        End Set
    End Property

    Public Property Theme As FOXThemes.CTheme
        Get
            Return mobjTheme
        End Get
        Set(value As FOXThemes.CTheme)
            mobjTheme = value
            ' Assigning Nothing keeps the current colours instead of resetting them.
            If value Is Nothing Then Exit Property
            Me.BackColor = value.FormBackcolor
            Me.ForeColor = value.LabelForecolor
            mtxtName.Theme = value
        End Set
    End Property

    Protected Overrides Sub OnLoad(e As EventArgs)
        Dim objFeatures As FOXClientLicense.CFeatures
        MyBase.OnLoad(e)
        ' The lock is computed on load, so FormMode must be set before the form is shown.
        mtxtName.Locked = (FormMode <> genmFormMode.genmFormMode_Add)
        ' Without an edition, the form still opens, but with an empty name and an empty list.
        If mobjEdition Is Nothing Then Exit Sub
        mtxtName.Text = mobjEdition.PublicName
        If ProductKeyView Then Me.Text = "Edition of " & ProductKey
        objFeatures = If(ProductKeyView AndAlso OverriddenFeatures IsNot Nothing, OverriddenFeatures, mobjEdition.Features)
        ' Each feature once, by its declared name: a later name for the same number (an alias) is skipped.
        Dim lstListed As New HashSet(Of genmFeatureID)
        ' An enum's public static fields are its named constants, read here together with their
        ' values.
        For Each objField As Reflection.FieldInfo In GetType(genmFeatureID).GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
            Dim enmFeature As genmFeatureID = CType(objField.GetValue(Nothing), genmFeatureID)
            ' HashSet.Add returns False for a value already seen. If two names share one number,
            ' only the first name reflection returns is listed.
            If Not lstListed.Add(enmFeature) Then Continue For
            ' A feature the chosen set does not hold gives Nothing and is left out, so only
            ' features present in the set are shown.
            Dim objFeature As FOXClientLicense.CFeature = objFeatures.ItemByFeatureID(enmFeature)
            If objFeature IsNot Nothing Then mlstFeatures.Items.Add(objField.Name & ": " & objFeature.Value.ToString())
        Next
    End Sub

    Private Sub AddButton(strText As String, enmResult As DialogResult, intLeft As Integer)
        ' Top 290 plus height 28 ends at 318, inside the 330-high client area.
        Dim btn As New ValleMex.ccButton With {.Text = strText, .Left = intLeft, .Top = 290, .Width = 90, .Height = 28}
        AddHandler btn.Click, Sub(s, e)
                                  ' Each button's handler captures its own enmResult. The name is
                                  ' saved only on OK in Add mode; Cancel, and every other mode,
                                  ' leave the edition untouched.
                                  If enmResult = DialogResult.OK AndAlso FormMode = genmFormMode.genmFormMode_Add AndAlso mobjEdition IsNot Nothing Then mobjEdition.PublicName = mtxtName.Text
                                  Me.DialogResult = enmResult
                                  Me.Close()
                              End Sub
        Me.Controls.Add(btn)
    End Sub
End Class

''' <summary>The list of editions the licence server knows.</summary>
Public Class frmEditions
    Inherits Form

    Private mlstEditions As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
    Private mobjTheme As FOXThemes.CTheme

    Public Property Diag As FOXDiag.CDiag
    Public Property License As FOXClientLicense.CLicense
    Public Property Editions As FOXClientLicense.CEditions
    Public Property MainImageList As ImageList
    Public Property LanguageEngine As FOXLanguage.CLanguage

    Public Sub New()
        Me.Text = "Editions"
        Me.ClientSize = New Size(360, 300)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Controls.Add(mlstEditions)
    End Sub

    Public Property Theme As FOXThemes.CTheme
        Get
            Return mobjTheme
        End Get
        Set(value As FOXThemes.CTheme)
            mobjTheme = value
            ' Assigning Nothing leaves the current colours as they are.
            If value Is Nothing Then Exit Property
            Me.BackColor = value.FormBackcolor
            mlstEditions.BackColor = value.FormBackcolor
            mlstEditions.ForeColor = value.LabelForecolor
        End Set
    End Property

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' With no Editions set, the list stays empty.
        If Editions Is Nothing Then Exit Sub
        ' The editions are indexed from 1 to Count, so the loop reads each one once.
        For intIndex As Integer = 1 To Editions.Count
            mlstEditions.Items.Add(Editions(intIndex).EditionID & " - " & Editions(intIndex).PublicName)
        Next
    End Sub
End Class
