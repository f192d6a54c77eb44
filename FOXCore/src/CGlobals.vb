Imports FOXEnum

''' <summary>
''' The site-wide options kept in the Options table of FTGlobals.mdb in GlobalPath: how users sign
''' in, whether they must, and which features are blocked.
''' </summary>
Public Class CGlobals
    Private mstrGlobalPath As String = ""
    Private menmAuthMethod As genmAuthenticationMethods = genmAuthenticationMethods.StandardProfiles
    Private mblnRequireLogins As Boolean
    Private mobjBlockedFeatures As New CBlockedFeatures
    ''' <summary>
    ''' Keeps every row of Options by name, ignoring case, including the rows the Select Case also
    ''' turns into typed fields. When a name appears twice, the later row overwrites the earlier
    ''' one.
    ''' </summary>
    Private mdicOptions As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Property GlobalPath As String
        Get
            Return mstrGlobalPath
        End Get
        Set(ByVal value As String)
            mstrGlobalPath = value
        End Set
    End Property

    Public ReadOnly Property AuthMethod As genmAuthenticationMethods
        Get
            Return menmAuthMethod
        End Get
    End Property

    Public ReadOnly Property RequireLogins As Boolean
        Get
            Return mblnRequireLogins
        End Get
    End Property

    Public ReadOnly Property BlockedFeatures As CBlockedFeatures
        Get
            Return mobjBlockedFeatures
        End Get
    End Property

    ''' <summary>
    ''' The text of an option read by ReadGlobals, or strDefault when it is absent.
    ''' </summary>
    Public Function OptionValue(ByVal strOptionName As String, ByVal strDefault As String) As String
        Dim strValue As String = Nothing
        If mdicOptions.TryGetValue(strOptionName, strValue) Then Return strValue
        Return strDefault
    End Function

    ''' <summary>
    ''' Reads the options; an option that is absent keeps its default.
    ''' </summary>
    Public Sub ReadGlobals()
        ' mdicOptions and the typed fields are not reset first. A second call keeps values from
        ' the first call that are no longer in the table.
        Dim objDB As DAO.Database = Nothing
        Dim rst As DAO.Recordset = Nothing
        Dim strValue As String
        On Error GoTo PROC_ERR
        ' A new DBEngine is made on each call and the file is opened without a password. Any
        ' failure jumps to PROC_ERR, which logs it and then resumes at PROC_EXIT to close what was
        ' opened.
        objDB = New DAO.DBEngine().OpenDatabase(IO.Path.Combine(mstrGlobalPath, "FTGlobals.mdb"))
        rst = objDB.OpenRecordset("Options", DAO.RecordsetTypeEnum.dbOpenTable)
        Do While Not rst.EOF
            ' Appending "" turns a Null value into an empty string, which Val reads as 0.
            strValue = CStr(rst.Fields("OptionValue").Value & "")
            mdicOptions(CStr(rst.Fields("OptionName").Value)) = strValue
            Select Case CStr(rst.Fields("OptionName").Value).ToUpperInvariant
                ' Val reads only the leading number. For example, "1 yes" gives 1, while empty or
                ' non-numeric text gives 0.
                Case "AUTHMETHOD" : menmAuthMethod = CType(CInt(Val(strValue)), genmAuthenticationMethods)
                ' Any nonzero number turns the flag on, including -1 as stored for True.
                Case "REQUIRELOGINS" : mblnRequireLogins = (Val(strValue) <> 0)
                Case "BLOCKUNLOCKACTION" : mobjBlockedFeatures.UnlockAction = (Val(strValue) <> 0)
                Case "BLOCKTEXTMESSAGEACTION" : mobjBlockedFeatures.TextMessageAction = (Val(strValue) <> 0)
            End Select
            rst.MoveNext()
        Loop
PROC_EXIT:
        ' Resume Next lets both closes run even if one of them fails. Options read before an error
        ' stay in place.
        On Error Resume Next
        If rst IsNot Nothing Then rst.Close()
        If objDB IsNot Nothing Then objDB.Close()
        Exit Sub
PROC_ERR:
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume PROC_EXIT
    End Sub
End Class

''' <summary>
''' Actions the site has blocked.
''' </summary>
Public Class CBlockedFeatures
    Private mblnUnlockAction As Boolean
    Private mblnTextMessageAction As Boolean

    Public Property UnlockAction As Boolean
        Get
            Return mblnUnlockAction
        End Get
        Set(ByVal value As Boolean)
            mblnUnlockAction = value
        End Set
    End Property

    Public Property TextMessageAction As Boolean
        Get
            Return mblnTextMessageAction
        End Get
        Set(ByVal value As Boolean)
            mblnTextMessageAction = value
        End Set
    End Property
End Class
