' Holds the delegate types and one private enum of this partial form class; the other regions in
' this part are empty. The delegates only fix call signatures and none are created here, so any
' method bound to one must match its parameter list exactly.
Imports FOXEnum
Imports System.IO
Imports FOXCore
Imports DraroRa
Imports FOXTechRPA
Imports FoxHubAPI.FoxHubAPIClient

Partial Public Class frmManager
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Public, unlike the other delegates, so code outside the form can name it; a target must be a
    ''' Sub taking a single ConnectionEventArgs.
    ''' </summary>
    Public Delegate Sub mobjServiceClient_NotifyConnectionErrorDelegate(objConnectionEventArgs As ConnectionEventArgs)

#Region " Classes and structures "
#End Region

#Region " Windows API calls "
#End Region

#Region " Private constants "
#End Region

#Region " Private properties "
#End Region

#Region " Constructor & destructor "


#End Region

#Region " Private proceedures "
#End Region

#Region " Private functions "
#End Region

#Region " API functions "

#End Region

#Region " Public Events "
#End Region

#Region " Copy Objects "

#End Region

#Region " Copy Object support "

#End Region

#Region " File Menu Functions "

#End Region

#Region " Message Handlers "

#End Region

#Region " Daily Audit "
    ''' <summary>
    ''' Parameterless, so only a Sub with no arguments can be bound to it.
    ''' </summary>
    Private Delegate Sub loadJobsDelegate()
#End Region

#Region " View delegates "
    ''' <summary>
    ''' Has the same signature as ResumeBotDelegate, so either type can hold a Sub that takes one
    ''' Integer bot ID.
    ''' </summary>
    Private Delegate Sub PauseBotDelegate(intBotID As Integer)
    Private Delegate Sub RefreshBotViewDelegate()
    Private Delegate Sub ResumeBotDelegate(intBotID As Integer)
#End Region

#Region " History View delegates "
#End Region

#Region " Resume all / pause all "
#End Region

#Region " Locate Aspects "

#End Region

#Region " Tooltip functions "

#End Region

#Region " Date and time functions "
#End Region

#Region " Sort method "

#End Region

#Region " Admin setup "

#End Region

#Region " Main Navbar  "

#End Region

#Region " Status Logo Functions "
    ''' <summary>
    ''' With no explicit values, Middle is 0 and Top is 1, so reordering the members changes their
    ''' underlying numbers.
    ''' </summary>
    Private Enum menmFoxtrotLogoPosition
        Middle
        Top
    End Enum
#End Region

#Region " Labels "

#End Region

#Region " Login banner "

#End Region

#Region " Hubspot API functionality "

#End Region

#Region " Web App API "

#End Region

#Region " SetProgressBar "

#End Region

#Region " CheckForImapCalls "

#End Region

#Region " Dummy functionality "

#End Region

#Region " Naming standards "


#End Region

#Region " Frequency Grid Functions "

#End Region

#Region " SysTray stuff "

#End Region

#Region " RichMenu functions "

#End Region

#Region " Client and Project functions "

#End Region

#Region " ThreadingTest interface "

#End Region

#Region " Clickable link event "

#End Region



End Class
