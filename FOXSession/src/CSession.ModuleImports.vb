Imports FOXEnum.AppEnum
Imports FOXEnum.LocalizationEnum
Imports FOXEnum.GeneralEnum
Imports FOXEnum.HighLevelSecurityModeEnum
Imports FOXEnum.sessionEnum
Imports FOXEnum.UnzipEnum
Imports FOXCore.CoreGlobals
Imports FOXCore.FOXTypeDefs
Imports FOXCore.FOXErrorUtils
Imports FOXCore.FOXHashtable
Imports FOXProject.CProject
Imports FOXProject.CRuntime
Imports FOXCore.FOXClassCollection
Imports FOXCore.FOXScriptUtils
Imports FOXCore.FOXAutomationUtils
Imports FOXCore.CoreGlobals_NoMacros
Imports FOXCore.CoreGlobals_Settings
Imports FOXCore.FOXGlobals_DataStructures
Imports FOXCore.FOXActionUtils
Imports FOXCore.FOXGlobals_ToString
Imports FOXCore.FOXWhatsNewUtils
Imports FOXWin32.Win32Enum



Partial Public Class CSession
    Implements IDisposable

#Region "Session Events Members"

    'Session Object Events

#End Region


End Class
