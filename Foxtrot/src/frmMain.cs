using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Net.NetworkInformation;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using FOXClientLicense;
using FOXCollection;
using ValleMex;
using FOXConstants;
using FOXControls;
using FOXCore;
using FOXDiag;
using FOXEnum;
using FOXEncryptionHelper;
using FOXLanguage;
using FOXLicenseControls;
using FOXProject;
using FOXSession;
using GalvaTor;
using MibeVik;
using FOXTechFTP;
using IxsaZo;
using FOXTechPDF;
using FOXTechHllapi;
using FOXTechImages;
using DraroRa;
using FOXTechSAP;
using LandeZa;
using FOXTechSlack;
using FOXThemes;
using FOXWin32;
using System.Collections;
using FOXWin32API;
using System.Reflection.Emit;
using Microsoft.VisualBasic.CompilerServices;
namespace Foxtrot
{
	[global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
	public partial class frmMain : System.Windows.Forms.Form
	{
		/// <summary>
		/// Minimum processor core count checked at startup; the related unsupported-core-count
		/// startup message is held in mobjStartupMsg_UnsupportedCoreCount.
		/// </summary>
		private const int mintREQUIRED_CORE_COUNT = 2;

		private const string mstrDIAGMENUKEY_LOG = "mnuLog";
		private const string mstrDIAGMENUKEY_LOG_STARTTOFILE = "mnuLogStartToFile";
		private const string mstrDIAGMENUKEY_LOG_DIV1 = "mnuLogDiv1";
		private const string mstrDIAGMENUKEY_LOG_START = "mnuLogStart";
		private const string mstrDIAGMENUKEY_LOG_STOP = "mnuLogStop";
		private const string mstrDIAGMENUKEY_LOG_CANCEL = "mnuLogCancel";
		private const string mstrDIAGMENUKEY_TECHNOLOGY = "mnuTechnology";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_REFRESHALL = "mnuTechnology_RefreshAll";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_DIV1 = "mnuTechnology_Div1";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_CHROME = "mnuTechnology_Chrome";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_CHROME_UNAVAILABLE = "mnuTechnology_Chrome_Unavailable";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_EMULATORS = "mnuTechnology_Emulators";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_EMULATORS_REFRESH = "mnuTechnology_Emulators_Refresh";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_EMULATORS_VIEWEMULATORS = "mnuTechnology_Emulators_ViewEmulators";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_EMULATORS_DIV1 = "mnuTechnology_Emulators_Div1";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_EMULATORS_DICTIONARY = "mnuTechnology_Emulators_Dictionary";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_EMULATORS_DIV2 = "mnuTechnology_Emulators_Div2";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_EMULATORS_CONNECTIONDETAILS = "mnuTechnology_Emulators_ConnectionDetails";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_EMULATORS_CONNECTIONDETAILS_NOCONNECTIONS = "mnuTechnology_Emulators_ConnectionDetails_NoConnections";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_EXCEL = "mnuTechnology_Excel";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_EXCEL_REFRESH = "mnuTechnology_Excel_Refresh";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_EXCEL_VIEWWORKBOOKS = "mnuTechnology_Excel_ViewWorkbooks";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_IE = "mnuTechnology_IE";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_IE_REFRESH = "mnuTechnology_IE_Refresh";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_IE_VIEWIES = "mnuTechnology_IE_ViewIEs";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_IE_DIV1 = "mnuTechnology_IE_Div1";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_IE_OPENIEDETAILS = "mnuTechnology_IE_OpenIEDetails";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_IE_SAVEHTMLSOURCE = "mnuTechnology_IE_SaveHtmlSource";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_PDF = "mnuTechnology_PDF";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_PDF_REFRESH = "mnuTechnology_PDF_Refresh";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_PDF_VIEWPDFS = "mnuTechnology_PDF_ViewPDFs";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_SAP = "mnuTechnology_SAP";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_SAP_REFRESH = "mnuTechnology_SAP_Refresh";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_SAP_INSPECT = "mnuTechnology_SAP_Inspector";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_SAP_DIV1 = "mnuTechnology_SAP_Div1";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_SAP_OPENFILE = "mnuTechnology_SAP_OpenFile";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_SAP_DIV2 = "mnuTechnology_SAP_Div2";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_SAP_DISABLEONCE = "mnuTechnology_SAP_DisableOnce";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_UIA = "mnuTechnology_UIA";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_UIA_INSPECT = "mnuTechnology_UIA_Inspector";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_UIA_INSPECTDELAYED = "mnuTechnology_UIA_InspectDelayed";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_UIA_DIV1 = "mnuTechnology_UIA_Div1";
		private const string mstrDIAGMENUKEY_TECHNOLOGY_UIA_OPENFILE = "mnuTechnology_UIA_OpenFile";
		private const string mstrDIAGMENUKEY_TOOLS = "mnuTools";
		private const string mstrDIAGMENUKEY_TOOLS_ENCRYPTVIEWER = "mnuToolsEncryptViewer";
		private const string mstrDIAGMENUKEY_TOOLS_STACK = "mnuToolsStack";
		private const string mstrDIAGMENUKEY_TOOLS_LOOPTRACKERS = "mnuToolsLoopTrackers";
		private const string mstrDIAGMENUKEY_TOOLS_HISTORY = "mnuToolsHistory";
		private const string mstrDIAGMENUKEY_TOOLS_UNLOCKERSTATUS = "mnuToolsUnlockerStatus";
		private const string mstrDIAGMENUKEY_TOOLS_DIV1 = "mnuToolsDiv1";
		private const string mstrDIAGMENUKEY_TOOLS_DISSECTLAYOUT = "mnuToolsDissectLayout";
		private const string mstrDIAGMENUKEY_TOOLS_SAVEPROJECTDETAILS = "mnuToolsSaveProjectDetails";
		private const string mstrDIAGMENUKEY_TOOLS_DIV2 = "mnuToolsDiv2";
		private const string mstrDIAGMENUKEY_TOOLS_POWERTARGETING = "mnuToolsPowerTargeting";
		private const string mstrDIAGMENUKEY_TOOLS_POWERTARGETING_OFF = "mnuToolsPowerTargetingOff";
		private const string mstrDIAGMENUKEY_TOOLS_POWERTARGETING_SIMPLE = "mnuToolsPowerTargetingSimple";
		private const string mstrDIAGMENUKEY_TOOLS_POWERTARGETIN_ROBUST = "mnuToolsPowerTargetingRobust";
		private const string mstrDIAGMENUKEY_TOOLS_SHOWFUTUREFEATURES = "mnuToolsShowFutureFeatures";
		private const string mstrDIAGMENUKEY_TOOLS_DIV3 = "mnuToolsDiv3";
		private const string mstrDIAGMENUKEY_TOOLS_CLEAREXPERIENCELEVEL = "mnuToolsClearExperienceLevel";
		private const string mstrDIAGMENUKEY_TOOLS_DIV4 = "mnuToolsDiv4";
		private const string mstrDIAGMENUKEY_TOOLS_TESTLANGUAGEENGINE = "mnuToolsTestLanguageEngine";
		private const string mstrDIAGMENUKEY_TOOLS_TESTLANGUAGENUMBERED = "mnuToolsTestLanguageNumbered";
		private const string mstrDIAGMENUKEY_TOOLS_DIV5 = "mnuToolsDiv5";
		private const string mstrDIAGMENUKEY_TOOLS_DECRYPTER = "mnuToolsDecrypter";
		private const string mstrDIAGMENUKEY_TOOLS_DECRYPTER_FILE = "mnuToolsDecrypter_File";
		private const string mstrDIAGMENUKEY_TOOLS_DECRYPTER_FOLDER = "mnuToolsDecrypter_Folder";
		private const string mstrDIAGMENUKEY_TOOLS_DIV6 = "mnuToolsDiv6";
		private const string mstrDIAGMENUKEY_TOOLS_AUDIT = "mnuTools_Audit";
		private const string mstrDIAGMENUKEY_TOOLS_AUDIT_RUNCOUNT = "mnuTools_Audit_RunCount";

		/// <summary>
		/// Menu keys are string ids used to find items in the toolbars and context menus, so
		/// changing a value breaks any lookup that uses the old text.
		/// </summary>
		private const string mstrMENUKEY_RETURNTOPROJECT = "RETURNTOPROJECT";
		private const string mstrMENUKEY_PROJECT = "mnuProject";
		private const string mstrMENUKEY_PROJECT_NEWPROJECT = "mnuProjectNewProject";
		private const string mstrMENUKEY_PROJECT_OPENPROJECT = "mnuProjectOpenProject";
		private const string mstrMENUKEY_PROJECT_CLOSEPROJECT = "mnuProjectCloseProject";
		private const string mstrMENUKEY_PROJECT_DIV1 = "mnuProjectDiv1";
		private const string mstrMENUKEY_PROJECT_SAVE = "mnuProjectSave";
		private const string mstrMENUKEY_PROJECT_SAVEAS = "mnuProjectSaveAs";
		private const string mstrMENUKEY_PROJECT_DIV2 = "mnuProjectDiv2";
		private const string mstrMENUKEY_PROJECT_EXIT = "mnuProjectExit";
		private const string mstrMENUKEY_EDIT = "mnuEdit";
		private const string mstrMENUKEY_EDIT_EDIT = "mnuEditEdit";
		private const string mstrMENUKEY_EDIT_QUICKEDIT = "mnuEditQuickEdit";
		private const string mstrMENUKEY_EDIT_QUICKEDIT_HEADERALLACTIONS = "mnuEditQuickEditHeaderAllActions";
		private const string mstrMENUKEY_EDIT_QUICKEDIT_EMAILCONNECTION = "mnuEditQuickEditEmailConnection";
		private const string mstrMENUKEY_EDIT_QUICKEDIT_EMULATORCONNECTION = "mnuEditQuickEditEmulatorConnection";
		private const string mstrMENUKEY_EDIT_QUICKEDIT_EXCELCONNECTION = "mnuEditQuickEditExcelConnection";
		private const string mstrMENUKEY_EDIT_QUICKEDIT_FTPCONNECTION = "mnuEditQuickEditFTPConnection";
		private const string mstrMENUKEY_EDIT_QUICKEDIT_NWCCONNECTION = "mnuEditQuickEditNWCConnection";
		private const string mstrMENUKEY_EDIT_QUICKEDIT_PDFCONNECTION = "mnuEditQuickEditPDFConnection";
		private const string mstrMENUKEY_EDIT_QUICKEDIT_SLACKCONNECTION = "mnuEditQuickEditSlackConnection";
		private const string mstrMENUKEY_EDIT_QUICKEDIT_SQLCONNECTION = "mnuEditQuickEditSQLConnection";
		private const string mstrMENUKEY_EDIT_NOTE = "mnuEditNote";
		private const string mstrMENUKEY_EDIT_LOOP = "mnuEditLoop";
		private const string mstrMENUKEY_EDIT_LOOP_RESTARTLOOP = "mnuEditLoopRestartLoop";
		private const string mstrMENUKEY_EDIT_LOOP_PREVIOUSLOOP = "mnuEditLoopPreviousLoop";
		private const string mstrMENUKEY_EDIT_LOOP_NEXTLOOP = "mnuEditLoopNextLoop";
		private const string mstrMENUKEY_EDIT_LOOP_LASTLOOP = "mnuEditLoopLastLoop";
		private const string mstrMENUKEY_EDIT_LOOP_DIV1 = "mnuEditLoopDiv1";
		private const string mstrMENUKEY_EDIT_LOOP_GOTOLOOP = "mnuEditLoopGoToLoop";
		private const string mstrMENUKEY_EDIT_COLOR = "mnuEditColor";
		private const string mstrMENUKEY_EDIT_COLOR_PALETTE = "mnuEditColorPalette";
		private const string mstrMENUKEY_EDIT_COLOR_DIV1 = "mnuEditColorDiv1";
		private const string mstrMENUKEY_EDIT_COLOR_NOCOLOR = "mnuEditColorNoColor";
		private const string mstrMENUKEY_EDIT_DIV1 = "mnuEditDiv1";
		private const string mstrMENUKEY_EDIT_CUT = "mnuEditCut";
		private const string mstrMENUKEY_EDIT_COPY = "mnuEditCopy";
		private const string mstrMENUKEY_EDIT_PASTE = "mnuEditPaste";
		private const string mstrMENUKEY_EDIT_DELETE = "mnuEditDelete";
		private const string mstrMENUKEY_EDIT_DIV2 = "mnuEditDiv2";
		private const string mstrMENUKEY_EDIT_GOHERE = "mnuEditGoHere";
		private const string mstrMENUKEY_EDIT_DIV3 = "mnuEditDiv3";
		private const string mstrMENUKEY_EDIT_DISABLE = "mnuEditDisable";
		private const string mstrMENUKEY_EDIT_LOCK = "mnuEditLock";
		private const string mstrMENUKEY_EDIT_LOCK_DIV = "mnuEditLockDiv";
		private const string mstrMENUKEY_EDIT_BOOKMARK = "mnuEditBookmark";
		private const string mstrMENUKEY_EDIT_BREAKPOINT = "mnuEditBreakpoint";
		private const string mstrMENUKEY_EDIT_DETAILSDIV = "mnuEditDetailsDiv";
		private const string mstrMENUKEY_EDIT_DETAILS = "mnuEditDetails";
		private const string mstrMENUKEY_DATA = "mnuData";
		private const string mstrMENUKEY_DATA_OPENDATA = "mnuDataOpenData";
		private const string mstrMENUKEY_DATA_OPENSQL = "mnuDataOpenSQL";
		private const string mstrMENUKEY_DATA_CLOSEDATA = "mnuDataCloseData";
		private const string mstrMENUKEY_DATA_DIV1 = "mnuDataDiv1";
		private const string mstrMENUKEY_DATA_TURNON = "mnuDataTurnOn";
		private const string mstrMENUKEY_DATA_TURNON_ALLRECORDS = "mnuDataTurnOnAllRecords";
		private const string mstrMENUKEY_DATA_TURNON_DIV1 = "mnuDataTurnOnDiv1";
		private const string mstrMENUKEY_DATA_TURNON_CURRENTRECORD = "mnuDataTurnOnCurrentRecord";
		private const string mstrMENUKEY_DATA_TURNON_TAGGEDRECORDS = "mnuDataTurnOnTaggedRecords";
		private const string mstrMENUKEY_DATA_TURNON_UNTAGGEDRECORDS = "mnuDataTurnOnUntaggedRecords";
		private const string mstrMENUKEY_DATA_TURNOFF = "mnuDataTurnOff";
		private const string mstrMENUKEY_DATA_TURNOFF_ALLRECORDS = "mnuDataTurnOffAllRecords";
		private const string mstrMENUKEY_DATA_TURNOFF_DIV1 = "mnuDataTurnOffDiv1";
		private const string mstrMENUKEY_DATA_TURNOFF_CURRENTRECORD = "mnuDataTurnOffCurrentRecord";
		private const string mstrMENUKEY_DATA_TURNOFF_TAGGEDRECORDS = "mnuDataTurnOffTaggedRecords";
		private const string mstrMENUKEY_DATA_TURNOFF_UNTAGGEDRECORDS = "mnuDataTurnOffUntaggedRecords";
		private const string mstrMENUKEY_TOOLS = "mnuTools";
		private const string mstrMENUKEY_TOOLS_IMAGEEDITOR = "mnuToolsImageEditor";
		private const string mstrMENUKEY_TOOLS_RECORDMOUSE = "mnuToolsRecordMouse";
		private const string mstrMENUKEY_REPORTS = "mnuReports";
		private const string mstrMENUKEY_REPORTS_PASSWORDS = "mnuReportsPasswords";
		private const string mstrMENUKEY_REPORTS_TASKS = "mnuReportsTasks";
		private const string mstrMENUKEY_REPORTS_VARIABLES = "mnuReportsVariables";
		private const string mstrMENUKEY_VERSION = "mnuVersion";
		private const string mstrMENUKEY_VIEW = "mnuView";
		private const string mstrMENUKEY_VIEW_SHOWSIDEBARS = "mnuViewShowSidebars";
		private const string mstrMENUKEY_VIEW_STAYONTOP = "mnuViewStayOnTop";
		private const string mstrMENUKEY_VIEW_DIV1 = "mnuViewDiv1";
		private const string mstrMENUKEY_VIEW_RESETWINDOW = "mnuViewResetWindow";
		private const string mstrMENUKEY_HELP = "mnuHelp";
		private const string mstrMENUKEY_HELP_HELP = "mnuHelpHelp";
		private const string mstrMENUKEY_HELP_DIV1 = "mnuHelpDiv1";
		private const string mstrMENUKEY_HELP_NEWFEATURES = "mnuHelpNewFeatures";
		private const string mstrMENUKEY_HELP_CHECKFORUPDATES = "mnuHelpCheckForUpdates";
		private const string mstrMENUKEY_HELP_DIV2 = "mnuHelpDiv2";
		private const string mstrMENUKEY_HELP_ABOUT = "mnuHelpAbout";
		private const string mstrMENUKEY_ACCOUNT = "mnuAccount";
		private const string mstrMENUKEY_POPUP_BUTTONS = "mnuPopupButtons";
		private const string mstrMENUKEY_POPUP_BUTTONS_ADD = "mnuPopupButtonsAdd";
		private const string mstrMENUKEY_POPUP_BUTTONS_EDIT = "mnuPopupButtonsEdit";
		private const string mstrMENUKEY_POPUP_BUTTONS_DELETE = "mnuPopupButtonsDelete";
		private const string mstrMENUKEY_POPUP_BLANKDATA = "mnuPopupBlankData";
		private const string mstrMENUKEY_POPUP_BLANKDATA_OPENDATA = "mnuPopupBlankDataOpenData";
		private const string mstrMENUKEY_POPUP_DATA = "mnuPopupData";
		private const string mstrMENUKEY_POPUP_DATA_EDIT = "mnuPopupDataEdit";
		private const string mstrMENUKEY_POPUP_DATA_DIV1 = "mnuPopupDataDiv1";
		private const string mstrMENUKEY_POPUP_DATA_COPYVALUE = "mnuPopupDataCopyValue";
		private const string mstrMENUKEY_POPUP_DATA_PASTEVALUE = "mnuPopupDataPasteValue";
		private const string mstrMENUKEY_POPUP_DATA_DIV2 = "mnuPopupDataDiv2";
		private const string mstrMENUKEY_POPUP_DATA_CLEAR = "mnuPopupDataClear";
		private const string mstrMENUKEY_POPUP_DATAFILTER = "mnuPopupDataFilter";
		private const string mstrMENUKEY_POPUP_DATAFILTER_ALL = "mnuPopupDataFilterAll";
		private const string mstrMENUKEY_POPUP_DATAFILTER_PENDING = "mnuPopupDataFilterPending";
		private const string mstrMENUKEY_POPUP_DATAFILTER_DONE = "mnuPopupDataFilterDone";
		private const string mstrMENUKEY_POPUP_DATAFILTER_FIND = "mnuPopupDataFilterFind";
		private const string mstrMENUKEY_POPUP_DATAFILTER_DIV1 = "mnuPopupDataFilterDiv1";
		private const string mstrMENUKEY_POPUP_DATAFILTER_GOTO = "mnuPopupDataFilterGoTo";
		private const string mstrMENUKEY_POPUP_EMAILACCOUNT = "mnuPopupEmailAccount";
		private const string mstrMENUKEY_POPUP_EMAILACCOUNT_ADD = "mnuPopupEmailAccountAdd";
		private const string mstrMENUKEY_POPUP_EMAILACCOUNT_EDIT = "mnuPopupEmailAccountEdit";
		private const string mstrMENUKEY_POPUP_EMAILACCOUNT_DELETE = "mnuPopupEmailAccountDelete";
		private const string mstrMENUKEY_POPUP_EMAILACCOUNT_DUPLICATE = "mnuPopupEmailAccountDuplicate";
		private const string mstrMENUKEY_POPUP_EMAILACCOUNT_DETAILSDIV = "mnuPopupEmailAccountDetailsDiv";
		private const string mstrMENUKEY_POPUP_EMAILACCOUNT_DETAILS = "mnuPopupEmailAccountDetails";
		private const string mstrMENUKEY_POPUP_EMAILMESSAGE = "mnuPopupEmailMessage";
		private const string mstrMENUKEY_POPUP_EMAILMESSAGE_MARKREAD = "mnuPopupEmailMessageMarkRead";
		private const string mstrMENUKEY_POPUP_EMAILMESSAGE_MARKUNREAD = "mnuPopupEmailMessageMarkUnread";
		private const string mstrMENUKEY_POPUP_EMAILMESSAGE_MARKUNREADDIV = "mnuPopupEmailMessageMarkUnreadDiv";
		private const string mstrMENUKEY_POPUP_EMAILMESSAGE_DISABLE = "mnuPopupEmailMessageDisable";
		private const string mstrMENUKEY_POPUP_EMAILMESSAGE_DELETE = "mnuPopupEmailMessageDelete";
		private const string mstrMENUKEY_POPUP_EMAILMESSAGE_DELETEDPLACEHOLDER = "mnuPopupEmailMessageDeletedPlaceholder";
		private const string mstrMENUKEY_POPUP_EMAILMESSAGE_MOVEDPLACEHOLDER = "mnuPopupEmailMessageMovedPlaceholder";
		private const string mstrMENUKEY_POPUP_EMAILMESSAGE_DETAILSDIV = "mnuPopupEmailMessageDetailsDiv";
		private const string mstrMENUKEY_POPUP_EMAILMESSAGE_DETAILS = "mnuPopupEmailMessageDetails";
		private const string mstrMENUKEY_POPUP_EMULATORS = "mnuPopupEmulators";
		private const string mstrMENUKEY_POPUP_EMULATORS_ADD = "mnuPopupEmulatorsAdd";
		private const string mstrMENUKEY_POPUP_EMULATORS_EDIT = "mnuPopupEmulatorsEdit";
		private const string mstrMENUKEY_POPUP_EMULATORS_DELETE = "mnuPopupEmulatorsDelete";
		private const string mstrMENUKEY_POPUP_EMULATORS_DUPLICATE = "mnuPopupEmulatorsDuplicate";
		private const string mstrMENUKEY_POPUP_EXCEL = "mnuPopupExcel";
		private const string mstrMENUKEY_POPUP_EXCEL_ADD = "mnuPopupExcelAdd";
		private const string mstrMENUKEY_POPUP_EXCEL_EDIT = "mnuPopupExcelEdit";
		private const string mstrMENUKEY_POPUP_EXCEL_DELETE = "mnuPopupExcelDelete";
		private const string mstrMENUKEY_POPUP_EXCEL_DUPLICATE = "mnuPopupExcelDuplicate";
		private const string mstrMENUKEY_POPUP_FTP = "mnuPopupFTP";
		private const string mstrMENUKEY_POPUP_FTP_ADD = "mnuPopupFTPAdd";
		private const string mstrMENUKEY_POPUP_FTP_EDIT = "mnuPopupFTPEdit";
		private const string mstrMENUKEY_POPUP_FTP_DELETE = "mnuPopupFTPDelete";
		private const string mstrMENUKEY_POPUP_FTP_DUPLICATE = "mnuPopupFTPDuplicate";
		private const string mstrMENUKEY_POPUP_LINKEDPROJECTS = "mnuPopupLinkedProjects";
		private const string mstrMENUKEY_POPUP_LINKEDPROJECTS_ADD = "mnuPopupLinkedProjectsAdd";
		private const string mstrMENUKEY_POPUP_LINKEDPROJECTS_EDIT = "mnuPopupLinkedProjectsEdit";
		private const string mstrMENUKEY_POPUP_LINKEDPROJECTS_DELETE = "mnuPopupLinkedProjectsDelete";
		private const string mstrMENUKEY_POPUP_LINKEDPROJECTS_REFRESH = "mnuPopupLinkedProjectsRefresh";
		private const string mstrMENUKEY_POPUP_LISTS = "mnuPopupLists";
		private const string mstrMENUKEY_POPUP_LISTS_ADD = "mnuPopupListsAdd";
		private const string mstrMENUKEY_POPUP_LISTS_EDIT = "mnuPopupListsEdit";
		private const string mstrMENUKEY_POPUP_LISTS_DELETE = "mnuPopupListsDelete";
		private const string mstrMENUKEY_POPUP_LISTS_DUPLICATE = "mnuPopupListsDuplicate";
		private const string mstrMENUKEY_POPUP_LOGS = "mnuPopupLogs";
		private const string mstrMENUKEY_POPUP_LOGS_ADD = "mnuPopupLogsAdd";
		private const string mstrMENUKEY_POPUP_LOGS_EDIT = "mnuPopupLogsEdit";
		private const string mstrMENUKEY_POPUP_LOGS_DELETE = "mnuPopupLogsDelete";
		private const string mstrMENUKEY_POPUP_LOGS_DUPLICATE = "mnuPopupLogsDuplicate";
		private const string mstrMENUKEY_POPUP_CREDENTIALS = "mnuPopupPasswords";
		private const string mstrMENUKEY_POPUP_CREDENTIALS_ADD = "mnuPopupPasswordsAdd";
		private const string mstrMENUKEY_POPUP_CREDENTIALS_EDIT = "mnuPopupPasswordsEdit";
		private const string mstrMENUKEY_POPUP_CREDENTIALS_DELETE = "mnuPopupPasswordsDelete";
		private const string mstrMENUKEY_POPUP_CREDENTIALS_LOCK = "mnuPopupCredentialsLock";
		private const string mstrMENUKEY_POPUP_CREDENTIALS_UNLOCK = "mnuPopupCredentialsUnlock";
		private const string mstrMENUKEY_POPUP_CREDENTIALS_LOCKDIV = "mnuPopupCredentialsLockDiv";
		private const string mstrMENUKEY_POPUP_NWC = "mnuPopupNWC";
		private const string mstrMENUKEY_POPUP_NWC_ADD = "mnuPopupNWCAdd";
		private const string mstrMENUKEY_POPUP_NWC_EDIT = "mnuPopupNWCEdit";
		private const string mstrMENUKEY_POPUP_NWC_DELETE = "mnuPopupNWCDelete";
		private const string mstrMENUKEY_POPUP_NWC_DUPLICATE = "mnuPopupNWCDuplicate";
		private const string mstrMENUKEY_POPUP_PDF = "mnuPopupPDF";
		private const string mstrMENUKEY_POPUP_PDF_ADD = "mnuPopupPDFAdd";
		private const string mstrMENUKEY_POPUP_PDF_EDIT = "mnuPopupPDFEdit";
		private const string mstrMENUKEY_POPUP_PDF_DELETE = "mnuPopupPDFDelete";
		private const string mstrMENUKEY_POPUP_PDF_DUPLICATE = "mnuPopupPDFDuplicate";
		private const string mstrMENUKEY_POPUP_RECENTLIST = "mnuPopupRecentList";
		private const string mstrMENUKEY_POPUP_RECENTLIST_CLEARLIST = "mnuPopupRecentListClearList";
		private const string mstrMENUKEY_POPUP_RECENTLIST_REMOVEMISSING = "mnuPopupRecentListRemoveMissing";
		private const string mstrMENUKEY_POPUP_RECENTITEM = "mnuPopupRecentItem";
		private const string mstrMENUKEY_POPUP_RECENTITEM_OPEN = "mnuPopupRecentItemOpen";
		private const string mstrMENUKEY_POPUP_RECENTITEM_OPENASCOPY = "mnuPopupRecentItemOpenAsCopy";
		private const string mstrMENUKEY_POPUP_RECENTITEM_DIV1 = "mnuPopupRecentItemDiv1";
		private const string mstrMENUKEY_POPUP_RECENTITEM_GOTOFOLDER = "mnuPopupRecentItemGoToFolder";
		private const string mstrMENUKEY_POPUP_RECENTITEM_DIV2 = "mnuPopupRecentItemDiv2";
		private const string mstrMENUKEY_POPUP_RECENTITEM_REMOVE = "mnuPopupRecentItemRemove";
		private const string mstrMENUKEY_POPUP_SLACK = "mnuPopupSlack";
		private const string mstrMENUKEY_POPUP_SLACK_ADD = "mnuPopupSlackAdd";
		private const string mstrMENUKEY_POPUP_SLACK_EDIT = "mnuPopupSlackEdit";
		private const string mstrMENUKEY_POPUP_SLACK_DELETE = "mnuPopupSlackDelete";
		private const string mstrMENUKEY_POPUP_SLACK_DUPLICATE = "mnuPopupSlackDuplicate";
		private const string mstrMENUKEY_POPUP_SQL = "mnuPopupSQL";
		private const string mstrMENUKEY_POPUP_SQL_ADD = "mnuPopupSQLAdd";
		private const string mstrMENUKEY_POPUP_SQL_EDIT = "mnuPopupSQLEdit";
		private const string mstrMENUKEY_POPUP_SQL_DELETE = "mnuPopupSQLDelete";
		private const string mstrMENUKEY_POPUP_SQL_DUPLICATE = "mnuPopupSQLDuplicate";
		private const string mstrMENUKEY_POPUP_TASKS = "mnuPopupTasks";
		private const string mstrMENUKEY_POPUP_TASKS_ADD = "mnuPopupTasksAdd";
		private const string mstrMENUKEY_POPUP_TASKS_EDIT = "mnuPopupTasksEdit";
		private const string mstrMENUKEY_POPUP_TASKS_DELETE = "mnuPopupTasksDelete";
		private const string mstrMENUKEY_POPUP_TASKS_DUPLICATE = "mnuPopupTasksDuplicate";
		private const string mstrMENUKEY_POPUP_TASKS_DIV1 = "mnuPopupTasksDiv1";
		private const string mstrMENUKEY_POPUP_TASKS_STARTHERE = "mnuPopupTasksStartHere";
		private const string mstrMENUKEY_POPUP_TASKS_RUNONERROR = "mnuPopupTasksRunOnError";
		private const string mstrMENUKEY_POPUP_TASKS_DONTRUNONERROR = "mnuPopupTasksDontRunOnError";
		private const string mstrMENUKEY_POPUP_TASKS_RUNBEFOREDIV = "mnuPopupTasksDiv2";
		private const string mstrMENUKEY_POPUP_TASKS_RUNBEFORE = "mnuPopupTasksRunBefore";
		private const string mstrMENUKEY_POPUP_TASKS_DONTRUNBEFORE = "mnuPopupTasksDontRunBefore";
		private const string mstrMENUKEY_POPUP_TASKS_RUNAFTER = "mnuPopupTasksRunAfter";
		private const string mstrMENUKEY_POPUP_TASKS_DONTRUNAFTER = "mnuPopupTasksDontRunAfter";
		private const string mstrMENUKEY_POPUP_VARIABLES = "mnuPopupVariables";
		private const string mstrMENUKEY_POPUP_VARIABLES_ADD = "mnuPopupVariablesAdd";
		private const string mstrMENUKEY_POPUP_VARIABLES_EDIT = "mnuPopupVariablesEdit";
		private const string mstrMENUKEY_POPUP_VARIABLES_DELETE = "mnuPopupVariablesDelete";
		private const string mstrMENUKEY_POPUP_VARIABLES_DUPLICATE = "mnuPopupVariablesDuplicate";
		private const string mstrMENUKEY_POPUP_VARIABLES_DIV1 = "mnuPopupVariablesDiv1";
		private const string mstrMENUKEY_POPUP_VARIABLES_COPYVALUE = "mnuPopupVariablesCopyValue";
		private const string mstrMENUKEY_POPUP_VARIABLES_PASTEVALUE = "mnuPopupVariablesPasteValue";
		private const string mstrMENUKEY_POPUP_VARIABLES_DIV2 = "mnuPopupVariablesDiv2";
		private const string mstrMENUKEY_POPUP_VARIABLES_CLEAR = "mnuPopupVariablesClear";
		private const string mstrMENUKEY_HOTKEYS = "mnuHotkeys";
		private const string mstrMENUKEY_HOTKEYS_DIAGNOSTICS = "mnuHotkeysDiagnostics";
		private const string mstrMENUKEY_HOTKEYS_MASTERREFRESH = "mnuHotkeysMasterRefresh";
		private const string mstrMENUKEY_HOTKEYS_BEGINNERMODE = "mnuHotkeysBeginnerMode";
		private const string mstrMENUKEY_HOTKEYS_PROFESSIONALMODE = "mnuHotkeysProfessionalMode";
		private const string mstrMENUKEY_HOTKEYS_EXPERTMODE = "mnuHotkeysExpertMode";
		private const string mstrMENUKEY_HOTKEYS_PERMANENTLYDELETEMAILMESSAGE = "mnuHotkeysPermanentlyDeleteEmailMessage";
		private const string mstrMENUKEY_HOTKEYS_EXECUTESCRIPT = "mnuHotkeysExecuteScript";
		private const string mstrMENUKEY_HOTKEYS_EXECUTESTEP = "mnuHotkeysExecuteStep";

		private const int mintSWITCH_USER_POPUP_WIDTH = 830;
		private const int mintSWITCH_USER_POPUP_HEIGHT = 570;
		private const int mintPASSWORD_USER_POPUP_WIDTH = 432;
		private const int mintPASSWORD_USER_POPUP_HEIGHT = 278;
		/// <summary>
		/// Left offset for the activation message panel, also used in InitializeComponent to place
		/// it.
		/// </summary>
		private const int mintCYTEMEX_FOXTROT_LOGO_LEFT_ADJUST = 40;
		/// <summary>
		/// Logo top as a fraction of the height, 0.3 for the middle position and 0.1 for the top
		/// one. For example, with a height of 519 the middle top is about 156 and the top position
		/// about 52.
		/// </summary>
		private const double mdblLOGOTOPPERCENT_MIDDLEPOS = 0.3;
		private const double mdblLOGOTOPPERCENT_TOPPOS = 0.1;

		private genmFoxtrotBuildType mvenmBUILD_TYPE;
		private bool mblnTestsPassed;
		private CBuildDef mobjBuildDef;
		private CSessionStarter _mobjSessionStarter;
		private CDiag _mobjDiag;
		private ImageList mobjMainImageList;
		private CTheme _mobjTheme;
		private CHubClient mobjHubClient;
		private CBotListener _mobjBotListener;
		private CServiceClient mobjServiceClient;
		private CBotRunState mobjBotRunState;
		private CLanguage mobjLanguage;
		private CSession _mobjSession;
		private CRun _mobjRun;
		private ucStartupMsg_UnsupportedCoreCount mobjStartupMsg_UnsupportedCoreCount;
		private ucStartupMsg_Login _mobjStartupMsg_Login;
		private ucStartupMsg_MsgWithClose _mobjStartupMsg_MsgWithClose;
		private ucStartupMsg_MsgWithOk _mobjStartupMsg_MsgWithOk;
		private ucStartupMsg_SelectExperienceLevel _mobjStartupMsg_SelectExperienceLevel;
		private ucPassword _mobjDecryptPassword_Login;
		private ucItemsView mobjItemsView;
		private CSearchResult mobjCurrentSearchResult;
		private CSearchResults mobjCurrentSearchResults;
		private ucAccountPanel _mobjAccountPanel;
		private ucAccountSubPanel _mobjLanguagePanel;
		private ucAccountSubPanel _mobjExperienceLevelPanel;
		private ucAccountSubPanel _mobjThemePanel;
		private ucRunSettingsPanel _mobjRunSettingsPanel;
		private Panel _mobjDragDropSignPanel;
		private Panel mobjSwitchUserLoginPanel;
		private frmMsgListener mfrmMsgListener;
		private frmMouseRoutine mobjMouseRecorderForm;
		private frmImageEditor _mobjImageEditorForm;
		private frmImageEditor _mobjImagePreviewForm;
		private frmImageEditor _mobjPhotoEditorForm;
		private frmBotflows _mobjDeclairedBotflows;
		private frmDiag_View mobjViewBrowsersForm;
		private frmDiag_View mobjViewEmulatorsForm;
		private frmDiag_View mobjViewWorkbooksForm;
		private frmDiag_View mobjViewPdfsForm;
		private frmDiag_View mobjUIAInspectorForm;
		private frmDiag_EmulatorDictionary mobjEmulatorDictionaryForm;
		private frmDiag_Stack mobjRunStackForm;
		private frmDiag_Stack mobjTestStackForm;
		private frmDiag_LoopTrackers mobjLoopTrackersForm;
		private frmDiag_History mobjHistoryForm;
		private frmDiag_UnlockerStatus mobjUnlockerStatusForm;
		private frmDiag_View mobjSAPInspectorForm;
		private string mstrCommandLine;
		private bool mblnDiagMode;
		private int mintBotPort;
		private bool mblnInitializing;
		private bool mblnCloseRequested;
		private bool mblnMovingMainDivider;
		private menmStartupStep mvenmStartupStep;
		private int mintDividerLocPercent;
		private bool mblnShowSideBars;
		private bool mblnSilentMode;
		private bool mblnFoxtrotX;
		private bool mblnBotMode;
		private bool mblnHandleCommandLineArguments;
		private bool mblnProcessDoubleClick;
		private genmOpMode mvenmStartUpOpMode;
		private bool mblnSuppressStartupMsgs;
		private bool mblnClosedByCloseMeFromBot;
		private bool mblnPromptForDirtySave;
		private bool mblnAutoSave;
		private bool mblnFormMaximizedBeforeTargeting;
		private menmFoxtrotLogoPosition mvenmCurrentFoxtrotLogoPosition;
		private bool mblnLogoIsMoving;
		private bool mblnToolbarInitialized;
		private bool mblnDisplayTrialCountdownBar;
		private bool mblnDisplayNotificationBar;
		private genmProductVersionUpdate mvenmProductVersionUpdate;
		private string mstrNotificationBarIconKey;
		private string mstrNotificationBarText;
		private string mstrNotificationBarLinkText;
		private bool mblnBotFlowLicenseModel;
		private bool mblnBotFlowIsPublished;
		private string mstrUnpublishedBarIconKey;
		private string mstrUnpublishedBarText;
		private string mstrPublishBarLinkText;
		private bool mblnMenuItemAdded;
		private bool mblnContextMenuEnabled;
		private bool mblnQuickEditEnabled;
		private genmAction mvenmAddedItemActionType;
		private bool mblnTaskEditorHasFocus;
		private bool mblnSearchForward;
		private bool mblnShowWarningSystemIcon;
		private bool mblnSwitchingUser;
		private bool mblnStartedByService;
		private bool mblnStartedByLocalHub;
		private genmItemsToSearch mvenmItemsToSearch;
		private string mstrStringToSearch;
		private bool mblnNewSearch;
		private genmSortOrder mvenmCurrentSearchSortOrder;
		private bool mblnFullSpeedLock;
		private frmRunRemote_Tiny mobjRunRemoteTiny;
		private bool mblnDecryptAllFilesInFolder;
		private menmSearchToolsMode mvenmSearchToolsMode;

		/// <summary>
		/// Each wrapped field below follows the same pattern: the setter detaches every handler
		/// from the old instance before attaching them to the new one. Assigning a new instance
		/// therefore never leaves handlers on a discarded object, and assigning null simply unhooks
		/// them all. Synchronized makes the swap one locked step per form instance.
		/// </summary>
		private CSessionStarter mobjSessionStarter
		{
			get
			{
				return _mobjSessionStarter;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				CSessionStarter.ShowOfflineMsgEventHandler local1 = mobjLicActivationHelper_ShowOfflineMsg;
				CSessionStarter.DisplayReleaseUpdateNotificationBarEventHandler local2 = mobjSessionStarter_DisplayReleaseUpdateNotificationBar;
				CSessionStarter.HideReleaseUpdateNotificationBarEventHandler local3 = mobjSessionStarter_HideReleaseUpdateNotificationBar;
				CSessionStarter.SessionInitEventHandler local4 = mobjSessionStarter_SessionInit;
				CSessionStarter.ShowLoginFormEventHandler local5 = mobjSessionStarter_ShowLoginForm;
				CSessionStarter.ShowUnauthorizedVersionMsgEventHandler local6 = mobjSessionStarter_ShowUnauthorizedVersionMsg;
				CSessionStarter.UserChangeCompletedEventHandler local7 = mobjSessionStarter_UserChangeCompleted;
				var obj = _mobjSessionStarter;
				if (obj != null)
				{
					obj.ShowOfflineMsg -= local1;
					obj.DisplayReleaseUpdateNotificationBar -= local2;
					obj.HideReleaseUpdateNotificationBar -= local3;
					obj.SessionInit -= local4;
					obj.ShowLoginForm -= local5;
					obj.ShowUnauthorizedVersionMsg -= local6;
					obj.UserChangeCompleted -= local7;
				}
				_mobjSessionStarter = value;
				obj = _mobjSessionStarter;
				if (obj != null)
				{
					obj.ShowOfflineMsg += local1;
					obj.DisplayReleaseUpdateNotificationBar += local2;
					obj.HideReleaseUpdateNotificationBar += local3;
					obj.SessionInit += local4;
					obj.ShowLoginForm += local5;
					obj.ShowUnauthorizedVersionMsg += local6;
					obj.UserChangeCompleted += local7;
				}
			}
		}
		private CDiag mobjDiag
		{
			get
			{
				return _mobjDiag;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				CDiag.DiagToolsModeChangedEventHandler local1 = mobjDiag_DiagToolsModeChanged;
				CDiag.DisplayTraceLogEventHandler local2 = mobjDiag_DisplayTraceLog;
				CDiag.InsertDiagHeaderInfoEventHandler local3 = mobjDiag_InsertDiagHeaderInfo;
				CDiag.StartDiagnosticTraceEventHandler local4 = mobjDiag_StartDiagnosticTrace;
				CDiag.StopDiagnosticTraceEventHandler local5 = mobjDiag_StopDiagnosticTrace;
				var obj = _mobjDiag;
				if (obj != null)
				{
					obj.DiagToolsModeChanged -= local1;
					obj.DisplayTraceLog -= local2;
					obj.InsertDiagHeaderInfo -= local3;
					obj.StartDiagnosticTrace -= local4;
					obj.StopDiagnosticTrace -= local5;
				}
				_mobjDiag = value;
				obj = _mobjDiag;
				if (obj != null)
				{
					obj.DiagToolsModeChanged += local1;
					obj.DisplayTraceLog += local2;
					obj.InsertDiagHeaderInfo += local3;
					obj.StartDiagnosticTrace += local4;
					obj.StopDiagnosticTrace += local5;
				}
			}
		}
		private CTheme mobjTheme
		{
			get
			{
				return _mobjTheme;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				CTheme.ThemeChangedEventHandler local1 = mobjThemes_ThemeChanged;
				var obj = _mobjTheme;
				if (obj != null)
				{
					obj.ThemeChanged -= local1;
				}
				_mobjTheme = value;
				obj = _mobjTheme;
				if (obj != null)
				{
					obj.ThemeChanged += local1;
				}
			}
		}
		private CBotListener mobjBotListener
		{
			get
			{
				return _mobjBotListener;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				EventHandler<BotReceivedMsgEventArgs> local1 = mobjBotListener_BotReceivedMsgEvent;
				var obj = _mobjBotListener;
				if (obj != null)
				{
					obj.BotReceivedMsgEvent -= local1;
				}
				_mobjBotListener = value;
				obj = _mobjBotListener;
				if (obj != null)
				{
					obj.BotReceivedMsgEvent += local1;
				}
			}
		}
		private CSession mobjSession
		{
			get
			{
				return _mobjSession;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				CSession.AfterCloseDatabaseEventHandler local1 = mobjSession_AfterCloseDatabase;
				CSession.ModeChangedEventHandler local2 = mobjSession_ModeChanged;
				CSession.AfterCloseProjectEventHandler local3 = mobjSession_AfterCloseProject;
				CSession.AfterOpenDatabaseEventHandler local4 = mobjSession_AfterOpenDatabase;
				CSession.AfterOpenProjectEventHandler local5 = mobjSession_AfterOpenProject;
				CSession.AfterSaveProjectEventHandler local6 = mobjSession_AfterSaveProject;
				CSession.BeforeOpenProjectEventHandler local7 = mobjSession_BeforeOpenProject;
				CSession.BeforeSaveProjectEventHandler local8 = mobjSession_BeforeSaveProject;
				CSession.BotflowUnPublishedEventHandler local9 = mobjSession_BotflowUnPublished;
				CSession.ClearCurrentTaskEventHandler local10 = mobjSession_ClearCurrentTask;
				CSession.ClipboardAvailableEventHandler local11 = mobjSession_ClipboardAvailable;
				CSession.ClipboardUnavailableEventHandler local12 = mobjSession_ClipboardUnavailable;
				CSession.CloseRPABotEventHandler local13 = mobjSession_CloseRPABot;
				CSession.DirtyChangedEventHandler local14 = mobjSession_DirtyChanged;
				CSession.EmailAccountPromptForCommonFoldersEventHandler local15 = mobjSession_EmailAccountPromptForCommonFolders;
				CSession.EnableRedoButtonEventHandler local16 = mobjSession_EnableRedoButton;
				CSession.EnableUndoButtonEventHandler local17 = mobjSession_EnableUndoButton;
				CSession.OpenProjectLocationOnMainThreadEventHandler local18 = mobjSession_OpenProjectLocationOnMainThread;
				CSession.PrefsSavedEventHandler local19 = mobjSession_PrefsSaved;
				CSession.ProjectPublishChangedEventHandler local20 = mobjSession_ProjectPublishChanged;
				CSession.PromptUserToAddProjectItemEventEventHandler local21 = mobjSession_PromptUserToAddProjectItemEvent;
				CSession.RecordingStartedEventHandler local22 = mobjSession_RecordingStarted;
				CSession.RefreshViewEventHandler local23 = mobjSession_RefreshView;
				CSession.ShowDeclareFormEventHandler local24 = mobjSession_ShowDeclareForm;
				CSession.ShowDeclaredLimitReachedMsgEventHandler local25 = mobjSession_ShowDeclaredLimitReachedMsg;
				CSession.ShowManageDeclarationFormEventEventHandler local26 = mobjSession_ShowManageWebsitesFormEvent;
				CSession.ShowVariableContextMenuEventEventHandler local27 = mobjSession_ShowVariableContextMenuEvent;
				CSession.RequestCloseImagePreviewFormEventHandler local28 = mobjSession_RequestCloseImagePreviewForm;
				CSession.RequestCloseImageViewerFormEventHandler local29 = mobjSession_RequestCloseImageViewerForm;
				CSession.RequestEditPhotoEventEventHandler local30 = mobjSession_RequestEditPhotoEvent;
				CSession.RequestMainFormStateChangeEventEventHandler local31 = mobjSession_RequestMainFormStateChangeEvent;
				CSession.RequestOpenImagePreviewFormEventHandler local32 = mobjSession_RequestOpenImagePreviewForm;
				CSession.RequestOpenImageViewerFormEventHandler local33 = mobjSession_RequestOpenImageViewerForm;
				CSession.RequestResetFoxtrotEventHandler local34 = mobjSession_RequestResetFoxtrot;
				CSession.RequestViewChangeEventEventHandler local35 = mobjSession_RequestViewChangeEvent;
				CSession.BasicTargetingToggledEventHandler local36 = mobjSession_BasicTargetingToggled;
				CSession.SelectorTargetingStartedEventEventHandler local37 = mobjSession_SelectorTargetingStartedEvent;
				CSession.SelectorTargetingStoppedEventEventHandler local38 = mobjSession_SelectorTargetingStoppedEvent;
				CSession.SessionTerminateEventHandler local39 = mobjSession_SessionTerminate;
				CSession.ShowConvertProjectAgainNoticeEventHandler local40 = mobjSession_ShowConvertProjectAgainNotice;
				CSession.ShowConvertProjectNoticeEventHandler local41 = mobjSession_ShowConvertProjectNotice;
				CSession.ShowExpressionBuilderEventEventHandler local42 = mobjSession_ShowExpressionBuilderEvent;
				CSession.ShowFileFolderPromptDialogEventHandler local43 = mobjSession_ShowFileFolderPromptDialog;
				CSession.ShowPromptEventHandler local44 = mobjSession_ShowPrompt;
				CSession.ShowPromptCredentialEventHandler local45 = mobjSession_ShowPromptCredential;
				CSession.StartRecordingEventEventHandler local46 = mobjSession_StartRecordingEvent;
				CSession.StayOnTopChangedEventHandler local47 = mobjSession_StayOnTopChanged;
				CSession.StopRecordingEventEventHandler local48 = mobjSession_StopRecordingEvent;
				CSession.UpdatePublisheBotflowEventHandler local49 = mobjSession_UpdatePublisheBotflow;
				CSession.BringTinyFormToFrontEventHandler local50 = mobjSession_BringTinyFormToFront;
				CSession.RequestEditActionEventEventHandler local51 = mobjSession_RequestEditActionEvent;
				CSession.SetActiveActionEventEventHandler local52 = mobjSession_SetActiveActionEvent;
				CSession.ActionsInTaskModifiedEventHandler local53 = mobjSession_ActionsInTaskModified;
				CSession.ItemsViewModifiedEventHandler local54 = mobjSession_ItemsViewModified;
				CSession.UpdateViewEventEventHandler local55 = mobjSession_UpdateViewEvent;
				var obj = _mobjSession;
				if (obj != null)
				{
					obj.AfterCloseDatabase -= local1;
					obj.ModeChanged -= local2;
					obj.AfterCloseProject -= local3;
					obj.AfterOpenDatabase -= local4;
					obj.AfterOpenProject -= local5;
					obj.AfterSaveProject -= local6;
					obj.BeforeOpenProject -= local7;
					obj.BeforeSaveProject -= local8;
					obj.BotflowUnPublished -= local9;
					obj.ClearCurrentTask -= local10;
					obj.ClipboardAvailable -= local11;
					obj.ClipboardUnavailable -= local12;
					obj.CloseRPABot -= local13;
					obj.DirtyChanged -= local14;
					obj.EmailAccountPromptForCommonFolders -= local15;
					obj.EnableRedoButton -= local16;
					obj.EnableUndoButton -= local17;
					obj.OpenProjectLocationOnMainThread -= local18;
					obj.PrefsSaved -= local19;
					obj.ProjectPublishChanged -= local20;
					obj.PromptUserToAddProjectItemEvent -= local21;
					obj.RecordingStarted -= local22;
					obj.RefreshView -= local23;
					obj.ShowDeclareForm -= local24;
					obj.ShowDeclaredLimitReachedMsg -= local25;
					obj.ShowManageDeclarationFormEvent -= local26;
					obj.ShowVariableContextMenuEvent -= local27;
					obj.RequestCloseImagePreviewForm -= local28;
					obj.RequestCloseImageViewerForm -= local29;
					obj.RequestEditPhotoEvent -= local30;
					obj.RequestMainFormStateChangeEvent -= local31;
					obj.RequestOpenImagePreviewForm -= local32;
					obj.RequestOpenImageViewerForm -= local33;
					obj.RequestResetFoxtrot -= local34;
					obj.RequestViewChangeEvent -= local35;
					obj.BasicTargetingToggled -= local36;
					obj.SelectorTargetingStartedEvent -= local37;
					obj.SelectorTargetingStoppedEvent -= local38;
					obj.SessionTerminate -= local39;
					obj.ShowConvertProjectAgainNotice -= local40;
					obj.ShowConvertProjectNotice -= local41;
					obj.ShowExpressionBuilderEvent -= local42;
					obj.ShowFileFolderPromptDialog -= local43;
					obj.ShowPrompt -= local44;
					obj.ShowPromptCredential -= local45;
					obj.StartRecordingEvent -= local46;
					obj.StayOnTopChanged -= local47;
					obj.StopRecordingEvent -= local48;
					obj.UpdatePublisheBotflow -= local49;
					obj.BringTinyFormToFront -= local50;
					obj.RequestEditActionEvent -= local51;
					obj.SetActiveActionEvent -= local52;
					obj.ActionsInTaskModified -= local53;
					obj.ItemsViewModified -= local54;
					obj.UpdateViewEvent -= local55;
				}
				_mobjSession = value;
				obj = _mobjSession;
				if (obj != null)
				{
					obj.AfterCloseDatabase += local1;
					obj.ModeChanged += local2;
					obj.AfterCloseProject += local3;
					obj.AfterOpenDatabase += local4;
					obj.AfterOpenProject += local5;
					obj.AfterSaveProject += local6;
					obj.BeforeOpenProject += local7;
					obj.BeforeSaveProject += local8;
					obj.BotflowUnPublished += local9;
					obj.ClearCurrentTask += local10;
					obj.ClipboardAvailable += local11;
					obj.ClipboardUnavailable += local12;
					obj.CloseRPABot += local13;
					obj.DirtyChanged += local14;
					obj.EmailAccountPromptForCommonFolders += local15;
					obj.EnableRedoButton += local16;
					obj.EnableUndoButton += local17;
					obj.OpenProjectLocationOnMainThread += local18;
					obj.PrefsSaved += local19;
					obj.ProjectPublishChanged += local20;
					obj.PromptUserToAddProjectItemEvent += local21;
					obj.RecordingStarted += local22;
					obj.RefreshView += local23;
					obj.ShowDeclareForm += local24;
					obj.ShowDeclaredLimitReachedMsg += local25;
					obj.ShowManageDeclarationFormEvent += local26;
					obj.ShowVariableContextMenuEvent += local27;
					obj.RequestCloseImagePreviewForm += local28;
					obj.RequestCloseImageViewerForm += local29;
					obj.RequestEditPhotoEvent += local30;
					obj.RequestMainFormStateChangeEvent += local31;
					obj.RequestOpenImagePreviewForm += local32;
					obj.RequestOpenImageViewerForm += local33;
					obj.RequestResetFoxtrot += local34;
					obj.RequestViewChangeEvent += local35;
					obj.BasicTargetingToggled += local36;
					obj.SelectorTargetingStartedEvent += local37;
					obj.SelectorTargetingStoppedEvent += local38;
					obj.SessionTerminate += local39;
					obj.ShowConvertProjectAgainNotice += local40;
					obj.ShowConvertProjectNotice += local41;
					obj.ShowExpressionBuilderEvent += local42;
					obj.ShowFileFolderPromptDialog += local43;
					obj.ShowPrompt += local44;
					obj.ShowPromptCredential += local45;
					obj.StartRecordingEvent += local46;
					obj.StayOnTopChanged += local47;
					obj.StopRecordingEvent += local48;
					obj.UpdatePublisheBotflow += local49;
					obj.BringTinyFormToFront += local50;
					obj.RequestEditActionEvent += local51;
					obj.SetActiveActionEvent += local52;
					obj.ActionsInTaskModified += local53;
					obj.ItemsViewModified += local54;
					obj.UpdateViewEvent += local55;
				}
			}
		}
		private CRun mobjRun
		{
			get
			{
				return _mobjRun;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				CRun.FullSpeedLockEventHandler local1 = mobjRun_FullSpeedLock;
				CRun.IgnoreBreakpointsToggledEventHandler local2 = mobjRun_IgnoreBreakpointsToggled;
				CRun.ProcessSingleActionEventHandler local3 = mobjRun_ProcessSingleAction;
				CRun.RunStateChangedEventHandler local4 = mobjRun_RunStateChanged;
				CRun.UpdateExecutionStatusEventEventHandler local5 = mobjRun_UpdateExecutionStatusEvent;
				CRun.UpdateStatAverageSpeedEventHandler local6 = mobjRun_UpdateStatAverageSpeed;
				CRun.UpdateStatCompletionTimeEventHandler local7 = mobjRun_UpdateStatCompletionTime;
				CRun.UpdateStatPerMinuteEventHandler local8 = mobjRun_UpdateStatPerMinute;
				CRun.UpdateStatRecordsCompletedEventHandler local9 = mobjRun_UpdateStatRecordsCompleted;
				CRun.UpdateStatRecordsRemainingEventHandler local10 = mobjRun_UpdateStatRunsRemaining;
				CRun.UpdateStatTimeElapsedEventHandler local11 = mobjRun_UpdateStatTimeElapsed;
				CRun.UpdateStatTimeRemainingEventHandler local12 = mobjRun_UpdateStatTimeRemaining;
				var obj = _mobjRun;
				if (obj != null)
				{
					obj.FullSpeedLock -= local1;
					obj.IgnoreBreakpointsToggled -= local2;
					obj.ProcessSingleAction -= local3;
					obj.RunStateChanged -= local4;
					obj.UpdateExecutionStatusEvent -= local5;
					obj.UpdateStatAverageSpeed -= local6;
					obj.UpdateStatCompletionTime -= local7;
					obj.UpdateStatPerMinute -= local8;
					obj.UpdateStatRecordsCompleted -= local9;
					obj.UpdateStatRecordsRemaining -= local10;
					obj.UpdateStatTimeElapsed -= local11;
					obj.UpdateStatTimeRemaining -= local12;
				}
				_mobjRun = value;
				obj = _mobjRun;
				if (obj != null)
				{
					obj.FullSpeedLock += local1;
					obj.IgnoreBreakpointsToggled += local2;
					obj.ProcessSingleAction += local3;
					obj.RunStateChanged += local4;
					obj.UpdateExecutionStatusEvent += local5;
					obj.UpdateStatAverageSpeed += local6;
					obj.UpdateStatCompletionTime += local7;
					obj.UpdateStatPerMinute += local8;
					obj.UpdateStatRecordsCompleted += local9;
					obj.UpdateStatRecordsRemaining += local10;
					obj.UpdateStatTimeElapsed += local11;
					obj.UpdateStatTimeRemaining += local12;
				}
			}
		}
		private ucStartupMsg_Login mobjStartupMsg_Login
		{
			get
			{
				return _mobjStartupMsg_Login;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				ucStartupMsg_Login.UserLogonEventHandler local1 = mobjStartupMsg_Login_UserLogon;
				ucStartupMsg_Login.SwitchUserEventHandler local2 = mobjStartupMsg_Login_SwitchUser;
				var obj = _mobjStartupMsg_Login;
				if (obj != null)
				{
					obj.UserLogon -= local1;
					obj.SwitchUser -= local2;
				}
				_mobjStartupMsg_Login = value;
				obj = _mobjStartupMsg_Login;
				if (obj != null)
				{
					obj.UserLogon += local1;
					obj.SwitchUser += local2;
				}
			}
		}
		private ucStartupMsg_MsgWithClose mobjStartupMsg_MsgWithClose
		{
			get
			{
				return _mobjStartupMsg_MsgWithClose;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				ucStartupMsg_MsgWithClose.CloseEventHandler local1 = mobjStartupMsg_MsgWithClose_Close;
				var obj = _mobjStartupMsg_MsgWithClose;
				if (obj != null)
				{
					obj.Close -= local1;
				}
				_mobjStartupMsg_MsgWithClose = value;
				obj = _mobjStartupMsg_MsgWithClose;
				if (obj != null)
				{
					obj.Close += local1;
				}
			}
		}
		private ucStartupMsg_MsgWithOk mobjStartupMsg_MsgWithOk
		{
			get
			{
				return _mobjStartupMsg_MsgWithOk;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				ucStartupMsg_MsgWithOk.OkEventHandler local1 = mobjStartupMsg_MsgWithOk_Ok;
				var obj = _mobjStartupMsg_MsgWithOk;
				if (obj != null)
				{
					obj.Ok -= local1;
				}
				_mobjStartupMsg_MsgWithOk = value;
				obj = _mobjStartupMsg_MsgWithOk;
				if (obj != null)
				{
					obj.Ok += local1;
				}
			}
		}
		private ucStartupMsg_SelectExperienceLevel mobjStartupMsg_SelectExperienceLevel
		{
			get
			{
				return _mobjStartupMsg_SelectExperienceLevel;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				ucStartupMsg_SelectExperienceLevel.RequestHelpEventHandler local1 = mobjStartupMsg_SelectExperienceLevel_RequestHelp;
				ucStartupMsg_SelectExperienceLevel.ExperienceLevelSelectedEventHandler local2 = mobjStartupMsg_SelectExperienceLevel_ExperienceLevelSelected;
				var obj = _mobjStartupMsg_SelectExperienceLevel;
				if (obj != null)
				{
					obj.RequestHelp -= local1;
					obj.ExperienceLevelSelected -= local2;
				}
				_mobjStartupMsg_SelectExperienceLevel = value;
				obj = _mobjStartupMsg_SelectExperienceLevel;
				if (obj != null)
				{
					obj.RequestHelp += local1;
					obj.ExperienceLevelSelected += local2;
				}
			}
		}
		private ucPassword mobjDecryptPassword_Login
		{
			get
			{
				return _mobjDecryptPassword_Login;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				ucPassword.ConfrimEventHandler local1 = mobjDecryptPassword_confirm;
				var obj = _mobjDecryptPassword_Login;
				if (obj != null)
				{
					obj.Confrim -= local1;
				}
				_mobjDecryptPassword_Login = value;
				obj = _mobjDecryptPassword_Login;
				if (obj != null)
				{
					obj.Confrim += local1;
				}
			}
		}
		private ucAccountPanel mobjAccountPanel
		{
			get
			{
				return _mobjAccountPanel;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				ucAccountPanel.ChangePasswordEventHandler local1 = mobjAccountPanel_ChangePassword;
				ucAccountPanel.ExperienceLevelChangedEventHandler local2 = mobjAccountPanel_ExperienceLevelChanged;
				EventHandler local3 = mobjAccountPanel_LostFocus;
				ucAccountPanel.MenuHoveredEventHandler local4 = mobjAccountPanel_MenuHovered;
				EventHandler local5 = mobjAccountPanel_MouseLeave;
				ucAccountPanel.RequestEditPhotoEventEventHandler local6 = mobjAccountPanel_RequestEditPhotoEvent;
				ucAccountPanel.ShowMyWebsitesFormEventHandler local7 = mobjAccountPanel_ShowMyWebsitesForm;
				ucAccountPanel.ShowPreferencesFormEventHandler local8 = mobjAccountPanel_ShowPreferencesForm;
				ucAccountPanel.SignOutClickedEventHandler local9 = mobjAccountPanel_SignOutClicked;
				ucAccountPanel.SwitchUserClickedEventHandler local10 = mobjAccountPanel_SwitchUserClicked;
				var obj = _mobjAccountPanel;
				if (obj != null)
				{
					obj.ChangePassword -= local1;
					obj.ExperienceLevelChanged -= local2;
					obj.LostFocus -= local3;
					obj.MenuHovered -= local4;
					obj.MouseLeave -= local5;
					obj.RequestEditPhotoEvent -= local6;
					obj.ShowMyWebsitesForm -= local7;
					obj.ShowPreferencesForm -= local8;
					obj.SignOutClicked -= local9;
					obj.SwitchUserClicked -= local10;
				}
				_mobjAccountPanel = value;
				obj = _mobjAccountPanel;
				if (obj != null)
				{
					obj.ChangePassword += local1;
					obj.ExperienceLevelChanged += local2;
					obj.LostFocus += local3;
					obj.MenuHovered += local4;
					obj.MouseLeave += local5;
					obj.RequestEditPhotoEvent += local6;
					obj.ShowMyWebsitesForm += local7;
					obj.ShowPreferencesForm += local8;
					obj.SignOutClicked += local9;
					obj.SwitchUserClicked += local10;
				}
			}
		}
		private ucAccountSubPanel mobjLanguagePanel
		{
			get
			{
				return _mobjLanguagePanel;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				EventHandler local1 = mobjLanguagePanel_LostFocus;
				var obj = _mobjLanguagePanel;
				if (obj != null)
				{
					obj.LostFocus -= local1;
				}
				_mobjLanguagePanel = value;
				obj = _mobjLanguagePanel;
				if (obj != null)
				{
					obj.LostFocus += local1;
				}
			}
		}
		private ucAccountSubPanel mobjExperienceLevelPanel
		{
			get
			{
				return _mobjExperienceLevelPanel;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				ucAccountSubPanel.ExperienceLevelChangedEventHandler local1 = mobjExperienceLevelPanel_ExperienceLevelChanged;
				EventHandler local2 = mobjExperienceLevelPanel_LostFocus;
				var obj = _mobjExperienceLevelPanel;
				if (obj != null)
				{
					obj.ExperienceLevelChanged -= local1;
					obj.LostFocus -= local2;
				}
				_mobjExperienceLevelPanel = value;
				obj = _mobjExperienceLevelPanel;
				if (obj != null)
				{
					obj.ExperienceLevelChanged += local1;
					obj.LostFocus += local2;
				}
			}
		}
		private ucAccountSubPanel mobjThemePanel
		{
			get
			{
				return _mobjThemePanel;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				EventHandler local1 = mobjThemePanel_LostFocus;
				var obj = _mobjThemePanel;
				if (obj != null)
				{
					obj.LostFocus -= local1;
				}
				_mobjThemePanel = value;
				obj = _mobjThemePanel;
				if (obj != null)
				{
					obj.LostFocus += local1;
				}
			}
		}
		private ucRunSettingsPanel mobjRunSettingsPanel
		{
			get
			{
				return _mobjRunSettingsPanel;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				EventHandler local1 = mobjRunSettingsPanel_Leave;
				ucRunSettingsPanel.UpdateRunSettingsTextEventHandler local2 = mobjRunSettingsPanel_UpdateRunSettingsText;
				ucRunSettingsPanel.OpenDataEventHandler local3 = mobjRunSettingsPanel_OpenData;
				var obj = _mobjRunSettingsPanel;
				if (obj != null)
				{
					obj.Leave -= local1;
					obj.UpdateRunSettingsText -= local2;
					obj.OpenData -= local3;
				}
				_mobjRunSettingsPanel = value;
				obj = _mobjRunSettingsPanel;
				if (obj != null)
				{
					obj.Leave += local1;
					obj.UpdateRunSettingsText += local2;
					obj.OpenData += local3;
				}
			}
		}
		private Panel mobjDragDropSignPanel
		{
			get
			{
				return _mobjDragDropSignPanel;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				PaintEventHandler local1 = mobjDragDropSignPanel_Paint;
				var obj = _mobjDragDropSignPanel;
				if (obj != null)
				{
					obj.Paint -= local1;
				}
				_mobjDragDropSignPanel = value;
				obj = _mobjDragDropSignPanel;
				if (obj != null)
				{
					obj.Paint += local1;
				}
			}
		}
		private frmImageEditor mobjImageEditorForm
		{
			get
			{
				return _mobjImageEditorForm;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				FormClosedEventHandler local1 = mobjImageEditorForm_FormClosed;
				var obj = _mobjImageEditorForm;
				if (obj != null)
				{
					obj.FormClosed -= local1;
				}
				_mobjImageEditorForm = value;
				obj = _mobjImageEditorForm;
				if (obj != null)
				{
					obj.FormClosed += local1;
				}
			}
		}
		private frmImageEditor mobjImagePreviewForm
		{
			get
			{
				return _mobjImagePreviewForm;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				FormClosedEventHandler local1 = mobjImagePreviewForm_FormClosed;
				var obj = _mobjImagePreviewForm;
				if (obj != null)
				{
					obj.FormClosed -= local1;
				}
				_mobjImagePreviewForm = value;
				obj = _mobjImagePreviewForm;
				if (obj != null)
				{
					obj.FormClosed += local1;
				}
			}
		}
		private frmImageEditor mobjPhotoEditorForm
		{
			get
			{
				return _mobjPhotoEditorForm;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				FormClosedEventHandler local1 = mobjPhotoEditorForm_FormClosed;
				var obj = _mobjPhotoEditorForm;
				if (obj != null)
				{
					obj.FormClosed -= local1;
				}
				_mobjPhotoEditorForm = value;
				obj = _mobjPhotoEditorForm;
				if (obj != null)
				{
					obj.FormClosed += local1;
				}
			}
		}
		private frmBotflows mobjDeclairedBotflows
		{
			get
			{
				return _mobjDeclairedBotflows;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				frmBotflows.BotflowUnPublishedEventHandler local1 = mobjfrmBotflow_BotflowUnPublished;
				var obj = _mobjDeclairedBotflows;
				if (obj != null)
				{
					obj.BotflowUnPublished -= local1;
				}
				_mobjDeclairedBotflows = value;
				obj = _mobjDeclairedBotflows;
				if (obj != null)
				{
					obj.BotflowUnPublished += local1;
				}
			}
		}

		public genmFoxtrotBuildType BuildType
		{
			get
			{
				return mvenmBUILD_TYPE;
			}
			set
			{
				mvenmBUILD_TYPE = value;
			}
		}
		public CRun Run
		{
			get
			{
				return mobjRun;
			}
			set
			{
				mobjRun = value;
			}
		}
		public bool TestsPassed
		{
			get
			{
				return mblnTestsPassed;
			}
			set
			{
				mblnTestsPassed = value;
			}
		}

		private void mobjDragDropSignPanel_Paint(object sender, PaintEventArgs e)
		{
		}

		/// <summary>
		/// Waits on the calling thread until the run leaves the Running state, checking once a
		/// second, then closes the form on the UI thread. Calling this on the UI thread while a run
		/// depends on that thread would never return.
		/// </summary>
		private void mobjSession_CloseRPABot()
		{
			try
			{
				while (Run.RunState == genmRunState.Running)
				{
					Thread.Sleep(1000);
				}
				if (this.InvokeRequired)
				{
					// Close must run on the thread that owns the form, so calls from other threads
					// are marshalled with Invoke.
					this.Invoke(new MethodInvoker(() => Close()));
				}
				else
				{
					Close();
				}
			}
			catch (Exception ex)
			{
				// Records the error in the VB Err object so its number and description can be
				// logged, then clears it so no stale error remains set.
				ProjectData.SetProjectError(ex);
				int intErrNumber = Microsoft.VisualBasic.Information.Err().Number;
				string strErrDescription = Microsoft.VisualBasic.Information.Err().Description;
				modDiag.MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription);
				ProjectData.ClearProjectError();
			}
		}

		private void mobjSession_OpenProjectLocationOnMainThread(string strRemoteID, string strProjectName)
		{
			try
			{
				if (mobjDiag != null && mobjDiag.IsTraceOn)
				{
					mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Blue, -1);
				}
				// The project is opened on the UI thread; the bool[] wrapper only carries the
				// result back through Invoke and is not read. The remote id is set afterwards, so
				// it is stored only once OpenProject has returned.
				this.Invoke(new Func<bool[]>(() => new bool[] { mobjSession.Project.OpenProject(modLicense.ghwndFTAppHandle, strProjectName, false, false, false, true, true, true, true, false, false) }));
				mobjSession.Project.RemoteProjectID = strRemoteID;
				if (mobjDiag != null && mobjDiag.IsTraceOn)
				{
					mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Blue, -1);
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				int intErrNumber = Microsoft.VisualBasic.Information.Err().Number;
				string strErrDescription = Microsoft.VisualBasic.Information.Err().Description;
				modDiag.MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription);
				ProjectData.ClearProjectError();
			}
		}

		/// <summary>
		/// Handles one command from the hub, arriving on the listener's thread rather than the UI
		/// thread. Each case that touches the project or run marshals the work with Invoke, so the
		/// handler blocks until the UI thread finishes it. The shape of e.Response differs by
		/// command, and the hub reads it by index, so element order and array length must not
		/// change.
		/// </summary>
		private void mobjBotListener_BotReceivedMsgEvent(object sender, BotReceivedMsgEventArgs e)
		{
			int intThreadID = Thread.CurrentThread.ManagedThreadId;
			int intProcessID = Process.GetCurrentProcess().Id;
			MethodBase objMethod = MethodBase.GetCurrentMethod();
			object[] aryReturn = null;
			CVersion objMgrVersion = null;
			string strHubMachineName = string.Empty;

			bool IsTracing()
			{
				return mobjDiag != null && mobjDiag.IsTraceOn;
			}

			void TraceItem(string strText, int intIndent = 0)
			{
				if (IsTracing())
				{
					mobjDiag.AddTraceItem(objMethod, strText, intIndent, 0, false, genmTraceLineColor.Default, true, false, intThreadID);
				}
			}

			void TraceError(Exception ex)
			{
				if (IsTracing())
				{
					mobjDiag.AddTraceItem(objMethod, "Error = '" + ex.Message + "'", 0, 0, false, genmTraceLineColor.Default, true, false, -1);
				}
			}

			string BotStateText()
			{
				return "The current BotRunState = (" + mobjBotRunState.BotRunState.ToString() + "), Current BotRunState_Detail = (" + mobjBotRunState.BotRunState_Detail.ToString() + ")";
			}

			void TraceRecord(string strPrefix, CRecord objRecord)
			{
				TraceItem(strPrefix + "RecordNumber(" + Conversions.ToString(objRecord.RecordNumber) + "), QueueItemID(" + Conversions.ToString(objRecord.QueueItemID) + "), ProjectID(" + objRecord.ProjectID + ")");
				// Field values are printed with ToString; a null field value prints as empty.
				foreach (KeyValuePair<string, object> objField in (IDictionary<string, object>)objRecord.FieldValueDictionary)
				{
					TraceItem("[" + objField.Key + "] = [" + objField.Value?.ToString() + "]", 2);
				}
			}

			// The record-result layout is [version, record, state, detail]. The casts assume
			// exactly that order.
			void TraceRecordResult(object[] aryResult)
			{
				genmBotRunState venmState = (genmBotRunState)aryResult[2];
				genmBotRunState_Detail venmDetail = (genmBotRunState_Detail)aryResult[3];
				TraceItem("RETURN the BotRunState: " + venmState.ToString() + ")");
				TraceItem("RETURN the BotRunState_Detail: " + venmDetail.ToString() + ")");
				TraceRecord("RETURN the Record: ", (CRecord)aryResult[1]);
			}

			// The state-only layout is [version, state, detail].
			void TraceStateResult(object[] aryResult)
			{
				TraceItem("The return Values in aryReturn[0] -> Version = " + Conversions.ToString(aryResult[0]));
				TraceItem("The return Values in aryReturn[1] -> BotRunState = " + ((genmBotRunState)aryResult[1]).ToString());
				TraceItem("The return Values in aryReturn[2] -> BotRunState_Detail = " + ((genmBotRunState_Detail)aryResult[2]).ToString());
			}

			try
			{
				if (IsTracing())
				{
					mobjDiag.AddTraceEnter(objMethod, "intProcessID(" + Conversions.ToString(intProcessID) + ") -> EventType(" + e.Type.ToString() + ")", 0, genmTraceLineColor.Default, intThreadID);
				}
				switch (e.Type)
				{
					case genmBotTransactionEventType.CloseBot:
						strHubMachineName = Conversions.ToString(((object[])e.Parameters)[0]);
						TraceItem("HubMachineName(" + strHubMachineName + ")");
						// Close only honours a hub that this session is bound to and whose machine
						// name matches exactly, using a case-sensitive compare. Any other request
						// still gets the version/port reply below but leaves the bot running.
						if (mobjSession.SessionSettings.ControlledByHub && Operators.CompareString(strHubMachineName, mobjSession.SessionSettings.HubMachineName, false) == 0)
						{
							// Polls once a second, blocking the listener thread, until the current
							// run is no longer Running. There is no timeout, so a run that never
							// stops keeps this request from returning.
							while (mobjRun.RunState == genmRunState.Running)
							{
								TraceItem("This Bot is RUNNING (" + mobjRun.RunState.ToString() + ") -> Wait until it is finished before Closing");
								Thread.Sleep(1000);
							}
							TraceItem("This Bot is done running (" + mobjRun.RunState.ToString() + ") -> It will now CLOSE itself!");
							if (this.InvokeRequired)
							{
								this.Invoke(new MethodInvoker(() => Close()));
							}
							else
							{
								Close();
							}
						}
						else
						{
							TraceItem("This Bot is not controlled by a Hub OR the Hub's machine name did not match the stored value");
						}
						// The array has three slots but only two are filled; slot 2 stays null.
						aryReturn = new object[3];
						aryReturn[0] = GetExeVersionAsString();
						aryReturn[1] = mintBotPort;
						e.Response = aryReturn;
						break;

					case genmBotTransactionEventType.ReceiveProject:
						try
						{
							mobjBotRunState.BotRunState = genmBotRunState.ReceivingProject;
							mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.None;
							object[] aryParams = (object[])e.Parameters;
							objMgrVersion = new CVersion(Conversions.ToString(aryParams[0]));
							TraceItem("MgrVersion(" + objMgrVersion.GetVersionAsString() + ")");
							CRemotableProjectCore objRemotableProjectCore = (CRemotableProjectCore)aryParams[1];
							string strProjectName = Conversions.ToString(aryParams[3]);
							string strProjectID = Conversions.ToString(aryParams[2]);
							bool blnRet = false;
							int intErrorCode = 0;
							string strErrorDescription = "";
							string strUserDomainName = Environment.UserDomainName;
							string strUserName = Environment.UserName;
							TraceItem("Bef -> Invoke(ReceiveProjectFromMgr(strProjectID=" + strProjectID + ")");
							object[] aryInvokeParams = new object[] { objRemotableProjectCore, strProjectID, intErrorCode, strErrorDescription, strProjectName };
							// Invoke passes aryInvokeParams as the argument array, and the ref
							// parameters of ReceiveProjectFromMgr are written back into that
							// array, not into the locals. That is why intErrorCode and
							// strErrorDescription are re-read from slots 2 and 3 below, and why
							// the trace line above still shows their initial values.
							blnRet = Conversions.ToBoolean(this.Invoke(new ReceiveProjectFromMgrDelegate(ReceiveProjectFromMgr), aryInvokeParams));
							if (IsTracing())
							{
								TraceItem("Aft -> Invoke(ReceiveProjectFromMgr(strProjectID=" + strProjectID + ") -> Returned: blnRet(" + Conversions.ToString(blnRet) + "), intErrorCode(" + Conversions.ToString(intErrorCode) + "), strErrorDescription(" + strErrorDescription + ")");
								TraceItem("Aft -> Invoke(ReceiveProjectFromMgr(strProjectID=" + strProjectID + ") -> Returned: objParamArray[2](intErrorCode = " + Conversions.ToString(Conversions.ToInteger(aryInvokeParams[2])) + "), objParamArray[3](strErrorDescription = '" + Conversions.ToString(aryInvokeParams[3]) + "')");
							}
							// The ref outputs of ReceiveProjectFromMgr are slot 2 (error code) and
							// slot 3 (description) of aryInvokeParams, matching their position in
							// the delegate signature.
							intErrorCode = Conversions.ToInteger(aryInvokeParams[2]);
							strErrorDescription = Conversions.ToString(aryInvokeParams[3]);
							if (!blnRet)
							{
								mobjBotRunState.BotRunState = genmBotRunState.Error;
								mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.ProjectLoadFailed;
							}
							aryReturn = new object[6];
							aryReturn[0] = GetExeVersionAsString();
							aryReturn[1] = blnRet;
							aryReturn[2] = intErrorCode;
							aryReturn[3] = strErrorDescription;
							aryReturn[4] = strUserDomainName;
							aryReturn[5] = strUserName;
							e.Response = aryReturn;
						}
						catch (Exception ex)
						{
							TraceError(ex);
						}
						break;

					case genmBotTransactionEventType.CopyProjectFromShare:
						try
						{
							mobjBotRunState.BotRunState = genmBotRunState.CopyingProject;
							mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.None;
							object[] aryParams = (object[])e.Parameters;
							objMgrVersion = new CVersion(Conversions.ToString(aryParams[0]));
							TraceItem("MgrVersion(" + objMgrVersion.GetVersionAsString() + ")");
							string strSharedFilePath = Conversions.ToString(aryParams[1]);
							string strFileName = Conversions.ToString(aryParams[2]);
							int intQueueItemID = Conversions.ToInteger(aryParams[3]);
							bool blnRet = false;
							int intErrorCode = 0;
							string strErrorDescription = "";
							TraceItem("Bef -> Invoke(CopyProjectFromMgrShare(strSharedFilePath = '" + strSharedFilePath + "', strFileName = '" + strFileName + "', intQueueItemID = " + Conversions.ToString(intQueueItemID) + ")");
							object[] aryInvokeParams = new object[] { strSharedFilePath, strFileName, intQueueItemID, intErrorCode, strErrorDescription };
							blnRet = Conversions.ToBoolean(this.Invoke(new CopyProjectFromMgrShareDelegate(CopyProjectFromMgrShare), aryInvokeParams));
							if (IsTracing())
							{
								TraceItem("Aft -> Invoke(CopyProjectFromMgrShare(strSharedFilePath = " + strSharedFilePath + ") -> Returned: blnRet(" + Conversions.ToString(blnRet) + "), intErrorCode(" + Conversions.ToString(intErrorCode) + "), strErrorDescription(" + strErrorDescription + ")");
								TraceItem("Aft -> Invoke(CopyProjectFromMgrShare) -> Returned: objParamArray[3](intErrorCode = " + Conversions.ToString(Conversions.ToInteger(aryInvokeParams[3])) + "), objParamArray[4](strErrorDescription = '" + Conversions.ToString(aryInvokeParams[4]) + "')");
							}
							// For CopyProjectFromMgrShare the ref outputs sit in slots 3 and 4,
							// because three inputs come first.
							intErrorCode = Conversions.ToInteger(aryInvokeParams[3]);
							strErrorDescription = Conversions.ToString(aryInvokeParams[4]);
							if (!blnRet)
							{
								mobjBotRunState.BotRunState = genmBotRunState.Error;
								mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.ProjectLoadFailed;
							}
							aryReturn = new object[4];
							aryReturn[0] = GetExeVersionAsString();
							aryReturn[1] = blnRet;
							aryReturn[2] = intErrorCode;
							aryReturn[3] = strErrorDescription;
							e.Response = aryReturn;
						}
						catch (Exception ex)
						{
							TraceError(ex);
						}
						break;

					case genmBotTransactionEventType.ProcessRecord:
						try
						{
							mobjBotRunState.BotRunState = genmBotRunState.ProcessingRecord;
							mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.None;
							object[] aryParams = (object[])e.Parameters;
							objMgrVersion = new CVersion(Conversions.ToString(aryParams[0]));
							TraceItem("MgrVersion(" + objMgrVersion.GetVersionAsString() + ")");
							CRecord objRecord = (CRecord)aryParams[1];
							if (IsTracing())
							{
								TraceRecord("objRecord: ", objRecord);
							}
							// The record goes in through a ref parameter. The value returned to
							// the hub is the object[] built by ProcessBotRecord, whose slot 1 is
							// the record and slots 2 and 3 are state and detail, as
							// TraceRecordResult reads them.
							aryReturn = (object[])this.Invoke(new ProcessBotRecordDelegate(mobjSession.ProcessBotRecord), new object[] { objRecord });
							if (IsTracing())
							{
								TraceRecordResult(aryReturn);
							}
							e.Response = aryReturn;
							// CloseMe in the detail slot shuts the process down, but only when the
							// bot was started by the service. The response is assigned first so
							// the hub still receives this result before the session terminates.
							if ((genmBotRunState_Detail)aryReturn[3] == genmBotRunState_Detail.CloseMe && mblnStartedByService)
							{
								mblnClosedByCloseMeFromBot = true;
								mobjSession_SessionTerminate(false, false);
							}
						}
						catch (Exception ex)
						{
							TraceError(ex);
						}
						break;

					case genmBotTransactionEventType.GetBotRunState:
						try
						{
							object[] aryParams = (object[])e.Parameters;
							objMgrVersion = new CVersion(Conversions.ToString(aryParams[0]));
							TraceItem("MgrVersion(" + objMgrVersion.GetVersionAsString() + ")");
							aryReturn = new object[3];
							aryReturn[0] = GetExeVersionAsString();
							aryReturn[1] = mobjBotRunState.BotRunState;
							aryReturn[2] = mobjBotRunState.BotRunState_Detail;
							TraceItem("BotComputerName(" + Environment.MachineName + ") -> Return: BotRunState(" + mobjBotRunState.BotRunState.ToString() + "), BotRunState_Detail(" + mobjBotRunState.BotRunState_Detail.ToString() + ")");
							e.Response = aryReturn;
						}
						catch (Exception ex)
						{
							TraceError(ex);
						}
						break;

					case genmBotTransactionEventType.RecoverErroredBot:
						try
						{
							TraceItem("The Foxtror Manager is requesting the Bot to reset itself back to Ready state.");
							object[] aryParams = (object[])e.Parameters;
							objMgrVersion = new CVersion(Conversions.ToString(aryParams[0]));
							TraceItem("MgrVersion(" + objMgrVersion.GetVersionAsString() + ")");
							genmBotRunState_Detail venmBotStateDetail = (genmBotRunState_Detail)aryParams[1];
							TraceItem("BEF Call to mobjSession.RecoverErroredBot() BotComputerName(" + Environment.MachineName + ") -> " + BotStateText());
							aryReturn = (object[])this.Invoke(new RecoverErroredBotDelegate(mobjSession.RecoverErroredBot), new object[] { venmBotStateDetail, intThreadID });
							if (IsTracing())
							{
								TraceItem("AFT The call to  mobjSession.RecoverErroredBot() -> " + BotStateText());
								TraceStateResult(aryReturn);
							}
							e.Response = aryReturn;
						}
						catch (Exception ex)
						{
							TraceError(ex);
						}
						break;

					case genmBotTransactionEventType.RunSoloJob:
						try
						{
							TraceItem("The FoxHub is Requesting to -> Run a Solo job.");
							object[] aryParams = (object[])e.Parameters;
							objMgrVersion = new CVersion(Conversions.ToString(aryParams[0]));
							TraceItem("MgrVersion(" + objMgrVersion.GetVersionAsString() + ")");
							TraceItem("BEF Call to mobjSession.RunSoloJob() BotComputerName(" + Environment.MachineName + ") -> " + BotStateText());
							aryReturn = (object[])this.Invoke(new RunSoloJobDelegate(mobjSession.RunSoloJob), new object[] { intThreadID });
							if (IsTracing())
							{
								TraceItem("AFT The call to  mobjSession.RunSoloJob()");
								TraceStateResult(aryReturn);
							}
							e.Response = aryReturn;
							// RunSoloJob returns the short state layout (version, state, detail),
							// so the detail is at index 2 here, not at index 3 as it is for
							// ProcessRecord.
							if ((genmBotRunState_Detail)aryReturn[2] == genmBotRunState_Detail.CloseMe && mblnStartedByService)
							{
								mblnClosedByCloseMeFromBot = true;
								mobjSession_SessionTerminate(false, false);
							}
						}
						catch (Exception ex)
						{
							TraceError(ex);
						}
						break;

					case genmBotTransactionEventType.RunAfterTask:
						try
						{
							TraceItem("The FoxHub is Requesting to -> 'Run After Task'.");
							object[] aryParams = (object[])e.Parameters;
							objMgrVersion = new CVersion(Conversions.ToString(aryParams[0]));
							TraceItem("MgrVersion(" + objMgrVersion.GetVersionAsString() + ")");
							TraceItem("BEF Call to mobjSession.RunAfterTask() BotComputerName(" + Environment.MachineName + ") -> " + BotStateText());
							aryReturn = (object[])this.Invoke(new RunAfterTaskDelegate(mobjSession.RunAfterTask), new object[] { intThreadID });
							if (IsTracing())
							{
								TraceRecordResult(aryReturn);
							}
							e.Response = aryReturn;
						}
						catch (Exception ex)
						{
							TraceError(ex);
						}
						break;

					case genmBotTransactionEventType.PauseBot:
						try
						{
							object[] aryParams = (object[])e.Parameters;
							objMgrVersion = new CVersion(Conversions.ToString(aryParams[0]));
							TraceItem("MgrVersion(" + objMgrVersion.GetVersionAsString() + ")");
							TraceItem("BEF Call to mobjSession.PauseRunningBot() BotComputerName(" + Environment.MachineName + ") -> " + BotStateText());
							aryReturn = (object[])this.Invoke(new PauseRunningBotDelegate(mobjSession.PauseRunningBot), new object[] { intThreadID });
							e.Response = aryReturn;
							// A paused solo job returns the short state layout, a paused record run
							// the record-result layout, as for ResumeBot. The reply is set first, so
							// a trace that fails does not keep it from the hub.
							if (mobjSession.Run.RunSettings.IsRunningSoloJob)
							{
								if (IsTracing())
								{
									TraceItem("AFT The call to  mobjSession.PauseRunningBot()");
									TraceStateResult(aryReturn);
								}
							}
							else if (IsTracing())
							{
								TraceRecordResult(aryReturn);
							}
						}
						catch (Exception ex)
						{
							TraceError(ex);
						}
						break;

					case genmBotTransactionEventType.ResumeBot:
						try
						{
							TraceItem("INSIDE Case FOXEnum.genmBotTransactionEventType." + e.Type.ToString());
							object[] aryParams = (object[])e.Parameters;
							objMgrVersion = new CVersion(Conversions.ToString(aryParams[0]));
							TraceItem("MgrVersion(" + objMgrVersion.GetVersionAsString() + ")");
							TraceItem("BEF Call to mobjSession.ResumeRunningBot() BotComputerName(" + Environment.MachineName + ") -> " + BotStateText());
							aryReturn = (object[])this.Invoke(new ResumeRunningBotDelegate(mobjSession.ResumeRunningBot), new object[] { intThreadID });
							// A resumed solo job returns the short version/state/detail array,
							// while a resumed record run returns the record-result layout. Tracing
							// must pick the matching reader, or the casts in the helpers would
							// misread the slots.
							if (mobjSession.Run.RunSettings.IsRunningSoloJob)
							{
								if (IsTracing())
								{
									TraceItem("AFT The call to  mobjSession.ResumeRunningBot()");
									TraceStateResult(aryReturn);
								}
							}
							else if (IsTracing())
							{
								TraceRecordResult(aryReturn);
							}
							e.Response = aryReturn;
						}
						catch (Exception ex)
						{
							TraceError(ex);
						}
						break;

					case genmBotTransactionEventType.CloseProject:
						try
						{
							object[] aryParams = (object[])e.Parameters;
							objMgrVersion = new CVersion(Conversions.ToString(aryParams[0]));
							TraceItem("MgrVersion(" + objMgrVersion.GetVersionAsString() + ")");
							TraceItem("BEF Call to mobjSession.CloseProject() BotComputerName(" + Environment.MachineName + ") -> " + BotStateText());
							aryReturn = (object[])this.Invoke(new CloseProjectDelegate(CloseProjectFromMgr), new object[] { intThreadID });
							if (IsTracing())
							{
								TraceItem("AFT The call to mobjSession.CloseProject()");
								TraceStateResult(aryReturn);
							}
							e.Response = aryReturn;
						}
						catch (Exception ex)
						{
							TraceError(ex);
						}
						break;
				}
			}
			catch (Exception ex)
			{
				TraceError(ex);
			}
			finally
			{
				// objMgrVersion is created per request in most cases, and it is disposed here
				// whether the case succeeded or threw.
				if (objMgrVersion != null)
				{
					objMgrVersion.Dispose();
					objMgrVersion = null;
				}
				if (IsTracing())
				{
					mobjDiag.AddTraceExit(objMethod, "intProcessID(" + Conversions.ToString(intProcessID) + ") -> EventType(" + e.Type.ToString() + ")", 0, genmTraceLineColor.Default, intThreadID);
				}
			}
		}

		//Form overrides dispose to clean up the component list.
		[DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			// The try/finally runs base.Dispose even if disposing the component container throws.
			try
			{
				if (disposing && components != null)
				{
					components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		//Required by the Windows Form Designer
		private System.ComponentModel.IContainer components;

		private System.Windows.Forms.Panel _pnlSplash;
		private System.Windows.Forms.Panel _pnlMain;
		private System.Windows.Forms.ImageList _ilMain;
		private FOXControls.ucProjectBar _ucProjectBar1;
		private FOXControls.ucBuilderBar _ucBuilderBar1;
		private FOXControls.ucTaskEditor _ucTaskEditor1;
		private FOXControls.ucItemsView _ucItemsView1;
		private ValleMex.ccToolbar _tbrMain;
		private FOXControls.ucRunBar _ucRunBar1;
		private ValleMex.ccInfoPanel _ccInfoPanel1;
		private System.Windows.Forms.Panel _pnlHome;
		private System.Windows.Forms.Panel _pnlProject;
		private System.Windows.Forms.PictureBox _picFoxtrotLogo;
		private System.Windows.Forms.Label _lblStartupStatus;
		private FOXControls.ucHomeScreen _ucHomeScreen1;
		private System.Windows.Forms.ToolTip _ToolTip1;
		private System.Windows.Forms.Panel _pnlActivationMessages;
		private FOXControls.ucNotificationBar _ucNotificationBar1;
		private ValleMex.ccToolbar _tbrSearch;
		private ValleMex.ccDoubleBufferedPanel _pnlDivider;
		private FOXControls.ucTrialCountdownBar _ucTrialCountdownBar1;
		private ValleMex.ccToolbar _tbrDiag;
		private FOXControls.ucUnpublishedBar _UcUnpublishedBar1;

		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		[DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			var resources = new System.ComponentModel.ComponentResourceManager(typeof(frmMain));
			this.pnlSplash = new System.Windows.Forms.Panel();
			this.pnlActivationMessages = new System.Windows.Forms.Panel();
			this.lblStartupStatus = new System.Windows.Forms.Label();
			this.picFoxtrotLogo = new System.Windows.Forms.PictureBox();
			this.pnlMain = new System.Windows.Forms.Panel();
			this.tbrSearch = new ValleMex.ccToolbar();
			this.pnlHome = new System.Windows.Forms.Panel();
			this.ucHomeScreen1 = new FOXControls.ucHomeScreen();
			this.pnlProject = new System.Windows.Forms.Panel();
			this.pnlDivider = new ValleMex.ccDoubleBufferedPanel();
			this.ucBuilderBar1 = new FOXControls.ucBuilderBar();
			this.ccInfoPanel1 = new ValleMex.ccInfoPanel();
			this.ucProjectBar1 = new FOXControls.ucProjectBar();
			this.ucRunBar1 = new FOXControls.ucRunBar();
			this.ucTaskEditor1 = new FOXControls.ucTaskEditor();
			this.ucItemsView1 = new FOXControls.ucItemsView();
			this.tbrMain = new ValleMex.ccToolbar();
			this.ilMain = new System.Windows.Forms.ImageList(this.components);
			this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.tbrDiag = new ValleMex.ccToolbar();
			this.ucTrialCountdownBar1 = new FOXControls.ucTrialCountdownBar();
			this.ucNotificationBar1 = new FOXControls.ucNotificationBar();
			this.UcUnpublishedBar1 = new FOXControls.ucUnpublishedBar();
			this.pnlSplash.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)this.picFoxtrotLogo).BeginInit();
			this.pnlMain.SuspendLayout();
			this.pnlHome.SuspendLayout();
			this.pnlProject.SuspendLayout();
			this.SuspendLayout();
			//pnlSplash
			this.pnlSplash.BackColor = System.Drawing.Color.Red;
			this.pnlSplash.Controls.Add(this.pnlActivationMessages);
			this.pnlSplash.Controls.Add(this.lblStartupStatus);
			this.pnlSplash.Controls.Add(this.picFoxtrotLogo);
			this.pnlSplash.Location = new System.Drawing.Point(12, 105);
			this.pnlSplash.Name = "pnlSplash";
			this.pnlSplash.Size = new System.Drawing.Size(342, 519);
			this.pnlSplash.TabIndex = 6;
			//pnlActivationMessages
			this.pnlActivationMessages.Location = new System.Drawing.Point(mintCYTEMEX_FOXTROT_LOGO_LEFT_ADJUST, 295);
			this.pnlActivationMessages.Name = "pnlActivationMessages";
			this.pnlActivationMessages.Size = new System.Drawing.Size(244, 153);
			this.pnlActivationMessages.TabIndex = 2;
			//lblStartupStatus
			this.lblStartupStatus.AutoSize = true;
			this.lblStartupStatus.Font = new System.Drawing.Font("Segoe UI", 14.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(0));
			this.lblStartupStatus.ForeColor = System.Drawing.Color.White;
			this.lblStartupStatus.Location = new System.Drawing.Point(92, 258);
			this.lblStartupStatus.Name = "lblStartupStatus";
			this.lblStartupStatus.Size = new System.Drawing.Size(141, 25);
			this.lblStartupStatus.TabIndex = 1;
			this.lblStartupStatus.Text = "[Startup Status]";
			//picFoxtrotLogo
			this.picFoxtrotLogo.BackColor = System.Drawing.Color.FromArgb(Conversions.ToInteger(54), Conversions.ToInteger(169), Conversions.ToInteger(224));
			this.picFoxtrotLogo.Location = new System.Drawing.Point(38, 117);
			this.picFoxtrotLogo.Name = "picFoxtrotLogo";
			this.picFoxtrotLogo.Size = new System.Drawing.Size(247, 116);
			this.picFoxtrotLogo.TabIndex = 0;
			this.picFoxtrotLogo.TabStop = false;
			//pnlMain
			this.pnlMain.BackColor = System.Drawing.Color.FromArgb(Conversions.ToInteger(255), Conversions.ToInteger(255), Conversions.ToInteger(128));
			this.pnlMain.Controls.Add(this.UcUnpublishedBar1);
			this.pnlMain.Controls.Add(this.tbrSearch);
			this.pnlMain.Controls.Add(this.ucNotificationBar1);
			this.pnlMain.Controls.Add(this.pnlHome);
			this.pnlMain.Controls.Add(this.pnlProject);
			this.pnlMain.Controls.Add(this.tbrMain);
			this.pnlMain.Location = new System.Drawing.Point(360, 105);
			this.pnlMain.Name = "pnlMain";
			this.pnlMain.Size = new System.Drawing.Size(718, 519);
			this.pnlMain.TabIndex = 16;
			//tbrSearch
			this.tbrSearch.BackcolorExpanded = System.Drawing.Color.White;
			this.tbrSearch.BackcolorHovered = System.Drawing.Color.DarkBlue;
			this.tbrSearch.BlackedOut = false;
			this.tbrSearch.BlackOutColor = System.Drawing.Color.FromArgb(Conversions.ToInteger(200), Conversions.ToInteger(0), Conversions.ToInteger(0), Conversions.ToInteger(0));
			this.tbrSearch.ColorStyle = ValleMex.ccToolbar.genmToolbarColorStyle.SideBar;
			this.tbrSearch.ControlCore = null;
			this.tbrSearch.ForecolorExpanded = System.Drawing.Color.Black;
			this.tbrSearch.ForecolorHovered = System.Drawing.Color.White;
			this.tbrSearch.LabelDimmedForecolor = System.Drawing.Color.Gray;
			this.tbrSearch.LabelForecolor = System.Drawing.Color.Gray;
			this.tbrSearch.LineColor = System.Drawing.Color.Gray;
			this.tbrSearch.Location = new System.Drawing.Point(16, 84);
			this.tbrSearch.MenuBackcolor = System.Drawing.Color.Gray;
			this.tbrSearch.MenuBackcolorHovered = System.Drawing.Color.Blue;
			this.tbrSearch.MenuForecolor = System.Drawing.Color.Black;
			this.tbrSearch.MenuForecolorHovered = System.Drawing.Color.Black;
			this.tbrSearch.MenuLineColor = System.Drawing.Color.Black;
			this.tbrSearch.Name = "tbrSearch";
			this.tbrSearch.Redraw = true;
			this.tbrSearch.Size = new System.Drawing.Size(685, 33);
			this.tbrSearch.TabIndex = 35;
			//pnlHome
			this.pnlHome.BackColor = System.Drawing.Color.FromArgb(Conversions.ToInteger(54), Conversions.ToInteger(169), Conversions.ToInteger(224));
			this.pnlHome.Controls.Add(this.ucHomeScreen1);
			this.pnlHome.Location = new System.Drawing.Point(31, 155);
			this.pnlHome.Name = "pnlHome";
			this.pnlHome.Size = new System.Drawing.Size(655, 128);
			this.pnlHome.TabIndex = 17;
			//ucHomeScreen1
			this.ucHomeScreen1.BackColor = System.Drawing.Color.FromArgb(Conversions.ToInteger(54), Conversions.ToInteger(169), Conversions.ToInteger(224));
			this.ucHomeScreen1.BlackedOut = false;
			this.ucHomeScreen1.BotMode = false;
			this.ucHomeScreen1.Location = new System.Drawing.Point(22, 12);
			this.ucHomeScreen1.Name = "ucHomeScreen1";
			this.ucHomeScreen1.Redraw = true;
			this.ucHomeScreen1.Size = new System.Drawing.Size(613, 182);
			this.ucHomeScreen1.TabIndex = 31;
			//pnlProject
			this.pnlProject.BackColor = System.Drawing.Color.Orange;
			this.pnlProject.Controls.Add(this.pnlDivider);
			this.pnlProject.Controls.Add(this.ucBuilderBar1);
			this.pnlProject.Controls.Add(this.ccInfoPanel1);
			this.pnlProject.Controls.Add(this.ucProjectBar1);
			this.pnlProject.Controls.Add(this.ucRunBar1);
			this.pnlProject.Controls.Add(this.ucTaskEditor1);
			this.pnlProject.Controls.Add(this.ucItemsView1);
			this.pnlProject.Location = new System.Drawing.Point(31, 295);
			this.pnlProject.Name = "pnlProject";
			this.pnlProject.Size = new System.Drawing.Size(655, 240);
			this.pnlProject.TabIndex = 32;
			//pnlDivider
			this.pnlDivider.BackColor = System.Drawing.Color.Black;
			this.pnlDivider.Location = new System.Drawing.Point(326, 48);
			this.pnlDivider.Name = "pnlDivider";
			this.pnlDivider.Size = new System.Drawing.Size(15, 82);
			this.pnlDivider.TabIndex = 32;
			this.pnlDivider.Text = "CcDoubleBufferedPanel1";
			//ucBuilderBar1
			this.ucBuilderBar1.BackColor = System.Drawing.Color.FromArgb(Conversions.ToInteger(226), Conversions.ToInteger(230), Conversions.ToInteger(233));
			this.ucBuilderBar1.BlackedOut = false;
			this.ucBuilderBar1.Location = new System.Drawing.Point(22, 47);
			this.ucBuilderBar1.Name = "ucBuilderBar1";
			this.ucBuilderBar1.Redraw = true;
			this.ucBuilderBar1.Size = new System.Drawing.Size(125, 87);
			this.ucBuilderBar1.Style = FOXControls.ucBuilderBar.menmBuilderBarStyle.Default;
			this.ucBuilderBar1.TabIndex = 26;
			//ccInfoPanel1
			this.ccInfoPanel1.AverageSpeed = "-";
			this.ccInfoPanel1.BlackedOut = false;
			this.ccInfoPanel1.CompletionTime = "";
			this.ccInfoPanel1.Cursor = System.Windows.Forms.Cursors.Default;
			this.ccInfoPanel1.Location = new System.Drawing.Point(22, 140);
			this.ccInfoPanel1.Name = "ccInfoPanel1";
			this.ccInfoPanel1.PerMinute = "-";
			this.ccInfoPanel1.Redraw = true;
			this.ccInfoPanel1.RunsCompleted = "-";
			this.ccInfoPanel1.RunsRemaining = "-";
			this.ccInfoPanel1.Size = new System.Drawing.Size(613, 27);
			this.ccInfoPanel1.TabIndex = 31;
			this.ccInfoPanel1.Text = "CcInfoPanel1";
			this.ccInfoPanel1.TimeElapsed = "-";
			this.ccInfoPanel1.TimeRemaining = "-";
			//ucProjectBar1
			this.ucProjectBar1.BackColor = System.Drawing.Color.FromArgb(Conversions.ToInteger(226), Conversions.ToInteger(230), Conversions.ToInteger(233));
			this.ucProjectBar1.BlackedOut = false;
			this.ucProjectBar1.BotMode = false;
			this.ucProjectBar1.FullSpeedLock = false;
			this.ucProjectBar1.Location = new System.Drawing.Point(510, 47);
			this.ucProjectBar1.Name = "ucProjectBar1";
			this.ucProjectBar1.Project = null;
			this.ucProjectBar1.ProjectBarType = FOXControls.ucProjectBar.menmProjectBarType.Default;
			this.ucProjectBar1.Redraw = true;
			this.ucProjectBar1.Size = new System.Drawing.Size(125, 87);
			this.ucProjectBar1.TabIndex = 25;
			//ucRunBar1
			this.ucRunBar1.BackColor = System.Drawing.Color.White;
			this.ucRunBar1.BlackedOut = false;
			this.ucRunBar1.Location = new System.Drawing.Point(22, 173);
			this.ucRunBar1.Name = "ucRunBar1";
			this.ucRunBar1.Redraw = true;
			this.ucRunBar1.Size = new System.Drawing.Size(613, 45);
			this.ucRunBar1.TabIndex = 30;
			//ucTaskEditor1
			this.ucTaskEditor1.ActiveAction = FOXEnum.genmAction.None;
			this.ucTaskEditor1.BackColor = System.Drawing.Color.White;
			this.ucTaskEditor1.BlackedOut = false;
			this.ucTaskEditor1.Diag = null;
			this.ucTaskEditor1.DrawHighlight = true;
			this.ucTaskEditor1.FullSpeedLock = false;
			this.ucTaskEditor1.Location = new System.Drawing.Point(153, 47);
			this.ucTaskEditor1.Name = "ucTaskEditor1";
			this.ucTaskEditor1.Redraw = true;
			this.ucTaskEditor1.ShowingTaskRecording = false;
			this.ucTaskEditor1.ShowMenuButton = false;
			this.ucTaskEditor1.Size = new System.Drawing.Size(167, 87);
			this.ucTaskEditor1.TabIndex = 27;
			this.ucTaskEditor1.TaskToDisplay = null;
			//ucItemsView1
			this.ucItemsView1.BackColor = System.Drawing.Color.White;
			this.ucItemsView1.BlackedOut = false;
			this.ucItemsView1.ItemsViewType = FOXControls.ucItemsView.menmItemsViewType.Full;
			this.ucItemsView1.Location = new System.Drawing.Point(345, 47);
			this.ucItemsView1.Name = "ucItemsView1";
			this.ucItemsView1.Project = null;
			this.ucItemsView1.ProjectBar = null;
			this.ucItemsView1.Redraw = true;
			this.ucItemsView1.ShowMenuButton = false;
			this.ucItemsView1.Size = new System.Drawing.Size(159, 87);
			this.ucItemsView1.TabIndex = 0;
			//tbrMain
			this.tbrMain.BackcolorExpanded = System.Drawing.Color.White;
			this.tbrMain.BackcolorHovered = System.Drawing.Color.DarkBlue;
			this.tbrMain.BlackedOut = false;
			this.tbrMain.BlackOutColor = System.Drawing.Color.FromArgb(Conversions.ToInteger(200), Conversions.ToInteger(0), Conversions.ToInteger(0), Conversions.ToInteger(0));
			this.tbrMain.ColorStyle = ValleMex.ccToolbar.genmToolbarColorStyle.SideBar;
			this.tbrMain.ControlCore = null;
			this.tbrMain.ForecolorExpanded = System.Drawing.Color.Black;
			this.tbrMain.ForecolorHovered = System.Drawing.Color.White;
			this.tbrMain.LabelDimmedForecolor = System.Drawing.Color.Gray;
			this.tbrMain.LabelForecolor = System.Drawing.Color.Gray;
			this.tbrMain.LineColor = System.Drawing.Color.Gray;
			this.tbrMain.Location = new System.Drawing.Point(17, 48);
			this.tbrMain.MenuBackcolor = System.Drawing.Color.Gray;
			this.tbrMain.MenuBackcolorHovered = System.Drawing.Color.Blue;
			this.tbrMain.MenuForecolor = System.Drawing.Color.Black;
			this.tbrMain.MenuForecolorHovered = System.Drawing.Color.Black;
			this.tbrMain.MenuLineColor = System.Drawing.Color.Black;
			this.tbrMain.Name = "tbrMain";
			this.tbrMain.Redraw = true;
			this.tbrMain.Size = new System.Drawing.Size(684, 30);
			this.tbrMain.TabIndex = 28;
			//ilMain
			this.ilMain.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
			this.ilMain.ImageSize = new System.Drawing.Size(16, 16);
			this.ilMain.TransparentColor = System.Drawing.Color.Transparent;
			//tbrDiag
			this.tbrDiag.BackcolorExpanded = System.Drawing.Color.White;
			this.tbrDiag.BackcolorHovered = System.Drawing.Color.DarkBlue;
			this.tbrDiag.BlackedOut = false;
			this.tbrDiag.BlackOutColor = System.Drawing.Color.FromArgb(Conversions.ToInteger(200), Conversions.ToInteger(0), Conversions.ToInteger(0), Conversions.ToInteger(0));
			this.tbrDiag.ColorStyle = ValleMex.ccToolbar.genmToolbarColorStyle.SideBar;
			this.tbrDiag.ControlCore = null;
			this.tbrDiag.ForecolorExpanded = System.Drawing.Color.Black;
			this.tbrDiag.ForecolorHovered = System.Drawing.Color.White;
			this.tbrDiag.LabelDimmedForecolor = System.Drawing.Color.Gray;
			this.tbrDiag.LabelForecolor = System.Drawing.Color.Gray;
			this.tbrDiag.LineColor = System.Drawing.Color.Gray;
			this.tbrDiag.Location = new System.Drawing.Point(12, 12);
			this.tbrDiag.MenuBackcolor = System.Drawing.Color.Gray;
			this.tbrDiag.MenuBackcolorHovered = System.Drawing.Color.Blue;
			this.tbrDiag.MenuForecolor = System.Drawing.Color.Black;
			this.tbrDiag.MenuForecolorHovered = System.Drawing.Color.Black;
			this.tbrDiag.MenuLineColor = System.Drawing.Color.Black;
			this.tbrDiag.Name = "tbrDiag";
			this.tbrDiag.Redraw = true;
			this.tbrDiag.Size = new System.Drawing.Size(1066, 37);
			this.tbrDiag.TabIndex = 30;
			//ucTrialCountdownBar1
			this.ucTrialCountdownBar1.DisplayText = "";
			this.ucTrialCountdownBar1.Location = new System.Drawing.Point(12, 57);
			this.ucTrialCountdownBar1.Name = "ucTrialCountdownBar1";
			this.ucTrialCountdownBar1.Redraw = true;
			this.ucTrialCountdownBar1.Size = new System.Drawing.Size(1066, 37);
			this.ucTrialCountdownBar1.TabIndex = 20;
			//ucNotificationBar1
			this.ucNotificationBar1.BackColor = System.Drawing.Color.White;
			this.ucNotificationBar1.Cursor = System.Windows.Forms.Cursors.Hand;
			this.ucNotificationBar1.Location = new System.Drawing.Point(17, 11);
			this.ucNotificationBar1.Name = "ucNotificationBar1";
			this.ucNotificationBar1.Redraw = true;
			this.ucNotificationBar1.Size = new System.Drawing.Size(684, 31);
			this.ucNotificationBar1.TabIndex = 34;
			this.ucNotificationBar1.TabStop = false;
			//UcUnpublishedBar1
			this.UcUnpublishedBar1.Location = new System.Drawing.Point(17, 123);
			this.UcUnpublishedBar1.Name = "UcUnpublishedBar1";
			this.UcUnpublishedBar1.Redraw = true;
			this.UcUnpublishedBar1.Size = new System.Drawing.Size(684, 23);
			this.UcUnpublishedBar1.TabIndex = 33;
			this.UcUnpublishedBar1.TabStop = false;
			//frmMain
			this.AllowDrop = true;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6.0f, 13.0f);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.BackColor = System.Drawing.Color.White;
			this.ClientSize = new System.Drawing.Size(1123, 643);
			this.Controls.Add(this.tbrDiag);
			this.Controls.Add(this.ucTrialCountdownBar1);
			this.Controls.Add(this.pnlSplash);
			this.Controls.Add(this.pnlMain);
			this.DoubleBuffered = true;
			this.Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
			this.Name = "frmMain";
			this.Text = "Cytemex Foxtrot RPA";
			this.pnlSplash.ResumeLayout(false);
			this.pnlSplash.PerformLayout();
			((System.ComponentModel.ISupportInitialize)this.picFoxtrotLogo).EndInit();
			this.pnlMain.ResumeLayout(false);
			this.pnlHome.ResumeLayout(false);
			this.pnlProject.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		internal virtual System.Windows.Forms.Panel pnlSplash
		{
			get
			{
				return _pnlSplash;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_pnlSplash = value;
			}
		}
		private Panel pnlMain
		{
			get
			{
				return _pnlMain;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_pnlMain = value;
			}
		}
		internal virtual System.Windows.Forms.ImageList ilMain
		{
			get
			{
				return _ilMain;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_ilMain = value;
			}
		}
		internal virtual ucProjectBar ucProjectBar1
		{
			get
			{
				return _ucProjectBar1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				ucProjectBar.ImportClickedEventHandler local1 = ucProjectBar1_ImportClicked;
				EventHandler local2 = ucProjectBar1_MouseLeave;
				ucProjectBar.StartBlackoutEventHandler local3 = ucProjectBar1_StartBlackout;
				ucProjectBar.StopBlackOutEventHandler local4 = ucProjectBar1_StopBlackOut;
				ucProjectBar.ViewChangedEventHandler local5 = ucProjectBar1_ViewChanged;
				var obj = _ucProjectBar1;
				if (obj != null)
				{
					obj.ImportClicked -= local1;
					obj.MouseLeave -= local2;
					obj.StartBlackout -= local3;
					obj.StopBlackOut -= local4;
					obj.ViewChanged -= local5;
				}
				_ucProjectBar1 = value;
				obj = _ucProjectBar1;
				if (obj != null)
				{
					obj.ImportClicked += local1;
					obj.MouseLeave += local2;
					obj.StartBlackout += local3;
					obj.StopBlackOut += local4;
					obj.ViewChanged += local5;
				}
			}
		}
		internal virtual ucBuilderBar ucBuilderBar1
		{
			get
			{
				return _ucBuilderBar1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				ucBuilderBar.DiagOnEventHandler local1 = ucBuilderBar1_DiagOn;
				ucBuilderBar.FTErrorEventHandler local2 = ucBuilderBar1_FTError;
				EventHandler local3 = ucBuilderBar1_MouseLeave;
				ucBuilderBar.RecorderStoppedEventHandler local4 = ucBuilderBar1_RecorderStopped;
				ucBuilderBar.StartBlackoutEventHandler local5 = ucBuilderBar1_StartBlackout;
				ucBuilderBar.StopBlackOutEventHandler local6 = ucBuilderBar1_StopBlackOut;
				var obj = _ucBuilderBar1;
				if (obj != null)
				{
					obj.DiagOn -= local1;
					obj.FTError -= local2;
					obj.MouseLeave -= local3;
					obj.RecorderStopped -= local4;
					obj.StartBlackout -= local5;
					obj.StopBlackOut -= local6;
				}
				_ucBuilderBar1 = value;
				obj = _ucBuilderBar1;
				if (obj != null)
				{
					obj.DiagOn += local1;
					obj.FTError += local2;
					obj.MouseLeave += local3;
					obj.RecorderStopped += local4;
					obj.StartBlackout += local5;
					obj.StopBlackOut += local6;
				}
			}
		}
		internal virtual ucTaskEditor ucTaskEditor1
		{
			get
			{
				return _ucTaskEditor1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				ucTaskEditor.MenuButtonClickedEventHandler local1 = ucTaskEditor1_MenuButtonClicked;
				ucTaskEditor.SelectionChangedEventHandler local2 = ucTaskEditor1_SelectionChanged;
				ucTaskEditor.ShowContextMenuEventHandler local3 = ucTaskEditor1_ShowContextMenu;
				ucTaskEditor.StartActionSearchEventHandler local4 = ucTaskEditor1_StartActionSearch;
				var obj = _ucTaskEditor1;
				if (obj != null)
				{
					obj.MenuButtonClicked -= local1;
					obj.SelectionChanged -= local2;
					obj.ShowContextMenu -= local3;
					obj.StartActionSearch -= local4;
				}
				_ucTaskEditor1 = value;
				obj = _ucTaskEditor1;
				if (obj != null)
				{
					obj.MenuButtonClicked += local1;
					obj.SelectionChanged += local2;
					obj.ShowContextMenu += local3;
					obj.StartActionSearch += local4;
				}
			}
		}
		internal virtual FOXControls.ucItemsView ucItemsView1
		{
			get
			{
				return _ucItemsView1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				ucItemsView.ApplyCredentialSelectionToContextMenusEventHandler local1 = ucItemsView1_ApplyCredentialSelectionToContextMenus;
				ucItemsView.ApplyTaskSelectionToContextMenusEventHandler local2 = ucItemsView1_ApplyTaskSelectionToContextMenus;
				ucItemsView.SessionErrorEventHandler local3 = ucItemsView1_SessionError;
				ucItemsView.MenuButtonClickedEventHandler local4 = ucItemsView1_MenuButtonClicked;
				ucItemsView.RefreshProjectViewEventHandler local5 = ucItemsView1_RefreshProjectView;
				ucItemsView.SetMenuItemCheckEventHandler local6 = ucItemsView1_SetMenuItemCheck;
				ucItemsView.SetMenuItemVisibilityEventHandler local7 = ucItemsView1_SetMenuItemVisibility;
				ucItemsView.ShowContextMenuEventHandler local8 = ucItemsView1_ShowContextMenu;
				ucItemsView.ShowContextMenuByNameEventHandler local9 = ucItemsView1_ShowContextMenuByName;
				ucItemsView.ShowFilterMenuEventHandler local10 = ucItemsView1_ShowFilterMenu;
				ucItemsView.StartBlackoutEventHandler local11 = ucItemsView1_StartBlackout;
				ucItemsView.StopBlackoutEventHandler local12 = ucItemsView1_StopBlackout;
				ucItemsView.ViewChangedEventHandler local13 = ucItemsView1_ViewChanged;
				var obj = _ucItemsView1;
				if (obj != null)
				{
					obj.ApplyCredentialSelectionToContextMenus -= local1;
					obj.ApplyTaskSelectionToContextMenus -= local2;
					obj.SessionError -= local3;
					obj.MenuButtonClicked -= local4;
					obj.RefreshProjectView -= local5;
					obj.SetMenuItemCheck -= local6;
					obj.SetMenuItemVisibility -= local7;
					obj.ShowContextMenu -= local8;
					obj.ShowContextMenuByName -= local9;
					obj.ShowFilterMenu -= local10;
					obj.StartBlackout -= local11;
					obj.StopBlackout -= local12;
					obj.ViewChanged -= local13;
				}
				_ucItemsView1 = value;
				obj = _ucItemsView1;
				if (obj != null)
				{
					obj.ApplyCredentialSelectionToContextMenus += local1;
					obj.ApplyTaskSelectionToContextMenus += local2;
					obj.SessionError += local3;
					obj.MenuButtonClicked += local4;
					obj.RefreshProjectView += local5;
					obj.SetMenuItemCheck += local6;
					obj.SetMenuItemVisibility += local7;
					obj.ShowContextMenu += local8;
					obj.ShowContextMenuByName += local9;
					obj.ShowFilterMenu += local10;
					obj.StartBlackout += local11;
					obj.StopBlackout += local12;
					obj.ViewChanged += local13;
				}
			}
		}
		internal virtual ValleMex.ccToolbar tbrMain
		{
			get
			{
				return _tbrMain;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				ccToolbar.ItemClickedEventHandler local1 = tbrMain_ItemClicked;
				ccToolbar.MenuItemClickedEventHandler local2 = tbrMain_MenuItemClicked;
				EventHandler local3 = tbrMain_Move;
				var obj = _tbrMain;
				if (obj != null)
				{
					obj.ItemClicked -= local1;
					obj.MenuItemClicked -= local2;
					obj.Move -= local3;
				}
				_tbrMain = value;
				obj = _tbrMain;
				if (obj != null)
				{
					obj.ItemClicked += local1;
					obj.MenuItemClicked += local2;
					obj.Move += local3;
				}
			}
		}
		internal virtual ucRunBar ucRunBar1
		{
			get
			{
				return _ucRunBar1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				ucRunBar.BotPausedEventHandler local1 = ucRunBar1_BotPaused;
				ucRunBar.BotResumedEventHandler local2 = ucRunBar1_BotResumed;
				ucRunBar.HideRunSettingsPanelEventHandler local3 = ucRunBar1_HideRunSettingsPanel;
				ucRunBar.ResetInfoPanelStatsEventHandler local4 = ucRunBar1_ResetInfoPanelStats;
				ucRunBar.ShowRunSettingsPanelEventHandler local5 = ucRunBar1_ShowRunSettingsPanel;
				ucRunBar.UpdateRunSettingsPanelAfterDatabaseChangeEventHandler local6 = ucRunBar1_UpdateRunSettingsPanelAfterDatabaseChange;
				var obj = _ucRunBar1;
				if (obj != null)
				{
					obj.BotPaused -= local1;
					obj.BotResumed -= local2;
					obj.HideRunSettingsPanel -= local3;
					obj.ResetInfoPanelStats -= local4;
					obj.ShowRunSettingsPanel -= local5;
					obj.UpdateRunSettingsPanelAfterDatabaseChange -= local6;
				}
				_ucRunBar1 = value;
				obj = _ucRunBar1;
				if (obj != null)
				{
					obj.BotPaused += local1;
					obj.BotResumed += local2;
					obj.HideRunSettingsPanel += local3;
					obj.ResetInfoPanelStats += local4;
					obj.ShowRunSettingsPanel += local5;
					obj.UpdateRunSettingsPanelAfterDatabaseChange += local6;
				}
			}
		}
		internal virtual ccInfoPanel ccInfoPanel1
		{
			get
			{
				return _ccInfoPanel1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				ccInfoPanel.ExpandedStateChangedEventHandler local1 = ccInfoPanel1_ExpandedStateChanged;
				var obj = _ccInfoPanel1;
				if (obj != null)
				{
					obj.ExpandedStateChanged -= local1;
				}
				_ccInfoPanel1 = value;
				obj = _ccInfoPanel1;
				if (obj != null)
				{
					obj.ExpandedStateChanged += local1;
				}
			}
		}
		internal virtual System.Windows.Forms.Panel pnlHome
		{
			get
			{
				return _pnlHome;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_pnlHome = value;
			}
		}
		internal virtual System.Windows.Forms.Panel pnlProject
		{
			get
			{
				return _pnlProject;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_pnlProject = value;
			}
		}
		internal virtual System.Windows.Forms.PictureBox picFoxtrotLogo
		{
			get
			{
				return _picFoxtrotLogo;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_picFoxtrotLogo = value;
			}
		}
		internal virtual System.Windows.Forms.Label lblStartupStatus
		{
			get
			{
				return _lblStartupStatus;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_lblStartupStatus = value;
			}
		}
		internal virtual ucHomeScreen ucHomeScreen1
		{
			get
			{
				return _ucHomeScreen1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				ucHomeScreen.HelpButtonClickedEventHandler local1 = ucHomeScreen1_HelpButtonClicked;
				ucHomeScreen.NewProjectButtonClickedEventHandler local2 = ucHomeScreen1_NewProjectButtonClicked;
				ucHomeScreen.OpenProjectEventHandler local3 = ucHomeScreen1_OpenProject;
				ucHomeScreen.OpenProjectButtonClickedEventHandler local4 = ucHomeScreen1_OpenProjectButtonClicked;
				ucHomeScreen.ShowRecentItemMenuEventHandler local5 = ucHomeScreen1_ShowRecentItemMenu;
				ucHomeScreen.ShowRecentListMenuEventHandler local6 = ucHomeScreen1_ShowRecentListMenu;
				var obj = _ucHomeScreen1;
				if (obj != null)
				{
					obj.HelpButtonClicked -= local1;
					obj.NewProjectButtonClicked -= local2;
					obj.OpenProject -= local3;
					obj.OpenProjectButtonClicked -= local4;
					obj.ShowRecentItemMenu -= local5;
					obj.ShowRecentListMenu -= local6;
				}
				_ucHomeScreen1 = value;
				obj = _ucHomeScreen1;
				if (obj != null)
				{
					obj.HelpButtonClicked += local1;
					obj.NewProjectButtonClicked += local2;
					obj.OpenProject += local3;
					obj.OpenProjectButtonClicked += local4;
					obj.ShowRecentItemMenu += local5;
					obj.ShowRecentListMenu += local6;
				}
			}
		}
		internal virtual System.Windows.Forms.ToolTip ToolTip1
		{
			get
			{
				return _ToolTip1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_ToolTip1 = value;
			}
		}
		private Panel pnlActivationMessages
		{
			get
			{
				return _pnlActivationMessages;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_pnlActivationMessages = value;
			}
		}
		internal virtual FOXControls.ucNotificationBar ucNotificationBar1
		{
			get
			{
				return _ucNotificationBar1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				ucNotificationBar.ClickedMoreInfoLinkEventHandler local1 = ucNotificationBar1_ClickedMoreInfoLink;
				ucNotificationBar.NotificationBarClosedEventHandler local2 = ucNotificationBar1_NotificationBarClosed;
				var obj = _ucNotificationBar1;
				if (obj != null)
				{
					obj.ClickedMoreInfoLink -= local1;
					obj.NotificationBarClosed -= local2;
				}
				_ucNotificationBar1 = value;
				obj = _ucNotificationBar1;
				if (obj != null)
				{
					obj.ClickedMoreInfoLink += local1;
					obj.NotificationBarClosed += local2;
				}
			}
		}
		internal virtual ccToolbar tbrSearch
		{
			get
			{
				return _tbrSearch;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				ccToolbar.ComboBeforeExpandEventHandler local1 = tbrSearch_ComboBeforeExpand;
				ccToolbar.ComboSelectChangedEventHandler local2 = tbrSearch_ComboSelectionChanged;
				ccToolbar.ItemClickedEventHandler local3 = tbrSearch_ItemClicked;
				ccToolbar.TextboxKeyDownEventHandler local4 = tbrSearch_TextboxKeyDown;
				ccToolbar.TextBoxTextChangedEventHandler local5 = tbrSearch_TextBoxTextChanged;
				var obj = _tbrSearch;
				if (obj != null)
				{
					obj.ComboBeforeExpand -= local1;
					obj.ComboSelectChanged -= local2;
					obj.ItemClicked -= local3;
					obj.TextboxKeyDown -= local4;
					obj.TextBoxTextChanged -= local5;
				}
				_tbrSearch = value;
				obj = _tbrSearch;
				if (obj != null)
				{
					obj.ComboBeforeExpand += local1;
					obj.ComboSelectChanged += local2;
					obj.ItemClicked += local3;
					obj.TextboxKeyDown += local4;
					obj.TextBoxTextChanged += local5;
				}
			}
		}
		internal virtual ValleMex.ccDoubleBufferedPanel pnlDivider
		{
			get
			{
				return _pnlDivider;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				MouseEventHandler local1 = pnlDivider_MouseDown;
				MouseEventHandler local2 = pnlDivider_MouseMove;
				MouseEventHandler local3 = pnlDivider_MouseUp;
				var obj = _pnlDivider;
				if (obj != null)
				{
					obj.MouseDown -= local1;
					obj.MouseMove -= local2;
					obj.MouseUp -= local3;
				}
				_pnlDivider = value;
				obj = _pnlDivider;
				if (obj != null)
				{
					obj.MouseDown += local1;
					obj.MouseMove += local2;
					obj.MouseUp += local3;
				}
			}
		}
		internal virtual ucTrialCountdownBar ucTrialCountdownBar1
		{
			get
			{
				return _ucTrialCountdownBar1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_ucTrialCountdownBar1 = value;
			}
		}
		internal virtual ccToolbar tbrDiag
		{
			get
			{
				return _tbrDiag;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				ccToolbar.ItemClickedEventHandler local1 = tbrDiag_ItemClicked;
				ccToolbar.MenuItemClickedEventHandler local2 = tbrDiag_MenuItemClicked;
				var obj = _tbrDiag;
				if (obj != null)
				{
					obj.ItemClicked -= local1;
					obj.MenuItemClicked -= local2;
				}
				_tbrDiag = value;
				obj = _tbrDiag;
				if (obj != null)
				{
					obj.ItemClicked += local1;
					obj.MenuItemClicked += local2;
				}
			}
		}
		internal virtual ucUnpublishedBar UcUnpublishedBar1
		{
			get
			{
				return _UcUnpublishedBar1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				ucUnpublishedBar.ClickedPublishLinkEventHandler local1 = UcUnpublishedBar1_ClickedPublishLink;
				var obj = _UcUnpublishedBar1;
				if (obj != null)
				{
					obj.ClickedPublishLink -= local1;
				}
				_UcUnpublishedBar1 = value;
				obj = _UcUnpublishedBar1;
				if (obj != null)
				{
					obj.ClickedPublishLink += local1;
				}
			}
		}

		/// <summary>
		/// Signatures used to marshal hub commands onto the UI thread with Invoke. Their ref
		/// parameters come back through the Invoke argument array, so parameter order fixes which
		/// array slot each output occupies.
		/// </summary>
		private delegate object[] CloseProjectDelegate(int intThreadID);
		private delegate bool CopyProjectFromMgrShareDelegate(string strSharedFilePath, string strFileName, int intQueueItemID, ref int intErrorCode, ref string strErrorDescription);
		private delegate object[] PauseRunningBotDelegate(int intThreadID);
		private delegate object[] ProcessBotRecordDelegate(ref CRecord objRecord);
		private delegate bool ReceiveProjectFromMgrDelegate(ref CRemotableProjectCore objRemotableProjectCore, string strProjectID, ref int intErrorCode, ref string strErrorDescription, string strProjectName);
		private delegate object[] RecoverErroredBotDelegate(genmBotRunState_Detail venmBotStateDetail, int intThreadID);
		private delegate object[] ResumeRunningBotDelegate(int intThreadID);
		private delegate object[] RunAfterTaskDelegate(int intThreadID);
		private delegate object[] RunSoloJobDelegate(int intThreadID);

		/// <summary>
		/// Values 0 and 1 are the two positions the logo can take, middle and top.
		/// </summary>
		private enum menmFoxtrotLogoPosition : int
		{
			Middle = 0,
			Top = 1,
		}

		private enum menmSearchToolsMode : int
		{
			Off = 0,
			Toolbar = 1,
			Pane = 2,
		}
	}
}
