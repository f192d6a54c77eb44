Imports FOXEnum

''' <summary>
''' One user of the configuration file (FTConfiguration.mdb): name, profile, access level, account
''' flags and the user's preferences.
''' </summary>
Public Class CUser
    ''' <summary>
    ''' WithEvents lets the two Handles procedures at the end of the class pass the preferences'
    ''' PrefsSaved and RefreshRecentDocs events on to this user's own listeners.
    ''' </summary>
    Private WithEvents mobjFTOPrefs As CFTOPrefs
    ''' <summary>
    ''' When this is empty, ReadAllPrefs and WriteAllPrefs return at once and no database is opened.
    ''' </summary>
    Private mstrFTConfigFile_FullPath As String = ""
    ''' <summary>
    ''' Reading and writing preferences select the UserPrefs rows by this value alone.
    ''' </summary>
    Private mintProfileID As Integer
    Private mstrUserName As String = ""
    Private mintProfileType As Integer
    Private mstrPassword As String = ""
    Private menmUserAccessLevel As genmUserAccessLevel
    Private mblnDisabled As Boolean
    Private mblnLocked As Boolean
    Private mstrUserGUID As String = ""
    Private mstrRecentDocPathsGUID As String = ""
    Private mblnSystemAccount As Boolean
    Private mblnMustChangePasswordAtNextLogin As Boolean
    Private mblnCannotChangePassword As Boolean

    Public Event PrefsSaved()
    Public Event RefreshRecentDocs()

    Public Sub New()
        ' The preferences get a reference back to this user so they can read its configuration
        ' path and ProfileID when they load or save.
        mobjFTOPrefs = New CFTOPrefs(Me)
    End Sub

    Public ReadOnly Property FTOPrefs As CFTOPrefs
        Get
            Return mobjFTOPrefs
        End Get
    End Property

    Public Function FTOPref(ByVal venmPref As genmFTO) As CFTOPref
        ' Never returns Nothing, because PrefByType creates a missing preference on first request.
        Return mobjFTOPrefs.PrefByType(venmPref)
    End Function

    Public Function FTOPrefVal(ByVal venmPref As genmFTO) As Object
        ' Returns Nothing for a preference that was never set. Asking still adds an entry, but
        ' WriteAllPrefs skips entries whose value is Nothing.
        Return mobjFTOPrefs.PrefByType(venmPref).Value
    End Function

    ''' <summary>
    ''' Starts the preferences over, empty, for the given product.
    ''' </summary>
    Public Sub InitializePrefs(ByVal venmProduct As genmProduct)
        mobjFTOPrefs.Product = venmProduct
        ' Clear drops every CFTOPref object. One obtained earlier is no longer in the set, so a
        ' value given to it is not what WriteAllPrefs stores; get the preference again after this
        ' call.
        mobjFTOPrefs.Clear()
    End Sub

    Public Property FTConfigFile_FullPath As String
        Get
            Return mstrFTConfigFile_FullPath
        End Get
        Set(ByVal value As String)
            mstrFTConfigFile_FullPath = value
        End Set
    End Property

    Public Property ProfileID As Integer
        Get
            Return mintProfileID
        End Get
        Set(ByVal value As Integer)
            mintProfileID = value
        End Set
    End Property

    Public Property UserName As String
        Get
            Return mstrUserName
        End Get
        Set(ByVal value As String)
            mstrUserName = value
        End Set
    End Property

    Public Property ProfileType As Integer
        Get
            Return mintProfileType
        End Get
        Set(ByVal value As Integer)
            mintProfileType = value
        End Set
    End Property

    Public Property Password As String
        Get
            Return mstrPassword
        End Get
        Set(ByVal value As String)
            mstrPassword = value
        End Set
    End Property

    Public Property UserAccessLevel As genmUserAccessLevel
        Get
            Return menmUserAccessLevel
        End Get
        Set(ByVal value As genmUserAccessLevel)
            menmUserAccessLevel = value
        End Set
    End Property

    Public Property Disabled As Boolean
        Get
            Return mblnDisabled
        End Get
        Set(ByVal value As Boolean)
            mblnDisabled = value
        End Set
    End Property

    Public Property Locked As Boolean
        Get
            Return mblnLocked
        End Get
        Set(ByVal value As Boolean)
            mblnLocked = value
        End Set
    End Property

    Public Property UserGUID As String
        Get
            Return mstrUserGUID
        End Get
        Set(ByVal value As String)
            mstrUserGUID = value
        End Set
    End Property

    Public Property RecentDocPathsGUID As String
        Get
            Return mstrRecentDocPathsGUID
        End Get
        Set(ByVal value As String)
            mstrRecentDocPathsGUID = value
        End Set
    End Property

    Public Property SystemAccount As Boolean
        Get
            Return mblnSystemAccount
        End Get
        Set(ByVal value As Boolean)
            mblnSystemAccount = value
        End Set
    End Property

    Public Property MustChangePasswordAtNextLogin As Boolean
        Get
            Return mblnMustChangePasswordAtNextLogin
        End Get
        Set(ByVal value As Boolean)
            mblnMustChangePasswordAtNextLogin = value
        End Set
    End Property

    Public Property CannotChangePassword As Boolean
        Get
            Return mblnCannotChangePassword
        End Get
        Set(ByVal value As Boolean)
            mblnCannotChangePassword = value
        End Set
    End Property

    ''' <summary>
    ''' Handlers of this user's PrefsSaved run only after WriteAllPrefs has added all rows.
    ''' </summary>
    Private Sub mobjFTOPrefs_PrefsSaved() Handles mobjFTOPrefs.PrefsSaved
        RaiseEvent PrefsSaved()
    End Sub

    Private Sub mobjFTOPrefs_RefreshRecentDocs() Handles mobjFTOPrefs.RefreshRecentDocs
        RaiseEvent RefreshRecentDocs()
    End Sub
End Class

''' <summary>
''' A user's preferences, one CFTOPref per genmFTO, kept in the UserPrefs table of the user's
''' configuration file. A preference never set has the value Nothing.
''' </summary>
Public Class CFTOPrefs
    Private mobjUser As CUser
    ''' <summary>
    ''' Holds one entry per genmFTO at most, created on demand by PrefByType.
    ''' </summary>
    Private mdicPrefs As New Dictionary(Of genmFTO, CFTOPref)
    ''' <summary>
    ''' Stored only; ReadAllPrefs and WriteAllPrefs select rows by ProfileID, not by product.
    ''' </summary>
    Private menmProduct As genmProduct

    Public Event PrefsSaved()
    Public Event RefreshRecentDocs()

    Public Sub New(ByVal objUser As CUser)
        mobjUser = objUser
    End Sub

    Public Property Product As genmProduct
        Get
            Return menmProduct
        End Get
        Set(ByVal value As genmProduct)
            menmProduct = value
        End Set
    End Property

    ''' <summary>
    ''' Looks the preference up and adds it if it is missing, so there is never more than one object
    ''' per genmFTO. The object returned is the one held here, so SetValue on it changes this set.
    ''' </summary>
    Public Function PrefByType(ByVal venmPref As genmFTO) As CFTOPref
        Dim objPref As CFTOPref = Nothing
        If Not mdicPrefs.TryGetValue(venmPref, objPref) Then
            objPref = New CFTOPref(venmPref, Me)
            mdicPrefs.Add(venmPref, objPref)
        End If
        Return objPref
    End Function

    Public Sub Clear()
        mdicPrefs.Clear()
    End Sub

    ''' <summary>
    ''' Takes over every value of objSource (the preferences dialog edits a copy).
    ''' </summary>
    Public Sub Copy(ByVal objSource As CFTOPrefs)
        ' The self check matters: without it, the Clear below would empty the source before the
        ' loop could read it.
        If objSource Is Nothing OrElse objSource Is Me Then Exit Sub
        ' Clearing first drops preferences the source lacks. Each value is then copied into a new
        ' CFTOPref owned by this set, so a later save writes through this set's user, not the
        ' source's.
        mdicPrefs.Clear()
        For Each objPair As KeyValuePair(Of genmFTO, CFTOPref) In objSource.mdicPrefs
            PrefByType(objPair.Key).SetValue(objPair.Value.Value, objPair.Value.DataType)
        Next
    End Sub

    Public Sub ReadAllPrefs()
        Dim objDB As DAO.Database = Nothing
        Dim rst As DAO.Recordset = Nothing
        On Error GoTo PROC_ERR
        If mobjUser.FTConfigFile_FullPath = "" Then Exit Sub
        ' Any failure from here jumps to PROC_ERR. Preferences read before the failure keep their
        ' new values.
        objDB = New DAO.DBEngine().OpenDatabase(mobjUser.FTConfigFile_FullPath)
        rst = objDB.OpenRecordset("UserPrefs", DAO.RecordsetTypeEnum.dbOpenTable)
        Do While Not rst.EOF
            ' Scans the whole table and keeps only this user's rows. Existing entries are not
            ' cleared first, so a preference with no row keeps its current value. PrefID becomes
            ' the genmFTO key and PrefValue is turned back into a Boolean or number by
            ' PrefFromText.
            If CInt(rst.Fields("ProfileID").Value) = mobjUser.ProfileID Then PrefByType(CType(CInt(rst.Fields("PrefID").Value), genmFTO)).SetValue(PrefFromText(rst.Fields("PrefValue").Value), CType(CInt(rst.Fields("PrefDataType").Value), genmPrefDataType))
            rst.MoveNext()
        Loop
PROC_EXIT:
        ' Errors are ignored from here on, so a failing Close cannot jump back into PROC_ERR.
        On Error Resume Next
        If rst IsNot Nothing Then rst.Close()
        If objDB IsNot Nothing Then objDB.Close()
        Exit Sub
PROC_ERR:
        ' Logs the method, error number and description. Resume PROC_EXIT then clears the error
        ' and still closes the recordset and database.
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume PROC_EXIT
    End Sub

    ''' <summary>A stored preference's text read back as the Boolean or whole number it was written from.</summary>
    Private Shared Function PrefFromText(ByVal objText As Object) As Object
        Dim blnValue As Boolean, intValue As Integer
        ' Boolean is tried before Integer. "True" or "true" gives True, "1" gives 1
        ' (Boolean.TryParse rejects "1"), and "4.5" or "" stays as the original text.
        If Boolean.TryParse(CStr(objText), blnValue) Then Return blnValue
        If Integer.TryParse(CStr(objText), intValue) Then Return intValue
        Return objText
    End Function

    ''' <summary>
    ''' Stores every preference of the user back into UserPrefs. The flags are accepted for the
    ''' callers' sake; all preferences are always written.
    ''' </summary>
    Public Sub WriteAllPrefs(Optional ByVal blnFlag1 As Boolean = False, Optional ByVal blnFlag2 As Boolean = False, Optional ByVal blnFlag3 As Boolean = False,
                             Optional ByVal blnFlag4 As Boolean = False, Optional ByVal blnFlag5 As Boolean = False)
        Dim objDB As DAO.Database = Nothing
        Dim rst As DAO.Recordset = Nothing
        On Error GoTo PROC_ERR
        If mobjUser.FTConfigFile_FullPath = "" Then Exit Sub
        objDB = New DAO.DBEngine().OpenDatabase(mobjUser.FTConfigFile_FullPath)
        rst = objDB.OpenRecordset("UserPrefs", DAO.RecordsetTypeEnum.dbOpenTable)
        Do While Not rst.EOF
            ' Every row of this user is deleted before the rows are added again, so the table ends
            ' up matching the dictionary. A preference reset to Nothing therefore loses its row.
            If CInt(rst.Fields("ProfileID").Value) = mobjUser.ProfileID Then rst.Delete()
            rst.MoveNext()
        Loop
        For Each objPair As KeyValuePair(Of genmFTO, CFTOPref) In mdicPrefs
            ' A Nothing value gets no row, so it reads back later as never set.
            If objPair.Value.Value IsNot Nothing Then
                rst.AddNew()
                rst.Fields("ProfileID").Value = mobjUser.ProfileID
                rst.Fields("PrefID").Value = CInt(objPair.Key)
                rst.Fields("PrefDataType").Value = CInt(objPair.Value.DataType)
                ' Stored as text: True becomes "True" and 42 becomes "42", which PrefFromText
                ' turns back into the same types. The DataType column keeps the declared type
                ' beside it.
                rst.Fields("PrefValue").Value = CStr(objPair.Value.Value)
                rst.Update()
            End If
        Next
        ' Raised only when every row was written; an error jumps past this line, so no event
        ' follows a failed save.
        RaiseEvent PrefsSaved()
PROC_EXIT:
        On Error Resume Next
        If rst IsNot Nothing Then rst.Close()
        If objDB IsNot Nothing Then objDB.Close()
        Exit Sub
PROC_ERR:
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume PROC_EXIT
    End Sub

    ''' <summary>
    ''' Tells the user's listeners to reload the recent documents list.
    ''' </summary>
    Public Sub FTO_RefreshRecentDocs()
        ' Carried on to CUser's RefreshRecentDocs event through its WithEvents handler.
        RaiseEvent RefreshRecentDocs()
    End Sub
End Class

''' <summary>
''' One preference value.
''' </summary>
Public Class CFTOPref
    Private menmPref As genmFTO
    Private mobjValue As Object
    Private menmDataType As genmPrefDataType
    Private mobjPrefs As CFTOPrefs

    ''' <summary>
    ''' The value starts as Nothing and the data type as the enum's zero value until a SetValue
    ''' call.
    ''' </summary>
    Public Sub New(ByVal venmPref As genmFTO, ByVal objPrefs As CFTOPrefs)
        menmPref = venmPref
        mobjPrefs = objPrefs
    End Sub

    Public ReadOnly Property PrefType As genmFTO
        Get
            Return menmPref
        End Get
    End Property

    Public ReadOnly Property Value As Object
        Get
            Return mobjValue
        End Get
    End Property

    Public ReadOnly Property DataType As genmPrefDataType
        Get
            Return menmDataType
        End Get
    End Property

    ''' <summary>
    ''' blnSave stores all of the user's preferences at once.
    ''' </summary>
    Public Sub SetValue(ByVal objValue As Object, Optional ByVal blnSave As Boolean = False)
        ' This overload keeps the data type set earlier.
        mobjValue = objValue
        ' Saving rewrites every preference of the user, not just this one, so saving each of
        ' several changes repeats the full rewrite.
        If blnSave Then mobjPrefs.WriteAllPrefs()
    End Sub

    Public Sub SetValue(ByVal objValue As Object, ByVal venmDataType As genmPrefDataType, Optional ByVal blnSave As Boolean = False)
        mobjValue = objValue
        ' ReadAllPrefs and Copy use this overload so the stored data type comes along with the
        ' value.
        menmDataType = venmDataType
        If blnSave Then mobjPrefs.WriteAllPrefs()
    End Sub
End Class
