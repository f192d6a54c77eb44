Imports FOXEnum

''' <summary>
''' Translates the tokens written in action fields: [%Name] is the value of a project variable and
''' [!Name] the value of a field of the current data-file record. Tokens nest ([%Cell[%Index]]);
''' the inner ones are translated first. A token whose variable or field is not found stays as written.
''' </summary>
Public Class CEngine_Tokens
    Private Const mstrPREFIX_VARIABLE As String = "[%"
    Private Const mstrPREFIX_FIELD As String = "[!"
    Private Const mstrSUFFIX As String = "]"

    Private mobjVariables As FOXCore.CVariables
    Private mobjEngine_Database As FOXCore.CEngine_Database
    Private mobjLookupLists As FOXCore.CLookupLists
    Private mobjProject As FOXProject.CProject
    Private mobjEngine_ScriptControl As FOXCore.CEngine_ScriptControl
    Private mobjAbort As FOXCore.CAbort
    Private mobjStack As FOXProject.CStack
    Private mobjLoopTrackers As FOXProject.CLoopTrackers
    Private mobjTarget_Images As FOXTechImages.CTarget_Images
    Private mobjRunSettings As FOXCore.CRunSettings
    Private mobjSpecialItems As FOXCore.CSpecialItems
    Private mobjCore As FOXCore.CCore
    Private mobjCurrentUser As FOXCore.CUser
    Private mobjDiag As FOXDiag.CDiag
    Private mobjLanguage As FOXLanguage.CLanguage
    Private mobjSessionSettings As FOXCore.CSessionSettings

    Public Event FTError(ByVal strMsg As String, ByVal strMsgTitle As String, ByVal intErrNum As Integer, ByVal intFlags As Integer)

    Public Property Variables As FOXCore.CVariables
        Get
            Return mobjVariables
        End Get
        Set(value As FOXCore.CVariables)
            mobjVariables = value
        End Set
    End Property

    Public Property Engine_Database As FOXCore.CEngine_Database
        Get
            Return mobjEngine_Database
        End Get
        Set(value As FOXCore.CEngine_Database)
            mobjEngine_Database = value
        End Set
    End Property

    Public WriteOnly Property LookupLists As FOXCore.CLookupLists
        Set(value As FOXCore.CLookupLists)
            mobjLookupLists = value
        End Set
    End Property

    Public WriteOnly Property Project As FOXProject.CProject
        Set(value As FOXProject.CProject)
            mobjProject = value
        End Set
    End Property

    ''' <summary>The session's script engine (FOXCore.CEngine_ScriptControl).</summary>
    Public Property Engine_ScriptControl As FOXCore.CEngine_ScriptControl
        Get
            Return mobjEngine_ScriptControl
        End Get
        Set(value As FOXCore.CEngine_ScriptControl)
            mobjEngine_ScriptControl = value
        End Set
    End Property

    Public WriteOnly Property Abort As FOXCore.CAbort
        Set(value As FOXCore.CAbort)
            mobjAbort = value
        End Set
    End Property

    Public WriteOnly Property Stack As FOXProject.CStack
        Set(value As FOXProject.CStack)
            mobjStack = value
        End Set
    End Property

    Public WriteOnly Property LoopTrackers As FOXProject.CLoopTrackers
        Set(value As FOXProject.CLoopTrackers)
            mobjLoopTrackers = value
        End Set
    End Property

    Public WriteOnly Property Target_Images As FOXTechImages.CTarget_Images
        Set(value As FOXTechImages.CTarget_Images)
            mobjTarget_Images = value
        End Set
    End Property

    Public WriteOnly Property RunSettings As FOXCore.CRunSettings
        Set(value As FOXCore.CRunSettings)
            mobjRunSettings = value
        End Set
    End Property

    Public WriteOnly Property SpecialItems As FOXCore.CSpecialItems
        Set(value As FOXCore.CSpecialItems)
            mobjSpecialItems = value
        End Set
    End Property

    Public WriteOnly Property Core As FOXCore.CCore
        Set(value As FOXCore.CCore)
            mobjCore = value
        End Set
    End Property

    Public WriteOnly Property CurrentUser As FOXCore.CUser
        Set(value As FOXCore.CUser)
            mobjCurrentUser = value
        End Set
    End Property

    Public WriteOnly Property Diag As FOXDiag.CDiag
        Set(value As FOXDiag.CDiag)
            mobjDiag = value
        End Set
    End Property

    Public WriteOnly Property LanguageEngine As FOXLanguage.CLanguage
        Set(value As FOXLanguage.CLanguage)
            mobjLanguage = value
        End Set
    End Property

    Public WriteOnly Property SessionSettings As FOXCore.CSessionSettings
        Set(value As FOXCore.CSessionSettings)
            mobjSessionSettings = value
        End Set
    End Property

    ''' <summary>
    ''' The string with every token replaced by its value. blnForFormula quotes text values so that
    ''' the result reads as an expression; blnRaiseErrors raises FTError for a token not found.
    ''' </summary>
    Public Function TranslateEntireString(ByVal strStringToTranslate As String, Optional ByVal blnForFormula As Boolean = False, Optional ByVal blnRaiseErrors As Boolean = True) As String
        If String.IsNullOrEmpty(strStringToTranslate) Then Return If(strStringToTranslate, String.Empty)
        Dim objResult As New System.Text.StringBuilder
        Dim intPos As Integer = 0
        Dim intStart As Integer, intEnd As Integer
        While FindToken(strStringToTranslate, intPos, intStart, intEnd)
            objResult.Append(strStringToTranslate, intPos, intStart - intPos)
            objResult.Append(ResolveToken(strStringToTranslate.Substring(intStart, intEnd - intStart + 1), blnForFormula, blnRaiseErrors))
            intPos = intEnd + 1
        End While
        objResult.Append(strStringToTranslate.Substring(intPos))
        Return objResult.ToString
    End Function

    ''' <summary>
    ''' Translates the tokens nested inside each token and keeps the outer token itself, so that
    ''' "[%Row[%Index]]" gives "[%Row3]" and the caller can still read the destination's name and type.
    ''' </summary>
    Public Function TranslateDownToLastToken(ByVal strStringToTranslate As String) As String
        If String.IsNullOrEmpty(strStringToTranslate) Then Return If(strStringToTranslate, String.Empty)
        Dim objResult As New System.Text.StringBuilder
        Dim intPos As Integer = 0
        Dim intStart As Integer, intEnd As Integer
        While FindToken(strStringToTranslate, intPos, intStart, intEnd)
            objResult.Append(strStringToTranslate, intPos, intStart - intPos)
            objResult.Append(strStringToTranslate.Substring(intStart, 2))
            objResult.Append(TranslateEntireString(strStringToTranslate.Substring(intStart + 2, intEnd - intStart - 2), False, False))
            objResult.Append(mstrSUFFIX)
            intPos = intEnd + 1
        End While
        objResult.Append(strStringToTranslate.Substring(intPos))
        Return objResult.ToString
    End Function

    ''' <summary>
    ''' Finds the first token: its text, its value, its 0-based start and its length. False when the
    ''' string holds no token.
    ''' </summary>
    Public Function TranslateNextTokenOnly(ByVal strStringToTranslate As String, ByRef strRawToken As String, ByRef strTokenValue As String,
                                           ByRef intTokenStartIndex As Integer, ByRef intTokenLength As Integer) As Boolean
        Dim intStart As Integer, intEnd As Integer
        If strStringToTranslate Is Nothing OrElse Not FindToken(strStringToTranslate, 0, intStart, intEnd) Then Return False
        strRawToken = strStringToTranslate.Substring(intStart, intEnd - intStart + 1)
        strTokenValue = ResolveToken(strRawToken, False, False)
        intTokenStartIndex = intStart
        intTokenLength = intEnd - intStart + 1
        Return True
    End Function

    ''' <summary>
    ''' Reads a single token: the variable or field name and whether it is a variable or a field.
    ''' False (and the type left as it was) when the text is not one token.
    ''' </summary>
    Public Function GetInfoFromToken(ByVal strToken As String, ByRef strName As String, ByRef strRecord As String, ByRef strExtended As String,
                                     ByRef venmTokenType As genmTokenType,
                                     Optional ByVal venmCategory As genmSpecialItemsCategory = genmSpecialItemsCategory.emSIC_None,
                                     Optional ByVal strDefault As String = "") As Boolean
        Dim intStart As Integer, intEnd As Integer
        strToken = If(strToken, String.Empty).Trim
        strRecord = String.Empty
        strExtended = String.Empty
        If Not FindToken(strToken, 0, intStart, intEnd) OrElse intStart <> 0 OrElse intEnd <> strToken.Length - 1 Then Return False
        strName = strToken.Substring(2, strToken.Length - 3)
        If strToken.StartsWith(mstrPREFIX_VARIABLE) Then
            venmTokenType = genmTokenType.Variable
        Else
            venmTokenType = genmTokenType.DatabaseField
        End If
        Return True
    End Function

    ''' <summary>
    ''' A formula is valid when each token is closed and its brackets and parentheses pair up.
    ''' </summary>
    Public Function IsValidFormula(ByVal strFormula As String, Optional ByVal blnRaiseErrors As Boolean = False) As Boolean
        If String.IsNullOrEmpty(strFormula) Then Return False
        Dim intSquare As Integer = 0, intRound As Integer = 0
        For Each chr As Char In strFormula
            Select Case chr
                Case "["c : intSquare += 1
                Case "]"c : intSquare -= 1
                Case "("c : intRound += 1
                Case ")"c : intRound -= 1
            End Select
            If intSquare < 0 OrElse intRound < 0 Then Exit For
        Next
        If intSquare = 0 AndAlso intRound = 0 Then Return True
        If blnRaiseErrors Then RaiseEvent FTError("The formula """ & strFormula & """ is invalid.", "Formula", 0, 0)
        Return False
    End Function

    ''' <summary>
    ''' Values are written into the formula as text by the translation, so no parameter needs a cast.
    ''' </summary>
    Public Function CastFunctionParams(ByRef strFormula As String) As Boolean
        Return strFormula IsNot Nothing
    End Function

    Private Function ResolveToken(ByVal strToken As String, ByVal blnForFormula As Boolean, ByVal blnRaiseErrors As Boolean) As String
        Dim strPrefix As String = strToken.Substring(0, 2)
        Dim strName As String = TranslateEntireString(strToken.Substring(2, strToken.Length - 3), False, blnRaiseErrors)
        Dim objValue As Object = Nothing
        Dim blnFound As Boolean = False

        If strPrefix = mstrPREFIX_VARIABLE Then
            If mobjVariables IsNot Nothing Then objValue = mobjVariables.RetrieveVariableValue(strName, blnFound)
        ElseIf mobjEngine_Database IsNot Nothing AndAlso Not mobjEngine_Database.RecIsNothing AndAlso mobjEngine_Database.FieldExists(strName) Then
            objValue = mobjEngine_Database.FieldVal(strName, True)
            blnFound = True
        End If

        If Not blnFound Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Token not found: " & strToken, 0, 0, False, genmTraceLineColor.clrNormal, True, False, -1)
            If blnRaiseErrors Then RaiseEvent FTError("""" & strName & """ was not found.", "Token", 0, 0)
            Return strPrefix & strName & mstrSUFFIX
        End If

        Dim strValue As String = If(objValue Is Nothing OrElse IsDBNull(objValue), String.Empty, CStr(objValue))
        If blnForFormula AndAlso Not IsNumeric(strValue) Then strValue = """" & strValue.Replace("""", """""") & """"
        Return strValue
    End Function

    ''' <summary>
    ''' The next token from intFrom on: its first and last character. A token runs from its prefix to
    ''' the "]" that closes it, counting the brackets nested inside.
    ''' </summary>
    Private Function FindToken(ByVal strText As String, ByVal intFrom As Integer, ByRef intStart As Integer, ByRef intEnd As Integer) As Boolean
        Dim intVar As Integer = strText.IndexOf(mstrPREFIX_VARIABLE, intFrom, StringComparison.Ordinal)
        Dim intField As Integer = strText.IndexOf(mstrPREFIX_FIELD, intFrom, StringComparison.Ordinal)
        If intVar < 0 Then
            intStart = intField
        ElseIf intField < 0 Then
            intStart = intVar
        Else
            intStart = Math.Min(intVar, intField)
        End If
        If intStart < 0 Then Return False
        Dim intDepth As Integer = 0
        For intCnt As Integer = intStart To strText.Length - 1
            If strText(intCnt) = "["c Then
                intDepth += 1
            ElseIf strText(intCnt) = "]"c Then
                intDepth -= 1
                If intDepth = 0 Then
                    intEnd = intCnt
                    Return True
                End If
            End If
        Next
        Return False
    End Function
End Class
