Imports GalvaTor

''' <summary>
''' The hub's alert e-mail account: an e-mail account that also says whether failures are sent
''' as alerts, and to whom (AlertsTo, with copies to AlertsCC).
''' </summary>
Public Class CEmailAlert
    Inherits CEmailAccount

    Public Property SendAlerts As Boolean
    Public Property AlertsTo As String = String.Empty
    Public Property AlertsCC As String = String.Empty

    ''' <summary>
    ''' Copies the account settings of objSource and, from another alert account, its alert settings.
    ''' </summary>
    Public Overloads Sub CopyFromEmailAccountObject(ByVal objSource As CEmailAccount, ByVal blnCopyReferences As Boolean)
        MyBase.CopyFromEmailAccountObject(objSource, blnCopyReferences)
        Dim objAlert As CEmailAlert = TryCast(objSource, CEmailAlert)
        If objAlert Is Nothing Then Exit Sub
        SendAlerts = objAlert.SendAlerts
        AlertsTo = objAlert.AlertsTo
        AlertsCC = objAlert.AlertsCC
    End Sub

End Class
