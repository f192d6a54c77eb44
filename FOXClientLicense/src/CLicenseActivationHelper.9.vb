' Declares the delegate signatures this part of the partial class exposes for callers to attach
' handlers to.
Option Strict On
Option Explicit On
Imports VB = Microsoft.VisualBasic
#If TARGET_DB <> "ACCESS" Then
Imports System.Data.SqlClient
#End If
Imports FOXCollection
Imports FOXDiag.modDiag
Imports FOXEnum.modTrace
Imports FOXTimer.CFoxTimer
Imports FOXWin32.modWin32
Imports FOXConstants.modFOXAllConstants
Imports FOXWin32API.modWin32API

Partial Public Class CLicenseActivationHelper
#Region "Interface: Public parts for the method call interface"
    ''' <summary>
    ''' Message, title and response are ByRef, so a handler can change them and the caller sees its
    ''' changes; the default button is ByVal, so a handler can only read it.
    ''' </summary>
    Public Delegate Sub FTQueryEventHandler(ByRef strMsg As String, ByRef strMsgTitle As String, ByRef btnResponse As System.Windows.Forms.DialogResult, ByVal btnDefault As System.Windows.Forms.DialogResult)
    ''' <summary>
    ''' It has no parameters and no return value, so the caller passes a handler no data.
    ''' </summary>
    Public Delegate Sub HideReleaseUpdateNotificationBarEventHandler()

#End Region

End Class
