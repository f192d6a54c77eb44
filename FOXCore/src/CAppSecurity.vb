Imports FOXEnum

''' <summary>
''' User account logic over the users table of FTConfiguration.mdb. A user's access code holds the
''' account fields separated by "|": the password (encrypted by FOXEncryption), the access level,
''' the user GUID, the recent documents GUID and the Disabled, Locked, SystemAccount,
''' MustChangePasswordAtNextLogin and CannotChangePassword flags as 0 or 1.
''' </summary>
Public Class CAppSecurity
    Private mobjHistoryLogger As CHistoryLogger
    Private mstrDatabasePath As String = ""
    Private mobjConst As New FOXConstants.CConstants

    Public Property HistoryLogger As CHistoryLogger
        Get
            Return mobjHistoryLogger
        End Get
        Set(ByVal value As CHistoryLogger)
            mobjHistoryLogger = value
        End Set
    End Property

    ''' <summary>
    ''' The configuration database that ChangePassword writes to.
    ''' </summary>
    Public Property DatabasePath As String
        Get
            Return mstrDatabasePath
        End Get
        Set(ByVal value As String)
            mstrDatabasePath = value
        End Set
    End Property

    Private ReadOnly Property UsersTable As String
        Get
            Return CStr(mobjConst.GetConst(FOXConstants.CConstants.genm.ConUsersTbl))
        End Get
    End Property

    Private ReadOnly Property PIDField As String
        Get
            Return CStr(mobjConst.GetConst(FOXConstants.CConstants.genm.ConPID))
        End Get
    End Property

    Private ReadOnly Property PasswordField As String
        Get
            Return CStr(mobjConst.GetConst(FOXConstants.CConstants.genm.ConPassword))
        End Get
    End Property

    ''' <summary>
    ''' The ProfileType of the user with that profile ID; 0 when there is none.
    ''' </summary>
    Public Function GetProfileType(ByVal strDatabasePath As String, ByVal intProfileID As Integer) As Integer
        Dim objValue As Object = ReadUserField(strDatabasePath, PIDField, intProfileID, "ProfileType")
        If objValue Is Nothing OrElse IsDBNull(objValue) Then Return 0
        Return CInt(objValue)
    End Function

    ''' <summary>
    ''' The profile ID of the user with that name (names compare case-blind); 0 when there is none.
    ''' </summary>
    Public Function GetProfileIDFromUsername(ByVal strDatabasePath As String, ByVal strUsername As String) As Integer
        Dim objValue As Object = ReadUserField(strDatabasePath, "Username", strUsername, PIDField)
        If objValue Is Nothing OrElse IsDBNull(objValue) Then Return 0
        Return CInt(objValue)
    End Function

    ''' <summary>
    ''' Splits an access code into the account fields. False when the code has not all of its fields.
    ''' </summary>
    Public Function TranslateAccessCode(ByVal strAccessCode As String, ByVal strUserName As String, ByVal intProfileType As Integer, ByVal blnValidateOnly As Boolean,
                                        ByRef strPassword As String, ByRef enmUserAccessLevel As genmUserAccessLevel, ByRef strUserGUID As String,
                                        ByRef strRecentDocPathsGUID As String, ByRef blnDisabled As Boolean, ByRef blnLocked As Boolean,
                                        ByRef blnSystemAccount As Boolean, ByRef blnMustChangePasswordAtNextLogin As Boolean,
                                        ByRef blnCannotChangePassword As Boolean) As Boolean
        Dim astrFields() As String
        Try
            If String.IsNullOrEmpty(strAccessCode) Then Return False
            astrFields = strAccessCode.Split("|"c)
            If astrFields.Length < 9 Then Return False
            Using objEncryption As New FOXEncryption.CAESEncryption
                strPassword = objEncryption.Decrypt(astrFields(0))
            End Using
            enmUserAccessLevel = CType(CInt(Val(astrFields(1))), genmUserAccessLevel)
            strUserGUID = astrFields(2)
            strRecentDocPathsGUID = astrFields(3)
            blnDisabled = (astrFields(4) = "1")
            blnLocked = (astrFields(5) = "1")
            blnSystemAccount = (astrFields(6) = "1")
            blnMustChangePasswordAtNextLogin = (astrFields(7) = "1")
            blnCannotChangePassword = (astrFields(8) = "1")
            Return True
        Catch ex As Exception
            FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks for a new password for the user and stores it in the access code at DatabasePath.
    ''' </summary>
    Public Function ChangePassword(ByVal intProfileID As Integer, ByVal intOwnerHandle As Integer) As Boolean
        Dim objDB As DAO.Database = Nothing
        Dim rst As DAO.Recordset = Nothing
        Dim strNewPassword As String
        Dim astrFields() As String
        On Error GoTo PROC_ERR
        ChangePassword = False
        strNewPassword = InputBox("New password:", "Change Password")
        If strNewPassword = "" Then Exit Function
        If InputBox("Confirm the new password:", "Change Password") <> strNewPassword Then
            MsgBox("The passwords do not match.", MsgBoxStyle.Exclamation, "Change Password")
            Exit Function
        End If
        objDB = New DAO.DBEngine().OpenDatabase(mstrDatabasePath)
        rst = objDB.OpenRecordset(UsersTable, DAO.RecordsetTypeEnum.dbOpenTable)
        Do While Not rst.EOF
            If CInt(rst.Fields(PIDField).Value) = intProfileID Then Exit Do
            rst.MoveNext()
        Loop
        If Not rst.EOF Then
            astrFields = CStr(rst.Fields(PasswordField).Value).Split("|"c)
            Using objEncryption As New FOXEncryption.CAESEncryption
                astrFields(0) = objEncryption.Encrypt(strNewPassword)
            End Using
            rst.Edit()
            rst.Fields(PasswordField).Value = Join(astrFields, "|")
            rst.Update()
            ChangePassword = True
        End If
PROC_EXIT:
        On Error Resume Next
        If rst IsNot Nothing Then rst.Close()
        If objDB IsNot Nothing Then objDB.Close()
        Exit Function
PROC_ERR:
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume PROC_EXIT
    End Function

    ''' <summary>
    ''' strField of the first user whose strKeyField equals objKey (text compares case-blind).
    ''' </summary>
    Private Function ReadUserField(ByVal strDatabasePath As String, ByVal strKeyField As String, ByVal objKey As Object, ByVal strField As String) As Object
        Dim objDB As DAO.Database = Nothing
        Dim rst As DAO.Recordset = Nothing
        Dim objValue As Object = Nothing
        Try
            objDB = New DAO.DBEngine().OpenDatabase(strDatabasePath)
            rst = objDB.OpenRecordset(UsersTable, DAO.RecordsetTypeEnum.dbOpenTable)
            Do While Not rst.EOF
                If String.Equals(CStr(rst.Fields(strKeyField).Value), CStr(objKey), StringComparison.OrdinalIgnoreCase) Then
                    objValue = rst.Fields(strField).Value
                    Exit Do
                End If
                rst.MoveNext()
            Loop
        Catch ex As Exception
            FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, ex.Message)
        Finally
            If rst IsNot Nothing Then rst.Close()
            If objDB IsNot Nothing Then objDB.Close()
        End Try
        Return objValue
    End Function
End Class
