Option Explicit On
Option Strict On

''' <summary>
''' Report code writes FOXEnum.CommandType for an action's type. The enum sits in a module so
''' that a file importing both System.Data and FOXEnum still reads a bare CommandType as
''' System.Data.CommandType. Numbers share the action-type space of genmAction: a comment and a
''' loop start are genmAction.ceActionComment (101) and genmAction.actLoop (102).
''' </summary>
Public Module modCommandType
    Public Enum CommandType
        cmdComment_NoOperation = 1
        cmdEndTask = 2
        cmdRunApplication = 3
        cmdComment = genmAction.ceActionComment
        cmdRemark = genmAction.ceActionComment
        cmdStartLoop = genmAction.actLoop
    End Enum
End Module

''' <summary>
''' Trace arguments that licence code passes to the diagnostic trace: an indent level and colours.
''' </summary>
Public Module modTrace
    Public Const GEN_TRACE_NONE As Integer = 0
    Public Const GEN_TRACE_COLOR_UNSPECIFIED As genmTraceLineColor = genmTraceLineColor.None
    Public Const GEN_TRACE_LINE_COLOR_RED As genmTraceLineColor = genmTraceLineColor.Red
End Module
