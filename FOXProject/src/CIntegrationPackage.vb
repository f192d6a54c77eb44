Option Strict Off
Option Explicit On

''' <summary>
''' A project's deployment settings: its version and its buttons.
''' </summary>
<Serializable>
Public Class CIntegrationPackage
    ''' <summary>
    ''' A plain number kept with the buttons. It is not checked or changed anywhere in this class.
    ''' </summary>
    Public Property DeploymentVersion As Integer
    ''' <summary>
    ''' This is ReadOnly with an initializer, so each package owns one button list for its whole
    ''' life. Callers change its contents through AddButton and DeleteButton; they cannot swap the
    ''' list itself.
    ''' </summary>
    Public ReadOnly Property PackageButtons As New CPackage_Buttons
End Class

<Serializable>
Public Class CPackage_Buttons
    Implements IEnumerable

    Private mlstButtons As New List(Of CPackage_Button)

    ''' <summary>
    ''' A Nothing button is ignored. So is a button already in the list, which Contains finds by
    ''' reference because CPackage_Button defines no Equals of its own.
    ''' </summary>
    Public Sub AddButton(ByVal objButton As CPackage_Button, ByVal blnSetDirty As Boolean)
        If objButton IsNot Nothing AndAlso Not mlstButtons.Contains(objButton) Then mlstButtons.Add(objButton)
    End Sub

    Public Sub DeleteButton(ByVal objButton As CPackage_Button, ByVal blnSetDirty As Boolean)
        mlstButtons.Remove(objButton)
    End Sub

    ''' <summary>
    ''' The GUID match ignores case, so a lower-case GUID finds a button whose GUID was stored upper
    ''' case. The first match wins, and Nothing comes back when no button matches.
    ''' </summary>
    Public Function ItemByGUID(ByVal strGUID As String) As CPackage_Button
        Return mlstButtons.Find(Function(objButton) String.Equals(objButton.GUID, strGUID, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mlstButtons.GetEnumerator()
    End Function
End Class

<Serializable>
Public Class CPackage_Button
    ''' <summary>
    ''' Each new button starts with a fresh upper-case GUID. Copy overwrites it, so a copy and its
    ''' source share one GUID, and ItemByGUID returns whichever was added first.
    ''' </summary>
    Public Property GUID As String = System.Guid.NewGuid.ToString.ToUpper
    Public Property ButtonText As String = ""

    Public Sub Copy(ByVal objSource As CPackage_Button)
        If objSource Is Nothing Then Exit Sub
        GUID = objSource.GUID
        ButtonText = objSource.ButtonText
    End Sub
End Class
