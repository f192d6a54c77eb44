Option Explicit On

''' <summary>
''' Answers the action-property names, token prefixes and separators that the engine asks for
''' with GetConst. A key without a value of its own answers its own name, which is the name of
''' the extended property it stands for.
''' </summary>
Public Class CConstants

    Private Const mstrTOKEN_PREFIX_VARIABLE As String = "[%"
    Private Const mstrTOKEN_PREFIX_FIELD As String = "[!"
    Private Const mstrLIST_SEPARATOR As String = ";"
    Private Const mintMAX_STATIC_VARIABLES_BY_SCRIPT As Integer = 1000
    Private Const mstrTABLE_USERS As String = "Users"
    Private Const mstrFIELD_USERS_PROFILEID As String = "ProfileID"
    Private Const mstrFIELD_USERS_ACCESSCODE As String = "AccessCode"

    ''' <summary>
    ''' The engine casts 70213 and 70214 to this enum for the Open List source path and database
    ''' type, so the keys are numbered from 70001 up.
    ''' </summary>
    Public Enum genm
        ACTION_TEXT_ENTIREPHONEFORMATS = 70001
        ACTION_TEXT_PHONEDEFINDEXES
        ACTION_TEXT_PHONEEXTENSIONS
        ACTION_TEXT_PHONENUMBERS
        ACTION_TEXT_TEXTMESSAGE_GENERALESSAGE
        CLEARFIELD_CLEARTYPE
        CLEARFIELD_ENDRECORD
        CLEARFIELD_FIELD
        CLEARFIELD_STARTRECORD
        CLEARFIELD_TARGETRECORD
        ConPassword
        ConPID
        ConUsersTbl
        const_ActionProperty_DoNotRun
        const_ActionProperty_DuplicateModeEx_NoIntDelay
        const_ActionProperty_ExportPath
        const_ActionProperty_FileName
        const_ActionProperty_IntDelay
        constExtActnProp_GoToRecordMark
        constExtActnProp_GoToRecordNumber
        constExtActnProp_GoToRecordRecord
        constExtActnProp_GoToRecordWithConst
        constExtActnProp_GoToRecordWithOn
        constTokenPrefix_Field
        constTokenPrefix_Variable
        CustomMessage
        DIModeProp
        emPROP_Clipboard_Text
        emPROP_Field_Field
        emPROP_Field_Value
        emPROP_IsNighttimeMode
        emSP_FieldPrefix
        enGsDeleteVariableDeleteType
        enGsDeleteVariableName
        enGsDiagLine
        enGsDiagLineColor
        enGsDiagLineIndentation
        genmCLEAR_TYPE
        genmCLEAR_VARIABLE_NAME
        genmCOM_OBJ
        genmConstActionValue
        genmConstComp
        genmConstSetVariableDestination
        genmConstSetVariableValue
        genmMARKRECORDASPROCESSED
        genmSortListColumn
        genmSortListDataType
        genmSortListHasHeaderRow
        genmSortListListName
        genmSortListOrder
        genmStartProcessFilePathString
        genmVARIABLE_NAME
        LOCK_LOCKTYPE
        LogEntries
        modConst_ActionPropNames_BACKUPSPECIFIEDFILES
        modConst_ActionPropNames_ZIP
        modConst_ActionPropNames_ZIPDUPLICATESMODE
        modConst_ActionPropNames_ZIPFILE
        SEP_CHAR
        SOPFormula_FieldPrefix
        SOPFormula_Formula
        SOPFormula_SaveTo
        SOPFormula_VariablePrefix
        SOURCEFILEPROP
        SOURCEPATH = 70213
        DATABASETYPE = 70214
    End Enum

    Public Enum genmConst
        apVARIABLECLASS_VARIABLECREATEEDIT = 71001
        apVARIABLEINITIALVALUE_VARIABLECREATEEDIT
        apVARIABLEOVERWRITE_VARIABLECREATEEDIT
        apVARIABLEVALUE_VARIABLECREATEEDIT
        c_FieldName
        c_MaxNumberOfAllowedStaticVariablesByScript
        c_VariableName
    End Enum

    Public Enum genmConstant
        propREPORTTYPE = 72001
        propSOUNDTOPLAY
        propWAITFORSOUNDFINISHTOPLAY
    End Enum

    ''' <summary>
    ''' Takes a key of genm, genmConst, genmConstant or one of FOXEnum's *Const enums
    ''' (genmActionDefPropertyConst, genmTokenFunctionConst) and answers its value: a token prefix,
    ''' a separator, a number, a table or column name, or else the key's own name.
    ''' </summary>
    Public Function GetConst(ByVal venmKey As [Enum]) As Object
        Dim strName As String = venmKey.ToString()

        Select Case strName
            Case "VariablePrefix", "constTokenPrefix_Variable", "SOPFormula_VariablePrefix", "c_VariableName", "genmConstComp"
                Return mstrTOKEN_PREFIX_VARIABLE
            Case "DatabasePrefix", "constTokenPrefix_Field", "SOPFormula_FieldPrefix", "emSP_FieldPrefix", "c_FieldName"
                Return mstrTOKEN_PREFIX_FIELD
            Case "Semicolon", "SEP_CHAR"
                Return mstrLIST_SEPARATOR
            Case "c_MaxNumberOfAllowedStaticVariablesByScript"
                Return mintMAX_STATIC_VARIABLES_BY_SCRIPT
            Case "ConUsersTbl"
                Return mstrTABLE_USERS
            Case "ConPID"
                Return mstrFIELD_USERS_PROFILEID
            Case "ConPassword"
                Return mstrFIELD_USERS_ACCESSCODE
            Case Else
                Return strName
        End Select
    End Function

End Class
