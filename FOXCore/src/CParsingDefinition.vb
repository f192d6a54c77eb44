Imports FOXEnum

''' <summary>
''' One column of an import: where it starts in a fixed-width line (0-based), its data type and
''' whether it is imported.
''' </summary>
Public Class CParsingDefinition
    Private mintStart As Integer
    Private mblnEnabled As Boolean = True
    Private menmType As genmFTDataTypes = genmFTDataTypes.ftdText

    Public Property Start As Integer
        Get
            Return mintStart
        End Get
        Set(ByVal value As Integer)
            mintStart = value
        End Set
    End Property

    Public Property Enabled As Boolean
        Get
            Return mblnEnabled
        End Get
        Set(ByVal value As Boolean)
            mblnEnabled = value
        End Set
    End Property

    Public Property Type As genmFTDataTypes
        Get
            Return menmType
        End Get
        Set(ByVal value As genmFTDataTypes)
            menmType = value
        End Set
    End Property
End Class

''' <summary>
''' One field of the table an import creates: its name, length, data type and whether it is created.
''' </summary>
Public Class CFieldDefinition
    Private mstrName As String = ""
    Private mintLength As Integer
    Private menmType As genmFTDataTypes = genmFTDataTypes.ftdUndefined
    Private mblnEnabled As Boolean = True

    Public Property Name As String
        Get
            Return mstrName
        End Get
        Set(ByVal value As String)
            mstrName = value
        End Set
    End Property

    Public Property Length As Integer
        Get
            Return mintLength
        End Get
        Set(ByVal value As Integer)
            mintLength = value
        End Set
    End Property

    Public Property Type As genmFTDataTypes
        Get
            Return menmType
        End Get
        Set(ByVal value As genmFTDataTypes)
            menmType = value
        End Set
    End Property

    Public Property Enabled As Boolean
        Get
            Return mblnEnabled
        End Get
        Set(ByVal value As Boolean)
            mblnEnabled = value
        End Set
    End Property
End Class
