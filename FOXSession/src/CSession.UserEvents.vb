Imports FOXCore.Core_AB
Imports FOXEncryption
Imports FOXEnum
Imports FOXProject
Imports FOXTechImages
Imports MibeVik
Imports FOXTimer
Imports FOXTech.Win32
Imports FOXLanguage.Language
Imports FOXSession.Foundation
Imports FOXTokens
Imports FOXWin32API.CWin32
Imports FOXWin32.IniFiles
Imports FOXCore.ACDGetText
Imports FOXDiag
Imports FOXProject.Project_AB
Imports FOXSession.AutomateHelper
Imports FOXSession.ClientHelper
Imports FOXSession.CreateProject
Imports FOXSession.SaveFileHelper
Imports FOXSession.TaskHelper
Imports FOXTarget

Partial Public Class CSession
    Implements IDisposable
    Implements IControlCore
    Implements ISession

#Region "User Available Events"

    ''' <summary>
    ''' Occurs when a Prompt Credential occurs
    ''' </summary>
    Public Event ShowPromptCredential As ShowPromptCredentialEventHandler Implements ISession.ShowPromptCredential

    ''' <summary>
    ''' Occurs when the select action statement edit icon is clicked
    ''' </summary>
    Public Event ShowExpressionBuilderEvent As ShowExpressionBuilderEventEventHandler Implements ISession.ShowExpressionBuilderEvent

    ''' <summary>
    ''' Occurs when the select action statement edit icon is clicked
    ''' </summary>
    Public Event ShowExpressionBuilderEventLegacy As ShowExpressionBuilderEventLegacyEventHandler Implements ISession.ShowExpressionBuilderEventLegacy

    ''' <summary>
    ''' Reports the Execution Pointer during the Debug process
    ''' </summary>
    Public Event UpdateExecutionPointer As UpdateExecutionPointerEventHandler Implements ISession.UpdateExecutionPointer

    ''' <summary>
    ''' Occurs when the user should be prompted to add a project item
    ''' </summary>
    Public Event PromptUserToAddProjectItemEvent As PromptUserToAddProjectItemEventEventHandler Implements ISession.PromptUserToAddProjectItemEvent

    ''' <summary>
    ''' Occurs when the Undo button state changes.  This is typically controlled in the FOXIDE's
    ''' ToolStrip file
    ''' </summary>
    Public Event EnableUndoButton As EnableUndoButtonEventHandler Implements ISession.EnableUndoButton

    ''' <summary>
    ''' Occurs when the Redo button state changes.  This is typically controlled in the FOXIDE's
    ''' ToolStrip file
    ''' </summary>
    Public Event EnableRedoButton As EnableRedoButtonEventHandler Implements ISession.EnableRedoButton

    ''' <summary>
    ''' Occurs when an action is added/removed from a Task
    ''' </summary>
    Public Event ActionsInTaskModified As ActionsInTaskModifiedEventHandler Implements ISession.ActionsInTaskModified

    ''' <summary>
    ''' Occurs when the view state changes
    ''' </summary>
    Public Event ItemsViewModified As ItemsViewModifiedEventHandler Implements ISession.ItemsViewModified

    ''' <summary>
    ''' Occurs when the Project panel is modified
    ''' </summary>
    Public Event ProjectPanelModified As ProjectPanelModifiedEventHandler Implements ISession.ProjectPanelModified

    ''' <summary>
    ''' Occurs when a Request Close Image Preview Form is met
    ''' </summary>
    Public Event RequestCloseImagePreviewForm As RequestCloseImagePreviewFormEventHandler Implements ISession.RequestCloseImagePreviewForm

    ''' <summary>
    ''' Occurs when a Request Close Image Viewer Form is met
    ''' </summary>
    Public Event RequestCloseImageViewerForm As RequestCloseImageViewerFormEventHandler Implements ISession.RequestCloseImageViewerForm

    ''' <summary>
    ''' Occurs when a Request Open Image Preview Form is met
    ''' </summary>
    Public Event RequestOpenImagePreviewForm As RequestOpenImagePreviewFormEventHandler Implements ISession.RequestOpenImagePreviewForm

    ''' <summary>
    ''' Occurs when a Request Open Image Viewer Form is met
    ''' </summary>
    Public Event RequestOpenImageViewerForm As RequestOpenImageViewerFormEventHandler Implements ISession.RequestOpenImageViewerForm

    ''' <summary>
    ''' This event and those below carry no summaries. Each is bound to its ISession member by the
    ''' Implements clause. A host that subscribes through an ISession reference attaches to this
    ''' same event, so renaming it or changing its delegate type must be matched in the interface.
    ''' </summary>
    Public Event AfterClearAfterTask As AfterClearAfterTaskEventHandler Implements ISession.AfterClearAfterTask

    ''' <summary>
    ''' RaiseEvent with no handler attached does nothing in Visual Basic, so the host may leave any
    ''' of these unsubscribed.
    ''' </summary>
    Public Event AfterClearBeforeTask As AfterClearBeforeTaskEventHandler Implements ISession.AfterClearBeforeTask

    ''' <summary>
    ''' The handler signature comes from AfterClearErrorTaskEventHandler, not from this line, so
    ''' changing that delegate changes what every subscriber receives.
    ''' </summary>
    Public Event AfterClearErrorTask As AfterClearErrorTaskEventHandler Implements ISession.AfterClearErrorTask

    ''' <summary>
    ''' The Set events pair with the Clear events above by name only; nothing here ties their order
    ''' together.
    ''' </summary>
    Public Event AfterSetAfterTask As AfterSetAfterTaskEventHandler Implements ISession.AfterSetAfterTask

    Public Event AfterSetBeforeTask As AfterSetBeforeTaskEventHandler Implements ISession.AfterSetBeforeTask

    Public Event AfterSetErrorTask As AfterSetErrorTaskEventHandler Implements ISession.AfterSetErrorTask

    ''' <summary>
    ''' Declared in this partial class, but it can be raised from any other part of CSession.
    ''' </summary>
    Public Event AfterConnectionDeleted As AfterConnectionDeletedEventHandler Implements ISession.AfterConnectionDeleted

    ''' <summary>
    ''' Handlers added with AddHandler stay attached until RemoveHandler, which keeps the subscriber
    ''' reachable from the session.
    ''' </summary>
    Public Event LinkedProjectAdded As LinkedProjectAddedEventHandler Implements ISession.LinkedProjectAdded

#End Region

End Class
