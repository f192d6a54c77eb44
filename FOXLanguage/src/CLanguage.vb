Imports System.Globalization
Imports System.IO
Imports FOXEnum

''' <summary>
''' The programs' strings by key, in the current language. A language reads its strings from
''' Lang\&lt;culture code&gt;.txt beside this assembly, one key=value a line (';' starts a comment).
''' A culture with a region (en-CA) takes the keys its own file lacks from its language's file
''' (en.txt). A key that no file has comes back as the key itself.
''' </summary>
Public Class CLanguage
    Implements IDisposable

    Public Event LangChanged()

    Private Const mstrLANG_FOLDER As String = "Lang"

    Private ReadOnly mobjLanguageDefs As New CLanguageDefs
    Private menmCurrentLanguage As genmLanguage = genmLanguage.English
    ''' <summary>
    ''' Per culture code: each key's text and its line in the file (for TestingNumbered).
    ''' </summary>
    Private ReadOnly mdicStrings As New Dictionary(Of String, Dictionary(Of String, KeyValuePair(Of String, Integer)))(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Marks every string as [text], so a tester sees which texts come from the language files.
    ''' </summary>
    Public Property Testing As Boolean
    ''' <summary>
    ''' Marks every string as [line:text], with its line in the language file (0: not in a file).
    ''' </summary>
    Public Property TestingNumbered As Boolean
    ''' <summary>
    ''' While its tracing is on, a key no file has and a refused SetLanguage are traced here.
    ''' </summary>
    Public Property Diag As FOXDiag.CDiag

    Public Sub New()
        mobjLanguageDefs.Add(New CLanguageDef(genmLanguage.English, "English", "en-US", genmFeatureID.Language_US_English))
        mobjLanguageDefs.Add(New CLanguageDef(genmLanguage.English_Canada, "English (Canada)", "en-CA", genmFeatureID.NoFeature_Undefined))
    End Sub

    Public ReadOnly Property LanguageDefs As CLanguageDefs
        Get
            Return mobjLanguageDefs
        End Get
    End Property

    Public ReadOnly Property CurrentLanguage As genmLanguage
        Get
            Return menmCurrentLanguage
        End Get
    End Property

    ''' <summary>
    ''' The culture of the current language, for dates and numbers.
    ''' </summary>
    Public ReadOnly Property Culture As CultureInfo
        Get
            Return CultureInfo.GetCultureInfo(mobjLanguageDefs(menmCurrentLanguage).CultureCode)
        End Get
    End Property

    ''' <summary>
    ''' The text of strKey in enmLanguage, or in the current language when enmLanguage is not one of
    ''' the LanguageDefs (the callers' many "current" or "default" values).
    ''' </summary>
    Public Function Lang(strKey As String, Optional enmLanguage As genmLanguage = genmLanguage.Current) As String
        Dim objDef As CLanguageDef = DefOrCurrent(enmLanguage)
        Dim objEntry As KeyValuePair(Of String, Integer)
        Dim strText As String = strKey

        If strKey IsNot Nothing AndAlso GetStrings(objDef.CultureCode).TryGetValue(strKey.Trim(), objEntry) Then
            strText = objEntry.Key
        ElseIf Diag IsNot Nothing AndAlso Diag.IsTraceOn Then
            Diag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "No text for key '" & strKey & "' in " & objDef.CultureCode)
        End If

        If TestingNumbered Then
            strText = "[" & objEntry.Value & ":" & strText & "]"
        ElseIf Testing Then
            strText = "[" & strText & "]"
        End If

        Return strText
    End Function

    ''' <summary>
    ''' Makes venmLanguage the current language and, with blnRaiseEvents, raises LangChanged (also
    ''' when it already was, so the forms re-read their texts). A language that is not in
    ''' LanguageDefs or not Enabled leaves the current language as it is and raises nothing.
    ''' </summary>
    Public Sub SetLanguage(venmLanguage As genmLanguage, Optional blnRaiseEvents As Boolean = True)
        Dim objDef As CLanguageDef = mobjLanguageDefs(venmLanguage)

        If objDef Is Nothing OrElse Not objDef.Enabled Then
            If Diag IsNot Nothing AndAlso Diag.IsTraceOn Then Diag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Language " & venmLanguage.ToString() & " is not available")
            Exit Sub
        End If

        menmCurrentLanguage = venmLanguage
        If blnRaiseEvents Then RaiseEvent LangChanged()
    End Sub

    Public Function GetLanguageName(Optional venmLanguage As genmLanguage = genmLanguage.Current) As String
        Return DefOrCurrent(venmLanguage).Name
    End Function

    Private Function DefOrCurrent(venmLanguage As genmLanguage) As CLanguageDef
        Dim objDef As CLanguageDef = mobjLanguageDefs(venmLanguage)

        If objDef Is Nothing Then objDef = mobjLanguageDefs(menmCurrentLanguage)
        Return objDef
    End Function

    ''' <summary>
    ''' The strings of strCultureCode, read once: first its language's file, then its own file
    ''' over it.
    ''' </summary>
    Private Function GetStrings(strCultureCode As String) As Dictionary(Of String, KeyValuePair(Of String, Integer))
        Dim dicStrings As Dictionary(Of String, KeyValuePair(Of String, Integer)) = Nothing

        If Not mdicStrings.TryGetValue(strCultureCode, dicStrings) Then
            dicStrings = New Dictionary(Of String, KeyValuePair(Of String, Integer))(StringComparer.OrdinalIgnoreCase)
            If strCultureCode.Contains("-") Then ReadFile(strCultureCode.Substring(0, strCultureCode.IndexOf("-"c)), dicStrings)
            ReadFile(strCultureCode, dicStrings)
            mdicStrings(strCultureCode) = dicStrings
        End If

        Return dicStrings
    End Function

    Private Sub ReadFile(strFileName As String, dicStrings As Dictionary(Of String, KeyValuePair(Of String, Integer)))
        ' CodeBase, not Location: a shadow-copied assembly lies away from its Lang folder.
        Dim strPath As String = Path.Combine(Path.GetDirectoryName(New Uri(GetType(CLanguage).Assembly.CodeBase).LocalPath), mstrLANG_FOLDER, strFileName & ".txt")
        Dim astrLines() As String
        Dim intPos As Integer

        If Not File.Exists(strPath) Then Exit Sub

        astrLines = File.ReadAllLines(strPath, System.Text.Encoding.UTF8)
        For intLine As Integer = 0 To astrLines.Length - 1
            intPos = astrLines(intLine).IndexOf("="c)
            If intPos > 0 AndAlso Not astrLines(intLine).TrimStart().StartsWith(";") Then
                dicStrings(astrLines(intLine).Substring(0, intPos).Trim()) = New KeyValuePair(Of String, Integer)(astrLines(intLine).Substring(intPos + 1).Trim(), intLine + 1)
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mdicStrings.Clear()
    End Sub

End Class
