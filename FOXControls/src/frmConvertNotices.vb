''' <summary>Asks before an older project file is converted: OK converts, Cancel does not.</summary>
Public Class frmConvertProjectNotice
    Inherits Form

    ''' <summary>
    ''' The left box shows FSPImage128x128, the right one FOXImage128x128 and the middle one the
    ''' arrow; each image is zoomed to fit its box.
    ''' </summary>
    Protected mpicFrom As New PictureBox With {.Left = 20, .Top = 20, .Size = New Size(128, 128), .SizeMode = PictureBoxSizeMode.Zoom}
    Protected mpicArrow As New PictureBox With {.Left = 160, .Top = 60, .Size = New Size(48, 48), .SizeMode = PictureBoxSizeMode.Zoom}
    Protected mpicTo As New PictureBox With {.Left = 220, .Top = 20, .Size = New Size(128, 128), .SizeMode = PictureBoxSizeMode.Zoom}
    Protected mlblText As New Label With {.Left = 20, .Top = 160, .Size = New Size(340, 40)}

    Public Property MgrSession As Object

    Public Sub New()
        Me.Text = "Convert Project"
        Me.ClientSize = New Size(380, 250)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        mlblText.Text = "This project was made by an older version and will be converted. Continue?"
        Me.Controls.AddRange({mpicFrom, mpicArrow, mpicTo, mlblText})
        ' OK at 180 and Cancel at 280 on the bottom row; the derived notice adds Retry at 80, to
        ' their left.
        AddButton("OK", DialogResult.OK, 180)
        AddButton("Cancel", DialogResult.Cancel, 280)
    End Sub

    ''' <summary>
    ''' The click handler sets the form's DialogResult and closes the form itself, so the caller
    ''' sees the result of whichever button was pressed.
    ''' </summary>
    Protected Sub AddButton(strText As String, enmResult As DialogResult, intLeft As Integer)
        Dim btn As New ValleMex.ccButton With {.Text = strText, .DialogResult = enmResult, .Left = intLeft, .Top = 210, .Width = 90, .Height = 28}
        AddHandler btn.Click, Sub(s, e)
                                  Me.DialogResult = enmResult
                                  Me.Close()
                              End Sub
        Me.Controls.Add(btn)
    End Sub

    Public Property FSPImage128x128 As Image
        Get
            Return mpicFrom.Image
        End Get
        Set(value As Image)
            mpicFrom.Image = value
        End Set
    End Property

    Public Property FOXImage128x128 As Image
        Get
            Return mpicTo.Image
        End Get
        Set(value As Image)
            mpicTo.Image = value
        End Set
    End Property

    Public Property ArrowImage As Image
        Get
            Return mpicArrow.Image
        End Get
        Set(value As Image)
            mpicArrow.Image = value
        End Set
    End Property

    Public Property AppIcon As Icon
        Get
            Return Me.Icon
        End Get
        Set(value As Icon)
            ' Nothing is ignored, so the form keeps the icon it already has.
            If value IsNot Nothing Then Me.Icon = value
        End Set
    End Property
End Class

''' <summary>Says the project was converted before: OK opens it, Retry converts it again, Cancel stops.</summary>
Public Class frmConvertProjectAgainNotice
    Inherits frmConvertProjectNotice

    Public Sub New()
        MyBase.New()
        ' Runs after the base constructor, so this text replaces the base question while the base
        ' OK and Cancel buttons stay.
        mlblText.Text = "This project was converted before. Open it as it is (OK), convert it again (Retry) or cancel?"
        AddButton("Retry", DialogResult.Retry, 80)
    End Sub
End Class
