''' <summary>
''' A drop-down list of texts, each with a tag. A pick by the user raises SelectionChanged.
''' </summary>
Public Class ccCombo
    Inherits UserControl

    Public Event SelectionChanged(sender As Object, e As EventArgs)

    ''' <summary>
    ''' The inner combo's items and this control's Items list are kept in step by AddItem and Clear,
    ''' and SelectedItemTag relies on their indexes matching.
    ''' </summary>
    Private WithEvents mcboMain As New ComboBox
    ''' <summary>
    ''' True while code, rather than the user, changes the selection, so that SelectionChanged is
    ''' not raised.
    ''' </summary>
    Private mblnSilent As Boolean

    Public Sub New()
        mcboMain.DropDownStyle = ComboBoxStyle.DropDownList
        mcboMain.Dock = DockStyle.Fill
        Me.Controls.Add(mcboMain)
        Me.Height = mcboMain.Height
    End Sub

    ''' <summary>
    ''' Adding to this list directly would put it out of step with the entries shown; use AddItem
    ''' instead.
    ''' </summary>
    Public ReadOnly Property Items As New List(Of CDropdownItem)

    Public Property Locked As Boolean
        Get
            Return Not mcboMain.Enabled
        End Get
        Set(value As Boolean)
            mcboMain.Enabled = Not value
        End Set
    End Property

    Public Overrides Property Text As String
        Get
            Return mcboMain.Text
        End Get
        Set(value As String)
            MyBase.Text = value
        End Set
    End Property

    Public ReadOnly Property SelectedItemTag As Object
        Get
            If mcboMain.SelectedIndex < 0 Then Return Nothing
            Return Items(mcboMain.SelectedIndex).Tag
        End Get
    End Property

    Public Sub AddItem(strText As String, Optional objTag As Object = Nothing, Optional blnSelected As Boolean = False, Optional blnShowDividerLine As Boolean = False, Optional strIconKey As String = "")
        Items.Add(New CDropdownItem With {.Text = strText, .Tag = objTag, .ShowDividerLine = blnShowDividerLine, .strIconKey = strIconKey})
        mcboMain.Items.Add(strText)
        If blnSelected Then Call SelectItemByIndex(Items.Count - 1)
    End Sub

    Public Sub Clear()
        Items.Clear()
        mcboMain.Items.Clear()
    End Sub

    Public Sub SelectItemByIndex(intIndex As Integer, Optional blnRaiseEvent As Boolean = False)
        mblnSilent = Not blnRaiseEvent
        ' An index past the end is ignored, and -1 clears the selection. Selecting the index that
        ' is already selected raises no event, even with blnRaiseEvent.
        If intIndex < Items.Count Then mcboMain.SelectedIndex = intIndex
        mblnSilent = False
    End Sub

    ''' <summary>Selects the first item whose tag equals objTag (compared as text).</summary>
    Public Sub SelectItemByTag(objTag As Object, Optional blnRaiseEvent As Boolean = False)
        For i As Integer = 0 To Items.Count - 1
            ' Both sides go through CStr, so a tag of 5 matches "5", and Nothing matches an empty
            ' string.
            If CStr(Items(i).Tag) = CStr(objTag) Then
                Call SelectItemByIndex(i, blnRaiseEvent)
                Exit Sub
            End If
        Next
    End Sub

    Private Sub mcboMain_SelectedIndexChanged(sender As Object, e As EventArgs) Handles mcboMain.SelectedIndexChanged
        For i As Integer = 0 To Items.Count - 1
            ' Keeps each CDropdownItem's Selected flag matching the combo, whether the user or
            ' code made the choice.
            Items(i).Selected = (i = mcboMain.SelectedIndex)
        Next
        If Not mblnSilent Then RaiseEvent SelectionChanged(Me, e)
    End Sub
End Class
