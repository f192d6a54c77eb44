Imports System.Runtime.Serialization
Imports FOXWin32

''' <summary>
''' One named extra value of a CCredential. CCredential.ValidateField decrypts Value, so Value holds
''' cipher text. GUID is the dictionary key that Copy uses.
''' </summary>
<Serializable()>
Public Class CCredential_Field
    Implements ISerializable, IDisposable


#Region " DISPOSE / CONSTRUCTION "

    ''' <summary>
    ''' Holds nothing to release, so this only marks the instance disposed. mobjFTWin32 is left as
    ''' it is.
    ''' </summary>
    Protected Overridable Sub Dispose(blnDisposing As Boolean)
        'IDisposable functionality algorithm as described and recommended by Microsoft
        'This code added by Visual Basic to correctly implement the disposable pattern.

        On Error GoTo ErrorHandler

        If mblnDisposedValue Then Exit Sub

        mblnDisposedValue = True

IgnoreError:
        On Error GoTo 0

        Exit Sub

ErrorHandler:
        Dim lintErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(),
                                   lintErrNumber, strErrDescription)

        Resume Next

    End Sub

    Private mblnDisposedValue As Boolean = False        ' To detect redundant calls

    Public Sub Dispose() Implements IDisposable.Dispose
        'Do not change this code.  Put clean-up code in overridable method Dispose(disposing As Boolean)
        'above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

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

        ' Keys must match the Cases in the deserialization constructor. mobjFTWin32 is not
        ' written.
        info.AddValue(mstrKEY_GUID, mstrGUID, GetType(String))
        info.AddValue(mstrKEY_NAME, mstrName, GetType(String))
        info.AddValue(mstrKEY_VALUE, mstrValue, GetType(String))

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
        ' Entries whose key is absent keep String.Empty from the field initializers, never
        ' Nothing.
        For Each objEntry In info

            Select Case objEntry.Name

                Case mstrKEY_GUID

                    mstrGUID = info.GetString(mstrKEY_GUID)

                Case mstrKEY_NAME

                    mstrName = info.GetString(mstrKEY_NAME)

                Case mstrKEY_VALUE

                    mstrValue = info.GetString(mstrKEY_VALUE)

            End Select

        Next

    End Sub    'New

    ''' <summary>
    ''' Leaves GUID empty. Unlike the other constructor, no GUID is generated here.
    ''' </summary>
    Public Sub New()
        Try
            mstrGUID = String.Empty
            mstrName = String.Empty
            mstrValue = String.Empty
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' An empty strGUID means a new GUID is generated. Copy passes the existing GUID so that copied
    ''' fields keep their identity. Any exception is swallowed, and members not yet assigned keep
    ''' String.Empty.
    ''' </summary>
    Public Sub New(strName As String, strValue As String, Optional strGUID As String = "")
        Try
            mobjFTWin32 = New CWin32Helper
            If strGUID = "" Then
                'Create a new GUID using the Win32 GUID generator
                mstrGUID = mobjFTWin32.GenerateGUID(True, False)
            Else
                'An existing GUID is passed in, then use it
                mstrGUID = strGUID
            End If


            mstrName = strName
            mstrValue = strValue
        Catch ex As Exception

        End Try
    End Sub

#End Region

#End Region

#Region " StrKeyS AND MEMBERS / PROPERTIES "

    'GUID Key
    'Name Key
    'value Key
    Private Const mstrKEY_GUID As String = "CREDFIELD_GUID"
    ''' <summary>
    ''' These strings are the member names inside saved data. Changing one loses that value when
    ''' existing data is loaded.
    ''' </summary>
    Private Const mstrKEY_NAME As String = "CREDFIELD_Name"
    Private Const mstrKEY_VALUE As String = "CREDFIELD_Value"

    'Members
    Private mobjFTWin32 As CWin32Helper = Nothing

    'Var to hold opbject member values
    'Variable to hold property values
    Private mstrGUID As String = String.Empty
    Private mstrName As String = String.Empty
    Private mstrValue As String = String.Empty


    Public Property GUID() As String
        Get
            GUID = mstrGUID
        End Get
        Set(ByVal Value As String)
            mstrGUID = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = mstrName
        End Get
        Set(ByVal Value As String)
            mstrName = Value
        End Set
    End Property


    Public Property Value() As String
        Get
            Value = mstrValue
        End Get
        Set(ByVal Value As String)
            mstrValue = Value
        End Set
    End Property

#End Region

End Class
