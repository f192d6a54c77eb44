Option Strict Off
Option Explicit On

Imports System.Runtime.Serialization
Imports FOXCore
Imports FOXEnum

''' <summary>
''' One line of a task: its type, its GUID, its editor flags and its named values (ExtProp).
''' </summary>
<Serializable>
Public Class CAction
    Implements ISerializable, IDeserializationCallback

    Private menmActionType As genmAction
    Private mstrGUID As String
    Private menmTargetTechnology As genmTechnology = genmTechnology.genm_None
    Private mblnBreakpoint As Boolean
    Private mblnBookmarked As Boolean
    Private mblnDisabled As Boolean
    Private mblnLocked As Boolean
    Private mblnBlocked As Boolean
    Private menmColor As genmActionColors
    Private mobjExtProp As CProperties
    Private mstrNotes As String = ""
    Private mobjLanguageEngine As FOXLanguage.CLanguage
    ''' <summary>
    ''' Holds the packed named values that the serialization constructor reads until
    ''' OnDeserialization unpacks them into mobjExtProp. The field is Nothing at every other time.
    ''' </summary>
    Private maryDeserializedExtProp() As Object
    ''' <summary>
    ''' The three version fields stay 0 when a saved action carries no version entries, because the
    ''' serialization constructor only sets the ones it finds.
    ''' </summary>
    Private mintVersion As Integer
    Private mintVersionMinor As Integer
    Private mintVersionBuild As Integer

    ''' <summary>
    ''' Only this constructor makes a fresh GUID and an empty property set. The serialization
    ''' constructor skips both, so ExtProp stays Nothing until OnDeserialization runs.
    ''' </summary>
    Public Sub New()
        mstrGUID = New FOXWin32.CWin32Helper().GenerateGUID(True, False)
        mobjExtProp = New CProperties
    End Sub

    Public Property ActionType As genmAction
        Get
            Return menmActionType
        End Get
        Set(ByVal value As genmAction)
            menmActionType = value
        End Set
    End Property

    Public Property GUID As String
        Get
            Return mstrGUID
        End Get
        Set(ByVal value As String)
            mstrGUID = value
        End Set
    End Property

    Public Property TargetTechnology As genmTechnology
        Get
            Return menmTargetTechnology
        End Get
        Set(ByVal value As genmTechnology)
            menmTargetTechnology = value
        End Set
    End Property

    Public Property Breakpoint As Boolean
        Get
            Return mblnBreakpoint
        End Get
        Set(ByVal value As Boolean)
            mblnBreakpoint = value
        End Set
    End Property

    Public Property Bookmarked As Boolean
        Get
            Return mblnBookmarked
        End Get
        Set(ByVal value As Boolean)
            mblnBookmarked = value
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

    ''' <summary>
    ''' Set by the project when the edition does not allow the action.
    ''' </summary>
    Public Property Blocked As Boolean
        Get
            Return mblnBlocked
        End Get
        Set(ByVal value As Boolean)
            mblnBlocked = value
        End Set
    End Property

    Public Property Color As genmActionColors
        Get
            Return menmColor
        End Get
        Set(ByVal value As genmActionColors)
            menmColor = value
        End Set
    End Property

    Public Property Notes As String
        Get
            Return mstrNotes
        End Get
        Set(ByVal value As String)
            mstrNotes = value
        End Set
    End Property

    Public Property LanguageEngine As FOXLanguage.CLanguage
        Get
            Return mobjLanguageEngine
        End Get
        Set(ByVal value As FOXLanguage.CLanguage)
            mobjLanguageEngine = value
        End Set
    End Property

    ''' <summary>
    ''' There is no setter. The set as a whole is only replaced by Copy with blnCopyProperties or by
    ''' OnDeserialization, so holders of the old reference keep the old set.
    ''' </summary>
    Public ReadOnly Property ExtProp As CProperties
        Get
            Return mobjExtProp
        End Get
    End Property

    ''' <summary>
    ''' The version (major, minor, build) of the program that wrote the action.
    ''' </summary>
    Public Property Version As Integer
        Get
            Return mintVersion
        End Get
        Set(ByVal value As Integer)
            mintVersion = value
        End Set
    End Property

    Public Property VersionMinor As Integer
        Get
            Return mintVersionMinor
        End Get
        Set(ByVal value As Integer)
            mintVersionMinor = value
        End Set
    End Property

    Public Property VersionBuild As Integer
        Get
            Return mintVersionBuild
        End Get
        Set(ByVal value As Integer)
            mintVersionBuild = value
        End Set
    End Property

    ''' <summary>
    ''' The text under the action's name: its text settings that are not empty, one a line.
    ''' </summary>
    Public Function GetDetailLineCaption() As String
        ' Only String values whose trimmed text is not empty are kept, and each is added
        ' untrimmed. Example: the values "A", " ", 5 and "B" give "A", a new line, then "B". An
        ' empty or missing set gives "".
        Dim lstLines As New List(Of String)
        If mobjExtProp IsNot Nothing Then
            For Each objProperty As CProperty In mobjExtProp
                If TypeOf objProperty.Value Is String AndAlso CStr(objProperty.Value).Trim <> "" Then lstLines.Add(CStr(objProperty.Value))
            Next
        End If
        Return String.Join(Environment.NewLine, lstLines)
    End Function

    ''' <summary>
    ''' Makes this action a copy of objSource. Without blnCopyGUID the copy keeps its own GUID;
    ''' without blnCopyProperties its named values are left as they are.
    ''' </summary>
    Public Sub Copy(ByVal objSource As CAction, ByVal blnCopyGUID As Boolean, ByVal blnCopyProperties As Boolean, ByVal blnSetDirty As Boolean)
        ' A missing source leaves every field as it was.
        If objSource Is Nothing Then Exit Sub
        With objSource
            ' Without blnCopyGUID the GUID made in New stays, so a pasted copy never shares its
            ' source's identity.
            If blnCopyGUID Then mstrGUID = .GUID
            menmActionType = .ActionType
            menmTargetTechnology = .TargetTechnology
            mblnBreakpoint = .Breakpoint
            mblnBookmarked = .Bookmarked
            mblnDisabled = .Disabled
            mblnLocked = .Locked
            ' Blocked is copied as it stands. LanguageEngine is not copied, so the target keeps
            ' its own engine.
            mblnBlocked = .Blocked
            menmColor = .Color
            mstrNotes = .Notes
            mintVersion = .Version
            mintVersionMinor = .VersionMinor
            mintVersionBuild = .VersionBuild
            ' The set is replaced by a new one rather than merged. Names present only in the old
            ' set are lost, and the target no longer shares a set object with anyone. Values are
            ' passed to CreateProperty as they are, with blnSetDirty handed through.
            If blnCopyProperties Then
                mobjExtProp = New CProperties
                For Each objProperty As CProperty In .ExtProp
                    mobjExtProp.CreateProperty(objProperty.Name, objProperty.DataType, objProperty.PropertyType, objProperty.Value, Nothing, blnSetDirty)
                Next
            End If
        End With
    End Sub

    ''' <summary>
    ''' Enums are written as Int32 so the constructor can read them back with GetInt32. The key
    ''' names here must match the ones it reads. Blocked and LanguageEngine are not written, so a
    ''' restored action has them False and Nothing.
    ''' </summary>
    Public Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
        info.AddValue("ActionType", CInt(menmActionType))
        info.AddValue("GUID", mstrGUID)
        info.AddValue("TargetTechnology", CInt(menmTargetTechnology))
        info.AddValue("Breakpoint", mblnBreakpoint)
        info.AddValue("Bookmarked", mblnBookmarked)
        info.AddValue("Disabled", mblnDisabled)
        info.AddValue("Locked", mblnLocked)
        info.AddValue("Color", CInt(menmColor))
        info.AddValue("Notes", mstrNotes)
        ' The set is stored in packed form, and the constructor reads it back as an Object array.
        info.AddValue("ExtProp", PackProperties(mobjExtProp))
        info.AddValue("Version", mintVersion)
        info.AddValue("VersionMinor", mintVersionMinor)
        info.AddValue("VersionBuild", mintVersionBuild)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        menmActionType = CType(info.GetInt32("ActionType"), genmAction)
        mstrGUID = info.GetString("GUID")
        menmTargetTechnology = CType(info.GetInt32("TargetTechnology"), genmTechnology)
        mblnBreakpoint = info.GetBoolean("Breakpoint")
        mblnBookmarked = info.GetBoolean("Bookmarked")
        mblnDisabled = info.GetBoolean("Disabled")
        mblnLocked = info.GetBoolean("Locked")
        menmColor = CType(info.GetInt32("Color"), genmActionColors)
        mstrNotes = info.GetString("Notes")
        ' The packed values are only parked here. They are unpacked in OnDeserialization, which
        ' runs after the whole object graph is read.
        maryDeserializedExtProp = CType(info.GetValue("ExtProp", GetType(Object())), Object())
        ' Actions saved before the version was kept have none.
        For Each objEntry As SerializationEntry In info
            Select Case objEntry.Name
                Case "Version" : mintVersion = CInt(objEntry.Value)
                Case "VersionMinor" : mintVersionMinor = CInt(objEntry.Value)
                Case "VersionBuild" : mintVersionBuild = CInt(objEntry.Value)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' The named values are taken over once the whole file is read.
    ''' </summary>
    Public Sub OnDeserialization(ByVal sender As Object) Implements IDeserializationCallback.OnDeserialization
        ' Nothing here means the action was built by New, or the values were already taken over by
        ' an earlier call.
        If maryDeserializedExtProp Is Nothing Then Exit Sub
        mobjExtProp = UnpackProperties(maryDeserializedExtProp)
        ' Clearing the parked array makes a repeated callback leave the unpacked set alone.
        maryDeserializedExtProp = Nothing
    End Sub

End Class
