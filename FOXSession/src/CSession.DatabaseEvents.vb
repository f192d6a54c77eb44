' Declares the session class's public events and binds each one to the ISession member of the same
' name. Because of that binding, a handler attached through an ISession reference and one attached
' directly to the class object join one shared handler list. The events cover project saving,
' record pointer and record value changes, wait-message notices, start and end of data, and
' database open and close. Each delegate type fixes its event's arguments and must match the
' interface member exactly, or the Implements clause will not compile.
#Region "Imports"

Imports FOXTices
Imports FOXDB
Imports FOXControl
Imports FOXExecutionContext
Imports FOXApp
Imports FOXTargetTech
Imports FOXEnum
Imports FOXEnum.BuildCodeFile
Imports FOXLayout
Imports FOXClientLicense
Imports FOXSendInput
Imports FOXProject
Imports FOXLanguage
Imports FOXTech
Imports FOXTokens
Imports FOXReport
Imports FOXConstants
Imports FOXWin32API
Imports FOXWin32
Imports FOXAppEngine
Imports FOXHubAlerts
Imports FOXSession.CSession
Imports FOXCommunicator

#End Region  'Imports

Partial Public Class CSession
    Implements IDisposable
    Implements IControlCore
    Implements ISession

#Region "Events"

#Region "Before Save Project Event"

    ''' <summary>
    ''' Saving has separate before and after events, so a handler that cares about both points must
    ''' subscribe to each; a RaiseEvent on an event with no subscribers does nothing.
    ''' </summary>
    Public Event BeforeSaveProject As BeforeSaveProjectEventHandler Implements ISession.BeforeSaveProject

#End Region 'Before Save Project Event

#Region "After Save Project Event"

    Public Event AfterSaveProject As AfterSaveProjectEventHandler Implements ISession.AfterSaveProject

#End Region 'After Save Project Event

#Region "Process Variable Requested event"

    ''' <summary>
    ''' Every event here is multicast: attached handlers run in the order they were added, and an
    ''' exception thrown by one skips the rest and reaches the code that raised the event.
    ''' </summary>
    Public Event ProcessVariableRequested As ProcessVariableRequestedEventHandler Implements ISession.ProcessVariableRequested

#End Region 'Process Variable Requested Event

#Region "ProcessLogTemplateRequestEvent event"

    Public Event ProcessLogTemplateRequestEvent As ProcessLogTemplateRequestEventEventHandler Implements ISession.ProcessLogTemplateRequestEvent

#End Region 'ProcessLogTemplateRequestEvent event

#Region "Current or startup task changed event"

    Public Event CurrentOrStartupTaskChanged As CurrentOrStartupTaskChangedEventHandler Implements ISession.CurrentOrStartupTaskChanged

#End Region 'Current or startup task changed event

#Region "ExplodeFormLayoutEngines event"

    Public Event ExplodeFormLayoutEnginesEvent As ExplodeFormLayoutEnginesEventEventHandler Implements ISession.ExplodeFormLayoutEnginesEvent

#End Region 'ExplodeFormLayoutEngines event

#Region "UserExperienceLevelChanged event"

    Public Event UserExperienceLevelChanged_Event As UserExperienceLevelChanged_EventEventHandler Implements ISession.UserExperienceLevelChanged_Event

#End Region 'UserExperienceLevelChanged event

#Region "Request reset Foxtrot event"

    Public Event RequestResetFoxtrot As RequestResetFoxtrotEventHandler Implements ISession.RequestResetFoxtrot

#End Region 'Request reset Foxtrot event

#Region "RecPtr events"

#Region "RecPtr will change event"

    ''' <summary>
    ''' Nothing in these declarations ties the will-change event to the completed one, so any
    ''' pairing depends only on the order in which the two are raised.
    ''' </summary>
    Public Event RecPtrWillChange As RecPtrWillChangeEventHandler Implements ISession.RecPtrWillChange

#End Region 'RecPtr will change event

#Region "RecPtr changed event"

    Public Event RecPtrChangeCompleted As RecPtrChangeCompletedEventHandler Implements ISession.RecPtrChangeCompleted

#End Region 'RecPtr changed event

#End Region 'RecPtr events

#Region "Wait message open events"

#Region "Wait message load event"

    ''' <summary>
    ''' The four wait-message events are independent members, so a subscriber sees only the notices
    ''' it attached to, for example progress without close.
    ''' </summary>
    Public Event WaitMsgLoad As WaitMsgLoadEventHandler Implements ISession.WaitMsgLoad

#End Region 'Wait message load event

#Region "Wait message rec processed event"

    Public Event WaitMsgRecProcessed As WaitMsgRecProcessedEventHandler Implements ISession.WaitMsgRecProcessed

#End Region 'Wait message rec processed event

#Region "Wait message progress event"

    Public Event WaitMsgProgress As WaitMsgProgressEventHandler Implements ISession.WaitMsgProgress

#End Region 'Wait message progress event

#Region "Wait message close event"

    Public Event WaitMsgClose As WaitMsgCloseEventHandler Implements ISession.WaitMsgClose

#End Region 'Wait message close event

#End Region 'Wait message open events

#Region "FT Query event"

    Public Event FTQuery As FTQueryEventHandler Implements ISession.FTQuery

#End Region 'FT Query event

#Region "Save task before running event"

    Public Event SaveTaskBeforeRunning As SaveTaskBeforeRunningEventHandler Implements ISession.SaveTaskBeforeRunning

#End Region 'Save task before running

#Region "RecVal events"

#Region "RecVal will change event"

    ''' <summary>
    ''' The record value events follow the same split as the record pointer ones, each with its own
    ''' delegate type and no link between the pair.
    ''' </summary>
    Public Event RecValWillChange As RecValWillChangeEventHandler Implements ISession.RecValWillChange

#End Region 'RecVal will change event

#Region "RecVal changed event"

    Public Event RecValChangeCompleted As RecValChangeCompletedEventHandler Implements ISession.RecValChangeCompleted

#End Region 'RecVal changed event

#End Region 'RecVal events

#Region "EOF/BOF events"

    ''' <summary>
    ''' BOF and EOF are distinct events, so a listener can react to one end of the data without the
    ''' other.
    ''' </summary>
    Public Event DatabaseBOF As DatabaseBOFEventHandler Implements ISession.DatabaseBOF
    Public Event DatabaseEOF As DatabaseEOFEventHandler Implements ISession.DatabaseEOF

#End Region 'EOF/BOF events

#Region "Open/close database events"

    ''' <summary>
    ''' Opening has before and after events, but closing is declared only with a before event, so
    ''' listeners get no separate notice once a close has finished.
    ''' </summary>
    Public Event BeforeOpenDatabase As BeforeOpenDatabaseEventHandler Implements ISession.BeforeOpenDatabase
    Public Event AfterOpenDatabase As AfterOpenDatabaseEventHandler Implements ISession.AfterOpenDatabase
    Public Event BeforeCloseDatabase As BeforeCloseDatabaseEventHandler Implements ISession.BeforeCloseDatabase

#End Region 'Open/close database events

#End Region 'Events

End Class
