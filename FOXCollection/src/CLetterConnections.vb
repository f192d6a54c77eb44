''' <summary>
''' Base of the project's connection collections: each connection is kept under its letter, one
''' letter A to Z (trimmed, upper case). Adding, changing or deleting one calls SetChanged.
''' </summary>
Public MustInherit Class CLetterConnections(Of T As Class)
    Inherits CGeneric_Collection

    Private ReadOnly mfncGetLetter As Func(Of T, String)
    Private ReadOnly msubSetLetter As Action(Of T, String)

    Protected Sub New(ByVal fncGetLetter As Func(Of T, String), ByVal subSetLetter As Action(Of T, String))
        mfncGetLetter = fncGetLetter
        msubSetLetter = subSetLetter
    End Sub

    ''' <summary>
    ''' Marks the project dirty, and in need of publishing when blnRequiresPublishing.
    ''' </summary>
    Protected MustOverride Sub SetChanged(ByVal blnRequiresPublishing As Boolean)

    ''' <summary>
    ''' False when the connection's letter is not a single letter A to Z or is already taken.
    ''' </summary>
    Protected Function AddConnection(ByVal objConnection As T) As Boolean
        If objConnection Is Nothing OrElse Not LetterIsAvailable(mfncGetLetter(objConnection)) Then Return False
        msubSetLetter(objConnection, mfncGetLetter(objConnection).Trim.ToUpper)
        MyBase.Add(objConnection, mfncGetLetter(objConnection))
        SetChanged(True)
        Return True
    End Function

    Protected Sub DeleteConnection(ByVal strLetter As String)
        If Not MyBase.ItemExists(strLetter) Then Exit Sub
        MyBase.Remove(strLetter)
        SetChanged(True)
    End Sub

    ''' <summary>
    ''' Gives the first free letter from A to Z that is not in strExcludedLetters; False when none is free.
    ''' </summary>
    Public Function GetNextAvailableLetter(ByRef strLetter As String, Optional ByVal strExcludedLetters As String = "") As Boolean
        For intChar As Integer = Asc("A") To Asc("Z")
            If LetterIsAvailable(Chr(intChar)) AndAlso InStr(strExcludedLetters.ToUpper, Chr(intChar)) = 0 Then
                strLetter = Chr(intChar)
                Return True
            End If
        Next
        Return False
    End Function

    Public Function LetterIsAvailable(ByVal strLetter As String) As Boolean
        If strLetter Is Nothing Then Return False
        strLetter = strLetter.Trim.ToUpper
        If strLetter.Length <> 1 OrElse strLetter < "A" OrElse strLetter > "Z" Then Return False
        Return Not MyBase.ItemExists(strLetter)
    End Function

    ''' <summary>
    ''' Changes the connection under strOrigLetter through subChange and moves it to strNewLetter when
    ''' that differs; nothing changes when strNewLetter is taken by another connection. A new letter
    ''' always requires publishing. True when the connection moved.
    ''' </summary>
    Protected Function UpdateConnection(ByVal strOrigLetter As String, ByVal strNewLetter As String, ByVal subChange As Action(Of T),
                                        Optional ByVal blnRequiresPublishing As Boolean = True) As Boolean
        Dim objConnection As T = DirectCast(MyBase.ItemByKey(strOrigLetter), T)
        If objConnection Is Nothing Then Return False
        strNewLetter = strNewLetter.Trim.ToUpper
        Dim blnNewLetter As Boolean = Not String.Equals(mfncGetLetter(objConnection), strNewLetter, StringComparison.OrdinalIgnoreCase)
        If blnNewLetter AndAlso Not LetterIsAvailable(strNewLetter) Then Return False
        subChange(objConnection)
        If blnNewLetter Then
            MyBase.Remove(strOrigLetter)
            msubSetLetter(objConnection, strNewLetter)
            MyBase.Add(objConnection, strNewLetter)
        End If
        SetChanged(blnRequiresPublishing OrElse blnNewLetter)
        Return blnNewLetter
    End Function

End Class
