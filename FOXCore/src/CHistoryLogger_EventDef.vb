' Holds one history event definition: its ID, category, type and the description templates that
' the history logger fills in. The logger looks a definition up by event ID, replaces %1, %2 and
' %3 in EventDescription, Detail1Description and Detail2Description with caller text, and writes
' the results with EventID and EventType into a History row.
Imports FOXEnum
Imports System.Reflection
Imports FOXDiag

Public Class CHistoryLogger_EventDef
    Private mstrDetail1Description As String
    Private mstrDetail2Description As String
    Private mvenmEventCategory As genmHistoryEventCategory
    Private mstrEventDescription As String
    Private mvenmEventID As genmHistoryEventID
    Private mvenmEventType As genmHistoryEventType
    Private mstrParam1 As String
    Private mstrParam2 As String
    Private mstrParam3 As String
    Private mstrParam4 As String
    Private mstrParam5 As String

    ''' <summary>
    ''' Starts every text at an empty string and every enum at zero, so a definition whose fields
    ''' are never set logs blank text and event type 0.
    ''' </summary>
    Public Sub New()
        On Error GoTo ErrorHandler

        mstrDetail1Description = ""
        mstrDetail2Description = ""
        mvenmEventCategory = 0
        mstrEventDescription = ""
        mvenmEventID = 0
        mvenmEventType = 0
        mstrParam1 = ""
        mstrParam2 = ""
        mstrParam3 = ""
        mstrParam4 = ""
        mstrParam5 = ""

        Exit Sub
ErrorHandler:
        MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Template for the EventDetail1 column; LogHistory replaces %1 to %3 with its Detail1
    ''' parameters.
    ''' </summary>
    Public Property Detail1Description As String
        Get
            Return mstrDetail1Description
        End Get
        Set(ByVal value As String)
            mstrDetail1Description = value
        End Set
    End Property

    Public Property Detail2Description As String
        Get
            Return mstrDetail2Description
        End Get
        Set(ByVal value As String)
            mstrDetail2Description = value
        End Set
    End Property
    Public Property EventCategory As genmHistoryEventCategory
        Get
            Return mvenmEventCategory
        End Get
        Set(ByVal value As genmHistoryEventCategory)
            mvenmEventCategory = value
        End Set
    End Property

    Public Property EventDescription As String
        Get
            Return mstrEventDescription
        End Get
        Set(ByVal value As String)
            mstrEventDescription = value
        End Set
    End Property
    Public Property EventID As genmHistoryEventID
        Get
            Return mvenmEventID
        End Get
        Set(ByVal value As genmHistoryEventID)
            mvenmEventID = value
        End Set
    End Property
    ''' <summary>
    ''' Also read by GetEventTypeFromEventID, which returns 0 when no definition exists for the ID.
    ''' </summary>
    Public Property EventType As genmHistoryEventType
        Get
            Return mvenmEventType
        End Get
        Set(ByVal value As genmHistoryEventType)
            mvenmEventType = value
        End Set
    End Property

End Class
