/*
 * Builds the application's main window and acts as the endpoint for commands that a hub sends to
 * this bot. String keys name the items of the main, popup, hotkey and diagnostic menus. Wrapped
 * fields hold the session, run, diagnostics, theme, listener, startup messages, panels and child
 * controls, and each setter moves the form's event handlers from the old object to the new one.
 * InitializeComponent lays out a splash panel beside a main panel that holds the home and project
 * panels, the toolbars and the bars. Hub commands arrive through the bot listener's event on its
 * own thread; the handler unpacks an object[] of parameters, marshals the work onto the UI thread
 * through the private delegate types, and replies with an object[] whose layout depends on the
 * command. Most cases read mobjSession and mobjBotRunState without a null check, so both must be
 * assigned before commands arrive; otherwise the case throws, the exception is only traced, and
 * e.Response stays unset.
 */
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

		/// <summary>
		/// Keys of the diagnostic menus. A child key's value is its parent's value plus a suffix,
		/// so mnuLogStart belongs under mnuLog. Each value is written out in full rather than built
		/// from the parent constant, so renaming a parent's value does not rename its children.
		/// </summary>
		private const string mstrDIAGMENUKEY_LOG = "mnuLog";
		private const string mstrDIAGMENUKEY_LOG_STARTTOFILE = "mnuLogStartToFile";
		private const string mstrDIAGMENUKEY_LOG_DIV1 = "mnuLogDiv1";
		private const string mstrDIAGMENUKEY_LOG_START = "mnuLogStart";
		private const string mstrDIAGMENUKEY_LOG_STOP = "mnuLogStop";
		private const string mstrDIAGMENUKEY_LOG_CANCEL = "mnuLogCancel";
		/// <summary>
		/// Within the technology block, nested keys join their parts with underscores, down to four
		/// levels in mnuTechnology_Emulators_ConnectionDetails_NoConnections. The Log block above
		/// appends its suffixes with no separator, so code that splits keys on underscores would
		/// treat the two blocks differently.
		/// </summary>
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
		/// <summary>
		/// The constant name ends in INSPECT but its value ends in Inspector, as the UIA inspect
		/// key below also does. Any lookup matches on the value, so that text is what must stay
		/// stable.
		/// </summary>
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
		/// <summary>
		/// This value, mnuTools, is the same text as mstrMENUKEY_TOOLS further down. A search by
		/// the text alone cannot tell the diagnostic Tools key from the main one, and changing one
		/// constant leaves the other as it is.
		/// </summary>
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
		/// <summary>
		/// The constant is named POWERTARGETIN_ROBUST as it stands. Its value keeps the full
		/// mnuToolsPowerTargeting prefix shared with the Off and Simple keys above it.
		/// </summary>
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
		/// <summary>
		/// The audit keys put an underscore after mnuTools, unlike the other Tools children, which
		/// append their suffix directly, so their values do not share the mnuToolsX pattern.
		/// </summary>
		private const string mstrDIAGMENUKEY_TOOLS_AUDIT = "mnuTools_Audit";
		private const string mstrDIAGMENUKEY_TOOLS_AUDIT_RUNCOUNT = "mnuTools_Audit_RunCount";

		/// <summary>
		/// Menu keys are string ids used to find items in the toolbars and context menus, so
		/// changing a value breaks any lookup that uses the old text.
		/// </summary>
		private const string mstrMENUKEY_RETURNTOPROJECT = "RETURNTOPROJECT";
		/// <summary>
		/// Unlike RETURNTOPROJECT above, the remaining main menu keys carry the mnu prefix and
		/// append each child's name to the parent's value with no separator; for example,
		/// mnuProject becomes mnuProjectSave for the save item.
		/// </summary>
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
		/// <summary>
		/// The QuickEdit children follow a header key with one key per connection kind. Each value
		/// is mnuEditQuickEdit plus the kind's name, so a new connection kind needs its own
		/// constant written in the same form.
		/// </summary>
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
		/// <summary>
		/// TurnOn and TurnOff have mirrored child lists: AllRecords, Div1, CurrentRecord,
		/// TaggedRecords and UntaggedRecords. An entry added to one block has no partner in the
		/// other until it is added there as well.
		/// </summary>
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
		/// <summary>
		/// Many popup blocks share Add, Edit, Delete and, often, Duplicate children written as the
		/// popup's value plus the action name. The values are independent literals, so every new
		/// popup entry needs a constant of its own.
		/// </summary>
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
		/// <summary>
		/// The CREDENTIALS constants keep Passwords in the values of the parent and its Add, Edit
		/// and Delete children, while the lock, unlock and lock-div values use Credentials. The
		/// block therefore does not share one text prefix, and a prefix match on mnuPopupPasswords
		/// misses the lock entries.
		/// </summary>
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
		/// <summary>
		/// The value of RUNBEFOREDIV is mnuPopupTasksDiv2, which follows the Div numbering of this
		/// block rather than the constant's name.
		/// </summary>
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
		/// <summary>
		/// The hotkey keys use the same string-id form as the menu keys, under the mnuHotkeys
		/// parent. They cover diagnostics, master refresh, the three mode keys, permanent deletion
		/// of a mail message, and script and step execution.
		/// </summary>
		private const string mstrMENUKEY_HOTKEYS = "mnuHotkeys";
		private const string mstrMENUKEY_HOTKEYS_DIAGNOSTICS = "mnuHotkeysDiagnostics";
		private const string mstrMENUKEY_HOTKEYS_MASTERREFRESH = "mnuHotkeysMasterRefresh";
		private const string mstrMENUKEY_HOTKEYS_BEGINNERMODE = "mnuHotkeysBeginnerMode";
		private const string mstrMENUKEY_HOTKEYS_PROFESSIONALMODE = "mnuHotkeysProfessionalMode";
		private const string mstrMENUKEY_HOTKEYS_EXPERTMODE = "mnuHotkeysExpertMode";
		private const string mstrMENUKEY_HOTKEYS_PERMANENTLYDELETEMAILMESSAGE = "mnuHotkeysPermanentlyDeleteEmailMessage";
		private const string mstrMENUKEY_HOTKEYS_EXECUTESCRIPT = "mnuHotkeysExecuteScript";
		private const string mstrMENUKEY_HOTKEYS_EXECUTESTEP = "mnuHotkeysExecuteStep";

		/// <summary>
		/// Fixed pixel sizes, each pair given as width then height: 830 by 570 for the switch-user
		/// popup and 432 by 278 for the password popup.
		/// </summary>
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

		/// <summary>
		/// Backing value for the public BuildType property, which reads and writes it with no check
		/// or notification.
		/// </summary>
		private genmFoxtrotBuildType mvenmBUILD_TYPE;
		/// <summary>
		/// Backing value for TestsPassed. It starts false, the default for a bool field, until
		/// something sets the property.
		/// </summary>
		private bool mblnTestsPassed;
		private CBuildDef mobjBuildDef;
		/// <summary>
		/// Underscore-prefixed fields store the wrapped properties further down. Assign through the
		/// property, such as mobjSessionStarter, and not the field: writing the field directly
		/// skips the handler swap, which leaves the form attached to the old object and deaf to the
		/// new one.
		/// </summary>
		private CSessionStarter _mobjSessionStarter;
		private CDiag _mobjDiag;
		private ImageList mobjMainImageList;
		private CTheme _mobjTheme;
		private CHubClient mobjHubClient;
		/// <summary>
		/// Storage for the listener whose BotReceivedMsgEvent delivers hub commands. Replacing it
		/// through mobjBotListener moves that one subscription to the new listener.
		/// </summary>
		private CBotListener _mobjBotListener;
		private CServiceClient mobjServiceClient;
		/// <summary>
		/// Bot state shared with the hub command handler, which reads and writes it on the listener
		/// thread. ReceiveProject, CopyProjectFromShare and ProcessRecord set it before their work,
		/// the two project cases set Error with ProjectLoadFailed when they fail, and
		/// GetBotRunState reports it back to the hub.
		/// </summary>
		private CBotRunState mobjBotRunState;
		private CLanguage mobjLanguage;
		private CSession _mobjSession;
		private CRun _mobjRun;
		/// <summary>
		/// Held as a plain field without a wrapper property, so assigning it attaches no handlers.
		/// </summary>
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
		/// <summary>
		/// Several diagnostic views share the frmDiag_View type but are kept in separate fields,
		/// one per view. Like the other child forms declared here, they are plain fields, so
		/// assigning one attaches nothing, unlike the image editor forms, whose wrappers hook
		/// FormClosed.
		/// </summary>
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
		/// <summary>
		/// Port reported back to the hub in slot 1 of the CloseBot reply.
		/// </summary>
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
		/// <summary>
		/// Records that shutdown came from a CloseMe result. The hub handler sets it before calling
		/// mobjSession_SessionTerminate, so anything that reads it during termination already sees
		/// true.
		/// </summary>
		private bool mblnClosedByCloseMeFromBot;
		private bool mblnPromptForDirtySave;
		private bool mblnAutoSave;
		private bool mblnFormMaximizedBeforeTargeting;
		/// <summary>
		/// Holds one of the two menmFoxtrotLogoPosition values declared at the end of the class.
		/// </summary>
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
		/// <summary>
		/// Gates the CloseMe shutdown in the ProcessRecord and RunSoloJob hub commands. When it is
		/// false, a CloseMe detail still goes back to the hub in the reply, but the process keeps
		/// running.
		/// </summary>
		private bool mblnStartedByService;
		private bool mblnStartedByLocalHub;
		private genmItemsToSearch mvenmItemsToSearch;
		private string mstrStringToSearch;
		private bool mblnNewSearch;
		private genmSortOrder mvenmCurrentSearchSortOrder;
		private bool mblnFullSpeedLock;
		private frmRunRemote_Tiny mobjRunRemoteTiny;
		private bool mblnDecryptAllFilesInFolder;
		/// <summary>
		/// Holds one of the three menmSearchToolsMode values: Off, Toolbar or Pane.
		/// </summary>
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
				// The seven handlers are taken into locals once and reused for both the removals
				// and the additions. Delegates compare equal by target and method, so removal
				// would match the earlier addition even with new delegate objects; the locals only
				// avoid building each delegate twice.
				CSessionStarter.ShowOfflineMsgEventHandler local1 = mobjLicActivationHelper_ShowOfflineMsg;
				CSessionStarter.DisplayReleaseUpdateNotificationBarEventHandler local2 = mobjSessionStarter_DisplayReleaseUpdateNotificationBar;
				CSessionStarter.HideReleaseUpdateNotificationBarEventHandler local3 = mobjSessionStarter_HideReleaseUpdateNotificationBar;
				CSessionStarter.SessionInitEventHandler local4 = mobjSessionStarter_SessionInit;
				CSessionStarter.ShowLoginFormEventHandler local5 = mobjSessionStarter_ShowLoginForm;
				CSessionStarter.ShowUnauthorizedVersionMsgEventHandler local6 = mobjSessionStarter_ShowUnauthorizedVersionMsg;
				CSessionStarter.UserChangeCompletedEventHandler local7 = mobjSessionStarter_UserChangeCompleted;
				// The old instance is read first. When it is null, as on the first assignment, the
				// detach block is skipped.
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
				// The field changes between the two blocks. If the same instance is assigned
				// again, each handler is removed and then added back, so repeated assignment still
				// leaves exactly one subscription per event rather than two.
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
		/// <summary>
		/// Diagnostics object whose events start, stop and display tracing. Every trace call in
		/// this file first tests it for null and IsTraceOn, so leaving it null turns tracing off
		/// rather than causing a failure.
		/// </summary>
		private CDiag mobjDiag
		{
			get
			{
				return _mobjDiag;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _mobjDiag;
				if (obj != null)
				{
					obj.DiagToolsModeChanged -= mobjDiag_DiagToolsModeChanged;
					obj.DisplayTraceLog -= mobjDiag_DisplayTraceLog;
					obj.InsertDiagHeaderInfo -= mobjDiag_InsertDiagHeaderInfo;
					obj.StartDiagnosticTrace -= mobjDiag_StartDiagnosticTrace;
					obj.StopDiagnosticTrace -= mobjDiag_StopDiagnosticTrace;
				}
				_mobjDiag = value;
				obj = _mobjDiag;
				if (obj != null)
				{
					obj.DiagToolsModeChanged += mobjDiag_DiagToolsModeChanged;
					obj.DisplayTraceLog += mobjDiag_DisplayTraceLog;
					obj.InsertDiagHeaderInfo += mobjDiag_InsertDiagHeaderInfo;
					obj.StartDiagnosticTrace += mobjDiag_StartDiagnosticTrace;
					obj.StopDiagnosticTrace += mobjDiag_StopDiagnosticTrace;
				}
			}
		}
		/// <summary>
		/// Theme object with a single ThemeChanged event, handled by mobjThemes_ThemeChanged. The
		/// handler name says Themes while the field says Theme, so a search by one spelling will
		/// not find the other.
		/// </summary>
		private CTheme mobjTheme
		{
			get
			{
				return _mobjTheme;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _mobjTheme;
				if (obj != null)
				{
					obj.ThemeChanged -= mobjThemes_ThemeChanged;
				}
				_mobjTheme = value;
				obj = _mobjTheme;
				if (obj != null)
				{
					obj.ThemeChanged += mobjThemes_ThemeChanged;
				}
			}
		}
		/// <summary>
		/// Listener whose BotReceivedMsgEvent delivers hub commands. Setting it to null detaches
		/// the handler, after which no hub command reaches this form.
		/// </summary>
		private CBotListener mobjBotListener
		{
			get
			{
				return _mobjBotListener;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _mobjBotListener;
				if (obj != null)
				{
					obj.BotReceivedMsgEvent -= mobjBotListener_BotReceivedMsgEvent;
				}
				_mobjBotListener = value;
				obj = _mobjBotListener;
				if (obj != null)
				{
					obj.BotReceivedMsgEvent += mobjBotListener_BotReceivedMsgEvent;
				}
			}
		}
		/// <summary>
		/// The session raises the largest set of events the form handles. The removal list and the
		/// addition list must name the same events with the same handlers; an event present only in
		/// the addition list would stay attached to a replaced session and keep calling into this
		/// form.
		/// </summary>
		private CSession mobjSession
		{
			get
			{
				return _mobjSession;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _mobjSession;
				if (obj != null)
				{
					obj.AfterCloseDatabase -= mobjSession_AfterCloseDatabase;
					obj.ModeChanged -= mobjSession_ModeChanged;
					obj.AfterCloseProject -= mobjSession_AfterCloseProject;
					obj.AfterOpenDatabase -= mobjSession_AfterOpenDatabase;
					obj.AfterOpenProject -= mobjSession_AfterOpenProject;
					obj.AfterSaveProject -= mobjSession_AfterSaveProject;
					obj.BeforeOpenProject -= mobjSession_BeforeOpenProject;
					obj.BeforeSaveProject -= mobjSession_BeforeSaveProject;
					obj.BotflowUnPublished -= mobjSession_BotflowUnPublished;
					obj.ClearCurrentTask -= mobjSession_ClearCurrentTask;
					obj.ClipboardAvailable -= mobjSession_ClipboardAvailable;
					obj.ClipboardUnavailable -= mobjSession_ClipboardUnavailable;
					obj.CloseRPABot -= mobjSession_CloseRPABot;
					obj.DirtyChanged -= mobjSession_DirtyChanged;
					obj.EmailAccountPromptForCommonFolders -= mobjSession_EmailAccountPromptForCommonFolders;
					obj.EnableRedoButton -= mobjSession_EnableRedoButton;
					obj.EnableUndoButton -= mobjSession_EnableUndoButton;
					obj.OpenProjectLocationOnMainThread -= mobjSession_OpenProjectLocationOnMainThread;
					obj.PrefsSaved -= mobjSession_PrefsSaved;
					obj.ProjectPublishChanged -= mobjSession_ProjectPublishChanged;
					obj.PromptUserToAddProjectItemEvent -= mobjSession_PromptUserToAddProjectItemEvent;
					obj.RecordingStarted -= mobjSession_RecordingStarted;
					obj.RefreshView -= mobjSession_RefreshView;
					obj.ShowDeclareForm -= mobjSession_ShowDeclareForm;
					obj.ShowDeclaredLimitReachedMsg -= mobjSession_ShowDeclaredLimitReachedMsg;
					// ShowManageDeclarationFormEvent is handled by
					// mobjSession_ShowManageWebsitesFormEvent. The event and handler names differ,
					// so searching for one name will not find the other.
					obj.ShowManageDeclarationFormEvent -= mobjSession_ShowManageWebsitesFormEvent;
					obj.ShowVariableContextMenuEvent -= mobjSession_ShowVariableContextMenuEvent;
					obj.RequestCloseImagePreviewForm -= mobjSession_RequestCloseImagePreviewForm;
					obj.RequestCloseImageViewerForm -= mobjSession_RequestCloseImageViewerForm;
					obj.RequestEditPhotoEvent -= mobjSession_RequestEditPhotoEvent;
					obj.RequestMainFormStateChangeEvent -= mobjSession_RequestMainFormStateChangeEvent;
					obj.RequestOpenImagePreviewForm -= mobjSession_RequestOpenImagePreviewForm;
					obj.RequestOpenImageViewerForm -= mobjSession_RequestOpenImageViewerForm;
					obj.RequestResetFoxtrot -= mobjSession_RequestResetFoxtrot;
					obj.RequestViewChangeEvent -= mobjSession_RequestViewChangeEvent;
					obj.BasicTargetingToggled -= mobjSession_BasicTargetingToggled;
					obj.SelectorTargetingStartedEvent -= mobjSession_SelectorTargetingStartedEvent;
					obj.SelectorTargetingStoppedEvent -= mobjSession_SelectorTargetingStoppedEvent;
					obj.SessionTerminate -= mobjSession_SessionTerminate;
					obj.ShowConvertProjectAgainNotice -= mobjSession_ShowConvertProjectAgainNotice;
					obj.ShowConvertProjectNotice -= mobjSession_ShowConvertProjectNotice;
					obj.ShowExpressionBuilderEvent -= mobjSession_ShowExpressionBuilderEvent;
					obj.ShowFileFolderPromptDialog -= mobjSession_ShowFileFolderPromptDialog;
					obj.ShowPrompt -= mobjSession_ShowPrompt;
					obj.ShowPromptCredential -= mobjSession_ShowPromptCredential;
					obj.StartRecordingEvent -= mobjSession_StartRecordingEvent;
					obj.StayOnTopChanged -= mobjSession_StayOnTopChanged;
					obj.StopRecordingEvent -= mobjSession_StopRecordingEvent;
					obj.UpdatePublisheBotflow -= mobjSession_UpdatePublisheBotflow;
					obj.BringTinyFormToFront -= mobjSession_BringTinyFormToFront;
					obj.RequestEditActionEvent -= mobjSession_RequestEditActionEvent;
					obj.SetActiveActionEvent -= mobjSession_SetActiveActionEvent;
					obj.ActionsInTaskModified -= mobjSession_ActionsInTaskModified;
					obj.ItemsViewModified -= mobjSession_ItemsViewModified;
					obj.UpdateViewEvent -= mobjSession_UpdateViewEvent;
				}
				_mobjSession = value;
				obj = _mobjSession;
				if (obj != null)
				{
					obj.AfterCloseDatabase += mobjSession_AfterCloseDatabase;
					obj.ModeChanged += mobjSession_ModeChanged;
					obj.AfterCloseProject += mobjSession_AfterCloseProject;
					obj.AfterOpenDatabase += mobjSession_AfterOpenDatabase;
					obj.AfterOpenProject += mobjSession_AfterOpenProject;
					obj.AfterSaveProject += mobjSession_AfterSaveProject;
					obj.BeforeOpenProject += mobjSession_BeforeOpenProject;
					obj.BeforeSaveProject += mobjSession_BeforeSaveProject;
					obj.BotflowUnPublished += mobjSession_BotflowUnPublished;
					obj.ClearCurrentTask += mobjSession_ClearCurrentTask;
					obj.ClipboardAvailable += mobjSession_ClipboardAvailable;
					obj.ClipboardUnavailable += mobjSession_ClipboardUnavailable;
					obj.CloseRPABot += mobjSession_CloseRPABot;
					obj.DirtyChanged += mobjSession_DirtyChanged;
					obj.EmailAccountPromptForCommonFolders += mobjSession_EmailAccountPromptForCommonFolders;
					obj.EnableRedoButton += mobjSession_EnableRedoButton;
					obj.EnableUndoButton += mobjSession_EnableUndoButton;
					obj.OpenProjectLocationOnMainThread += mobjSession_OpenProjectLocationOnMainThread;
					obj.PrefsSaved += mobjSession_PrefsSaved;
					obj.ProjectPublishChanged += mobjSession_ProjectPublishChanged;
					obj.PromptUserToAddProjectItemEvent += mobjSession_PromptUserToAddProjectItemEvent;
					obj.RecordingStarted += mobjSession_RecordingStarted;
					obj.RefreshView += mobjSession_RefreshView;
					obj.ShowDeclareForm += mobjSession_ShowDeclareForm;
					obj.ShowDeclaredLimitReachedMsg += mobjSession_ShowDeclaredLimitReachedMsg;
					obj.ShowManageDeclarationFormEvent += mobjSession_ShowManageWebsitesFormEvent;
					obj.ShowVariableContextMenuEvent += mobjSession_ShowVariableContextMenuEvent;
					obj.RequestCloseImagePreviewForm += mobjSession_RequestCloseImagePreviewForm;
					obj.RequestCloseImageViewerForm += mobjSession_RequestCloseImageViewerForm;
					obj.RequestEditPhotoEvent += mobjSession_RequestEditPhotoEvent;
					obj.RequestMainFormStateChangeEvent += mobjSession_RequestMainFormStateChangeEvent;
					obj.RequestOpenImagePreviewForm += mobjSession_RequestOpenImagePreviewForm;
					obj.RequestOpenImageViewerForm += mobjSession_RequestOpenImageViewerForm;
					obj.RequestResetFoxtrot += mobjSession_RequestResetFoxtrot;
					obj.RequestViewChangeEvent += mobjSession_RequestViewChangeEvent;
					obj.BasicTargetingToggled += mobjSession_BasicTargetingToggled;
					obj.SelectorTargetingStartedEvent += mobjSession_SelectorTargetingStartedEvent;
					obj.SelectorTargetingStoppedEvent += mobjSession_SelectorTargetingStoppedEvent;
					obj.SessionTerminate += mobjSession_SessionTerminate;
					obj.ShowConvertProjectAgainNotice += mobjSession_ShowConvertProjectAgainNotice;
					obj.ShowConvertProjectNotice += mobjSession_ShowConvertProjectNotice;
					obj.ShowExpressionBuilderEvent += mobjSession_ShowExpressionBuilderEvent;
					obj.ShowFileFolderPromptDialog += mobjSession_ShowFileFolderPromptDialog;
					obj.ShowPrompt += mobjSession_ShowPrompt;
					obj.ShowPromptCredential += mobjSession_ShowPromptCredential;
					obj.StartRecordingEvent += mobjSession_StartRecordingEvent;
					obj.StayOnTopChanged += mobjSession_StayOnTopChanged;
					obj.StopRecordingEvent += mobjSession_StopRecordingEvent;
					obj.UpdatePublisheBotflow += mobjSession_UpdatePublisheBotflow;
					obj.BringTinyFormToFront += mobjSession_BringTinyFormToFront;
					obj.RequestEditActionEvent += mobjSession_RequestEditActionEvent;
					obj.SetActiveActionEvent += mobjSession_SetActiveActionEvent;
					obj.ActionsInTaskModified += mobjSession_ActionsInTaskModified;
					obj.ItemsViewModified += mobjSession_ItemsViewModified;
					obj.UpdateViewEvent += mobjSession_UpdateViewEvent;
				}
			}
		}
		/// <summary>
		/// Run object with twelve events covering state, single-action processing, breakpoints, the
		/// full-speed lock and the statistics. UpdateStatRecordsRemaining is wired to
		/// mobjRun_UpdateStatRunsRemaining, so the event and handler names differ here as well.
		/// </summary>
		private CRun mobjRun
		{
			get
			{
				return _mobjRun;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _mobjRun;
				if (obj != null)
				{
					// FullSpeedLock in this list is the run's event. It is a separate member from
					// the form's mblnFullSpeedLock field and from the FullSpeedLock properties set
					// on the project bar and task editor in InitializeComponent.
					obj.FullSpeedLock -= mobjRun_FullSpeedLock;
					obj.IgnoreBreakpointsToggled -= mobjRun_IgnoreBreakpointsToggled;
					obj.ProcessSingleAction -= mobjRun_ProcessSingleAction;
					obj.RunStateChanged -= mobjRun_RunStateChanged;
					obj.UpdateExecutionStatusEvent -= mobjRun_UpdateExecutionStatusEvent;
					obj.UpdateStatAverageSpeed -= mobjRun_UpdateStatAverageSpeed;
					obj.UpdateStatCompletionTime -= mobjRun_UpdateStatCompletionTime;
					obj.UpdateStatPerMinute -= mobjRun_UpdateStatPerMinute;
					obj.UpdateStatRecordsCompleted -= mobjRun_UpdateStatRecordsCompleted;
					obj.UpdateStatRecordsRemaining -= mobjRun_UpdateStatRunsRemaining;
					obj.UpdateStatTimeElapsed -= mobjRun_UpdateStatTimeElapsed;
					obj.UpdateStatTimeRemaining -= mobjRun_UpdateStatTimeRemaining;
				}
				_mobjRun = value;
				obj = _mobjRun;
				if (obj != null)
				{
					obj.FullSpeedLock += mobjRun_FullSpeedLock;
					obj.IgnoreBreakpointsToggled += mobjRun_IgnoreBreakpointsToggled;
					obj.ProcessSingleAction += mobjRun_ProcessSingleAction;
					obj.RunStateChanged += mobjRun_RunStateChanged;
					obj.UpdateExecutionStatusEvent += mobjRun_UpdateExecutionStatusEvent;
					obj.UpdateStatAverageSpeed += mobjRun_UpdateStatAverageSpeed;
					obj.UpdateStatCompletionTime += mobjRun_UpdateStatCompletionTime;
					obj.UpdateStatPerMinute += mobjRun_UpdateStatPerMinute;
					obj.UpdateStatRecordsCompleted += mobjRun_UpdateStatRecordsCompleted;
					obj.UpdateStatRecordsRemaining += mobjRun_UpdateStatRunsRemaining;
					obj.UpdateStatTimeElapsed += mobjRun_UpdateStatTimeElapsed;
					obj.UpdateStatTimeRemaining += mobjRun_UpdateStatTimeRemaining;
				}
			}
		}
		/// <summary>
		/// Login startup message with two events, UserLogon and SwitchUser. Swapping the control
		/// through this property moves both handlers together.
		/// </summary>
		private ucStartupMsg_Login mobjStartupMsg_Login
		{
			get
			{
				return _mobjStartupMsg_Login;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _mobjStartupMsg_Login;
				if (obj != null)
				{
					obj.UserLogon -= mobjStartupMsg_Login_UserLogon;
					obj.SwitchUser -= mobjStartupMsg_Login_SwitchUser;
				}
				_mobjStartupMsg_Login = value;
				obj = _mobjStartupMsg_Login;
				if (obj != null)
				{
					obj.UserLogon += mobjStartupMsg_Login_UserLogon;
					obj.SwitchUser += mobjStartupMsg_Login_SwitchUser;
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
				var obj = _mobjStartupMsg_MsgWithClose;
				if (obj != null)
				{
					// Close here is an event of the message control, subscribed like any other
					// event. It is not the form's Close method.
					obj.Close -= mobjStartupMsg_MsgWithClose_Close;
				}
				_mobjStartupMsg_MsgWithClose = value;
				obj = _mobjStartupMsg_MsgWithClose;
				if (obj != null)
				{
					obj.Close += mobjStartupMsg_MsgWithClose_Close;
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
				var obj = _mobjStartupMsg_MsgWithOk;
				if (obj != null)
				{
					obj.Ok -= mobjStartupMsg_MsgWithOk_Ok;
				}
				_mobjStartupMsg_MsgWithOk = value;
				obj = _mobjStartupMsg_MsgWithOk;
				if (obj != null)
				{
					obj.Ok += mobjStartupMsg_MsgWithOk_Ok;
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
				var obj = _mobjStartupMsg_SelectExperienceLevel;
				if (obj != null)
				{
					obj.RequestHelp -= mobjStartupMsg_SelectExperienceLevel_RequestHelp;
					obj.ExperienceLevelSelected -= mobjStartupMsg_SelectExperienceLevel_ExperienceLevelSelected;
				}
				_mobjStartupMsg_SelectExperienceLevel = value;
				obj = _mobjStartupMsg_SelectExperienceLevel;
				if (obj != null)
				{
					obj.RequestHelp += mobjStartupMsg_SelectExperienceLevel_RequestHelp;
					obj.ExperienceLevelSelected += mobjStartupMsg_SelectExperienceLevel_ExperienceLevelSelected;
				}
			}
		}
		/// <summary>
		/// The control exposes its confirmation event under the name Confrim, used here as it
		/// stands and handled by mobjDecryptPassword_confirm.
		/// </summary>
		private ucPassword mobjDecryptPassword_Login
		{
			get
			{
				return _mobjDecryptPassword_Login;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _mobjDecryptPassword_Login;
				if (obj != null)
				{
					obj.Confrim -= mobjDecryptPassword_confirm;
				}
				_mobjDecryptPassword_Login = value;
				obj = _mobjDecryptPassword_Login;
				if (obj != null)
				{
					obj.Confrim += mobjDecryptPassword_confirm;
				}
			}
		}
		/// <summary>
		/// Account panel with ten events, including the standard control events LostFocus and
		/// MouseLeave alongside its own. All ten must appear in both blocks.
		/// </summary>
		private ucAccountPanel mobjAccountPanel
		{
			get
			{
				return _mobjAccountPanel;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _mobjAccountPanel;
				if (obj != null)
				{
					obj.ChangePassword -= mobjAccountPanel_ChangePassword;
					obj.ExperienceLevelChanged -= mobjAccountPanel_ExperienceLevelChanged;
					obj.LostFocus -= mobjAccountPanel_LostFocus;
					obj.MenuHovered -= mobjAccountPanel_MenuHovered;
					obj.MouseLeave -= mobjAccountPanel_MouseLeave;
					obj.RequestEditPhotoEvent -= mobjAccountPanel_RequestEditPhotoEvent;
					obj.ShowMyWebsitesForm -= mobjAccountPanel_ShowMyWebsitesForm;
					obj.ShowPreferencesForm -= mobjAccountPanel_ShowPreferencesForm;
					obj.SignOutClicked -= mobjAccountPanel_SignOutClicked;
					obj.SwitchUserClicked -= mobjAccountPanel_SwitchUserClicked;
				}
				_mobjAccountPanel = value;
				obj = _mobjAccountPanel;
				if (obj != null)
				{
					obj.ChangePassword += mobjAccountPanel_ChangePassword;
					obj.ExperienceLevelChanged += mobjAccountPanel_ExperienceLevelChanged;
					obj.LostFocus += mobjAccountPanel_LostFocus;
					obj.MenuHovered += mobjAccountPanel_MenuHovered;
					obj.MouseLeave += mobjAccountPanel_MouseLeave;
					obj.RequestEditPhotoEvent += mobjAccountPanel_RequestEditPhotoEvent;
					obj.ShowMyWebsitesForm += mobjAccountPanel_ShowMyWebsitesForm;
					obj.ShowPreferencesForm += mobjAccountPanel_ShowPreferencesForm;
					obj.SignOutClicked += mobjAccountPanel_SignOutClicked;
					obj.SwitchUserClicked += mobjAccountPanel_SwitchUserClicked;
				}
			}
		}
		/// <summary>
		/// The three account sub-panels share the ucAccountSubPanel type, but each wrapper attaches
		/// a different set: the language and theme panels only LostFocus, and the experience level
		/// panel ExperienceLevelChanged as well.
		/// </summary>
		private ucAccountSubPanel mobjLanguagePanel
		{
			get
			{
				return _mobjLanguagePanel;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _mobjLanguagePanel;
				if (obj != null)
				{
					obj.LostFocus -= mobjLanguagePanel_LostFocus;
				}
				_mobjLanguagePanel = value;
				obj = _mobjLanguagePanel;
				if (obj != null)
				{
					obj.LostFocus += mobjLanguagePanel_LostFocus;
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
				var obj = _mobjExperienceLevelPanel;
				if (obj != null)
				{
					obj.ExperienceLevelChanged -= mobjExperienceLevelPanel_ExperienceLevelChanged;
					obj.LostFocus -= mobjExperienceLevelPanel_LostFocus;
				}
				_mobjExperienceLevelPanel = value;
				obj = _mobjExperienceLevelPanel;
				if (obj != null)
				{
					obj.ExperienceLevelChanged += mobjExperienceLevelPanel_ExperienceLevelChanged;
					obj.LostFocus += mobjExperienceLevelPanel_LostFocus;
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
				var obj = _mobjThemePanel;
				if (obj != null)
				{
					obj.LostFocus -= mobjThemePanel_LostFocus;
				}
				_mobjThemePanel = value;
				obj = _mobjThemePanel;
				if (obj != null)
				{
					obj.LostFocus += mobjThemePanel_LostFocus;
				}
			}
		}
		/// <summary>
		/// Run settings panel. Leave is the standard event raised when focus leaves a control, and
		/// it is paired here with the panel's own UpdateRunSettingsText and OpenData events.
		/// </summary>
		private ucRunSettingsPanel mobjRunSettingsPanel
		{
			get
			{
				return _mobjRunSettingsPanel;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _mobjRunSettingsPanel;
				if (obj != null)
				{
					obj.Leave -= mobjRunSettingsPanel_Leave;
					obj.UpdateRunSettingsText -= mobjRunSettingsPanel_UpdateRunSettingsText;
					obj.OpenData -= mobjRunSettingsPanel_OpenData;
				}
				_mobjRunSettingsPanel = value;
				obj = _mobjRunSettingsPanel;
				if (obj != null)
				{
					obj.Leave += mobjRunSettingsPanel_Leave;
					obj.UpdateRunSettingsText += mobjRunSettingsPanel_UpdateRunSettingsText;
					obj.OpenData += mobjRunSettingsPanel_OpenData;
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
				var obj = _mobjDragDropSignPanel;
				if (obj != null)
				{
					obj.Paint -= mobjDragDropSignPanel_Paint;
				}
				_mobjDragDropSignPanel = value;
				obj = _mobjDragDropSignPanel;
				if (obj != null)
				{
					obj.Paint += mobjDragDropSignPanel_Paint;
				}
			}
		}
		/// <summary>
		/// Each of the three image editor forms hooks only FormClosed, each to its own handler.
		/// Closing one form is therefore reported apart from the other two even though all three
		/// share the frmImageEditor type.
		/// </summary>
		private frmImageEditor mobjImageEditorForm
		{
			get
			{
				return _mobjImageEditorForm;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _mobjImageEditorForm;
				if (obj != null)
				{
					obj.FormClosed -= mobjImageEditorForm_FormClosed;
				}
				_mobjImageEditorForm = value;
				obj = _mobjImageEditorForm;
				if (obj != null)
				{
					obj.FormClosed += mobjImageEditorForm_FormClosed;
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
				var obj = _mobjImagePreviewForm;
				if (obj != null)
				{
					obj.FormClosed -= mobjImagePreviewForm_FormClosed;
				}
				_mobjImagePreviewForm = value;
				obj = _mobjImagePreviewForm;
				if (obj != null)
				{
					obj.FormClosed += mobjImagePreviewForm_FormClosed;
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
				var obj = _mobjPhotoEditorForm;
				if (obj != null)
				{
					obj.FormClosed -= mobjPhotoEditorForm_FormClosed;
				}
				_mobjPhotoEditorForm = value;
				obj = _mobjPhotoEditorForm;
				if (obj != null)
				{
					obj.FormClosed += mobjPhotoEditorForm_FormClosed;
				}
			}
		}
		/// <summary>
		/// Botflows form whose BotflowUnPublished event goes to mobjfrmBotflow_BotflowUnPublished.
		/// That handler is separate from mobjSession_BotflowUnPublished, which handles the
		/// session's event of the same name.
		/// </summary>
		private frmBotflows mobjDeclairedBotflows
		{
			get
			{
				return _mobjDeclairedBotflows;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _mobjDeclairedBotflows;
				if (obj != null)
				{
					obj.BotflowUnPublished -= mobjfrmBotflow_BotflowUnPublished;
				}
				_mobjDeclairedBotflows = value;
				obj = _mobjDeclairedBotflows;
				if (obj != null)
				{
					obj.BotflowUnPublished += mobjfrmBotflow_BotflowUnPublished;
				}
			}
		}

		/// <summary>
		/// Plain read-write access to mvenmBUILD_TYPE; setting it runs no validation and raises no
		/// notification.
		/// </summary>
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
		/// <summary>
		/// Public access to the run. The setter assigns through mobjRun rather than _mobjRun, so a
		/// caller that replaces the run also moves all twelve run event handlers to the new object.
		/// </summary>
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
		/// <summary>
		/// Plain access to mblnTestsPassed with no side effects.
		/// </summary>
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
				// Run resolves to the current mobjRun on every pass, so if the run is replaced
				// during the wait, the next check reads the new object. A null run makes this line
				// throw into the catch below, and the form is then not closed.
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

		/// <summary>
		/// Opens a project by name on the UI thread, then records the remote id on the calling
		/// thread. Control.Invoke runs the call synchronously even when this handler is already on
		/// the UI thread, so the method returns only after OpenProject finishes. An exception from
		/// OpenProject comes back through Invoke into the catch here, which skips both the id
		/// assignment and the exit trace.
		/// </summary>
		private void mobjSession_OpenProjectLocationOnMainThread(string strRemoteID, string strProjectName)
		{
			try
			{
				if (mobjDiag != null && mobjDiag.IsTraceOn)
				{
					// The enter and exit traces here pass -1 as their final argument, whereas the
					// hub handler passes the listener's managed thread id.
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
			// Captured on the listener thread before any Invoke. The id passed to the session
			// calls and written in trace lines therefore names the listener thread, even when the
			// work itself runs on the UI thread.
			int intThreadID = Thread.CurrentThread.ManagedThreadId;
			int intProcessID = Process.GetCurrentProcess().Id;
			// Taken once and reused by the local helpers, so every trace line they write is
			// labelled with this handler rather than with the helper.
			MethodBase objMethod = MethodBase.GetCurrentMethod();
			// Stays null if a case throws before building its reply, or if the event type matches
			// no case; e.Response is then left unassigned by this handler.
			object[] aryReturn = null;
			// Declared outside the switch so the finally block can dispose whichever version
			// object a case created. CloseBot creates none, so it reaches the finally with null.
			CVersion objMgrVersion = null;
			string strHubMachineName = string.Empty;

			// The local helpers capture objMethod and intThreadID from this call, so they belong
			// to this handler alone.
			bool IsTracing()
			{
				return mobjDiag != null && mobjDiag.IsTraceOn;
			}

			void TraceItem(string strText, int intIndent = 0)
			{
				if (IsTracing())
				{
					// TraceItem tags its lines with the listener thread id, while TraceError below
					// passes -1.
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

			// Reads mobjBotRunState from the listener thread without marshalling, and is used only
			// to build trace text.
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
				// Only the eleven listed command types build a reply. Any other type falls through
				// the switch, so e.Response is not set and only the enter and exit trace lines are
				// written.
				switch (e.Type)
				{
					case genmBotTransactionEventType.CloseBot:
						// CloseBot carries the hub machine name alone in parameter slot 0, with no
						// version string, so objMgrVersion stays null. This case has no inner try,
						// so a failed cast or a null session here goes to the outer catch and no
						// reply is set.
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
						// When the close is honoured, this reply is built only after the wait and
						// the Close call have returned, so the hub receives it after the run has
						// stopped.
						aryReturn[0] = GetExeVersionAsString();
						aryReturn[1] = mintBotPort;
						e.Response = aryReturn;
						break;

					case genmBotTransactionEventType.ReceiveProject:
						try
						{
							// The state is set before the project is loaded, so a GetBotRunState
							// answered during or after the load reports ReceivingProject with
							// detail None. This handler changes the state again only when the load
							// fails.
							mobjBotRunState.BotRunState = genmBotRunState.ReceivingProject;
							mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.None;
							// Parameter layout for ReceiveProject: slot 0 is the manager version
							// string, 1 the project core, 2 the project id and 3 the project name.
							// The id and name are read in reverse order, but each is read from its
							// fixed slot.
							object[] aryParams = (object[])e.Parameters;
							objMgrVersion = new CVersion(Conversions.ToString(aryParams[0]));
							TraceItem("MgrVersion(" + objMgrVersion.GetVersionAsString() + ")");
							CRemotableProjectCore objRemotableProjectCore = (CRemotableProjectCore)aryParams[1];
							string strProjectName = Conversions.ToString(aryParams[3]);
							string strProjectID = Conversions.ToString(aryParams[2]);
							bool blnRet = false;
							int intErrorCode = 0;
							string strErrorDescription = "";
							// Domain and user come from the bot process's own account, read on the
							// listener thread, and go back to the hub in reply slots 4 and 5.
							string strUserDomainName = Environment.UserDomainName;
							string strUserName = Environment.UserName;
							TraceItem("Bef -> Invoke(ReceiveProjectFromMgr(strProjectID=" + strProjectID + ")");
							// The array order must match ReceiveProjectFromMgrDelegate: core, id,
							// error code, description, name. The core is also a ref parameter, so
							// the call can replace slot 0, but only slots 2 and 3 are read back.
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
							// Reply layout for ReceiveProject: [version, success, error code,
							// description, domain, user]. For example, a failed load that reports
							// code 5 returns [version, false, 5, description, domain, user], and
							// the state becomes Error with ProjectLoadFailed.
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

					// CopyProjectFromShare reads slot 0 as the manager version, 1 as the shared
					// file path, 2 as the file name and 3 as the queue item id, converted to an
					// int.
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
							// The order follows CopyProjectFromMgrShareDelegate: path, file name
							// and queue item id, then the error code and the description.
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
								// A failed copy is reported with the same ProjectLoadFailed detail
								// as a failed receive, so the state detail alone does not tell the
								// two apart.
								mobjBotRunState.BotRunState = genmBotRunState.Error;
								mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.ProjectLoadFailed;
							}
							// Reply layout for CopyProjectFromShare: [version, success, error
							// code, description], which is the ReceiveProject reply without the
							// domain and user fields.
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
							// ProcessingRecord is set before the record is handed on. Unlike the
							// two project cases, this case sets no Error state when it fails; an
							// exception is only traced.
							mobjBotRunState.BotRunState = genmBotRunState.ProcessingRecord;
							mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.None;
							object[] aryParams = (object[])e.Parameters;
							objMgrVersion = new CVersion(Conversions.ToString(aryParams[0]));
							TraceItem("MgrVersion(" + objMgrVersion.GetVersionAsString() + ")");
							// Slot 1 carries the record itself. Any other type there makes this
							// cast throw, and no reply is sent.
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
								// SessionTerminate is called directly on the listener thread
								// rather than marshalled with Invoke, and both of its arguments
								// are false.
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
							// Answers from mobjBotRunState on the listener thread with no Invoke,
							// so this case never waits on the UI thread and changes no state.
							object[] aryParams = (object[])e.Parameters;
							objMgrVersion = new CVersion(Conversions.ToString(aryParams[0]));
							TraceItem("MgrVersion(" + objMgrVersion.GetVersionAsString() + ")");
							// Reply layout [version, state, detail], the short state layout that
							// TraceStateResult also reads.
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
							// Slot 1 is cast to a run-state detail and passed, together with the
							// listener's thread id, to mobjSession.RecoverErroredBot on the UI
							// thread.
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
							// RunSoloJob reads only the manager version from its parameters; the
							// session call receives nothing but the thread id.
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
							// The reply is traced with the record-result reader, so tracing treats
							// it as [version, record, state, detail].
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
							// CloseProject goes through the form's own CloseProjectFromMgr rather
							// than a session method, and its reply is traced as the short state
							// layout.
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
				// Reached by failures outside the inner tries, such as in the enter trace or
				// anywhere in the CloseBot case. In the other cases, an exception thrown by an
				// invoked call is caught by that case's own catch and traced there.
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
				// components is the container built in InitializeComponent. The image list and
				// tooltip are created with it, so disposing it releases them as well.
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

		/// <summary>
		/// Storage for the controls created in InitializeComponent. Code reaches them through the
		/// properties below, whose setters attach each control's events.
		/// </summary>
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
		/// <summary>
		/// A control with no handled events gets a wrapper that only stores the value, as this
		/// splash panel does. pnlMain and pnlActivationMessages are private, while the other
		/// wrappers are internal virtual.
		/// </summary>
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
		/// <summary>
		/// InitializeComponent assigns this property rather than the field, so the five project bar
		/// events are attached as soon as the control is created, before layout resumes; the same
		/// holds for every wrapped control below.
		/// </summary>
		internal virtual ucProjectBar ucProjectBar1
		{
			get
			{
				return _ucProjectBar1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _ucProjectBar1;
				if (obj != null)
				{
					obj.ImportClicked -= ucProjectBar1_ImportClicked;
					obj.MouseLeave -= ucProjectBar1_MouseLeave;
					obj.StartBlackout -= ucProjectBar1_StartBlackout;
					obj.StopBlackOut -= ucProjectBar1_StopBlackOut;
					obj.ViewChanged -= ucProjectBar1_ViewChanged;
				}
				_ucProjectBar1 = value;
				obj = _ucProjectBar1;
				if (obj != null)
				{
					obj.ImportClicked += ucProjectBar1_ImportClicked;
					obj.MouseLeave += ucProjectBar1_MouseLeave;
					obj.StartBlackout += ucProjectBar1_StartBlackout;
					obj.StopBlackOut += ucProjectBar1_StopBlackOut;
					obj.ViewChanged += ucProjectBar1_ViewChanged;
				}
			}
		}
		/// <summary>
		/// Builder bar with six events: DiagOn, FTError, MouseLeave, RecorderStopped and the
		/// blackout pair. StartBlackout and StopBlackOut are spelled as the control declares them.
		/// </summary>
		internal virtual ucBuilderBar ucBuilderBar1
		{
			get
			{
				return _ucBuilderBar1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _ucBuilderBar1;
				if (obj != null)
				{
					obj.DiagOn -= ucBuilderBar1_DiagOn;
					obj.FTError -= ucBuilderBar1_FTError;
					obj.MouseLeave -= ucBuilderBar1_MouseLeave;
					obj.RecorderStopped -= ucBuilderBar1_RecorderStopped;
					obj.StartBlackout -= ucBuilderBar1_StartBlackout;
					obj.StopBlackOut -= ucBuilderBar1_StopBlackOut;
				}
				_ucBuilderBar1 = value;
				obj = _ucBuilderBar1;
				if (obj != null)
				{
					obj.DiagOn += ucBuilderBar1_DiagOn;
					obj.FTError += ucBuilderBar1_FTError;
					obj.MouseLeave += ucBuilderBar1_MouseLeave;
					obj.RecorderStopped += ucBuilderBar1_RecorderStopped;
					obj.StartBlackout += ucBuilderBar1_StartBlackout;
					obj.StopBlackOut += ucBuilderBar1_StopBlackOut;
				}
			}
		}
		/// <summary>
		/// Task editor with four events, for its menu button, selection changes, the context menu
		/// and starting an action search.
		/// </summary>
		internal virtual ucTaskEditor ucTaskEditor1
		{
			get
			{
				return _ucTaskEditor1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _ucTaskEditor1;
				if (obj != null)
				{
					obj.MenuButtonClicked -= ucTaskEditor1_MenuButtonClicked;
					obj.SelectionChanged -= ucTaskEditor1_SelectionChanged;
					obj.ShowContextMenu -= ucTaskEditor1_ShowContextMenu;
					obj.StartActionSearch -= ucTaskEditor1_StartActionSearch;
				}
				_ucTaskEditor1 = value;
				obj = _ucTaskEditor1;
				if (obj != null)
				{
					obj.MenuButtonClicked += ucTaskEditor1_MenuButtonClicked;
					obj.SelectionChanged += ucTaskEditor1_SelectionChanged;
					obj.ShowContextMenu += ucTaskEditor1_ShowContextMenu;
					obj.StartActionSearch += ucTaskEditor1_StartActionSearch;
				}
			}
		}
		/// <summary>
		/// Items view with thirteen events. Its StopBlackout uses a lower-case o, unlike
		/// StopBlackOut on the project and builder bars, so each name must follow its own control's
		/// spelling.
		/// </summary>
		internal virtual FOXControls.ucItemsView ucItemsView1
		{
			get
			{
				return _ucItemsView1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _ucItemsView1;
				if (obj != null)
				{
					obj.ApplyCredentialSelectionToContextMenus -= ucItemsView1_ApplyCredentialSelectionToContextMenus;
					obj.ApplyTaskSelectionToContextMenus -= ucItemsView1_ApplyTaskSelectionToContextMenus;
					obj.SessionError -= ucItemsView1_SessionError;
					obj.MenuButtonClicked -= ucItemsView1_MenuButtonClicked;
					obj.RefreshProjectView -= ucItemsView1_RefreshProjectView;
					obj.SetMenuItemCheck -= ucItemsView1_SetMenuItemCheck;
					obj.SetMenuItemVisibility -= ucItemsView1_SetMenuItemVisibility;
					obj.ShowContextMenu -= ucItemsView1_ShowContextMenu;
					obj.ShowContextMenuByName -= ucItemsView1_ShowContextMenuByName;
					obj.ShowFilterMenu -= ucItemsView1_ShowFilterMenu;
					obj.StartBlackout -= ucItemsView1_StartBlackout;
					obj.StopBlackout -= ucItemsView1_StopBlackout;
					obj.ViewChanged -= ucItemsView1_ViewChanged;
				}
				_ucItemsView1 = value;
				obj = _ucItemsView1;
				if (obj != null)
				{
					obj.ApplyCredentialSelectionToContextMenus += ucItemsView1_ApplyCredentialSelectionToContextMenus;
					obj.ApplyTaskSelectionToContextMenus += ucItemsView1_ApplyTaskSelectionToContextMenus;
					obj.SessionError += ucItemsView1_SessionError;
					obj.MenuButtonClicked += ucItemsView1_MenuButtonClicked;
					obj.RefreshProjectView += ucItemsView1_RefreshProjectView;
					obj.SetMenuItemCheck += ucItemsView1_SetMenuItemCheck;
					obj.SetMenuItemVisibility += ucItemsView1_SetMenuItemVisibility;
					obj.ShowContextMenu += ucItemsView1_ShowContextMenu;
					obj.ShowContextMenuByName += ucItemsView1_ShowContextMenuByName;
					obj.ShowFilterMenu += ucItemsView1_ShowFilterMenu;
					obj.StartBlackout += ucItemsView1_StartBlackout;
					obj.StopBlackout += ucItemsView1_StopBlackout;
					obj.ViewChanged += ucItemsView1_ViewChanged;
				}
			}
		}
		/// <summary>
		/// Main toolbar. Item clicks and menu item clicks arrive through separate events, and Move
		/// is the standard control event raised when its location changes.
		/// </summary>
		internal virtual ValleMex.ccToolbar tbrMain
		{
			get
			{
				return _tbrMain;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _tbrMain;
				if (obj != null)
				{
					obj.ItemClicked -= tbrMain_ItemClicked;
					obj.MenuItemClicked -= tbrMain_MenuItemClicked;
					obj.Move -= tbrMain_Move;
				}
				_tbrMain = value;
				obj = _tbrMain;
				if (obj != null)
				{
					obj.ItemClicked += tbrMain_ItemClicked;
					obj.MenuItemClicked += tbrMain_MenuItemClicked;
					obj.Move += tbrMain_Move;
				}
			}
		}
		/// <summary>
		/// Run bar with six events, covering pause, resume, showing and hiding the run settings
		/// panel, resetting the info panel statistics, and a database change.
		/// </summary>
		internal virtual ucRunBar ucRunBar1
		{
			get
			{
				return _ucRunBar1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _ucRunBar1;
				if (obj != null)
				{
					obj.BotPaused -= ucRunBar1_BotPaused;
					obj.BotResumed -= ucRunBar1_BotResumed;
					obj.HideRunSettingsPanel -= ucRunBar1_HideRunSettingsPanel;
					obj.ResetInfoPanelStats -= ucRunBar1_ResetInfoPanelStats;
					obj.ShowRunSettingsPanel -= ucRunBar1_ShowRunSettingsPanel;
					obj.UpdateRunSettingsPanelAfterDatabaseChange -= ucRunBar1_UpdateRunSettingsPanelAfterDatabaseChange;
				}
				_ucRunBar1 = value;
				obj = _ucRunBar1;
				if (obj != null)
				{
					obj.BotPaused += ucRunBar1_BotPaused;
					obj.BotResumed += ucRunBar1_BotResumed;
					obj.HideRunSettingsPanel += ucRunBar1_HideRunSettingsPanel;
					obj.ResetInfoPanelStats += ucRunBar1_ResetInfoPanelStats;
					obj.ShowRunSettingsPanel += ucRunBar1_ShowRunSettingsPanel;
					obj.UpdateRunSettingsPanelAfterDatabaseChange += ucRunBar1_UpdateRunSettingsPanelAfterDatabaseChange;
				}
			}
		}
		/// <summary>
		/// The info panel reports only a change to its expanded state.
		/// </summary>
		internal virtual ccInfoPanel ccInfoPanel1
		{
			get
			{
				return _ccInfoPanel1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _ccInfoPanel1;
				if (obj != null)
				{
					obj.ExpandedStateChanged -= ccInfoPanel1_ExpandedStateChanged;
				}
				_ccInfoPanel1 = value;
				obj = _ccInfoPanel1;
				if (obj != null)
				{
					obj.ExpandedStateChanged += ccInfoPanel1_ExpandedStateChanged;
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
		/// <summary>
		/// The home screen raises both OpenProject and OpenProjectButtonClicked, and each is wired
		/// to its own handler.
		/// </summary>
		internal virtual ucHomeScreen ucHomeScreen1
		{
			get
			{
				return _ucHomeScreen1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _ucHomeScreen1;
				if (obj != null)
				{
					obj.HelpButtonClicked -= ucHomeScreen1_HelpButtonClicked;
					obj.NewProjectButtonClicked -= ucHomeScreen1_NewProjectButtonClicked;
					obj.OpenProject -= ucHomeScreen1_OpenProject;
					obj.OpenProjectButtonClicked -= ucHomeScreen1_OpenProjectButtonClicked;
					obj.ShowRecentItemMenu -= ucHomeScreen1_ShowRecentItemMenu;
					obj.ShowRecentListMenu -= ucHomeScreen1_ShowRecentListMenu;
				}
				_ucHomeScreen1 = value;
				obj = _ucHomeScreen1;
				if (obj != null)
				{
					obj.HelpButtonClicked += ucHomeScreen1_HelpButtonClicked;
					obj.NewProjectButtonClicked += ucHomeScreen1_NewProjectButtonClicked;
					obj.OpenProject += ucHomeScreen1_OpenProject;
					obj.OpenProjectButtonClicked += ucHomeScreen1_OpenProjectButtonClicked;
					obj.ShowRecentItemMenu += ucHomeScreen1_ShowRecentItemMenu;
					obj.ShowRecentListMenu += ucHomeScreen1_ShowRecentListMenu;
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
		/// <summary>
		/// Notification bar: its more-info link and its close each reach their own handler.
		/// </summary>
		internal virtual FOXControls.ucNotificationBar ucNotificationBar1
		{
			get
			{
				return _ucNotificationBar1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _ucNotificationBar1;
				if (obj != null)
				{
					obj.ClickedMoreInfoLink -= ucNotificationBar1_ClickedMoreInfoLink;
					obj.NotificationBarClosed -= ucNotificationBar1_NotificationBarClosed;
				}
				_ucNotificationBar1 = value;
				obj = _ucNotificationBar1;
				if (obj != null)
				{
					obj.ClickedMoreInfoLink += ucNotificationBar1_ClickedMoreInfoLink;
					obj.NotificationBarClosed += ucNotificationBar1_NotificationBarClosed;
				}
			}
		}
		/// <summary>
		/// Search toolbar. ComboSelectChanged is handled by tbrSearch_ComboSelectionChanged, so the
		/// two names differ, and the text box reports key presses and text changes through separate
		/// events.
		/// </summary>
		internal virtual ccToolbar tbrSearch
		{
			get
			{
				return _tbrSearch;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _tbrSearch;
				if (obj != null)
				{
					obj.ComboBeforeExpand -= tbrSearch_ComboBeforeExpand;
					obj.ComboSelectChanged -= tbrSearch_ComboSelectionChanged;
					obj.ItemClicked -= tbrSearch_ItemClicked;
					obj.TextboxKeyDown -= tbrSearch_TextboxKeyDown;
					obj.TextBoxTextChanged -= tbrSearch_TextBoxTextChanged;
				}
				_tbrSearch = value;
				obj = _tbrSearch;
				if (obj != null)
				{
					obj.ComboBeforeExpand += tbrSearch_ComboBeforeExpand;
					obj.ComboSelectChanged += tbrSearch_ComboSelectionChanged;
					obj.ItemClicked += tbrSearch_ItemClicked;
					obj.TextboxKeyDown += tbrSearch_TextboxKeyDown;
					obj.TextBoxTextChanged += tbrSearch_TextBoxTextChanged;
				}
			}
		}
		/// <summary>
		/// The divider's MouseDown, MouseMove and MouseUp handlers are attached and removed
		/// together, because a mouse drag starts in one of these events and ends in another.
		/// </summary>
		internal virtual ValleMex.ccDoubleBufferedPanel pnlDivider
		{
			get
			{
				return _pnlDivider;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _pnlDivider;
				if (obj != null)
				{
					obj.MouseDown -= pnlDivider_MouseDown;
					obj.MouseMove -= pnlDivider_MouseMove;
					obj.MouseUp -= pnlDivider_MouseUp;
				}
				_pnlDivider = value;
				obj = _pnlDivider;
				if (obj != null)
				{
					obj.MouseDown += pnlDivider_MouseDown;
					obj.MouseMove += pnlDivider_MouseMove;
					obj.MouseUp += pnlDivider_MouseUp;
				}
			}
		}
		/// <summary>
		/// Trial countdown bar, only stored, with no events attached.
		/// </summary>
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
		/// <summary>
		/// Diagnostic toolbar with the same pair of item and menu item click events as tbrMain,
		/// handled by its own methods.
		/// </summary>
		internal virtual ccToolbar tbrDiag
		{
			get
			{
				return _tbrDiag;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _tbrDiag;
				if (obj != null)
				{
					obj.ItemClicked -= tbrDiag_ItemClicked;
					obj.MenuItemClicked -= tbrDiag_MenuItemClicked;
				}
				_tbrDiag = value;
				obj = _tbrDiag;
				if (obj != null)
				{
					obj.ItemClicked += tbrDiag_ItemClicked;
					obj.MenuItemClicked += tbrDiag_MenuItemClicked;
				}
			}
		}
		/// <summary>
		/// The unpublished bar raises only ClickedPublishLink.
		/// </summary>
		internal virtual ucUnpublishedBar UcUnpublishedBar1
		{
			get
			{
				return _UcUnpublishedBar1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				var obj = _UcUnpublishedBar1;
				if (obj != null)
				{
					obj.ClickedPublishLink -= UcUnpublishedBar1_ClickedPublishLink;
				}
				_UcUnpublishedBar1 = value;
				obj = _UcUnpublishedBar1;
				if (obj != null)
				{
					obj.ClickedPublishLink += UcUnpublishedBar1_ClickedPublishLink;
				}
			}
		}

		/// <summary>
		/// Signatures used to marshal hub commands onto the UI thread with Invoke. Their ref
		/// parameters come back through the Invoke argument array, so parameter order fixes which
		/// array slot each output occupies.
		/// </summary>
		private delegate object[] CloseProjectDelegate(int intThreadID);
		/// <summary>
		/// The inputs come first and the two ref outputs last, which is why the error code and the
		/// description come back in slots 3 and 4 of the Invoke array.
		/// </summary>
		private delegate bool CopyProjectFromMgrShareDelegate(string strSharedFilePath, string strFileName, int intQueueItemID, ref int intErrorCode, ref string strErrorDescription);
		/// <summary>
		/// The pause, resume, run-after and solo-job delegates take only the listener's thread id
		/// and return the reply array directly.
		/// </summary>
		private delegate object[] PauseRunningBotDelegate(int intThreadID);
		/// <summary>
		/// The record is passed by ref, so after Invoke it sits in slot 0 of the argument array;
		/// the handler takes the record from the returned array instead.
		/// </summary>
		private delegate object[] ProcessBotRecordDelegate(ref CRecord objRecord);
		/// <summary>
		/// Three of the five parameters are ref, in slots 0, 2 and 3. The project name comes last,
		/// after the outputs, so it sits in slot 4.
		/// </summary>
		private delegate bool ReceiveProjectFromMgrDelegate(ref CRemotableProjectCore objRemotableProjectCore, string strProjectID, ref int intErrorCode, ref string strErrorDescription, string strProjectName);
		/// <summary>
		/// The only delegate here that takes a run-state detail as input, placed before the thread
		/// id.
		/// </summary>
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

		/// <summary>
		/// Three modes for the search tools: Off is 0, Toolbar 1 and Pane 2.
		/// </summary>
		private enum menmSearchToolsMode : int
		{
			Off = 0,
			Toolbar = 1,
			Pane = 2,
		}
	}
}
