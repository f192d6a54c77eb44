''' <summary>One licensed feature of an edition and its value (a permission, limit or amount).</summary>
Public Class CFeature
    Public Property FeatureID As FOXEnum.genmFeatureID
    Public Property Value As Integer
End Class

''' <summary>
''' The features of an edition, by feature ID. A feature the server did not set has the
''' collection's default: restricted (0) after ClearCollection or InitializeFeatures_RestrictAllFeatures,
''' allowed (-1) after InitializeFeatures_AllowAllFeatures.
''' </summary>
Public Class CFeatures

    ''' <summary>
    ''' -1 and 0 are the integer values of True and False in Visual Basic.
    ''' </summary>
    Private Const mintFEATURE_RESTRICTED As Integer = 0
    Private Const mintFEATURE_ALLOWED As Integer = -1

    ''' <summary>
    ''' Keyed by the feature ID's integer value, this holds only the features set or read so far,
    ''' not every possible feature.
    ''' </summary>
    Private mdicFeatures As New Dictionary(Of Integer, CFeature)
    ''' <summary>
    ''' The value a feature gets when it is first read without having been set.
    ''' </summary>
    Private mintDefaultValue As Integer = mintFEATURE_RESTRICTED

    Default Public ReadOnly Property Item(ByVal venmFeatureID As FOXEnum.genmFeatureID) As CFeature
        Get
            Dim objFeature As CFeature = Nothing
            If Not mdicFeatures.TryGetValue(venmFeatureID, objFeature) Then
                ' A read never returns Nothing. A missing ID is created with the current default
                ' and stored, so the read raises Count. After InitializeFeatures_AllowAllFeatures,
                ' the first read of a feature gives Value -1 and Count goes from 0 to 1.
                objFeature = New CFeature With {.FeatureID = venmFeatureID, .Value = mintDefaultValue}
                mdicFeatures.Add(venmFeatureID, objFeature)
            End If
            Return objFeature
        End Get
    End Property

    ''' <summary>
    ''' Same lookup as Item, including the entry it creates on a first read.
    ''' </summary>
    Public ReadOnly Property Feature(ByVal venmFeatureID As FOXEnum.genmFeatureID) As CFeature
        Get
            Return Item(venmFeatureID)
        End Get
    End Property

    Public ReadOnly Property ItemByFeatureID(ByVal venmFeatureID As FOXEnum.genmFeatureID) As CFeature
        Get
            Return Item(venmFeatureID)
        End Get
    End Property

    ''' <summary>
    ''' Counts stored entries, including those that reads have created.
    ''' </summary>
    Public ReadOnly Property Count As Integer
        Get
            Return mdicFeatures.Count
        End Get
    End Property

    ''' <summary>
    ''' With the default False, the default value is kept: after
    ''' InitializeFeatures_AllowAllFeatures, ClearCollection() still gives -1 to unset features.
    ''' Only True resets it to restricted.
    ''' </summary>
    Public Sub ClearCollection(Optional ByVal blnInitializeFeature As Boolean = False)
        mdicFeatures.Clear()
        If blnInitializeFeature Then mintDefaultValue = mintFEATURE_RESTRICTED
    End Sub

    Public Sub InitializeFeatures_RestrictAllFeatures()
        mdicFeatures.Clear()
        mintDefaultValue = mintFEATURE_RESTRICTED
    End Sub

    Public Sub InitializeFeatures_AllowAllFeatures()
        mdicFeatures.Clear()
        mintDefaultValue = mintFEATURE_ALLOWED
    End Sub

    ''' <summary>
    ''' objSource must not be Nothing. The source's dictionary is read directly, not through Item,
    ''' so copying creates no entries in the source, and each copied feature is a new object.
    ''' </summary>
    Public Sub Copy(ByVal objSource As CFeatures)
        mdicFeatures.Clear()
        mintDefaultValue = objSource.mintDefaultValue
        For Each objFeature As CFeature In objSource.mdicFeatures.Values
            mdicFeatures.Add(objFeature.FeatureID, New CFeature With {.FeatureID = objFeature.FeatureID, .Value = objFeature.Value})
        Next
    End Sub

End Class
