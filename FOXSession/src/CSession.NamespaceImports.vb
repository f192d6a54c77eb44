#Region "Imports"

Imports System.Deployment.Application
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports FOXAccessibility
Imports FOXAccessibility.FOXKeyEvents
Imports FOXAccessibility.MSAA
Imports FOXAPIGlobal
Imports FOXClassDefinitions
Imports FOXClientLicense
Imports FOXCollection
Imports FOXConstants
Imports FOXDiag
Imports FOXEncrypt
Imports FOXEncryption
Imports FOXEncryptionHelper
Imports FOXEnum
Imports FOXHubAlerts
Imports FOXLibrary
Imports FOXProject
Imports FOXSendInput
Imports FOXTarget
Imports FOXTechAssist
Imports GalvaTor
Imports MibeVik
Imports FOXTechFTP
Imports FOXTechImages
Imports FOXTechPDF
Imports FOXTechSlack
Imports LandeZa
Imports FOXThemes
Imports FOXTimer
Imports FOXTokens
Imports FOXWin32API
Imports System.Xml.Schema
Imports FOXDATAOBJProject
Imports Newtonsoft.Json
Imports FOXTechMacros
Imports DraroRa
Imports FOXSecureData
Imports FOXLanguage
Imports FOXBrowser
Imports FOXChromeRemote
Imports FOXTechAutomationAnywhere374

#End Region

Partial Public Class CSession
	Implements System.IDisposable, IControlCore, ISession

#Region "Properties"


#End Region '/Properties

#Region "Events"

#End Region '/Events

End Class
