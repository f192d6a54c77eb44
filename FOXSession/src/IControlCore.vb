Imports FOXCore
Imports FOXDiag
Imports FOXEnum
Imports FOXLanguage
Imports FOXThemes

''' <summary>
''' What controls and forms take from a session: diagnostics, core, theme, image list and language.
''' CSession and CControlCore carry it.
''' </summary>
Public Interface IControlCore
    Property Diag As CDiag
    Property Diagnostics As CDiag
    Property Core As CCore
    Property Theme As CTheme
    Property MainImageList As System.Windows.Forms.ImageList
    Property LanguageEngine As CLanguage
    Sub SetLanguage(venmLanguage As genmLanguage, Optional blnRaiseEvents As Boolean = True)
    Function Lang(ByVal strKey As String, Optional ByVal enmLanguage As genmLanguage = genmLanguage.genmNoLanguage) As String
End Interface
