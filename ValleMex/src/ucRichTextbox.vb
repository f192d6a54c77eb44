''' <summary>
''' A bordered rich-text box; Rtf holds its formatted text.
''' </summary>
Public Class ucRichTextbox
    Inherits UserControl

    Private mrtbMain As New RichTextBox

    Public Sub New()
        mrtbMain.Dock = DockStyle.Fill
        Me.BorderStyle = BorderStyle.FixedSingle
        Me.Controls.Add(mrtbMain)
    End Sub

    Public Property Rtf As String
        Get
            Return mrtbMain.Rtf
        End Get
        Set(value As String)
            ' Text that is empty or not starting with the RTF header is loaded as plain text, with
            ' Nothing becoming empty; only text with the header is assigned to Rtf.
            If String.IsNullOrEmpty(value) OrElse Not value.StartsWith("{\rtf") Then
                mrtbMain.Text = If(value, String.Empty)
            Else
                mrtbMain.Rtf = value
            End If
        End Set
    End Property
End Class
