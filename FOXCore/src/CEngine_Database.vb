Imports System.IO
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports Microsoft.Office.Interop.Access.Dao

Partial Public Class CEngine_Database

#Region "Class Property Variables"

	'************************************************************************************
	'Win32 file/text functions class
	'************************************************************************************
	Private mobjFTWin32 As FOXWin32.CWin32Helper

	'************************************************************************************
	'Main Jet database access objects - ACCESS ONLY
	'************************************************************************************
	Private mobjWorkspace As Workspace ' Jet Workspace
	''' <summary>
	''' DAO ties each Recordset to the Database it came from, and each Database to its Workspace, so
	''' closing a parent first leaves the child unusable.
	''' </summary>
	Private mobjDatabase As Database ' Jet Database
	Private mobjRecordset As Recordset ' Jet Recordset

	'************************************************************************************
	'Debug Logging class
	'************************************************************************************
	Private mobjDiag As FOXDiag.CDiag ' Debug Logging class

	'************************************************************************************
	'The core DAO engine object
	'MDMERGE ONLY Uses DAO, or is instructed to process older 97 databases
	'************************************************************************************
	Private mobjDBEngine As DBEngine

	Private mobjRunSettings As CRunSettings
	Private mobjSessionSettings As CSessionSettings
	''' <summary>
	''' Declared WithEvents so this class can handle the dictionary's events through Handles
	''' clauses; assigning a new instance moves those handlers to it, and assigning Nothing detaches
	''' them.
	''' </summary>
	Private WithEvents mobjRPABotRecord As FOXCollection.ObservableDictionary(Of String, Object)

	''' <summary>
	''' Kept apart from mintFilteredRecCount, so the full count is still held once a filter narrows
	''' the rows.
	''' </summary>
	Private mintRecCount As Integer ' Total Number of records in the data table created/passed at Class_Initialize()
	''' <summary>
	''' Both flags start False until record navigation sets them.
	''' </summary>
	Private mblnBOF As Boolean ' True if the record pointer is at the first record
	Private mblnEOF As Boolean ' True if the record pointer is at the last record
	Private mintFilteredRecCount As Integer ' This takes into account filtered recordsets
	Private mblnIsDatabaseOpen As Boolean ' True if database is open False if not
	Private mblnAbort As Boolean ' Aborts any data processing loops in this class
	Private mblnReady As Boolean ' True if database is ready to process
	Private mblnOpenedViaAutomation As Boolean
	Private mblnAdjustRunMode As Boolean ' Adjust the RunMode appropriately if FT was launched from FT RunStation

	'************************************************************************************
	'Control connectivity to the data source
	'************************************************************************************
	Private mstrConnect As String ' Connection String
	''' <summary>
	''' This and the other path and filter strings are Nothing, not an empty string, until a value
	''' is assigned.
	''' </summary>
	Private mstrRecSource As String ' RecSource is the command line to be run at load - ACCESS ONLY
	Private mstrDBFullPath As String 'eg. C:\FT_Data\ACCESS\Technicians.ACCDB
	Private mstrTableName As String 'ACCESS EXAMPLE: Technicians
	Private mstrDbaseName As String 'ie: name for each database type

	'Used in running mmoMerge using File=Import
	Private mstrInputFilePath As String 'eg.c:\foxtools\technicians1.csv

	Private mstrFilter As String ' Sort/Filter to be applied to the recordset

	'************************************************************************************
	'Controls how we connect to the datasource and what type we expect it to be
	'If you choose a datasource type via mmoMerge's Database Types (choose one) config form
	'these values should be set and the others base on it (use mmoMerge or modConnect to do this)
	'************************************************************************************
	Private mblnUseDSN As Boolean
	Private mblnUseOfficeExcel As Boolean
	Private mstrAccessDSN As String
	''' <summary>
	''' Until assigned, this holds the zero-valued member of genmDataSourceType.
	''' </summary>
	Private mvenmDefaultConnectionType As FOXEnum.genmDataSourceType

	'************************************************************************************
	'Set these at the beginning of a merge process to determine final behaviors
	'************************************************************************************
	Private mblnEmailNotify As Boolean ' Sends email if errors occur and file fails
	Private mblnDDE As Boolean ' Tells FT to begin/end a DDE link before/after function is called

#End Region

#Region "Class Events"

	'************************************************************************************
	'Sends messages back to mmoMerge or the host application
	'Also sends back message to the Remote process (console)
	' if this class has been loaded by the console app
	'************************************************************************************
	Public Event LogHistory As LogHistoryEventHandler
	''' <summary>
	''' RaiseEvent does nothing when no handler is attached, so errors, notices and queries raised
	''' here reach no one unless the host subscribes.
	''' </summary>
	Public Event FTError As FTErrorEventHandler
	Public Event FTNotify As FTNotifyEventHandler
	Public Event FTQuery As FTQueryEventHandler

	'************************************************************************************
	'Used to report ui waitmessage events back to mmoMerge or the host application
	'waitmessage progress methods and events should be used to interface to the user
	'with a simple message box. For this to work they must be turned on in mmoMerge's config
	' form via a checkbox (see mgrConfig configuration settings for full details)
	'waitmessage forms can also be turned on in FTWinworks.
	'************************************************************************************
	Public Event WaitMsgLoad As WaitMsgLoadEventHandler
	''' <summary>
	''' These events only reach the user when the host shows a wait form, so the merge goes on the
	''' same way without one.
	''' </summary>
	Public Event WaitMsgRecProcessed As WaitMsgRecProcessedEventHandler
	Public Event WaitMsgProgress As WaitMsgProgressEventHandler
	Public Event WaitMsgClose As WaitMsgCloseEventHandler

	'************************************************************************************
	'Progress events
	'these are ignored/not implemented when using Excel and Delimited Text (Access DSN methods)
	'they are used to display a user friendly progress meter to the user
	'************************************************************************************
	Public Event RecPtrWillChange As RecPtrWillChangeEventHandler 'calls BeforeRecPtrChange() in mmoMerge
	Public Event RecPtrChangeCompleted As RecPtrChangeCompletedEventHandler ' calls AfterRecPtrChange() in mmoMerge

	'************************************************************************************
	'* BEGIN - RecVal Events
	'************************************************************************************
	Public Event RecValWillChange As RecValWillChangeEventHandler 'calls BeforeRecValChange() in mmoMerge
	Public Event RecValChangeCompleted As RecValChangeCompletedEventHandler 'calls AfterRecValChange() in mmoMerge
	'************************************************************************************
	'* END - RecVal Events
	'************************************************************************************
	Public Event DSNInvalid As DSNInvalidEventHandler ' Calls DSNInvalid() in mmoMerge
	''' <summary>
	''' Also raised only if handled; a host that ignores them must check mblnBOF and mblnEOF through
	''' this class instead.
	''' </summary>
	Public Event DatabaseBOF As DatabaseBOFEventHandler ' At the top of the recordset
	Public Event DatabaseEOF As DatabaseEOFEventHandler ' At the bottom of the recordset
	Public Event BeforeOpenDatabase As BeforeOpenDatabaseEventHandler
	Public Event AfterOpenDatabase As AfterOpenDatabaseEventHandler

#End Region

End Class
