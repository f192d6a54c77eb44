' Holds one named, typed value together with its description, notes, culture and project link, and
' converts anything assigned to it into the .NET type that its data type calls for. SetValue is
' the single path that writes the value: it normalises the input, records the data type and, when
' asked, raises the Dirty object's flag if the stored value changed. Value, ValueProperty and
' IsDifferentValue read or compare the stored value by its runtime type. The number and date paths
' temporarily switch the thread culture to the one LanguageEngine gives for Culture, then restore
' it before returning. GetObjectData and the protected constructor write and read nine named
' entries; Diag, Dirty, Publish and LanguageEngine are not among them and must be set again after
' deserialization.
Imports FOXDiag.modDiag
Imports System.Runtime.Serialization

<Serializable()>
Public Class CVariable
    Implements ISerializable

#Region "Members"
    ''' <summary>
    ''' Keys under which GetObjectData stores each field and the serialization constructor looks it
    ''' up; changing a key means entries written under the old key are no longer matched, and the
    ''' field keeps its default.
    ''' </summary>
    Const mstr_mstrVariableName As String = "RPA_mstrVariableName"
    Const mstr_mstrDescription As String = "RPA_mstrDescription"
    Const mstr_mstrNotes As String = "RPA_mstrNotes"
    Const mstr_mvenmVariableDataType As String = "RPA_mvenmVariableDataType"
    Const mstr_mobjVariableValue As String = "RPA_mobjVariableValue"
    Const mstr_mblnInstantSave As String = "RPA_mblnInstantSave"
    Const mstr_mvenmCulture As String = "RPA_mvenmCulture"
    Const mstr_LinkedToProject As String = "RPA_LinkedToProject"
    Const mstr_LinkedProject As String = "RPA_LinkedProject"

    ''' <summary>
    ''' Optional tracer; every error handler checks it for Nothing and IsTraceOn before adding a
    ''' trace entry, so leaving it unset only drops the trace, not the MyPrintErr output.
    ''' </summary>
    Private mobjDiag As FOXDiag.CDiag
    ''' <summary>
    ''' Receives Dirty = True from SetValue when a change is detected; nothing in this class ever
    ''' sets it back to False.
    ''' </summary>
    Private mobjDirty As CDirty
    Private mobjPublish As CPublish

    Private mstrVariableName As String
    Private mstrDescription As String
    Private mstrNotes As String
    Private mvenmVariableDataType As FOXEnum.genmVariableDataType
    ''' <summary>
    ''' Holds a Boolean, String, Int16, Int32, Double, DateTime, Single or Byte once SetValue or
    ''' ClearVariable has run; the readers switch on its runtime type name, not on
    ''' mvenmVariableDataType.
    ''' </summary>
    Private mobjVariableValue As Object

    ''' <summary>
    ''' With NotSet, or with no LanguageEngine, every conversion runs under whatever culture the
    ''' thread already has.
    ''' </summary>
    Private mvenmCulture As FOXEnum.genmLanguage
    ''' <summary>
    ''' Supplies LanguageDefs(mvenmCulture).CultureCode, from which the number and date paths build
    ''' the temporary thread culture; it is not serialized, so a deserialized variable uses the
    ''' thread culture until this is set.
    ''' </summary>
    Private mobjLanguage As FOXLanguage.CLanguage

    ''' <summary>
    ''' Carried only through Copy and serialization; no logic in this class reads it.
    ''' </summary>
    Private mblnInstantSave As Boolean

    ''' <summary>
    ''' Initialised here so that both constructors start with False and an empty string when the
    ''' serialized data lacks these entries.
    ''' </summary>
    Private mblnLinkedToProject As Boolean = False
    Private mstrLinkedProject As String = String.Empty
#End Region

#Region "Properties"
    ''' <summary>
    ''' Changing it takes effect on the next conversion and does not reconvert the value already
    ''' stored.
    ''' </summary>
    Public Property Culture As FOXEnum.genmLanguage
        Get
            Return mvenmCulture
        End Get
        Set(venmNewLanguage As FOXEnum.genmLanguage)
            mvenmCulture = venmNewLanguage
        End Set
    End Property

    ''' <summary>
    ''' Setting this alone does not convert the stored value; the next SetValue without an explicit
    ''' type converts to it, and SetValue with an explicit type overwrites it.
    ''' </summary>
    Public Property DataType As FOXEnum.genmVariableDataType
        Get
            Return mvenmVariableDataType
        End Get
        Set(venmNewDataTypeOfVariable As FOXEnum.genmVariableDataType)
            mvenmVariableDataType = venmNewDataTypeOfVariable
        End Set
    End Property


    Public Property Description As String
        Get
            Return mstrDescription
        End Get
        Set(strNewDescriptionOfVariable As String)
            mstrDescription = strNewDescriptionOfVariable
        End Set
    End Property

    Public Property Diag As FOXDiag.CDiag
        Get
            Return mobjDiag
        End Get
        Set(objDiag As FOXDiag.CDiag)
            mobjDiag = objDiag
        End Set
    End Property

    Public Property Dirty As CDirty
        Get
            Return mobjDirty
        End Get
        Set(objDirtyObj As CDirty)
            mobjDirty = objDirtyObj
        End Set
    End Property

    Public Property InstantSave As Boolean
        Get
            Return mblnInstantSave
        End Get
        Set(blnInstantSaveOfVariable As Boolean)
            mblnInstantSave = blnInstantSaveOfVariable
        End Set
    End Property

    Public Property LanguageEngine As FOXLanguage.CLanguage
        Get
            Return mobjLanguage
        End Get
        Set(objLanguage As FOXLanguage.CLanguage)
            mobjLanguage = objLanguage
        End Set
    End Property

    Public Property LinkedToProject As Boolean
        Get
            Return mblnLinkedToProject
        End Get
        Set(blnLinkToProject As Boolean)
            mblnLinkedToProject = blnLinkToProject
        End Set
    End Property

    Public Property LinkedProject As String
        Get
            Return mstrLinkedProject
        End Get
        Set(strLinkedProject As String)
            mstrLinkedProject = strLinkedProject
        End Set
    End Property

    Public Property Name As String
        Get
            Return mstrVariableName
        End Get
        Set(strNewNameOfVariable As String)
            mstrVariableName = strNewNameOfVariable
        End Set
    End Property

    Public Property Notes As String
        Get
            Return mstrNotes
        End Get
        Set(strNewNotesaboutVariable As String)
            mstrNotes = strNewNotesaboutVariable
        End Set
    End Property

    Public Property Publish As CPublish
        Get
            Return mobjPublish
        End Get
        Set(objNewPublish As CPublish)
            mobjPublish = objNewPublish
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored value as its own runtime type; any type outside the eight handled ones
    ''' comes back as its ToString text. Errors are traced, printed and resumed at the next
    ''' statement.
    ''' </summary>
    Public ReadOnly Property ValueProperty() As Object
        Get
            On Error GoTo Err_

            Select Case mobjVariableValue.GetType().FullName
                Case "System.Boolean"
                    Return CBool(mobjVariableValue)
                Case "System.String"
                    Return mobjVariableValue.ToString()
                Case "System.Int16"
                    Return CShort(mobjVariableValue)
                Case "System.Int32"
                    Return CInt(mobjVariableValue)
                Case "System.Double"
                    Return CDbl(mobjVariableValue)
                Case "System.DateTime"
                    Return CDate(mobjVariableValue)
                Case "System.Single"
                    Return CSng(mobjVariableValue)
                Case "System.Byte"
                    Return CByte(mobjVariableValue)
                Case Else
                    Return mobjVariableValue.ToString()
            End Select

            Exit Property

Err_:
            Select Case Err.Number
                Case Else
                    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            End Select

            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)

            Resume Next
        End Get
    End Property

    ''' <summary>
    ''' Gives the value ClearVariable would store for the current runtime type without changing
    ''' anything; DateTime yields the current time, and any unlisted type yields an empty string.
    ''' Unlike the other readers it has no error handler, so any exception reaches the caller.
    ''' </summary>
    Public ReadOnly Property ValueCleared() As Object
        Get
            Select Case mobjVariableValue.GetType().FullName
                Case "System.Boolean"
                    Return False
                Case "System.String"
                    Return ""
                Case "System.Int16"
                    Return CShort(0)
                Case "System.Int32"
                    Return 0
                Case "System.Double"
                    Return 0.0
                Case "System.DateTime"
                    Return Now()
                Case "System.Single"
                    Return 0.0F
                Case "System.Byte"
                    Return CByte(0)
                Case Else
                    Return ""
            End Select
        End Get
    End Property
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Rebuilds the instance from the named entries; unknown names are ignored, and missing ones
    ''' leave the field at its default. The value goes through SetValue using mvenmVariableDataType
    ''' as read so far, so it relies on the data-type entry being met first, the order GetObjectData
    ''' adds them. mobjLanguage is Nothing here, so no culture switch happens.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        If (info Is Nothing) Then
            Throw New ArgumentNullException("info")
        End If

        Dim objInfoEnum As SerializationInfoEnumerator = info.GetEnumerator()

        Do While (objInfoEnum.MoveNext())
            Select Case objInfoEnum.Name
                Case mstr_mstrVariableName
                    mstrVariableName = info.GetString(mstr_mstrVariableName)
                Case mstr_mstrDescription
                    mstrDescription = info.GetString(mstr_mstrDescription)
                Case mstr_mstrNotes
                    mstrNotes = info.GetString(mstr_mstrNotes)
                Case mstr_mvenmVariableDataType
                    mvenmVariableDataType = info.GetValue(mstr_mvenmVariableDataType, GetType(FOXEnum.genmVariableDataType))
                Case mstr_mobjVariableValue
                    ' Passing False keeps the dirty comparison away from the old value, which is
                    ' still Nothing at this point.
                    SetValue(info.GetValue(mstr_mobjVariableValue, GetType(Object)), False)
                Case mstr_mblnInstantSave
                    mblnInstantSave = info.GetBoolean(mstr_mblnInstantSave)
                Case mstr_mvenmCulture
                    mvenmCulture = info.GetValue(mstr_mvenmCulture, GetType(FOXEnum.genmLanguage))
                Case mstr_LinkedToProject
                    mblnLinkedToProject = info.GetBoolean(mstr_LinkedToProject)
                Case mstr_LinkedProject
                    mstrLinkedProject = info.GetString(mstr_LinkedProject)
            End Select
        Loop
    End Sub

    ''' <summary>
    ''' Builds an empty Text variable: the placeholder has runtime type System.Object, so
    ''' ClearVariable takes its Case Else branch and replaces it with "", leaving a String that
    ''' matches the Text data type.
    ''' </summary>
    Public Sub New()
        On Error GoTo Err_

        ' Gives ClearVariable a non-null value to call GetType on; without it the first Select
        ' would fail on Nothing.
        mobjVariableValue = New Object()
        mvenmVariableDataType = FOXEnum.genmVariableDataType.gintVTypeText
        mstrVariableName = ""
        mstrDescription = ""
        mstrNotes = ""
        mvenmCulture = FOXEnum.genmLanguage.NotSet

        ClearVariable()

        Exit Sub
Err_:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)

        Resume Next
    End Sub
#End Region
    
#Region "Methods/Sub/Functions"
    ''' <summary>
    ''' Writes all nine entries, data type before value, so the serialization constructor can
    ''' convert the value to the right type as it reads it.
    ''' </summary>
    Public Sub GetObjectData(info As SerializationInfo, context As StreamingContext) Implements ISerializable.GetObjectData
        If (info Is Nothing) Then
            Throw New ArgumentNullException("info")
        End If

        info.AddValue(mstr_mstrVariableName, mstrVariableName, GetType(String))
        info.AddValue(mstr_mstrDescription, mstrDescription, GetType(String))
        info.AddValue(mstr_mstrNotes, mstrNotes, GetType(String))
        info.AddValue(mstr_mvenmVariableDataType, mvenmVariableDataType, GetType(FOXEnum.genmVariableDataType))
        info.AddValue(mstr_mobjVariableValue, mobjVariableValue, GetType(Object))
        info.AddValue(mstr_mblnInstantSave, mblnInstantSave, GetType(Boolean))
        info.AddValue(mstr_mvenmCulture, mvenmCulture, GetType(FOXEnum.genmLanguage))
        info.AddValue(mstr_LinkedToProject, mblnLinkedToProject, GetType(Boolean))
        info.AddValue(mstr_LinkedProject, mstrLinkedProject, GetType(String))
    End Sub

    ''' <summary>
    ''' Resets the value to the zero of its current runtime type, keeping that type, and leaves
    ''' mvenmVariableDataType and the Dirty flag untouched. Example: an Int32 42 becomes Int32 0, a
    ''' DateTime becomes the current time, and an unlisted type becomes an empty String.
    ''' </summary>
    Public Sub ClearVariable()
        On Error GoTo Err_

        Select Case mobjVariableValue.GetType().FullName
            Case "System.Boolean"
                mobjVariableValue = False
            Case "System.String"
                mobjVariableValue = ""
            Case "System.Int16"
                mobjVariableValue = CShort(0)
            Case "System.Int32"
                mobjVariableValue = 0
            Case "System.Double"
                mobjVariableValue = 0.0
            Case "System.DateTime"
                mobjVariableValue = Now()
            Case "System.Single"
                mobjVariableValue = 0.0F
            Case "System.Byte"
                mobjVariableValue = CByte(0)
            Case Else
                mobjVariableValue = ""
        End Select

        Exit Sub
Err_:
        Select Case Err.Number
            Case Else
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Select

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)

        Resume Next
    End Sub

    ''' <summary>
    ''' Returns False only when the source is Nothing. Because the handler resumes at the next
    ''' statement, a step that raises an error is traced and printed, the copy continues, and the
    ''' function still ends with True.
    ''' </summary>
    Public Function Copy(objSourceVariable As CVariable) As Boolean
        On Error GoTo Err_

        Copy = False

        If objSourceVariable Is Nothing Then Exit Function

        With objSourceVariable
            ' LanguageEngine, DataType and Culture are taken before SetValue. The source value is
            ' passed in its own runtime type and converted to the same data type, so nothing is
            ' lost to formatting as text, such as the milliseconds of a date.
            Me.LanguageEngine = .LanguageEngine

            Me.Name = .Name
            Me.Description = .Description
            Me.Notes = .Notes
            Me.DataType = .DataType
            Me.Culture = .Culture
            ' Any change found here raises this instance's previous Dirty object, since Dirty is
            ' replaced from the source only on the next line.
            Me.SetValue(.Value(False), True)
            Me.Dirty = .Dirty
            Me.Publish = .Publish
            Me.InstantSave = .InstantSave
            Me.LinkedToProject = .LinkedToProject
            Me.LinkedProject = .LinkedProject
        End With

        Copy = True

        Exit Function
Err_:
        Select Case Err.Number
            Case Else
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Select

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)

        Resume Next
    End Function

    ''' <summary>
    ''' Names the five data types handled below and returns an empty string for any other, such as
    ''' Short, Single or Byte.
    ''' </summary>
    Public Function DataTypeAsString() As String
        Dim strTemp As String = ""

        Select Case DataType
            Case FOXEnum.genmVariableDataType.gintVTypeText
                strTemp = "Text"
            Case FOXEnum.genmVariableDataType.gintVTypeNumber
                strTemp = "Number"
            Case FOXEnum.genmVariableDataType.gintVTypeDecimal
                strTemp = "Decimal"
            Case FOXEnum.genmVariableDataType.gintVTypeDate
                strTemp = "Date"
            Case FOXEnum.genmVariableDataType.gintVTypeBoolean
                strTemp = "Boolean"
        End Select

        On Error Resume Next
        Return strTemp

Err_:
        Select Case Err.Number
            Case Else
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Select

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)

        Resume Next
    End Function

    ''' <summary>
    ''' Reports whether the argument, converted to the stored value's runtime type, differs from the
    ''' stored value. Example: a stored Int32 5 compared with "5" converts it to 5 and returns
    ''' False, while "6" returns True. For Int16, Int32, Double and DateTime the thread culture is
    ''' switched first, so text is read the way this variable's culture writes it; Single and Byte
    ''' use the thread's own culture.
    ''' </summary>
    Public Function IsDifferentValue(objValueToCompare As Object) As Boolean
        Dim objCultureOld As System.Globalization.CultureInfo = Nothing
        On Error GoTo Err_

        IsDifferentValue = False

        ' The culture switch here keys on the runtime type, whereas SetValue and Value key on
        ' mvenmVariableDataType.
        Select Case mobjVariableValue.GetType().FullName
            Case "System.Int16", "System.Int32", "System.Double", "System.DateTime"
                If Not mvenmCulture = FOXEnum.genmLanguage.NotSet Then
                    If Not mobjLanguage Is Nothing Then
                        objCultureOld = System.Threading.Thread.CurrentThread.CurrentCulture
                        ' LanguageDefs is indexed by the Culture value; a CultureCode that
                        ' GetCultureInfo rejects raises an error that is traced and resumed,
                        ' leaving the thread culture unchanged.
                        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.GetCultureInfo(mobjLanguage.LanguageDefs(mvenmCulture).CultureCode)
                    End If
                End If
        End Select

        Dim blnRet As Boolean = False

        Select Case mobjVariableValue.GetType().FullName
            Case "System.Boolean"
                If CBool(mobjVariableValue) <> CBool(objValueToCompare) Then
                    blnRet = True
                End If
            Case "System.String"
                ' CStr(Nothing) gives Nothing, and Visual Basic string comparison treats Nothing
                ' as "", so an empty stored string is not different from Nothing.
                If mobjVariableValue.ToString() <> CStr(objValueToCompare) Then
                    blnRet = True
                End If
            Case "System.Int16"
                If CShort(mobjVariableValue) <> CShort(objValueToCompare) Then
                    blnRet = True
                End If
            Case "System.Int32"
                If CInt(mobjVariableValue) <> CInt(objValueToCompare) Then
                    blnRet = True
                End If
            Case "System.Double"
                If CDbl(mobjVariableValue) <> CDbl(objValueToCompare) Then
                    blnRet = True
                End If
            Case "System.DateTime"
                If CDate(mobjVariableValue) <> CDate(objValueToCompare) Then
                    blnRet = True
                End If
            Case "System.Single"
                If CSng(mobjVariableValue) <> CSng(objValueToCompare) Then
                    blnRet = True
                End If
            Case "System.Byte"
                If CByte(mobjVariableValue) <> CByte(objValueToCompare) Then
                    blnRet = True
                End If
            Case Else
                If mobjVariableValue.ToString <> objValueToCompare.ToString Then
                    blnRet = True
                End If
        End Select

        IsDifferentValue = blnRet

        ' The handler resumes at the next statement, which still leads here, so the saved culture
        ' is restored after a failed conversion too.
        On Error Resume Next
        If Not objCultureOld Is Nothing Then
            System.Threading.Thread.CurrentThread.CurrentCulture = objCultureOld
            objCultureOld = Nothing
        End If

        Exit Function

Err_:
        Select Case Err.Number
            Case Else
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Select

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)

        Resume Next
    End Function

    ''' <summary>
    ''' Converts to the variable's current data type; unlike most handlers in this class, an error
    ''' here also shows a message box.
    ''' </summary>
    Public Sub SetValue(ByVal varValue As Object, Optional blnSetDirtyFlag As Boolean = True)
        On Error GoTo Err_

        SetValue(varValue, mvenmVariableDataType, blnSetDirtyFlag)

        Exit Sub
Err_:
        Select Case Err.Number
            Case Else
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Select

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)

        MsgBox(System.Reflection.MethodBase.GetCurrentMethod.ToString & " -> Error " & CStr(Err.Number) & ": '" & Err.Description & "'", MsgBoxStyle.Exclamation)
        Resume Next
    End Sub

    ''' <summary>
    ''' Converts varValue to venmDataType and stores it under that data type, so passing a different
    ''' type retypes the variable; then, if asked, marks Dirty when the stored value changed.
    ''' Nothing and DBNull become the type's default, and input the type cannot take falls back to
    ''' that default instead of raising. Example: SetValue("12", gintVTypeNumber) on a Text variable
    ''' leaves DataType Number and an Int32 12.
    ''' </summary>
    Public Sub SetValue(varValue As Object, ByVal venmDataType As FOXEnum.genmVariableDataType, Optional blnSetDirtyFlag As Boolean = True)
        Dim varOldValue As Object
        Dim objCultureOld As System.Globalization.CultureInfo = Nothing
        On Error GoTo Err_

        ' Keeps the previous value for the dirty comparison after the Select below has replaced
        ' it.
        varOldValue = mobjVariableValue

        ' Short, Number, Decimal and Date conversions parse under the variable's culture; the
        ' previous thread culture is saved here and restored at the end. Single and Byte are not
        ' in this list and use the thread's current culture.
        Select Case venmDataType
            Case FOXEnum.genmVariableDataType.gintVTypeShort, FOXEnum.genmVariableDataType.gintVTypeNumber, FOXEnum.genmVariableDataType.gintVTypeDecimal, FOXEnum.genmVariableDataType.gintVTypeDate
                If Not mvenmCulture = FOXEnum.genmLanguage.NotSet Then
                    If Not mobjLanguage Is Nothing Then
                        objCultureOld = System.Threading.Thread.CurrentThread.CurrentCulture
                        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.GetCultureInfo(mobjLanguage.LanguageDefs(mvenmCulture).CultureCode)
                    End If
                End If
        End Select

        Select Case venmDataType
            Case FOXEnum.genmVariableDataType.gintVTypeBoolean
                If varValue Is Nothing OrElse varValue.GetType().FullName = "System.DBNull" Then
                    varValue = False
                End If
                ' Numbers map nonzero to True, so "2" or "-1" give True and "0" gives False; other
                ' text is True only for TRUE, YES, ON or .T. after trimming and upper-casing, so "
                ' yes " is True while "no" or "" is False.
                If IsNumeric(varValue) Then
                    If Val(varValue) <> 0 Then varValue = True Else varValue = False
                Else
                    If UCase(Trim(CStr(varValue))) = "TRUE" OrElse UCase(Trim(CStr(varValue))) = "YES" OrElse UCase(Trim(CStr(varValue))) = "ON" OrElse UCase(Trim(CStr(varValue))) = ".T." Then varValue = True Else varValue = False
                End If

                mvenmVariableDataType = FOXEnum.genmVariableDataType.gintVTypeBoolean
                mobjVariableValue = CBool(varValue)
            Case FOXEnum.genmVariableDataType.gintVTypeText
                If varValue Is Nothing OrElse varValue.GetType().FullName = "System.DBNull" Then
                    varValue = ""
                End If

                mvenmVariableDataType = FOXEnum.genmVariableDataType.gintVTypeText
                ' Text is not in the culture list above, so a number or date passed here becomes
                ' text under the thread's current culture.
                mobjVariableValue = CStr(varValue)
            Case FOXEnum.genmVariableDataType.gintVTypeShort
                If varValue Is Nothing OrElse varValue.GetType().FullName = "System.DBNull" Then
                    varValue = CShort(0)
                End If
                ' Text that is not numeric, such as "abc", becomes 0 rather than raising; a number
                ' beyond the Int16 range still makes CShort overflow, which the handler resumes
                ' without a message.
                If Not IsNumeric(varValue) Then varValue = CShort(0)

                mvenmVariableDataType = FOXEnum.genmVariableDataType.gintVTypeShort
                mobjVariableValue = CShort(varValue)
            Case FOXEnum.genmVariableDataType.gintVTypeNumber
                If varValue Is Nothing OrElse varValue.GetType().FullName = "System.DBNull" Then
                    varValue = 0
                End If
                If Not IsNumeric(varValue) Then varValue = 0

                mvenmVariableDataType = FOXEnum.genmVariableDataType.gintVTypeNumber
                ' CInt rounds half to even, so 2.5 is stored as 2 and 3.5 as 4.
                mobjVariableValue = CInt(varValue)
            Case FOXEnum.genmVariableDataType.gintVTypeDecimal
                If varValue Is Nothing OrElse varValue.GetType().FullName = "System.DBNull" Then
                    varValue = 0.0
                End If
                If Not IsNumeric(varValue) Then varValue = 0.0

                mvenmVariableDataType = FOXEnum.genmVariableDataType.gintVTypeDecimal
                ' Decimal is held as a Double, not as a .NET Decimal.
                mobjVariableValue = CDbl(varValue)
            Case FOXEnum.genmVariableDataType.gintVTypeDate
                If varValue Is Nothing OrElse varValue.GetType().FullName = "System.DBNull" Then
                    varValue = Now()
                End If
                ' A DateTime input is checked only through its ToString text; CDate then keeps the
                ' original DateTime, milliseconds included. Text that IsValidDate rejects is
                ' replaced by the current time.
                If Not IsValidDate(varValue.ToString()) Then varValue = Now()

                mvenmVariableDataType = FOXEnum.genmVariableDataType.gintVTypeDate
                mobjVariableValue = CDate(varValue)
            Case FOXEnum.genmVariableDataType.gintVTypeSingle
                If varValue Is Nothing OrElse varValue.GetType().FullName = "System.DBNull" Then
                    varValue = 0.0F
                End If
                If Not IsNumeric(varValue) Then varValue = 0.0F

                mvenmVariableDataType = FOXEnum.genmVariableDataType.gintVTypeSingle
                mobjVariableValue = CSng(varValue)
            Case FOXEnum.genmVariableDataType.gintVTypeByte
                If varValue Is Nothing OrElse varValue.GetType().FullName = "System.DBNull" Then
                    varValue = CByte(0)
                End If
                ' Example: 255.4 rounds to 255 and is kept, while 255.5 rounds half to even to 256
                ' and -0.6 rounds to -1, so both fall back to 0.
                If Not IsNumeric(varValue) Then varValue = CByte(0)
                ' A number that CByte would round outside 0 to 255 falls back to zero too.
                If TypeOf varValue IsNot Boolean AndAlso (Math.Round(CDbl(varValue)) < 0 OrElse Math.Round(CDbl(varValue)) > 255) Then varValue = CByte(0)

                mvenmVariableDataType = FOXEnum.genmVariableDataType.gintVTypeByte
                mobjVariableValue = CByte(varValue)
            ' Any data type not listed, including a value outside the enumeration, is stored as
            ' Text.
            Case Else
                If varValue Is Nothing OrElse varValue.GetType().FullName = "System.DBNull" Then
                    varValue = ""
                End If

                mvenmVariableDataType = FOXEnum.genmVariableDataType.gintVTypeText
                mobjVariableValue = CStr(varValue)
        End Select

        ' The flag is only ever raised: a change sets Dirty.Dirty to True, and an unchanged value
        ' leaves it as it was. A change of runtime type counts as a change even when the values
        ' look alike, so setting a Text "5" to Number 5 turns a String into an Int32 and marks it
        ' dirty.
        If blnSetDirtyFlag Then
            Dim blnIsDirty As Boolean = False
            If varOldValue.GetType().FullName <> mobjVariableValue.GetType().FullName Then
                blnIsDirty = True
            Else
                Select Case mobjVariableValue.GetType().FullName
                    Case "System.Boolean"
                        If CBool(mobjVariableValue) <> CBool(varOldValue) Then
                            blnIsDirty = True
                        End If
                    Case "System.String"
                        If mobjVariableValue.ToString() <> varOldValue.ToString() Then
                            blnIsDirty = True
                        End If
                    Case "System.Int16"
                        If CShort(mobjVariableValue) <> CShort(varOldValue) Then
                            blnIsDirty = True
                        End If
                    Case "System.Int32"
                        If CInt(mobjVariableValue) <> CInt(varOldValue) Then
                            blnIsDirty = True
                        End If
                    Case "System.Double"
                        If CDbl(mobjVariableValue) <> CDbl(varOldValue) Then
                            blnIsDirty = True
                        End If
                    Case "System.DateTime"
                        If CDate(mobjVariableValue) <> CDate(varOldValue) Then
                            blnIsDirty = True
                        End If
                    Case "System.Single"
                        If CSng(mobjVariableValue) <> CSng(varOldValue) Then
                            blnIsDirty = True
                        End If
                    Case "System.Byte"
                        If CByte(mobjVariableValue) <> CByte(varOldValue) Then
                            blnIsDirty = True
                        End If
                    Case Else
                        If mobjVariableValue.ToString <> varOldValue.ToString() Then
                            blnIsDirty = True
                        End If
                End Select
            End If

            If blnIsDirty Then
                If Not mobjDirty Is Nothing Then
                    mobjDirty.Dirty = True
                End If
            End If
        End If

        ' The handler's Resume Next also ends up here after a failed step, so the thread culture
        ' is restored in that case too, with any further error ignored.
        On Error Resume Next
        varOldValue = Nothing

        If Not objCultureOld Is Nothing Then
            System.Threading.Thread.CurrentThread.CurrentCulture = objCultureOld
            objCultureOld = Nothing
        End If

        Exit Sub
Err_:
        Select Case Err.Number
            Case Else
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Select

        ' Error 6 is overflow from a conversion; it is traced but resumed at the next statement
        ' without printing or a message box.
        If Err.Number = 6 Then
            Resume Next
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)

        MsgBox(System.Reflection.MethodBase.GetCurrentMethod.ToString & " -> Error " & CStr(Err.Number) & ": '" & Err.Description & "'", MsgBoxStyle.Exclamation, "Warning")
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns the native value, or its text when blnAsString is True, formatted under the
    ''' variable's culture for Short, Number, Decimal and Date. A date whose hour, minute and second
    ''' are all zero gives only the short date text, and any other date gives the full ToString
    ''' form; milliseconds are not checked, so midnight plus a fraction of a second also shows as
    ''' the short date.
    ''' </summary>
    Public Function Value(Optional blnAsString As Boolean = False) As Object
        Dim objCultureOld As System.Globalization.CultureInfo = Nothing
        On Error GoTo Err_

        Value = Nothing

        Select Case mvenmVariableDataType
            Case FOXEnum.genmVariableDataType.gintVTypeShort, FOXEnum.genmVariableDataType.gintVTypeNumber, FOXEnum.genmVariableDataType.gintVTypeDecimal, FOXEnum.genmVariableDataType.gintVTypeDate
                If Not mvenmCulture = FOXEnum.genmLanguage.NotSet Then
                    If Not mobjLanguage Is Nothing Then
                        objCultureOld = System.Threading.Thread.CurrentThread.CurrentCulture
                        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.GetCultureInfo(mobjLanguage.LanguageDefs(mvenmCulture).CultureCode)
                    End If
                End If
        End Select

        ' The culture switch above stays in force across ValueProperty and the string formatting
        ' below, so both see the variable's culture.
        Value = ValueProperty()

        If blnAsString Then
            If mvenmVariableDataType = FOXEnum.genmVariableDataType.gintVTypeDate Then
                Dim datValue As Date = CDate(ValueProperty())
                If datValue.Hour = 0 AndAlso datValue.Minute = 0 AndAlso datValue.Second = 0 Then
                    Value = datValue.ToShortDateString()
                Else
                    Value = datValue.ToString()
                End If
            Else
                Value = ValueProperty().ToString()
            End If
        End If

        On Error Resume Next
        If Not objCultureOld Is Nothing Then
            System.Threading.Thread.CurrentThread.CurrentCulture = objCultureOld
            objCultureOld = Nothing
        End If

        Exit Function

Err_:
        Select Case Err.Number
            Case Else
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Select

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)

        Resume Next
    End Function

    ''' <summary>
    ''' Tells whether the trimmed text parses as a date under the variable's culture; "" or "abc"
    ''' gives False. It saves and restores the thread culture itself, so when SetValue has already
    ''' switched it, the saved culture is the switched one and SetValue still restores the original
    ''' afterwards.
    ''' </summary>
    Private Function IsValidDate(ByVal strDate As String) As Boolean
        Dim datTemp As Date
        Dim objCultureOld As System.Globalization.CultureInfo = Nothing
        On Error GoTo Err_

        IsValidDate = False

        If Not mvenmCulture = FOXEnum.genmLanguage.NotSet Then
            If Not mobjLanguage Is Nothing Then
                objCultureOld = System.Threading.Thread.CurrentThread.CurrentCulture
                System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.GetCultureInfo(mobjLanguage.LanguageDefs(mvenmCulture).CultureCode)
            End If
        End If

        ' Date.TryParse reads the current thread culture, which is why the switch above must come
        ' first.
        If Date.TryParse(strDate.Trim(), datTemp) = True Then
            IsValidDate = True
        End If

        On Error Resume Next
        If Not objCultureOld Is Nothing Then
            System.Threading.Thread.CurrentThread.CurrentCulture = objCultureOld
            objCultureOld = Nothing
        End If

        Exit Function
Err_:
        Select Case Err.Number
            Case Else
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Select

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)

        Resume Next
    End Function
#End Region

End Class
