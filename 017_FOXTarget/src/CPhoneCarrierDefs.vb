''' <summary>
''' The phone carriers a Text Message action can send through: each carrier's e-mail to SMS
''' gateway, written as a format in which PHONE_NUMBER_TOKEN stands for the phone number.
''' Keyed by the carrier's index as the action stores it ("0", "1", ...).
''' </summary>
Public Class CPhoneCarrierDefs
    Public ReadOnly PHONE_NUMBER_TOKEN As String = "~PHONENUMBER~"
    Private ReadOnly mlstDefs As New List(Of CPhoneCarrierDef)

    Public Sub New()
        For Each strGateway As String In {"txt.att.net", "tmomail.net", "vtext.com", "messaging.sprintpcs.com"}
            mlstDefs.Add(New CPhoneCarrierDef(PHONE_NUMBER_TOKEN & "@" & strGateway))
        Next
    End Sub

    ''' <summary>The carrier at the index strKey; Nothing when there is none.</summary>
    Public Function ItemByStrKey(ByVal strKey As String) As CPhoneCarrierDef
        Dim intIndex As Integer
        If Integer.TryParse(Trim(strKey), intIndex) AndAlso intIndex >= 0 AndAlso intIndex < mlstDefs.Count Then Return mlstDefs(intIndex)
        Return Nothing
    End Function
End Class

Public Class CPhoneCarrierDef
    Public ReadOnly Format As String

    Public Sub New(ByVal strFormat As String)
        Format = strFormat
    End Sub
End Class
