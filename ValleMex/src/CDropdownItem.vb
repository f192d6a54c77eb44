''' <summary>
''' Holds the state of one dropdown entry as plain backing fields behind properties, with no
''' validation, events or logic linking the values.
''' </summary>
Public Class CDropdownItem
    Private mblnSelected As Boolean = False
    Private mobjTag As Object = Nothing
    ''' <summary>
    ''' Text and the icon key start as empty strings rather than Nothing, so reading them before any
    ''' assignment returns an empty string.
    ''' </summary>
    Private mstrText As String = String.Empty
    Private mblnShowDividerLine As Boolean = False
    Private mstrIconKey As String = String.Empty

    Public Property strIconKey As String
        Get
            Return mstrIconKey
        End Get
        Set(value As String)
            mstrIconKey = value
        End Set
    End Property

    Public Property Selected As Boolean
        Get
            Return mblnSelected
        End Get
        Set(ByVal value As Boolean)
            mblnSelected = value
        End Set
    End Property

    Public Property ShowDividerLine As Boolean
        Get
            Return mblnShowDividerLine
        End Get
        Set(ByVal value As Boolean)
            mblnShowDividerLine = value
        End Set
    End Property

    ''' <summary>
    ''' Tag accepts any object and returns the same reference it was given, and it starts as
    ''' Nothing.
    ''' </summary>
    Public Property Tag As Object
        Get
            Return mobjTag
        End Get
        Set(ByVal value As Object)
            mobjTag = value
        End Set
    End Property

    Public Property Text As String
        Get
            Return mstrText
        End Get
        Set(ByVal value As String)
            mstrText = value
        End Set
    End Property
End Class
