/*
 * Works with SAP GUI scripting targets through a SAP wrapper and component helper that the
 * constructor creates and reinitializes. The host supplies run, project, database, token,
 * credential and other engine objects through mostly write-only properties, and these must be set
 * before code that uses them. Across calls the class keeps the last targeted SAP component and OCR
 * state (bitmap, selection rectangle, extracted text and a completion flag), all readable and
 * writable from outside. It declares events to request or stop OCR and to start or stop a
 * wait-message timer. Dispose goes through the disposing path and then suppresses finalization.
 */
using System;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows;
using System.Security.Principal;
using FOXDiag;
using interop.UIAutomationCore;
using IO = System.IO;

namespace FOXTargetTech
{
    public partial class CTarget_SAP : System.IDisposable
    {
        #region Class Level Variables
        private FOXCore.CEngine_Database mobjEngine_Database;
        private FOXCore.CLookupLists mobjLookupLists;
        private FOXCore.CSessionSettings mobjSessionSettings;
        private FOXTechImages.CTarget_Images mobjTarget_Images;
        private FOXConstants.CConstants mobjConst;
        private FOXCore.CVariables mobjVariables;
        private FOXProject.CProject mobjProject;
        private FOXWin32.CWin32Helper mobjWin32Helper;
        private FOXTokens.CEngine_Tokens mobjEngine_Tokens;
        private FOXProject.CActionDefs mobjActionDefs;
        private CTarget_Helper mobjTargetHelper;
        private FOXWin32.CWinTargetHelper mobjWinTargetHelper;
        private FOXWin32API.CWin32APIHelper mobjWin32APIHelper;
        private FOXEncryption.CAESEncryption mobjEncryption;
        private FOXCore.CRunSettings mobjRunSettings;
        private FOXProject.CStack mobjRunStack;
        private FOXCore.CAbort mobjAbort;
        private FOXLanguage.CLanguage mobjLanguage;
        //Specific to SAP Class
        private SAPFEWSELib.GuiVComponent mobjLastTargetGuiVComponent;
        private FOXCore.CCredentials mobjCredentials;
        private System.Drawing.Bitmap mobjOCRBitmap;
        private System.Drawing.RectangleF mrectOCRSelection;
        private string mstrOCRExtractedText;
        /// <summary>
        /// Starts false in the constructor and changes only through the OCRComplete property.
        /// </summary>
        private bool mblnOCRComplete;
        private bool mblnDisposedValue;
        #endregion

        #region Class Events
        /// <summary>
        /// OCRImage and StopOCRImage carry a technology value, so a handler can tell which kind of
        /// target raised them.
        /// </summary>
        public delegate void OCRImageEventHandler(FOXEnum.genmTechnology venmTechnology);
        public event OCRImageEventHandler OCRImage;

        public delegate void StopOCRImageEventHandler(FOXEnum.genmTechnology venmTechnology);
        public event StopOCRImageEventHandler StopOCRImage;

        /// <summary>
        /// Carries the timing mode, the custom wait unit and amount, and a status text to show
        /// while waiting; StopMsgTimer takes no arguments.
        /// </summary>
        public delegate void StartMsgTimerEventHandler(FOXEnum.genmTiming venmTimingType, FOXEnum.genmCustomWaitUnit venmCustomWaitUnit, double dblCustomWaitTime, string strWaitStatus);
        public event StartMsgTimerEventHandler StartMsgTimer;

        public delegate void StopMsgTimerEventHandler();
        public event StopMsgTimerEventHandler StopMsgTimer;
        #endregion

        #region "Properties"
        /// <summary>
        /// These setters have no getters, so callers can hand dependencies in but cannot read them
        /// back from this class.
        /// </summary>
        public FOXCore.CAbort Abort { set => mobjAbort = value; }
        public FOXProject.CActionDefs ActionDefs { set => mobjActionDefs = value; }
        public FOXCore.CCredentials Credentials { set => mobjCredentials = value; }
        public FOXCore.CEngine_Database DataEng { set => mobjEngine_Database = value; }
        
        /// <summary>
        /// Read-only here; there is no setter, so diagnostics cannot be assigned through this
        /// property.
        /// </summary>
        public FOXDiag.CDiag Diag { get => mobjDiag; }
        public FOXTokens.CEngine_Tokens Engine_Tokens { set => mobjEngine_Tokens = value; }
        public FOXLanguage.CLanguage LanguageEngine { set => mobjLanguage = value; }
        public SAPFEWSELib.GuiVComponent LastTargetGuiVComponent { get => mobjLastTargetGuiVComponent; set => mobjLastTargetGuiVComponent = value; }
        public FOXCore.CLookupLists LookupLists { set => mobjLookupLists = value; }
        public System.Drawing.Bitmap OCRBitmap { get => mobjOCRBitmap; set => mobjOCRBitmap = value; }
        public System.Drawing.RectangleF OCRSelection { get => mrectOCRSelection; set => mrectOCRSelection = value; }
        public string OCRExtractedText { get => mstrOCRExtractedText; set => mstrOCRExtractedText = value; }
        public bool OCRComplete { get => mblnOCRComplete; set => mblnOCRComplete = value; }
        public FOXProject.CProject Project { set => mobjProject = value; }
        
        public FOXCore.CRunSettings RunSettings
        {
            set { mobjRunSettings = value; }
        }

        public FOXProject.CStack RunStack { set => mobjRunStack = value; }
        public FOXTechSAP.CSapWrapper SapWrapper { get => mobjSapWrapper; }
        public FOXCore.CSessionSettings SessionSettings { set => mobjSessionSettings = value; }
        public FOXTechImages.CTarget_Images Target_Images { set => mobjTarget_Images = value; }
        public CTarget_Helper TargetHelper { set => mobjTargetHelper = value; }
        public FOXCore.CVariables Variables { set => mobjVariables = value; }
        public FOXWin32.CWinTargetHelper WinTargetHelper { set => mobjWinTargetHelper = value; }
        #endregion

        public CTarget_SAP() : base()
        {
            try
            {
                //init class level variables
                mobjTarget_Images = null;
                mobjWin32APIHelper = null;
                mobjSapWrapper = null;
                mobjSAPComponentHelper = null;
                mobjLastTargetGuiVComponent = null;
                mobjCredentials = null;
                mobjOCRBitmap = null;
                // An empty Rectangle converts implicitly to a RectangleF with zero position and
                // size.
                mrectOCRSelection = new Rectangle();
                mstrOCRExtractedText = string.Empty;
                mblnOCRComplete = false;

                //construct the class level objects
                mobjConst = new FOXConstants.CConstants();
                mobjWin32Helper = new FOXWin32.CWin32Helper();
                mobjEncryption = new FOXEncryption.CAESEncryption();

                // The wrapper is created and reinitialized before the component helper, so a throw
                // from ReInit leaves mobjSAPComponentHelper and mobjWin32APIHelper null.
                mobjSapWrapper = new FOXTechSAP.CSapWrapper();
                //populate scripting engines for all available SAP instances
                mobjSapWrapper.ReInit();

                mobjSAPComponentHelper = new FOXTechSAP.CSAPComponent();

                mobjWin32APIHelper = new FOXWin32API.CWin32APIHelper();
            }
            catch (Exception excep)
            {
                // The exception is caught and the VB Err state cleared, so the object is still
                // returned holding whatever fields were assigned before the failure.
                Information.Err().Clear();
            }
        }

        /// <summary>
        /// Runs the disposing path of Dispose(bool), then suppresses finalization so the GC does
        /// not run cleanup again.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }


    }
}   //FOXTargetTech namespace
