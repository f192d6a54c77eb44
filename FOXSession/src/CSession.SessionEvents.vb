' Declares the public events that CSession exposes through its ISession interface. Each event is
' tied to an interface member by an Implements clause, so code that holds only an ISession
' reference can subscribe to the same notifications as code that holds the CSession itself.
Partial Public Class CSession
    Implements FOXSession.ISession
    Implements IDisposable
    Implements IControlCore

#Region "Events"
    ''' <summary>
    ''' The delegate type after As sets the handler signature. It must match the delegate of the
    ''' ISession member, or the Implements clause does not compile.
    ''' </summary>
    Public Event AfterCloseDatabase As AfterCloseDatabaseEventHandler Implements ISession.AfterCloseDatabase


    Public Event OpModeChanged As OpModeChangedEventHandler Implements ISession.OpModeChanged

    Public Event OwnerChanged As OwnerChangedEventHandler Implements ISession.OwnerChanged
    ''' <summary>
    ''' In Visual Basic, RaiseEvent on any of these events does nothing when no handler is attached,
    ''' so subscribers are optional.
    ''' </summary>
    Public Event WriteMachine As WriteMachineEventHandler Implements ISession.WriteMachine
    Public Event SessionIDChanged As SessionIDChangedEventHandler Implements ISession.SessionIDChanged
    Public Event UserWillChange As UserWillChangeEventHandler Implements ISession.UserWillChange
    Public Event UserChangeCompleted As UserChangeCompletedEventHandler Implements ISession.UserChangeCompleted


    Public Event WriteUser As WriteUserEventHandler Implements ISession.WriteUser

    Public Event StayOnTopChanged As StayOnTopChangedEventHandler Implements ISession.StayOnTopChanged

    Public Event WriteUserFilters As WriteUserFiltersEventHandler Implements ISession.WriteUserFilters
    Public Event WriteUserText As WriteUserTextEventHandler Implements ISession.WriteUserText
    Public Event RefreshView As RefreshViewEventHandler Implements ISession.RefreshView

    ''' <summary>
    ''' Visual Basic creates a hidden backing field named UpdateViewEventEvent for this event, so no
    ''' other member of the class may use that name.
    ''' </summary>
    Public Event UpdateViewEvent As UpdateViewEventEventHandler Implements ISession.UpdateViewEvent
    Public Event RPMChange As RPMChangeEventHandler Implements ISession.RPMChange
    Public Event RPMTimeRemChange As RPMTimeRemChangeEventHandler Implements ISession.RPMTimeRemChange
    Public Event Beep As BeepEventHandler Implements ISession.Beep


    Public Event SessionTerminate As SessionTerminateEventHandler Implements ISession.SessionTerminate

    Public Event CommandEvent As CommandEventEventHandler Implements ISession.CommandEvent


    Public Event TaskMissing As TaskMissingEventHandler Implements ISession.TaskMissing

    Public Event DSNInvalid As DSNInvalidEventHandler Implements ISession.DSNInvalid

    Public Event WriteLogEntry As WriteLogEntryEventHandler Implements ISession.WriteLogEntry

    Public Event EmailWebpage As EmailWebpageEventHandler Implements ISession.EmailWebpage

    ''' <summary>
    ''' The same naming rule applies here: the backing field ResetPreviewImageEventEvent is
    ''' reserved.
    ''' </summary>
    Public Event ResetPreviewImageEvent As ResetPreviewImageEventEventHandler Implements ISession.ResetPreviewImageEvent

    Public Event ShowFileFolderPromptDialog As ShowFileFolderPromptDialogEventHandler Implements ISession.ShowFileFolderPromptDialog

    Public Event ShowPrompt As ShowPromptEventHandler Implements ISession.ShowPrompt

#End Region

End Class
