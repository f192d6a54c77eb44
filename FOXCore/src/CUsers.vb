' Keeps a collection of CUser items, addressable by key or by position, beside one separate
' current-user object, and loads that current user's account and preference data from an Access
' configuration database. Before ReadUser is called, the caller must supply the security and
' database helpers (through Core, or through AppSecurity and Generic_AccessDatabase) and
' UserCfgPath. ReadUser opens FTConfiguration.mdb in that folder, reads the row for one profile
' ID, decodes its access code and raises UpdateSelectorIcon and then UserChangeCompleted.
' SetCurrentUser tracks a selected id of its own and raises UserChangeCompleted with the previous
' user name. Errors go to MyPrintErr and, when tracing is on, to the diagnostics object.
Option Explicit On
Imports FOXDiag.modDiag
Imports FOXLanguage.modLanguage
Imports FOXCollection
Imports FOXEnum
Imports FOXWin32.modWin32
Imports FOXWin32API.modWin32API

Public Class CUsers
  Inherits CGeneric_Collection
  Implements IDisposable

  Private mobjDiag As FOXDiag.CDiag
  Private mobjConst As FOXConstants.CConstants
  Private WithEvents mobjCurrentUser As CUser
  Private mobjAccessDBHelper As CGeneric_AccessDatabase
  Private mobjAppSecurity As CAppSecurity ' need this for certain password and user account logic functions
  ''' <summary>
  ''' Database helper that ReadUser uses to open the configuration file; set through Core or
  ''' Generic_AccessDatabase, and whichever setter runs last wins.
  ''' </summary>
  Private mobjGeneric_AccessDatabase As CGeneric_AccessDatabase
  ''' <summary>
  ''' Folder holding FTConfiguration.mdb; when blank, ReadUser opens the bare file name.
  ''' </summary>
  Private mstrUserCfgPath As String
  Private mbDirty As Boolean
  ''' <summary>
  ''' Id recorded by the last SetCurrentUser that changed users; a repeat call with the same
  ''' non-empty id is skipped.
  ''' </summary>
  Private mstrCurUserId As String
  Private mobjGlobals As CGlobals
  Private mobjEngine As DAO.DBEngine
  ''' <summary>
  ''' Set on the first Dispose so the cleanup body runs once only.
  ''' </summary>
  Private mblnDisposedValue As Boolean

  Public Event UpdateSelectorIcon()
  Public Event UserChangeCompleted(ByRef strPrevUserName As String)

  Public WriteOnly Property AppSecurity() As CAppSecurity
    Set( ByVal Value As CAppSecurity)

      mobjAppSecurity = Value
    End Set
  End Property 'AppSecurity

  Public Overrides ReadOnly Property Count() As Integer
    Get
      Return MyBase.Count
    End Get
  End Property 'Count

  Public WriteOnly Property Core() As CCore
    Set( ByVal Value As CCore)

      ' Copies both helpers from the core object, replacing anything set earlier through
      ' AppSecurity or Generic_AccessDatabase.
      mobjAppSecurity = Value.AppSecurity
      mobjGeneric_AccessDatabase = Value.Generic_AccessDatabase
    End Set
  End Property 'Core

  Public ReadOnly Property CurrentUser() As CUser
    Get
      Return mobjCurrentUser
    End Get
  End Property 'CurrentUser

  Public Property Diag() As FOXDiag.CDiag
    Get
      Return mobjDiag
    End Get
    Set( ByVal Value As FOXDiag.CDiag)

      mobjDiag = Value
    End Set
  End Property 'Diag

  Public Property Generic_AccessDatabase() As CGeneric_AccessDatabase
    Get
      Return mobjGeneric_AccessDatabase
    End Get
    Set( ByVal Value As CGeneric_AccessDatabase)

      mobjGeneric_AccessDatabase = Value

    End Set
  End Property 'Generic_AccessDatabase

  Public Property Globals() As CGlobals
    Get
      Return mobjGlobals
    End Get
    Set( ByVal Value As CGlobals)

      mobjGlobals = Value
    End Set
  End Property 'Globals

  Default Public ReadOnly Property Item(ByVal intPositionIndex As Integer) As CUser
    Get

      ' A missing position returns Nothing rather than raising, so callers must check the result.
      If MyBase.ItemExists(intPositionIndex) = True Then
        Return CType(MyBase.ItemByIndex( intPositionIndex ), CUser)
      Else
        Return Nothing
      End If
    End Get
  End Property 'Item

  Public ReadOnly Property [ItemByStrKey](ByVal strKey As String) As CUser
    Get

      If MyBase.ItemExists(strKey) = True Then
        Return CType(MyBase.ItemByKey( strKey ), CUser)
      Else
        Return Nothing
      End If
    End Get
  End Property 'ItemByStrKey

  Public ReadOnly Property [ItemExistsByKey](ByVal strKey As String) As Boolean
    Get

      Return MyBase.ItemExists(strKey)
    End Get
  End Property 'ItemExistsByKey

  Public ReadOnly Property [ItemExistsByPosIndex](ByVal intPositionIndex As Integer) As Boolean
    Get

      Return MyBase.ItemExists(intPositionIndex)
    End Get
  End Property 'ItemExistsByPosIndex

  Public ReadOnly Property [User](ByVal intPositionIndex As Integer) As CUser
    Get

      ' Same lookup as the default Item property; RemoveByIndex relies on it to test whether a
      ' position is occupied.
      If MyBase.ItemExists(intPositionIndex) = True Then
        Return CType(MyBase.ItemByIndex( intPositionIndex ), CUser)
      Else
        Return Nothing
      End If
    End Get
  End Property 'User

  Public ReadOnly Property [User](ByVal strKey As String) As CUser
    Get

      If MyBase.ItemExists(strKey) = True Then
        Return CType(MyBase.ItemByKey( strKey ), CUser)
      Else
        Return Nothing
      End If
    End Get
  End Property 'User

  Public Property UserCfgPath() As String
    Get
      Return mstrUserCfgPath
    End Get
    Set( ByVal Value As String)

      mstrUserCfgPath = Value

    End Set
  End Property

  Public Sub New()
    ' Any failure here is swallowed, and the steps after the failing one are skipped, so a later
    ' step's object can stay Nothing.
    Try
      mobjConst = New FOXConstants.CConstants
      mobjEngine = New DAO.DBEngine
      mobjAccessDBHelper = New CGeneric_AccessDatabase
      'set up current user object
      mobjCurrentUser = New CUser()
      ' The current user exists from construction on; ReadUser fills it in place instead of adding
      ' it to the collection.
      mobjCurrentUser.InitializePrefs(genmProduct.FOXTRAN)
    Catch ex As System.Exception
      ' don't care if anything fails in here. So, no error handling
      ' because we can't trace anyway.
    End Try
  End Sub 'New

  Protected Overridable Overloads Sub Dispose(ByVal blnDisposing As Boolean)
    On Error GoTo PROC_ERR
    ' Repeat calls skip straight to setting the flag, so tracing and clearing happen once.
    If Not Me.mblnDisposedValue Then
      If mobjDiag IsNot Nothing Then
        If mobjDiag.IsTraceOn Then
          mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0)
          If blnDisposing Then
            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "blnDisposing = True -> Explicitly called programmatically")
          Else
            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "blnDisposing = False -> Called by Garbage Collection via Finalize() method")
          End If
        End If
      End If
      ' Dispose of the self-contained first-order properties of the object...
      ClearCollection(True)
      ' Decrement the object reference count on "contained" first-order properties of the object...
      '   by manually setting them equal to nothing.
      ' Good programming practice is not to leave hanging object references sitting around!
      mobjConst = Nothing
      ' The diagnostics object is released last so the exit trace below can still be written.
      mobjCurrentUser = Nothing
      mobjGlobals = Nothing
      mobjEngine = Nothing
      mobjAccessDBHelper = Nothing
      If mobjDiag IsNot Nothing Then
        If mobjDiag.IsTraceOn Then
          mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0)
        End If
      End If
      mobjDiag = Nothing
    End If
    ' Set outside the check, so it also holds after a run where errors were resumed past.
    mblnDisposedValue = True

    On Error Resume Next
    Exit Sub

PROC_ERR:
    Dim intErrNumber As Integer = Err.Number
    Dim strErrDescription As String = Err.Description
    If Not (mobjDiag Is Nothing) Then
      If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, 1)
    End If
    MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
    ' Resumes at the statement after the failing one so the remaining references are still
    ' released.
    Resume Next

  End Sub 'Dispose

  Public Overloads Sub Dispose() Implements System.IDisposable.Dispose

    ' Do not change this code.  Put cleanup code in Dispose(ByVal blnDisposing As Boolean)
    Dispose( True )
    ' Tells the runtime that cleanup is done, so no finalizer call follows.
    GC.SuppressFinalize(Me)

  End Sub 'Dispose

  Public Sub ClearCollection( ByVal blnDisposeChildObjects As Boolean )
    On Error GoTo PROC_ERR
    If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0)

    ' With True, items are removed one at a time through RemoveByIndex at position Count until
    ' Count reaches zero, then the base list is cleared. With False, only the base list is
    ' cleared.
    If blnDisposeChildObjects Then
      Do Until Me.Count <= 0
        Me.RemoveByIndex(Me.Count)
      Loop
    End If

    MyBase.Clear()

    On Error Resume Next
    If mobjDiag Is Nothing Then Exit Sub
    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0)

    Exit Sub
PROC_ERR:
    Dim intErrNumber As Integer = Err.Number
    Dim strErrDescription As String = Err.Description
    If mobjDiag IsNot Nothing Then
      If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, 1)
    End If
    MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
    Resume Next
  End Sub 'ClearCollection

  Public Function FinishPath( ByVal strPath As String, ByVal strFileName As String ) As String
    On Error GoTo PROC_ERR

    ' Joins folder and file with one backslash, e.g. "C:\cfg" or "C:\cfg\" with "a.mdb" both give
    ' "C:\cfg\a.mdb", and a blank or all-space path gives "a.mdb".
    If Trim(strPath) = "" Then
      Return strFileName
    ElseIf Microsoft.VisualBasic.Right( strPath, 1 ) = "\" Then
      Return strPath & strFileName
    Else
      Return strPath & "\" & strFileName
    End If

PROC_ERR:
    Dim intErrNumber As Integer = Err.Number
    Dim strErrDescription As String = Err.Description
    If mobjDiag IsNot Nothing Then
      If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, 1)
    End If
    MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
    Resume Next

  End Function 'FinishPath

  Public Function GetUser(strUsername As String) As CUser
    On Error GoTo PROC_ERR
    GetUser = Nothing
    ' Returns Nothing when the key is absent; a lookup error is reported and also leaves Nothing.
    If ItemExists(strUsername) Then GetUser = CType( MyBase.ItemByKey( strUsername ), CUser )

PROC_EXIT:
    On Error Resume Next

    Exit Function

PROC_ERR:
    Dim intErrNumber As Integer = Err.Number
    Dim strErrDescription As String = Err.Description
    If mobjDiag IsNot Nothing Then
      If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, 1)
    End If
    MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
    GoTo PROC_EXIT

  End Function 'GetUser

  Public Function ReadUser( ByVal intProfileID As Integer) As Boolean
    ' just attempts to read the user from the config path...
    ' If successful, fills in the current user object and returns True
    ' Otherwise, returns False

    ' Set up variables
    Dim enmUserAccessLevel As genmUserAccessLevel
    Dim blnDisabled As Boolean, blnLocked As Boolean, blnSystemAccount As Boolean, blnMustChangePasswordAtNextLogin As Boolean, blnCannotChangePassword As Boolean
    Dim strUserConFileName As String
    Dim rst As DAO.Recordset
    Dim objDB As DAO.Database
    Dim strAccessCode As String
    Dim strPassword As String = ""
    Dim strUserGUID As String = ""
    Dim strRecentDocPathsGUID As String = ""

    On Error GoTo PROC_ERR

    ReadUser = False        'This determines what value this function will return

    ' Assign a value to strUserConFileName
    strUserConFileName = FinishPath(mstrUserCfgPath, "FTConfiguration.mdb")
    ' Only the base list is emptied here; the current user object is reused and overwritten.
    ClearCollection(False)
    ' The file is opened through the shared helper; the recordset and database are closed in
    ' PROC_EXIT whether or not the read succeeds.
    objDB = mobjGeneric_AccessDatabase.OpenAccessDatabase(strUserConFileName, False, True, "ACCESS_DB_PASSWORD_PLACEHOLDER", True)

    Dim strSQL As String
    Dim intErrNumber As Integer
    Dim strErrDescription As String
    With mobjConst
      ' Table and profile-id column names come from the constants object; the id is an Integer, so
      ' it is appended as plain digits.
      strSQL = "SELECT * FROM " & CStr(.GetConst(FOXConstants.CConstants.genm.ConUsersTbl)) & _
               " WHERE " & CStr(.GetConst(FOXConstants.CConstants.genm.ConPID)) & " = " & intProfileID
    End With

    ' Open a recordset on the user file
    rst = objDB.OpenRecordset(strSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)
    ' Moving to the first row makes a dynaset's RecordCount at least 1 when any row matches; only
    ' that first row is read.
    If Not rst.BOF Then rst.MoveFirst()
    If rst.RecordCount > 0 Then
      With mobjCurrentUser
        .FTConfigFile_FullPath = strUserConFileName
        .ProfileID = intProfileID
        .UserName = (CType(rst.Fields("Username").Value, String)).ToLower()
        ' ProfileID, UserName (lower-cased) and ProfileType are set before decoding, so they stay
        ' changed even when TranslateAccessCode returns False and ReadUser returns False.
        .ProfileType = mobjAppSecurity.GetProfileType(strUserConFileName, intProfileID)
        strAccessCode = CType(rst.Fields(mobjConst.GetConst(FOXConstants.CConstants.genm.ConPassword)).Value, String)
        ' Decodes the stored access code, using the user name and profile type, into the password,
        ' access level, ids and account flags through its ByRef arguments.
        If mobjAppSecurity.TranslateAccessCode(strAccessCode, .UserName, .ProfileType, False, strPassword, enmUserAccessLevel, strUserGUID, strRecentDocPathsGUID, _
              blnDisabled, blnLocked, blnSystemAccount, blnMustChangePasswordAtNextLogin, blnCannotChangePassword) = True Then
          .Password = strPassword
          .UserAccessLevel = enmUserAccessLevel
          .Disabled = blnDisabled
          .Locked = blnLocked
          .UserGUID = strUserGUID
          .RecentDocPathsGUID = strRecentDocPathsGUID
          .SystemAccount = blnSystemAccount
          .MustChangePasswordAtNextLogin = blnMustChangePasswordAtNextLogin
          .CannotChangePassword = blnCannotChangePassword
          ' Get the user's preferences for application usage (window locations, business rules, etc)
          .FTOPrefs.ReadAllPrefs()
          .FTOPrefs.FTO_RefreshRecentDocs()

          RaiseEvent UpdateSelectorIcon()

          ' An empty previous name is passed here, unlike SetCurrentUser, which passes the name
          ' that was current before.
          RaiseEvent UserChangeCompleted("")
          ReadUser = True
        End If
      End With
    End If

PROC_EXIT:
    On Error Resume Next            ' in case previous error caused one of these to not be open.
    If rst IsNot Nothing Then
      rst.Close()
      rst = Nothing
    End If
    If objDB IsNot Nothing Then
      objDB.Close()
      objDB = Nothing
    End If
    Exit Function

PROC_ERR:
    intErrNumber = Err.Number
    strErrDescription = Err.Description
    Select Case intErrNumber
      ' Codes 3420 and 94 resume at the next statement, so reading carries on past the failing
      ' step.
      Case 3420
        Resume Next
      Case 94
        Resume Next
      ' These codes return False quietly, without printing, and run the cleanup.
      Case 3024, 3044, 3078
        ReadUser = False
        GoTo PROC_EXIT
      Case Else
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        GoTo PROC_EXIT
    End Select

  End Function 'ReadUser

  Public Function RemoveByIndex( ByVal intPositionIndex As Integer) As Boolean
    On Error GoTo PROC_ERR
    RemoveByIndex = False
    ' The position is checked first so an empty slot returns False instead of raising from
    ' RemoveAt.
    Dim objU As CUser = [User](intPositionIndex)
    If objU IsNot Nothing Then
      objU = Nothing
      MyBase.RemoveAt(intPositionIndex)
      RemoveByIndex = True
    End If

PROC_EXIT:
    On Error Resume Next
    objU = Nothing
    Exit Function

PROC_ERR:
    Dim intErrNumber As Integer = Err.Number
    Dim strErrDescription As String = Err.Description
    If mobjDiag IsNot Nothing Then
      If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, 1)
    End If
    MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
    GoTo PROC_EXIT

  End Function 'RemoveByIndex

  Public Sub SetCurrentUser( ByRef strUserId As String)

    On Error GoTo PROC_ERR
    Dim strOldUserName As String
    ' The old name is captured first so listeners can still see who was current after UserName is
    ' blanked.
    If mobjCurrentUser IsNot Nothing Then
      strOldUserName = mobjCurrentUser.UserName
    Else
      strOldUserName = ""
    End If

    Dim intErrNumber As Integer
    Dim strErrDescription As String
    ' An empty id is always accepted; a non-empty id must be numeric and must name an occupied
    ' position in the collection.
    If strUserId = "" OrElse Me(CInt(strUserId)) IsNot Nothing Then
      ' For example, with current id "2" and user "bob", calling with "3" stores "3", blanks
      ' UserName and raises the event with "bob"; calling with "3" again does nothing, but ""
      ' raises the event every time.
      If strUserId = mstrCurUserId AndAlso strUserId <> "" Then
        ' no need to change to the same user
      Else
        mstrCurUserId = strUserId
        mobjCurrentUser.UserName = ""
        RaiseEvent UserChangeCompleted(strOldUserName)
      End If
    End If

PROC_EXIT:
    On Error Resume Next
    Exit Sub
PROC_ERR:
    intErrNumber = Err.Number
    strErrDescription = Err.Description
    If mobjDiag IsNot Nothing Then
      If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, 1)
    End If
    MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
    ' Resumes after the failing statement, so a failed lookup of strUserId carries on inside the
    ' following block.
    Resume Next

  End Sub 'SetCurrentUser
End Class
