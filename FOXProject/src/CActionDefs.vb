Option Strict Off
Option Explicit On

Imports FOXClientLicense
Imports FOXEnum

''' <summary>
''' The name of one action type. The name starts as the action type's own name; the session
''' translates it through ActionNameLangKey.
''' </summary>
Public Class CActionDef
    ''' <summary>
    ''' ActionName and ActionNameLangKey default to "" so a definition built without them never
    ''' holds Nothing.
    ''' </summary>
    Public Property ActionType As genmAction
    Public Property ActionName As String = ""
    Public Property ActionNameLangKey As String = ""

    ''' <summary>
    ''' The lines after this action are indented (it opens an If, Else or loop block).
    ''' </summary>
    Public ReadOnly Property StartsIndentBlock As Boolean
        Get
            ' Else appears in both lists. It closes the If part and opens the Else part, so a
            ' caller that indents has to handle both properties for one line.
            Select Case ActionType
                Case genmAction.actIf, genmAction.actElse, genmAction.actLoop, genmAction.genmActionBEGIN_WHILE, genmAction.genmActionBeginForEach
                    Return True
            End Select
            Return False
        End Get
    End Property

    ''' <summary>
    ''' This action closes a block (End If, Else or the end of a loop).
    ''' </summary>
    Public ReadOnly Property EndsIndentBlock As Boolean
        Get
            Select Case ActionType
                Case genmAction.actEnd_Of_If, genmAction.actElse, genmAction.actEnd_Loop, genmAction.genmActionEndWhile, genmAction.genmActionEndForEach
                    Return True
            End Select
            Return False
        End Get
    End Property
End Class

''' <summary>
''' One definition per action type.
''' </summary>
Public Class CActionDefs
    Implements IEnumerable

    ''' <summary>
    ''' Keyed by action type, with at most one definition per value.
    ''' </summary>
    Private mdicDefs As New Dictionary(Of genmAction, CActionDef)

    ''' <summary>
    ''' Enum values shared by several member names appear more than once in GetValues. ContainsKey
    ''' keeps the first entry, and GetName returns one of the names for that value. Example: a
    ''' member actIf gives the key "ACTIONNAME_ACTIF".
    ''' </summary>
    Public Sub New(Optional ByVal objLicenseActivationHelper As CLicenseActivationHelper = Nothing)
        For Each venmAction As genmAction In [Enum].GetValues(GetType(genmAction))
            If Not mdicDefs.ContainsKey(venmAction) Then
                Dim strName As String = [Enum].GetName(GetType(genmAction), venmAction)
                mdicDefs.Add(venmAction, New CActionDef With {.ActionType = venmAction, .ActionName = strName, .ActionNameLangKey = "ACTIONNAME_" & UCase(strName)})
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing for a type with no entry, for instance after Clear or for an integer cast
    ''' that is not an enum member.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal venmAction As genmAction) As CActionDef
        Get
            Dim objDef As CActionDef = Nothing
            mdicDefs.TryGetValue(venmAction, objDef)
            Return objDef
        End Get
    End Property

    ''' <summary>
    ''' An unknown type gives "" rather than Nothing.
    ''' </summary>
    Public Function RetrieveActionNameFromActionType(ByVal venmAction As genmAction) As String
        Dim objDef As CActionDef = Item(venmAction)
        Return If(objDef Is Nothing, "", objDef.ActionName)
    End Function

    ''' <summary>
    ''' After Clear, Item returns Nothing and RetrieveActionNameFromActionType returns "" for every
    ''' type.
    ''' </summary>
    Public Sub Clear()
        mdicDefs.Clear()
    End Sub

    ''' <summary>
    ''' Yields CActionDef objects, not keys or pairs.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mdicDefs.Values.GetEnumerator()
    End Function
End Class

Public Class CActionGroupDef
    Public Property GroupName As String = ""
    Public Property GroupNameLangKey As String = ""
End Class

Public Class CActionGroupDefs
    Implements IEnumerable

    ''' <summary>
    ''' Enumeration follows the list's insertion order.
    ''' </summary>
    Private mlstDefs As New List(Of CActionGroupDef)

    Public Sub New(Optional ByVal objLicenseActivationHelper As CLicenseActivationHelper = Nothing)
        LicenseActivationHelper = objLicenseActivationHelper
    End Sub

    Public Property LicenseActivationHelper As CLicenseActivationHelper

    Public Sub Clear()
        mlstDefs.Clear()
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mlstDefs.GetEnumerator()
    End Function
End Class

Public Class CTargetInfoDefs
End Class
