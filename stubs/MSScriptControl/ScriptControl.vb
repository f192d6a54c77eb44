' Stand-in for the Windows script control (MSScriptControl.ScriptControl), which Mono lacks, with
' the members FOXCore calls. It runs VBScript itself as a small interpreter: Dim, Const,
' assignment, If/ElseIf/Else, For/Next, Do/Loop, While/Wend, Exit, On Error, Err.Raise, the
' operators, and the common string, number, date and conversion functions. No objects, arrays,
' Sub/Function definitions or other languages.
Imports System.Globalization

Namespace MSScriptControl
    Public Class ScriptControl
        ''' <summary>
        ''' Language starts as VBScript here, whereas the real control starts with no language set
        ''' and needs one before code can be added or evaluated.
        ''' </summary>
        Private mstrLanguage As String = "VBScript"
        Private mdicVars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private mlstTokens As List(Of String)
        Private mintPos As Integer
        Private mblnResumeNext As Boolean

        ''' <summary>Only VBScript can be had.</summary>
        Public Property Language As String
            Get
                Return mstrLanguage
            End Get
            Set(ByVal value As String)
                ' Any language other than VBScript throws NotSupportedException here; the real
                ' control also accepts JScript and other installed script engines.
                If Not String.Equals(value, "VBScript", StringComparison.OrdinalIgnoreCase) Then Throw New NotSupportedException("Script language not supported: " & value)
                mstrLanguage = value
            End Set
        End Property

        ''' <summary>Forgets the variables of the code run so far.</summary>
        Public Sub Reset()
            ' Only the variable table is cleared here; the real Reset also discards the code and
            ' objects added to the control.
            mdicVars.Clear()
        End Sub

        ''' <summary>Runs the statements of strCode.</summary>
        Public Sub AddCode(ByVal strCode As String)
            mlstTokens = Tokenize(strCode)
            mintPos = 0
            mblnResumeNext = False
            mstrExiting = Nothing
            RunBlock()
            If mintPos < mlstTokens.Count Then Throw New ScriptException("Syntax error near '" & mlstTokens(mintPos) & "'")
        End Sub

        ''' <summary>The value of the expression strExpression.</summary>
        Public Function Eval(ByVal strExpression As String) As Object
            mlstTokens = Tokenize(strExpression)
            mintPos = 0
            Dim objValue As Object = ParseExpr(True)
            If Peek() = vbLf Then mintPos += 1
            If mintPos < mlstTokens.Count Then Throw New ScriptException("Expected end of statement")
            Return objValue
        End Function

#Region "Tokens"
        Private Shared Function Tokenize(ByVal strCode As String) As List(Of String)
            Dim lst As New List(Of String)
            Dim i As Integer = 0
            Dim s As String = strCode.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
            While i < s.Length
                Dim c As Char = s(i)
                If c = " "c OrElse c = vbTab Then
                    i += 1
                ElseIf c = "_"c AndAlso i + 1 < s.Length AndAlso s.Substring(i + 1).TrimStart(" "c, vbTab).StartsWith(vbLf) Then
                    i = s.IndexOf(vbLf, i) + 1
                ElseIf c = "'"c Then
                    While i < s.Length AndAlso s(i) <> vbLf
                        i += 1
                    End While
                ElseIf c = vbLf OrElse c = ":"c Then
                    If lst.Count > 0 AndAlso lst(lst.Count - 1) <> vbLf Then lst.Add(vbLf)
                    i += 1
                ElseIf c = """"c Then
                    Dim sb As New Text.StringBuilder("""")
                    i += 1
                    While True
                        If i >= s.Length OrElse s(i) = vbLf Then Throw New ScriptException("Unterminated string constant")
                        If s(i) = """"c Then
                            If i + 1 < s.Length AndAlso s(i + 1) = """"c Then
                                sb.Append(""""c) : i += 2 : Continue While
                            End If
                            i += 1 : Exit While
                        End If
                        sb.Append(s(i)) : i += 1
                    End While
                    lst.Add(sb.ToString)
                ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < s.Length AndAlso Char.IsDigit(s(i + 1))) Then
                    Dim j As Integer = i
                    While j < s.Length AndAlso (Char.IsDigit(s(j)) OrElse s(j) = "."c)
                        j += 1
                    End While
                    If j < s.Length AndAlso (s(j) = "E"c OrElse s(j) = "e"c) Then
                        j += 1
                        If j < s.Length AndAlso (s(j) = "+"c OrElse s(j) = "-"c) Then j += 1
                        While j < s.Length AndAlso Char.IsDigit(s(j))
                            j += 1
                        End While
                    End If
                    lst.Add("#" & s.Substring(i, j - i)) : i = j
                ElseIf c = "&"c AndAlso i + 1 < s.Length AndAlso (s(i + 1) = "H"c OrElse s(i + 1) = "h"c) Then
                    Dim j As Integer = i + 2
                    While j < s.Length AndAlso Uri.IsHexDigit(s(j))
                        j += 1
                    End While
                    lst.Add("#" & Convert.ToInt64(s.Substring(i + 2, j - i - 2), 16).ToString) : i = j
                ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                    Dim j As Integer = i
                    While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "_"c)
                        j += 1
                    End While
                    Dim strWord As String = s.Substring(i, j - i)
                    i = j
                    If String.Equals(strWord, "Rem", StringComparison.OrdinalIgnoreCase) Then
                        While i < s.Length AndAlso s(i) <> vbLf
                            i += 1
                        End While
                    Else
                        lst.Add(strWord)
                    End If
                ElseIf "<>".Contains(c) AndAlso i + 1 < s.Length AndAlso (s(i + 1) = "="c OrElse (c = "<"c AndAlso s(i + 1) = ">"c)) Then
                    lst.Add(s.Substring(i, 2)) : i += 2
                ElseIf "+-*/\^&=<>(),.".Contains(c) Then
                    lst.Add(c.ToString) : i += 1
                Else
                    Throw New ScriptException("Invalid character '" & c & "'")
                End If
            End While
            lst.Add(vbLf)
            Return lst
        End Function

        Private Function Peek() As String
            Return If(mintPos < mlstTokens.Count, mlstTokens(mintPos), vbLf)
        End Function

        Private Function IsWord(ByVal strWord As String, Optional ByVal intAhead As Integer = 0) As Boolean
            Return mintPos + intAhead < mlstTokens.Count AndAlso String.Equals(mlstTokens(mintPos + intAhead), strWord, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Sub Expect(ByVal strWord As String)
            If Not IsWord(strWord) Then Throw New ScriptException("Expected '" & If(strWord = vbLf, "end of statement", strWord) & "'")
            mintPos += 1
        End Sub

        Private Function TakeName() As String
            Dim strName As String = Peek()
            If strName.Length = 0 OrElse Not (Char.IsLetter(strName(0)) OrElse strName(0) = "_"c) Then Throw New ScriptException("Expected identifier")
            mintPos += 1
            Return strName
        End Function
#End Region

#Region "Statements"
        ' Runs (blnRun) or skips statements until a word that ends the block; returns that word.
        Private Function RunBlock(Optional ByVal blnRun As Boolean = True, Optional ByVal arrEnds() As String = Nothing) As String
            While mintPos < mlstTokens.Count
                If Peek() = vbLf Then mintPos += 1 : Continue While
                If arrEnds IsNot Nothing Then
                    For Each strEnd As String In arrEnds
                        Dim arrWords() As String = strEnd.Split(" "c)
                        If Enumerable.Range(0, arrWords.Length).All(Function(k) IsWord(arrWords(k), k)) Then Return strEnd
                    Next
                End If
                Dim strExit As String = RunStatement(blnRun AndAlso mstrExiting Is Nothing)
                If strExit IsNot Nothing AndAlso mstrExiting Is Nothing Then mstrExiting = strExit
            End While
            If arrEnds IsNot Nothing Then Throw New ScriptException("Expected '" & arrEnds(arrEnds.Length - 1) & "'")
            Return Nothing
        End Function

        Private mstrExiting As String

        Private Function RunStatement(ByVal blnRun As Boolean) As String
            Dim intStart As Integer = mintPos
            Try
                Return RunStatementCore(blnRun)
            Catch ex As Exception When blnRun AndAlso mblnResumeNext AndAlso Not TypeOf ex Is ScriptSyntax
                mdicVars("Err.Number") = If(TypeOf ex Is ScriptException, CType(ex, ScriptException).Number, 5)
                mdicVars("Err.Description") = ex.Message
                mintPos = intStart
                SkipLine()
                Return Nothing
            End Try
        End Function

        Private Sub SkipLine()
            While Peek() <> vbLf
                mintPos += 1
            End While
        End Sub

        Private Function RunStatementCore(ByVal blnRun As Boolean) As String
            If IsWord("Option") OrElse IsWord("Dim") OrElse IsWord("Private") OrElse IsWord("Public") Then
                ' Option lines, including Option Explicit, are skipped, so an undeclared name
                ' reads as Empty here instead of raising "Variable is undefined" as VBScript does
                ' under Option Explicit.
                Dim blnDim As Boolean = Not IsWord("Option")
                mintPos += 1
                If blnDim Then
                    Do
                        Dim strName As String = TakeName()
                        If blnRun AndAlso Not mdicVars.ContainsKey(strName) Then mdicVars(strName) = Nothing
                        If Peek() <> "," Then Exit Do
                        mintPos += 1
                    Loop
                End If
                SkipLine()
            ElseIf IsWord("Const") Then
                mintPos += 1
                Do
                    Dim strName As String = TakeName()
                    Expect("=")
                    Dim objValue As Object = ParseExpr(blnRun)
                    If blnRun Then mdicVars(strName) = objValue
                    If Peek() <> "," Then Exit Do
                    mintPos += 1
                Loop
            ElseIf IsWord("On") AndAlso IsWord("Error", 1) Then
                mintPos += 2
                If IsWord("Resume") Then
                    Expect("Resume") : Expect("Next")
                    If blnRun Then mblnResumeNext = True
                Else
                    Expect("GoTo") : Expect("#0")
                    If blnRun Then mblnResumeNext = False
                End If
            ElseIf IsWord("Err") AndAlso IsWord(".", 1) Then
                mintPos += 2
                If IsWord("Clear") Then
                    mintPos += 1
                    If blnRun Then mdicVars.Remove("Err.Number") : mdicVars.Remove("Err.Description")
                Else
                    Expect("Raise")
                    Dim lstArgs As List(Of Object) = ParseArgs(blnRun, False)
                    If blnRun Then Throw New ScriptException(If(lstArgs.Count > 2, CStr(lstArgs(2)), "Application-defined or object-defined error"), CInt(lstArgs(0)))
                End If
            ElseIf IsWord("If") Then
                RunIf(blnRun)
            ElseIf IsWord("For") Then
                RunFor(blnRun)
            ElseIf IsWord("Do") Then
                RunDo(blnRun)
            ElseIf IsWord("While") Then
                mintPos += 1
                Dim intCond As Integer = mintPos
                Do
                    mintPos = intCond
                    Dim blnGo As Boolean = blnRun AndAlso CBool(ParseExpr(blnRun))
                    If Not blnRun Then ParseExpr(False)
                    RunBlock(blnGo, {"Wend"})
                    mintPos += 1
                    If Not blnGo Then Exit Do
                Loop
            ElseIf IsWord("Exit") Then
                mintPos += 1
                Dim strWhat As String = TakeName()
                If blnRun Then Return strWhat.ToUpperInvariant
            ElseIf IsWord("Call") OrElse IsWord("MsgBox") Then
                If IsWord("Call") Then mintPos += 1
                Dim strName As String = TakeName()
                Dim lstArgs As List(Of Object) = ParseArgs(blnRun, Peek() = "(")
                If blnRun Then CallFunction(strName, lstArgs)
            Else
                If IsWord("Let") OrElse IsWord("Set") Then mintPos += 1
                Dim strName As String = TakeName()
                If Peek() = "=" Then
                    mintPos += 1
                    Dim objValue As Object = ParseExpr(blnRun)
                    If blnRun Then
                        If Not mdicVars.ContainsKey(strName) AndAlso IsFunction(strName) Then Throw New ScriptException("Illegal assignment: '" & strName & "'", 501)
                        mdicVars(strName) = objValue
                    End If
                Else
                    Dim lstArgs As List(Of Object) = ParseArgs(blnRun, Peek() = "(")
                    If blnRun Then CallFunction(strName, lstArgs)
                End If
            End If
            If Peek() <> vbLf Then Throw New ScriptSyntax("Expected end of statement")
            Return Nothing
        End Function

        Private Sub RunIf(ByVal blnRun As Boolean)
            mintPos += 1
            Dim blnCond As Boolean = CBool(If(ParseExpr(blnRun), False))
            Expect("Then")
            If Peek() <> vbLf Then
                ' One-line If: statements up to Else or the end of the line.
                Dim blnTaken As Boolean = blnRun AndAlso blnCond
                RunInlineStatements(blnTaken)
                If IsWord("Else") Then
                    mintPos += 1
                    RunInlineStatements(blnRun AndAlso Not blnCond)
                End If
                Return
            End If
            Dim blnDone As Boolean = False
            Do
                Dim blnThis As Boolean = blnRun AndAlso Not blnDone AndAlso blnCond
                Dim strEnd As String = RunBlock(blnThis, {"End If", "ElseIf", "Else"})
                If blnThis Then blnDone = True
                If strEnd = "End If" Then
                    mintPos += 2 : Exit Do
                ElseIf strEnd = "ElseIf" Then
                    mintPos += 1
                    blnCond = CBool(If(ParseExpr(blnRun AndAlso Not blnDone), False))
                    Expect("Then")
                Else
                    mintPos += 1
                    blnCond = True
                End If
            Loop
        End Sub

        Private Sub RunInlineStatements(ByVal blnRun As Boolean)
            While Peek() <> vbLf AndAlso Not IsWord("Else")
                Dim intStart As Integer = mintPos
                Dim strExit As String = Nothing
                ' A one-line If holds simple statements; each ends at Else or the end of the line.
                Dim intEnd As Integer = mintPos
                While mlstTokens(intEnd) <> vbLf AndAlso Not String.Equals(mlstTokens(intEnd), "Else", StringComparison.OrdinalIgnoreCase)
                    intEnd += 1
                End While
                Dim strSaved As String = mlstTokens(intEnd)
                mlstTokens(intEnd) = vbLf
                Try
                    strExit = RunStatement(blnRun)
                Finally
                    mlstTokens(intEnd) = strSaved
                End Try
                If strExit IsNot Nothing AndAlso mstrExiting Is Nothing Then mstrExiting = strExit
            End While
        End Sub

        Private Sub RunFor(ByVal blnRun As Boolean)
            mintPos += 1
            Dim strName As String = TakeName()
            Expect("=")
            Dim objFrom As Object = ParseExpr(blnRun)
            Expect("To")
            Dim objTo As Object = ParseExpr(blnRun)
            Dim dblStep As Double = 1
            If IsWord("Step") Then
                mintPos += 1
                dblStep = If(blnRun, CDbl(ParseExpr(True)), 0)
                If Not blnRun Then ParseExpr(False)
            End If
            Dim intBody As Integer = mintPos
            If Not blnRun Then
                RunBlock(False, {"Next"})
            Else
                mdicVars(strName) = objFrom
                Do
                    mintPos = intBody
                    Dim dblValue As Double = CDbl(mdicVars(strName))
                    Dim blnGo As Boolean = If(dblStep >= 0, dblValue <= CDbl(objTo), dblValue >= CDbl(objTo)) AndAlso mstrExiting Is Nothing
                    RunBlock(blnGo, {"Next"})
                    If Not blnGo Then Exit Do
                    If mstrExiting = "FOR" Then mstrExiting = Nothing : Exit Do
                    If mstrExiting IsNot Nothing Then Exit Do
                    mdicVars(strName) = CDbl(mdicVars(strName)) + dblStep
                Loop
            End If
            mintPos += 1
            If Peek() <> vbLf Then TakeName()
        End Sub

        Private Sub RunDo(ByVal blnRun As Boolean)
            mintPos += 1
            Dim intCond As Integer = mintPos
            Do
                mintPos = intCond
                Dim blnGo As Boolean = blnRun AndAlso mstrExiting Is Nothing
                If IsWord("While") OrElse IsWord("Until") Then
                    Dim blnUntil As Boolean = IsWord("Until")
                    mintPos += 1
                    Dim objCond As Object = ParseExpr(blnGo)
                    If blnGo Then blnGo = CBool(objCond) Xor blnUntil
                End If
                RunBlock(blnGo, {"Loop"})
                mintPos += 1
                If blnGo AndAlso mstrExiting = "DO" Then mstrExiting = Nothing : blnGo = False
                If blnGo AndAlso mstrExiting IsNot Nothing Then blnGo = False
                If IsWord("While") OrElse IsWord("Until") Then
                    Dim blnUntil As Boolean = IsWord("Until")
                    mintPos += 1
                    Dim objCond As Object = ParseExpr(blnGo)
                    If blnGo Then blnGo = CBool(objCond) Xor blnUntil
                End If
                If Not blnGo Then Exit Do
            Loop
        End Sub
#End Region

#Region "Expressions"
        ' With blnRun False the expression is only read past.
        Private Function ParseExpr(ByVal blnRun As Boolean) As Object
            Return ParseBinary(0, blnRun)
        End Function

        Private Shared ReadOnly marrLevels()() As String = {
            New String() {"Imp"}, New String() {"Eqv"}, New String() {"Xor"}, New String() {"Or"}, New String() {"And"}, Nothing,
            New String() {"=", "<>", "<", ">", "<=", ">=", "Is"}, New String() {"&"}, New String() {"+", "-"}, New String() {"Mod"},
            New String() {"\"}, New String() {"*", "/"}}

        Private Function ParseBinary(ByVal intLevel As Integer, ByVal blnRun As Boolean) As Object
            If intLevel = marrLevels.Length Then Return ParseUnary(blnRun)
            If marrLevels(intLevel) Is Nothing Then
                If IsWord("Not") Then
                    mintPos += 1
                    Dim objValue As Object = ParseBinary(intLevel, blnRun)
                    Return If(blnRun, Apply("Not", objValue, Nothing), Nothing)
                End If
                Return ParseBinary(intLevel + 1, blnRun)
            End If
            Dim objLeft As Object = ParseBinary(intLevel + 1, blnRun)
            Do
                Dim strOp As String = marrLevels(intLevel).FirstOrDefault(Function(o) IsWord(o))
                If strOp Is Nothing Then Return objLeft
                mintPos += 1
                Dim objRight As Object = ParseBinary(intLevel + 1, blnRun)
                If blnRun Then objLeft = Apply(strOp, objLeft, objRight)
            Loop
        End Function

        Private Function ParseUnary(ByVal blnRun As Boolean) As Object
            If Peek() = "-" OrElse Peek() = "+" Then
                Dim blnNeg As Boolean = Peek() = "-"
                mintPos += 1
                Dim objValue As Object = ParseUnary(blnRun)
                Return If(blnRun AndAlso blnNeg, Apply("-", 0, objValue), objValue)
            End If
            Dim objBase As Object = ParsePrimary(blnRun)
            ' ^ binds before negation and runs left to right; its right side may carry a sign.
            While Peek() = "^"
                mintPos += 1
                Dim intSign As Integer = 1
                While Peek() = "-" OrElse Peek() = "+"
                    If Peek() = "-" Then intSign = -intSign
                    mintPos += 1
                End While
                Dim objExp As Object = ParsePrimary(blnRun)
                If blnRun Then objBase = Math.Pow(ToNumber(objBase), intSign * ToNumber(objExp))
            End While
            Return objBase
        End Function

        Private Function ParsePrimary(ByVal blnRun As Boolean) As Object
            Dim strToken As String = Peek()
            If strToken = vbLf Then Throw New ScriptSyntax("Expected expression")
            mintPos += 1
            If strToken = "(" Then
                Dim objValue As Object = ParseExpr(blnRun)
                Expect(")")
                Return objValue
            ElseIf strToken.StartsWith("""") Then
                Return strToken.Substring(1)
            ElseIf strToken.StartsWith("#") Then
                Dim dblValue As Double = Double.Parse(strToken.Substring(1), CultureInfo.InvariantCulture)
                ' Whole literals up to Int32 range become a .NET Integer here, where VBScript
                ' keeps its 16-bit Integer subtype only up to 32767 and uses Long above that.
                If dblValue = Math.Floor(dblValue) AndAlso Math.Abs(dblValue) <= Integer.MaxValue AndAlso Not strToken.Contains(".") Then Return CInt(dblValue)
                Return dblValue
            End If
            mintPos -= 1
            Dim strName As String = TakeName()
            Select Case strName.ToUpperInvariant
                Case "TRUE" : Return True
                Case "FALSE" : Return False
                ' Null is folded into Empty here, so it does not propagate through expressions as
                ' VBScript's Null does; Len(Null), for example, gives 0 instead of Null.
                Case "EMPTY", "NOTHING", "NULL" : Return Nothing
                Case "ERR"
                    Dim strMember As String = "Number"
                    If Peek() = "." Then mintPos += 1 : strMember = TakeName()
                    Dim objValue As Object = Nothing
                    mdicVars.TryGetValue("Err." & strMember, objValue)
                    Return If(objValue, If(strMember.ToUpperInvariant = "NUMBER", CObj(0), ""))
            End Select
            If mdicVars.ContainsKey(strName) AndAlso Peek() <> "(" Then Return mdicVars(strName)
            Dim lstArgs As List(Of Object) = If(Peek() = "(", ParseArgs(blnRun, True), New List(Of Object))
            If Not blnRun Then Return Nothing
            If mdicVars.ContainsKey(strName) Then Throw New ScriptException("Type mismatch: '" & strName & "'", 13)
            If IsFunction(strName) Then Return CallFunction(strName, lstArgs)
            Return Nothing
        End Function

        Private Function ParseArgs(ByVal blnRun As Boolean, ByVal blnParens As Boolean) As List(Of Object)
            Dim lst As New List(Of Object)
            If blnParens Then Expect("(")
            If (blnParens AndAlso Peek() = ")") OrElse (Not blnParens AndAlso Peek() = vbLf) Then
                If blnParens Then mintPos += 1
                Return lst
            End If
            Do
                lst.Add(ParseExpr(blnRun))
                If Peek() <> "," Then Exit Do
                mintPos += 1
            Loop
            If blnParens Then Expect(")")
            Return lst
        End Function

        Private Shared Function IsNumberLike(ByVal objValue As Object) As Boolean
            Return objValue Is Nothing OrElse TypeOf objValue Is Boolean OrElse (Not TypeOf objValue Is String AndAlso IsNumeric(objValue))
        End Function

        Private Shared Function ToNumber(ByVal objValue As Object) As Double
            If objValue Is Nothing Then Return 0
            If TypeOf objValue Is String AndAlso Not IsNumeric(objValue) Then Throw New ScriptException("Type mismatch: '" & CStr(objValue) & "'", 13)
            Return CDbl(objValue)
        End Function

        Private Shared Function Whole(ByVal dblValue As Double) As Object
            If dblValue = Math.Floor(dblValue) AndAlso Math.Abs(dblValue) <= Integer.MaxValue Then Return CInt(dblValue)
            Return dblValue
        End Function

        Private Shared Function Apply(ByVal strOp As String, ByVal objLeft As Object, ByVal objRight As Object) As Object
            Select Case strOp.ToUpperInvariant
                Case "&" : Return CStr(If(objLeft, "")) & CStr(If(objRight, ""))
                Case "+"
                    If TypeOf objLeft Is String AndAlso TypeOf objRight Is String Then Return CStr(objLeft) & CStr(objRight)
                    Return Whole(ToNumber(objLeft) + ToNumber(objRight))
                Case "-" : Return Whole(ToNumber(objLeft) - ToNumber(objRight))
                Case "*" : Return Whole(ToNumber(objLeft) * ToNumber(objRight))
                Case "/"
                    If ToNumber(objRight) = 0 Then Throw New ScriptException("Division by zero", 11)
                    Return ToNumber(objLeft) / ToNumber(objRight)
                Case "\", "MOD"
                    Dim lngRight As Long = CLng(ToNumber(objRight))
                    If lngRight = 0 Then Throw New ScriptException("Division by zero", 11)
                    Dim lngLeft As Long = CLng(ToNumber(objLeft))
                    Return Whole(If(strOp = "\", lngLeft \ lngRight, lngLeft Mod lngRight))
                Case "AND" : Return If(TypeOf objLeft Is Boolean AndAlso TypeOf objRight Is Boolean, CBool(objLeft) And CBool(objRight), CObj(CLng(ToNumber(objLeft)) And CLng(ToNumber(objRight))))
                Case "OR" : Return If(TypeOf objLeft Is Boolean AndAlso TypeOf objRight Is Boolean, CBool(objLeft) Or CBool(objRight), CObj(CLng(ToNumber(objLeft)) Or CLng(ToNumber(objRight))))
                Case "XOR" : Return CBool(objLeft) Xor CBool(objRight)
                Case "EQV" : Return CBool(objLeft) = CBool(objRight)
                Case "IMP" : Return Not CBool(objLeft) OrElse CBool(objRight)
                Case "NOT" : Return If(TypeOf objLeft Is Boolean, Not CBool(objLeft), CObj(Not CLng(ToNumber(objLeft))))
                Case "IS" : Return objLeft Is objRight
            End Select
            Dim intCmp As Integer
            If IsNumberLike(objLeft) AndAlso IsNumberLike(objRight) Then
                intCmp = ToNumber(objLeft).CompareTo(ToNumber(objRight))
            ElseIf IsNumberLike(objLeft) AndAlso objLeft IsNot Nothing Then
                intCmp = -1
            ElseIf IsNumberLike(objRight) AndAlso objRight IsNot Nothing Then
                intCmp = 1
            Else
                intCmp = String.CompareOrdinal(CStr(If(objLeft, "")), CStr(If(objRight, "")))
            End If
            Select Case strOp
                Case "=" : Return intCmp = 0
                Case "<>" : Return intCmp <> 0
                Case "<" : Return intCmp < 0
                Case ">" : Return intCmp > 0
                Case "<=" : Return intCmp <= 0
                Case Else : Return intCmp >= 0
            End Select
        End Function
#End Region

#Region "Functions"
        ''' <summary>
        ''' CInt rounds to a 32-bit Integer here and overflows only past that range, while
        ''' VBScript's CInt overflows outside -32768 to 32767; Chr uses ChrW, so codes 128 to 255
        ''' give Unicode characters rather than the ANSI code page's; Time returns a string instead
        ''' of a Date subtype.
        ''' </summary>
        Private Shared ReadOnly mdicFunctions As New Dictionary(Of String, Func(Of List(Of Object), Object))(StringComparer.OrdinalIgnoreCase) From {
            {"Abs", Function(a) Whole(Math.Abs(ToNumber(a(0))))}, {"Sqr", Function(a) Math.Sqrt(ToNumber(a(0)))},
            {"Int", Function(a) Whole(Math.Floor(ToNumber(a(0))))}, {"Fix", Function(a) Whole(Math.Truncate(ToNumber(a(0))))},
            {"Round", Function(a) Math.Round(ToNumber(a(0)), If(a.Count > 1, CInt(a(1)), 0), MidpointRounding.ToEven)},
            {"Exp", Function(a) Math.Exp(ToNumber(a(0)))}, {"Log", Function(a) Math.Log(ToNumber(a(0)))},
            {"Sin", Function(a) Math.Sin(ToNumber(a(0)))}, {"Cos", Function(a) Math.Cos(ToNumber(a(0)))},
            {"Tan", Function(a) Math.Tan(ToNumber(a(0)))}, {"Atn", Function(a) Math.Atan(ToNumber(a(0)))},
            {"Sgn", Function(a) Math.Sign(ToNumber(a(0)))},
            {"CInt", Function(a) CInt(Math.Round(ToNumber(a(0)), MidpointRounding.ToEven))}, {"CLng", Function(a) CLng(Math.Round(ToNumber(a(0)), MidpointRounding.ToEven))},
            {"CDbl", Function(a) ToNumber(a(0))}, {"CSng", Function(a) CSng(ToNumber(a(0)))}, {"CStr", Function(a) CStr(If(a(0), ""))},
            {"CBool", Function(a) CBool(a(0))}, {"CDate", Function(a) CDate(a(0))},
            {"Len", Function(a) CStr(If(a(0), "")).Length}, {"Left", Function(a) Strings.Left(CStr(If(a(0), "")), CInt(a(1)))},
            {"Right", Function(a) Strings.Right(CStr(If(a(0), "")), CInt(a(1)))},
            {"Mid", Function(a) If(a.Count > 2, Strings.Mid(CStr(If(a(0), "")), CInt(a(1)), CInt(a(2))), Strings.Mid(CStr(If(a(0), "")), CInt(a(1))))},
            {"UCase", Function(a) CStr(If(a(0), "")).ToUpper}, {"LCase", Function(a) CStr(If(a(0), "")).ToLower},
            {"Trim", Function(a) CStr(If(a(0), "")).Trim(" "c)}, {"LTrim", Function(a) CStr(If(a(0), "")).TrimStart(" "c)},
            {"RTrim", Function(a) CStr(If(a(0), "")).TrimEnd(" "c)},
            {"InStr", Function(a) If(a.Count > 2, Strings.InStr(CInt(a(0)), CStr(a(1)), CStr(a(2))), Strings.InStr(CStr(a(0)), CStr(a(1))))},
            {"Replace", Function(a) Strings.Replace(CStr(If(a(0), "")), CStr(a(1)), CStr(a(2)))},
            {"Space", Function(a) New String(" "c, CInt(a(0)))}, {"StrReverse", Function(a) StrReverse(CStr(If(a(0), "")))},
            {"Chr", Function(a) ChrW(CInt(a(0))).ToString}, {"Asc", Function(a) AscW(CStr(a(0)))}, {"Hex", Function(a) Hex(CLng(ToNumber(a(0))))},
            {"IsNumeric", Function(a) a(0) IsNot Nothing AndAlso IsNumeric(a(0))}, {"IsEmpty", Function(a) a(0) Is Nothing},
            {"Now", Function(a) DateTime.Now}, {"Date", Function(a) DateTime.Today}, {"Time", Function(a) DateTime.Now.ToLongTimeString},
            {"Year", Function(a) CDate(a(0)).Year}, {"Month", Function(a) CDate(a(0)).Month}, {"Day", Function(a) CDate(a(0)).Day},
            {"MsgBox", Function(a) 1}}

        Private Shared Function IsFunction(ByVal strName As String) As Boolean
            Return mdicFunctions.ContainsKey(strName)
        End Function

        Private Shared Function CallFunction(ByVal strName As String, ByVal lstArgs As List(Of Object)) As Object
            Dim fn As Func(Of List(Of Object), Object) = Nothing
            If Not mdicFunctions.TryGetValue(strName, fn) Then Throw New ScriptException("Type mismatch: '" & strName & "'", 13)
            Try
                Return fn(lstArgs)
            Catch ex As ScriptException
                Throw
            Catch ex As ArgumentOutOfRangeException When lstArgs.Count = 0
                Throw New ScriptException("Wrong number of arguments or invalid property assignment: '" & strName & "'", 450)
            Catch ex As Exception
                Throw New ScriptException("Invalid procedure call or argument: '" & strName & "'", 5)
            End Try
        End Function
#End Region
    End Class

    ''' <summary>A script error: its VBScript number and description.</summary>
    Public Class ScriptException
        Inherits Exception
        ''' <summary>
        ''' Errors surface as this exception with the VBScript error number, whereas the real
        ''' control, reached through COM interop, raises a COMException.
        ''' </summary>
        Public ReadOnly Property Number As Integer

        Public Sub New(ByVal strDescription As String, Optional ByVal intNumber As Integer = 1002)
            MyBase.New(strDescription)
            Number = intNumber
        End Sub
    End Class

    Friend Class ScriptSyntax
        Inherits ScriptException
        Public Sub New(ByVal strDescription As String)
            MyBase.New(strDescription, 1025)
        End Sub
    End Class
End Namespace
