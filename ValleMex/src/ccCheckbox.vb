''' <summary>
''' A checkbox that also carries the values to store when checked (TrueTag) or not (FalseTag).
''' </summary>
Public Class ccCheckbox
    Inherits CheckBox

    Public Property TrueTag As Object = True
    Public Property FalseTag As Object = False
    Public Property Theme As Object
    Public Property UseControlForColor As Boolean

    Public ReadOnly Property CheckedValueTag As Object
        Get
            Return If(Me.Checked, TrueTag, FalseTag)
        End Get
    End Property
End Class
