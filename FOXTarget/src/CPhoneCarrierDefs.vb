''' <summary>
''' The phone carriers a Text Message action can send through: each carrier's e-mail to SMS
''' gateway, written as a format in which PHONE_NUMBER_TOKEN stands for the phone number. They are
''' read from PhoneCarriers.txt in the product's ProgramData folder, one "key|format" a line, e.g.
''' "carrier1|~PHONENUMBER~@sms.example.com"; without that file there are none.
''' </summary>
Public Class CPhoneCarrierDefs
    Public ReadOnly PHONE_NUMBER_TOKEN As String = "~PHONENUMBER~"
    Private Const mstrFILE_NAME As String = "PhoneCarriers.txt"
    Private ReadOnly mdicDefs As New Dictionary(Of String, CPhoneCarrierDef)(StringComparer.OrdinalIgnoreCase)

    Public Sub New()
        Dim strFile As String = New FOXWin32.CWin32Helper().GetFoxtrotProgramDataFolder() & mstrFILE_NAME
        If Not IO.File.Exists(strFile) Then Exit Sub
        For Each strLine As String In IO.File.ReadAllLines(strFile)
            Dim intBar As Integer = strLine.IndexOf("|"c)
            If intBar > 0 Then mdicDefs(strLine.Substring(0, intBar).Trim) = New CPhoneCarrierDef(strLine.Substring(intBar + 1).Trim)
        Next
    End Sub

    ''' <summary>The carrier of key strKey; Nothing when there is none.</summary>
    Public Function ItemByStrKey(ByVal strKey As String) As CPhoneCarrierDef
        Dim objDef As CPhoneCarrierDef = Nothing
        mdicDefs.TryGetValue(If(strKey, String.Empty).Trim, objDef)
        Return objDef
    End Function
End Class

Public Class CPhoneCarrierDef
    Public ReadOnly Format As String

    Public Sub New(ByVal strFormat As String)
        Format = strFormat
    End Sub
End Class
