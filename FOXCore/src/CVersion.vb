Imports FOXEnum

''' <summary>
''' A program version as the hub, bots and services exchange it ("13.5.0.2": major, minor, build,
''' revision; missing parts are 0).
''' </summary>
Public Class CVersion
    Implements IDisposable

    ''' <summary>
    ''' Index 0 to 3 hold major, minor, build and revision; any part not given stays 0.
    ''' </summary>
    Private maintParts(3) As Integer

    Public Sub New(ByVal strVersion As String)
        Dim astrParts() As String = If(strVersion, "").Trim.TrimStart("v"c, "V"c).Split("."c)
        For intPart As Integer = 0 To Math.Min(3, astrParts.Length - 1)
            maintParts(intPart) = CInt(Val(astrParts(intPart)))
        Next
    End Sub

    Public ReadOnly Property Major As Integer
        Get
            Return maintParts(0)
        End Get
    End Property

    Public ReadOnly Property Minor As Integer
        Get
            Return maintParts(1)
        End Get
    End Property

    Public ReadOnly Property Build As Integer
        Get
            Return maintParts(2)
        End Get
    End Property

    Public ReadOnly Property Revision As Integer
        Get
            Return maintParts(3)
        End Get
    End Property

    Public Function GetVersionAsString() As String
        Return String.Join(".", maintParts)
    End Function

    ''' <summary>
    ''' Compares this version with the one given, in the way venmOperator names (this version on
    ''' the left).
    ''' </summary>
    Public Function CompareVersion(ByVal venmOperator As genmVersionOperator, ByVal intMajor As Integer, ByVal intMinor As Integer,
                                   ByVal intBuild As Integer, ByVal intRevision As Integer) As Boolean
        Dim intCompare As Integer = 0
        Dim aintOther() As Integer = {intMajor, intMinor, intBuild, intRevision}
        For intPart As Integer = 0 To 3
            intCompare = maintParts(intPart).CompareTo(aintOther(intPart))
            If intCompare <> 0 Then Exit For
        Next
        Select Case venmOperator
            Case genmVersionOperator.GreaterThanOrEqualTo
                Return intCompare >= 0
            ' Every operator other than GreaterThanOrEqualTo is treated as equality.
            Case Else
                Return intCompare = 0
        End Select
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
