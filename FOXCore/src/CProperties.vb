Imports FOXEnum

''' <summary>
''' Named values of an action or a project (extended properties). Names compare case-blind; a
''' property that does not exist reads as Nothing, and SetValue creates it.
''' </summary>
<Serializable>
Public Class CProperties
    Implements IEnumerable

    ''' <summary>
    ''' Kept in creation order. Names are unique ignoring case because CreateProperty reuses a
    ''' match.
    ''' </summary>
    Private mlstProperties As New List(Of CProperty)

    Public ReadOnly Property Count As Integer
        Get
            Return mlstProperties.Count
        End Get
    End Property

    Public Function PropertyExists(ByVal strName As String) As Boolean
        Return FindProperty(strName) IsNot Nothing
    End Function

    Public Function Value(ByVal strName As String) As Object
        Dim objProperty As CProperty = FindProperty(strName)
        ' A missing property reads as Nothing, just like one whose value is Nothing.
        If objProperty Is Nothing Then Return Nothing
        Return objProperty.Value
    End Function

    ''' <summary>
    ''' Sets the value, creating the property when needed; blnSetDirty marks the property changed.
    ''' </summary>
    Public Sub SetValue(ByVal strName As String, ByVal objValue As Object, Optional ByVal blnSetDirty As Boolean = False)
        Dim objProperty As CProperty = FindProperty(strName)
        ' A missing property is created as a custom string property, not dirty, before the value
        ' is set.
        If objProperty Is Nothing Then objProperty = CreateProperty(strName, genmPropertyDataType.prpString, genmPropertyType.prpCustom, Nothing, Nothing, False)
        objProperty.Value = objValue
        ' Without blnSetDirty the Dirty flag keeps its previous state.
        If blnSetDirty Then objProperty.Dirty.Dirty = True
    End Sub

    Public Function CreateProperty(ByVal strName As String, ByVal venmDataType As genmPropertyDataType, ByVal venmType As genmPropertyType,
                                   ByVal objValue As Object, ByVal objDefault As Object, ByVal blnSetDirty As Boolean) As CProperty
        ' An existing property of that name is reused. Calling twice never adds a duplicate; it
        ' overwrites type, value and Dirty.
        Dim objProperty As CProperty = FindProperty(strName)
        If objProperty Is Nothing Then
            objProperty = New CProperty(strName)
            mlstProperties.Add(objProperty)
        End If
        objProperty.DataType = venmDataType
        objProperty.PropertyType = venmType
        ' A Nothing objValue falls back to objDefault, so CreateProperty("X", ..., Nothing, 5,
        ' False) stores 5.
        objProperty.Value = If(objValue, objDefault)
        ' The flag is set to blnSetDirty either way, which clears a Dirty set earlier.
        objProperty.Dirty.Dirty = blnSetDirty
        Return objProperty
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mlstProperties.GetEnumerator()
    End Function

    Private Function FindProperty(ByVal strName As String) As CProperty
        ' First match ignoring case, or Nothing.
        Return mlstProperties.Find(Function(objProperty) String.Equals(objProperty.Name, strName, StringComparison.OrdinalIgnoreCase))
    End Function
End Class

''' <summary>
''' One named value of a CProperties.
''' </summary>
<Serializable>
Public Class CProperty
    Private mstrName As String
    Private mobjValue As Object
    Private menmDataType As genmPropertyDataType
    Private menmPropertyType As genmPropertyType
    ''' <summary>
    ''' Created with the property and never replaced, so callers can keep the reference.
    ''' </summary>
    Private mobjDirty As New CDirty

    Public Sub New(ByVal strName As String)
        ' The name is fixed here; there is no setter.
        mstrName = strName
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return mstrName
        End Get
    End Property

    Public Property Value As Object
        Get
            Return mobjValue
        End Get
        Set(ByVal value As Object)
            mobjValue = value
        End Set
    End Property

    Public Property DataType As genmPropertyDataType
        Get
            Return menmDataType
        End Get
        Set(ByVal value As genmPropertyDataType)
            menmDataType = value
        End Set
    End Property

    Public Property PropertyType As genmPropertyType
        Get
            Return menmPropertyType
        End Get
        Set(ByVal value As genmPropertyType)
            menmPropertyType = value
        End Set
    End Property

    ''' <summary>
    ''' Set when the value was changed by an edit.
    ''' </summary>
    Public ReadOnly Property Dirty As CDirty
        Get
            Return mobjDirty
        End Get
    End Property
End Class
