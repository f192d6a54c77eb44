' Holds one credential (name, note, username, encrypted password, extra fields keyed by GUID, a
' don't-save flag and a project link) and carries it through .NET custom serialization.
' GetObjectData writes nine keyed values, and the protected (info, context) constructor reads the
' same keys back. The Diag, Encryption and Unlocked state is not serialized. SetPassword,
' ValidatePassword and ValidateField call the encryption helper, so Encryption must be assigned
' first; if it is missing, the error is logged and the method returns False. Copy deep-copies the
' field dictionary, and Clone builds on Copy. Public methods log failures through Diag when
' tracing is on and always through modDiag.MyPrintErr.
Imports System.Runtime.Serialization
Imports FOXEnum

<Serializable()>
Public Class CCredential
    Implements ISerializable, IDisposable

#Region " GetObjectData() SERIALIZATION METHOD"

    ''' <summary>
    ''' Implement this method to serialize data. The method is called on serialization.
    ''' </summary>
    ''' <param name="info">The serialization information</param>
    ''' <param name="context">The streaming context.</param>
    ''' <exception cref="ArgumentNullException">The info parameter is a null reference</exception>
    Public Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

        'Validate the info parameter.
        If (info Is Nothing) Then
            Throw New ArgumentNullException("info")
        End If

        ' Each key written here must match a Case in the deserialization constructor, so changing
        ' a key constant stops existing streams from loading that value.
        info.AddValue(mstrKEY_GUID, mstrGUID, GetType(String))
        info.AddValue(mstrKEY_NAME, mstrName, GetType(String))
        info.AddValue(mstrKEY_NOTE, mstrNote, GetType(String))
        ' mstrPassword is written exactly as stored, which is the encrypted text when it came from
        ' SetPassword, so the stream never holds the plain password.
        info.AddValue(mstrKEY_VALUE, mstrPassword, GetType(String))
        info.AddValue(mstrKEY_USERNAME, mstrUsername, GetType(String))
        ' The dictionary is stored as one object graph; each CCredential_Field in it writes its
        ' own GUID, name and value through its own GetObjectData.
        info.AddValue(mstrKEY_FIELDVAL, mdicFields, GetType(Generic.Dictionary(Of String, CCredential_Field)))
        info.AddValue(mstrKEY_DONTSAVE, mblnDontSave, GetType(Boolean))
        info.AddValue(mstr_LinkedToProject, mblnLinkedToProject, GetType(Boolean))
        info.AddValue(mstr_LinkedProject, mstrLinkedProject, GetType(String))

    End Sub    'GetObjectData

#End Region

#Region " DESERIALIZATION (CONSTRUCTOR) "

    ''' <summary>
    ''' The special constructor is used to deserialize values.
    ''' </summary>
    ''' <param name="info">The SerializationInfo to populate with data.</param>
    ''' <param name="context">The destination for this serialization.</param>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New()

        'Validate the info parameter.
        If (info Is Nothing) Then
            Throw New ArgumentNullException("info")
        End If

        ' Deserialize the class-level field values from the specified SerializationInfo.

        Dim objEntry As System.Runtime.Serialization.SerializationEntry
        ' Walking the entries that are present avoids asking for each key directly. A stream that
        ' lacks a key leaves that field at its initializer, for example False and String.Empty for
        ' the two link fields, and unknown names are ignored.
        For Each objEntry In info

            Select Case objEntry.Name

                Case mstrKEY_GUID

                    mstrGUID = info.GetString(mstrKEY_GUID)

                Case mstrKEY_NAME

                    mstrName = info.GetString(mstrKEY_NAME)

                Case mstrKEY_NOTE

                    mstrNote = info.GetString(mstrKEY_NOTE)

                Case mstrKEY_VALUE

                    mstrPassword = info.GetString(mstrKEY_VALUE)

                Case mstrKEY_USERNAME

                    mstrUsername = info.GetString(mstrKEY_USERNAME)

                Case mstrKEY_FIELDVAL

                    mdicFields = DirectCast(info.GetValue(mstrKEY_FIELDVAL, GetType(Generic.Dictionary(Of String, CCredential_Field))), Generic.Dictionary(Of String, CCredential_Field))

                Case mstrKEY_DONTSAVE

                    mblnDontSave = info.GetBoolean(mstrKEY_DONTSAVE)

                Case mstr_LinkedToProject

                    mblnLinkedToProject = info.GetBoolean(mstr_LinkedToProject)

                Case mstr_LinkedProject

                    mstrLinkedProject = info.GetString(mstr_LinkedProject)

            End Select

        Next

        ' Unlocked is not part of the stream, so every deserialized credential starts locked.
        mblnUnlocked = False

    End Sub    'New

#End Region

#Region " StrKeyS AND MEMBERS / PROPERTIES "

    'GUID Key
    'Name Key
    'value Key
    Private Const mstrKEY_GUID As String = "RPA_GUID"
    ''' <summary>
    ''' These strings are the names stored in the serialized stream. Both directions use them, so
    ''' their values must stay stable for saved data to load.
    ''' </summary>
    Private Const mstrKEY_NAME As String = "RPA_Name"
    Private Const mstrKEY_NOTE As String = "RPA_Note"
    Private Const mstrKEY_VALUE As String = "RPA_Value"
    Private Const mstrKEY_USERNAME As String = "RPA_USERNAME"
    Private Const mstrKEY_FIELDVAL As String = "RPA_FIELDVAL"
    Private Const mstrKEY_DONTSAVE As String = "RPA_DONTSAVE"
    Private Const mstr_LinkedToProject As String = "RPA_LinkedToProject"
    Private Const mstr_LinkedProject As String = "RPA_LinkedProject"

    'Members
    Private mobjDiag As FOXDiag.CDiag
    ''' <summary>
    ''' Set only through the write-only Encryption property or by Clone, and never serialized, so a
    ''' deserialized credential has no helper until one is assigned.
    ''' </summary>
    Private mobjEncryption As FOXEncryption.CAESEncryption                     'to easy decrypt and encrypt

    'Var to hold opbject member values
    'Variable to hold property values
    Private mstrGUID As String
    Private mstrName As String
    Private mstrNote As String
    Private mstrUsername As String
    ''' <summary>
    ''' Holds the output of the encryption helper; the Password property reads and writes this raw
    ''' value without encrypting.
    ''' </summary>
    Private mstrPassword As String                           'hold encrypted password
    ''' <summary>
    ''' Copy keys entries by each field's GUID, and ValidateField looks entries up by key and
    ''' decrypts their Value.
    ''' </summary>
    Private mdicFields As Generic.Dictionary(Of String, CCredential_Field)
    Private mblnDontSave As Boolean
    ''' <summary>
    ''' Runtime-only flag: not serialized, reset to False on deserialization, carried over by Copy,
    ''' and otherwise changed only through Unlocked.
    ''' </summary>
    Private mblnUnlocked As Boolean


    ''' <summary>
    ''' These initializers are the values kept when a stream has no entry for the link keys.
    ''' </summary>
    Private mblnLinkedToProject As Boolean = False
    Private mstrLinkedProject As String = String.Empty

    'Properties
    Public WriteOnly Property Encryption As FOXEncryption.CAESEncryption
        Set(ByVal value As FOXEncryption.CAESEncryption)
            mobjEncryption = value
        End Set
    End Property
    Public Property Diag() As FOXDiag.CDiag
        Get
            Diag = mobjDiag
        End Get
        Set(ByVal Value As FOXDiag.CDiag)
            mobjDiag = Value
        End Set
    End Property
    Public Property Fields As Generic.Dictionary(Of String, CCredential_Field)
        Get
            Fields = mdicFields
        End Get
        Set(ByVal Value As Generic.Dictionary(Of String, CCredential_Field))
            mdicFields = Value
        End Set
    End Property
    Public Property Username As String
        Get
            Username = mstrUsername
        End Get
        Set(ByVal Value As String)
            mstrUsername = Value
        End Set
    End Property
    Public Property Name As String
        Get
            Name = mstrName
        End Get
        Set(ByVal Value As String)
            mstrName = Value
        End Set
    End Property

    Public Property GUID() As String
        Get
            GUID = mstrGUID
        End Get
        Set(ByVal Value As String)
            mstrGUID = Value
        End Set
    End Property

    Public Property Note() As String
        Get
            Note = mstrNote
        End Get
        Set(ByVal Value As String)
            mstrNote = Value
        End Set
    End Property

    Public Property DontSave() As Boolean
        Get
            DontSave = mblnDontSave
        End Get
        Set(ByVal Value As Boolean)
            mblnDontSave = Value
        End Set
    End Property

    Public Property Unlocked() As Boolean
        Get
            Unlocked = mblnUnlocked
        End Get
        Set(ByVal Value As Boolean)
            mblnUnlocked = Value
        End Set
    End Property

    Public Property LinkedToProject As Boolean
        Get
            Return mblnLinkedToProject
        End Get
        Set(value As Boolean)
            mblnLinkedToProject = value
        End Set
    End Property

    Public Property LinkedProject As String
        Get
            Return mstrLinkedProject
        End Get
        Set(value As String)
            mstrLinkedProject = value
        End Set
    End Property

    ''' <summary>
    ''' Gets and sets the stored (encrypted) form unchanged. SetPassword encrypts plain text and
    ''' ValidatePassword compares against it.
    ''' </summary>
    Public Property Password() As String
        Get
            Password = mstrPassword
        End Get
        Set(ByVal Value As String)
            mstrPassword = Value
        End Set
    End Property

#End Region

#Region " DISPOSE / CONSTRUCTION "

    ''' <summary>
    ''' Only code in this assembly can create an empty credential. mdicFields stays Nothing until
    ''' Fields or Copy assigns it, so Clear and ValidateField fail into their error handlers before
    ''' then.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
    End Sub

    Protected Overridable Sub Dispose(blnDisposing As Boolean)
        'IDisposable functionality algorithm as described and recommended by Microsoft
        'This code added by Visual Basic to correctly implement the disposable pattern.

        On Error GoTo ErrorHandler

        ' Makes repeat calls no-ops: after the first pass mblnDisposedValue is True and none of
        ' the cleanup runs again.
        If Not mblnDisposedValue Then

            If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(System.Reflection.MethodInfo.GetCurrentMethod(), 0,
                                       genmTraceLineColor.BLACK, -1)
                If blnDisposing Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(),
                                          "blnDisposing = True -> Explicitly called programmatically",
                                          0, 0, False, genmTraceLineColor.BLACK, True, False, -1)
                Else
                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(),
                                          "blnDisposing = False -> Called by Garbage Collection via Finalize() method",
                                          0, 0, False, genmTraceLineColor.BLACK, True, False, -1)
                End If
            End If

            'WARNING: Any unmanaged resources do not dispose of here.
            'All unmanaged resources should release in the sub class Finalize.

            'Release all managed class-level objects here.
            mobjEncryption = Nothing
            ' Clearing before dropping the reference also empties the dictionary for any caller
            ' still holding it from the Fields property.
            mdicFields.Clear()
            mdicFields = Nothing

            If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(System.Reflection.MethodInfo.GetCurrentMethod(), 0,
                                      genmTraceLineColor.BLACK, -1)
            End If

            'Do it just before Set mobjDiag = Nothing otherwise all the tracing
            'from this class instance won't flow to the particular session trace log file...
            mobjDiag = Nothing
        End If

ResumeLine:
        ' Reached on the normal path and after any error resumed inside the block, so the instance
        ' is marked disposed either way.
        mblnDisposedValue = True

IgnoreError:
        On Error GoTo 0

        Exit Sub

ErrorHandler:
        Dim lintErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(),
                                 lintErrNumber, strErrDescription, 0, genmTraceLineColor.RED, -1)
        End If

        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(),
                                   lintErrNumber, strErrDescription)

        ' Execution continues with the statement after the one that failed. For example, if
        ' mdicFields is Nothing, Clear raises, the error is logged, and the next line still sets
        ' it to Nothing and later steps still run.
        Resume Next

    End Sub

    Private mblnDisposedValue As Boolean = False        ' To detect redundant calls

#Region " IDisposable Support "

    Public Sub Dispose() Implements IDisposable.Dispose
        'Do not change this code.  Put clean-up code in overridable method Dispose(disposing As Boolean)
        'above.
        Dispose(True)
        ' Tells the garbage collector not to run a finalizer for this instance after explicit
        ' disposal.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#End Region

#Region " PUBLIC METHODs "

    ''' <summary>
    ''' Copies every serialized value plus Unlocked from the source, but not Diag or Encryption.
    ''' Username and password are copied as stored, so the encrypted password moves across without
    ''' being decrypted.
    ''' </summary>
    Public Sub Copy(ByVal objSourceCredential As CCredential)
        On Error GoTo ErrorHandler

        With objSourceCredential
            Me.GUID = .GUID
            Me.Name = .Name
            Me.Note = .Note
            mstrPassword = .mstrPassword
            mstrUsername = .mstrUsername
            mblnDontSave = .mblnDontSave
            mblnUnlocked = .mblnUnlocked
            Me.LinkedToProject = .LinkedToProject
            Me.LinkedProject = .LinkedProject
            ' A new dictionary with new CCredential_Field instances means later edits to this
            ' credential's fields do not reach the source.
            Me.Fields = New Generic.Dictionary(Of String, CCredential_Field)
            For Each strKey As String In .Fields.Keys
                Dim objEntry As CCredential_Field = .Fields(strKey)
                ' The copy is keyed by each field's GUID rather than by the source key. Two source
                ' entries with the same GUID make Add throw; the handler logs it and resumes,
                ' leaving the first one.
                Me.Fields.Add(objEntry.GUID, New CCredential_Field(objEntry.Name, objEntry.Value, objEntry.GUID))
            Next
        End With


IgnoreError:
        On Error GoTo 0
        Exit Sub

ErrorHandler:
        Dim lintErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(),
                                 lintErrNumber, strErrDescription, 0, genmTraceLineColor.RED, -1)
        End If

        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(),
                                   lintErrNumber, strErrDescription)

        ' The next statement runs after a failure, so an error mid-copy leaves this credential
        ' partly overwritten rather than restored.
        Resume Next
    End Sub

    ''' <summary>
    ''' ALL clears username, password and fields, but leaves GUID, name, note, DontSave and the
    ''' project link. Any value not listed changes nothing.
    ''' </summary>
    Public Sub Clear(venmElement As genmClearCredentialElement)
        On Error GoTo ErrorHandler
        Select Case venmElement
            Case genmClearCredentialElement.ALL
                mstrUsername = ""
                mstrPassword = ""
                mdicFields.Clear()
            Case genmClearCredentialElement.USERNAME
                mstrUsername = ""
            Case genmClearCredentialElement.PASSWORD
                mstrPassword = ""
            Case genmClearCredentialElement.FIELDS
                mdicFields.Clear()
        End Select


IgnoreError:
        On Error GoTo 0
        Exit Sub

ErrorHandler:
        Dim lintErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(),
                                 lintErrNumber, strErrDescription, 0, genmTraceLineColor.RED, -1)
        End If

        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(),
                                   lintErrNumber, strErrDescription)

        Resume Next
    End Sub

    ''' <summary>
    ''' The clone gets its own field dictionary through Copy but shares the same encryption helper
    ''' reference. Its Diag is left unset, so its errors are not traced.
    ''' </summary>
    Public Function Clone() As CCredential
        On Error GoTo ErrorHandler

        Dim objEntry As New CCredential
        objEntry.Copy(Me)
        objEntry.mobjEncryption = mobjEncryption
        'Return the object
        Return objEntry

IgnoreError:
        On Error GoTo 0
        Exit Function

ErrorHandler:
        Dim lintErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(),
                                 lintErrNumber, strErrDescription, 0, genmTraceLineColor.RED, -1)
        End If

        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(),
                                   lintErrNumber, strErrDescription)

        Resume Next
    End Function

    ''' <summary>
    ''' Returns True only once the helper has produced ciphertext. If Encryption was never assigned
    ''' or Encrypt throws, the old mstrPassword is kept and False is returned.
    ''' </summary>
    Public Function SetPassword(strPlainTextPword As String) As Boolean
        Dim blnRet As Boolean = False

        On Error GoTo ErrorHandler

        mstrPassword = mobjEncryption.Encrypt(strPlainTextPword)
        blnRet = True

IgnoreError:
        On Error GoTo 0
        Return blnRet

ErrorHandler:
        Dim lintErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(),
                                 lintErrNumber, strErrDescription, 0, genmTraceLineColor.RED, -1)
        End If

        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(),
                                   lintErrNumber, strErrDescription)

        ' Resume IgnoreError, unlike Resume Next, skips the blnRet = True line, so any failure is
        ' reported to the caller as False.
        Resume IgnoreError
    End Function

    ''' <summary>
    ''' Returns False for a key that does not exist. It returns True when both the supplied and
    ''' stored values are empty, or when the decrypted stored value equals strValue. For example,
    ''' strValue "" against a non-empty stored value falls to the Decrypt comparison.
    ''' </summary>
    Public Function ValidateField(strKey As String, strValue As String) As Boolean
        Dim blnRet As Boolean = False

        On Error GoTo ErrorHandler

        If Not mdicFields.ContainsKey(strKey) Then
            ' Nothing to do, user needs to create a new field before continuing.
        ElseIf (strValue = String.Empty And mdicFields(strKey).Value = String.Empty) Then
            blnRet = True
        ElseIf mobjEncryption.Decrypt(mdicFields(strKey).Value) = strValue Then
            blnRet = True
        End If

IgnoreError:
        On Error GoTo 0
        Return blnRet

ErrorHandler:
        Dim lintErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(),
                                 lintErrNumber, strErrDescription, 0, genmTraceLineColor.RED, -1)
        End If

        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(),
                                   lintErrNumber, strErrDescription)

        ' A decrypt failure, such as a missing helper or a value that is not valid ciphertext,
        ' lands here and reports False rather than throwing.
        Resume IgnoreError
    End Function

    ''' <summary>
    ''' Same rule as ValidateField, applied to the stored password. Both empty gives True without
    ''' touching the helper; otherwise the decrypted password must equal strValue.
    ''' </summary>
    Public Function ValidatePassword(strValue As String) As Boolean
        Dim blnRet As Boolean = False

        On Error GoTo ErrorHandler

        If strValue = String.Empty And mstrPassword = String.Empty Then
            blnRet = True
        ElseIf mobjEncryption.Decrypt(mstrPassword) = strValue Then
            blnRet = True
        End If

IgnoreError:
        On Error GoTo 0
        Return blnRet

ErrorHandler:
        Dim lintErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(),
                                 lintErrNumber, strErrDescription, 0, genmTraceLineColor.RED, -1)
        End If

        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(),
                                   lintErrNumber, strErrDescription)

        Resume IgnoreError
    End Function

#End Region

End Class
