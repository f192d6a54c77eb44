Imports FOXEnum

''' <summary>
''' One language the programs can show: its culture and the licence feature that unlocks it.
''' A language that is not Enabled cannot be set.
''' </summary>
Public Class CLanguageDef

    Friend ReadOnly Language As genmLanguage
    Friend ReadOnly Name As String

    Public ReadOnly Property CultureCode As String
    Public ReadOnly Property LangFeatureID As genmFeatureID
    Public Property Enabled As Boolean = True

    Friend Sub New(venmLanguage As genmLanguage, strName As String, strCultureCode As String, venmFeatureID As genmFeatureID)
        Language = venmLanguage
        Name = strName
        CultureCode = strCultureCode
        LangFeatureID = venmFeatureID
    End Sub

End Class
