' Declares the resources a CSession instance holds (target, variables, lookup lists, credentials,
' connection collections, hub and service clients, diagnostic view and linked projects) as
' WithEvents fields, so their events can reach handlers on this partial class.
Option Strict Off
Option Explicit On

Imports System.Diagnostics.CodeAnalysis
Imports System.Windows.Forms
Imports FOXConstants.CConstants
Imports FOXCore
Imports FOXDiag.CDebug
Imports FOXEncryption
Imports FOXTarget
Imports FOXTarget.CFoxTargetBrowserDom

Partial Public Class CSession

#Region " Private Properties "

    ''' <summary>
    ''' Because each field is WithEvents, assigning a new object moves Handles-bound subscriptions
    ''' from the old instance to the new one, and assigning Nothing drops them.
    ''' </summary>
    Private WithEvents mobjTarget As CTarget
    Private WithEvents mobjVariables As CVariables
    Private WithEvents mobjLookupLists As CLookupLists
    Private WithEvents mobjCredentials As CCredentials
    Private WithEvents mobjEmailAccounts As GalvaTor.CEmailAccounts
    Private WithEvents mobjNWCConnections As IxsaZo.CNWCConnections
    Private WithEvents mobjSlackConnections As FOXTechSlack.CSlackConnections
    Private WithEvents mobjSQLConnections As LandeZa.CSQLConnections
    Private WithEvents mobjHubClient As DraroRa.CHubClient
    Private WithEvents mobjServiceClient As DraroRa.CServiceClient
    Private WithEvents mobjDiagnosticView As FOXTarget.CDiagnosticView
    Private WithEvents mobjLinkedProjects As FOXProject.CLinkedProjects

#End Region

#Region " Events "

#End Region


End Class
