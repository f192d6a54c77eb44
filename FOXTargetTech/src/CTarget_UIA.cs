/*
 * Automates UI Automation targets through two layers: the managed System.Windows.Automation
 * element API, and a COM UIAutomationCore object together with wrapper and element helpers that
 * the constructor creates. The host injects run, project, token, database, credential and other
 * engine objects through write-only properties. Between calls the class keeps the last targeted
 * element, the currently selected data grid with its row and column, and OCR results (bitmap,
 * selection, text and completion flag). Events let a handler supply a text child of an element,
 * request or stop OCR, and start or stop a wait-message timer. Setting Diag passes it on to
 * whichever helpers exist.
 */
using System;

using FOXDiag;
using System.Windows.Automation;

using interop.UIAutomationCore;
using System.Drawing;
using System.Windows;
using System.Security.Principal;
using Microsoft.VisualBasic;
using UILight = System.Windows.Automation;
using TextPattern = System.Windows.Automation.TextPattern;
using System.Runtime.CompilerServices;

namespace FOXTargetTech
{
    public partial class CTarget_UIA : System.IDisposable
    {
        /// <summary>
        /// Pairs an automation element with an integer level number; both values are set in the
        /// constructor and stay writable afterwards.
        /// </summary>
        private class CTarget_UIA_InnerElem
        {
            public int LevelNumber { get; set; }
            public AutomationElement Elem { get; set; }

            public CTarget_UIA_InnerElem(int intLevelNumber, AutomationElement objElem)
            {
                LevelNumber = intLevelNumber;
                Elem = objElem;
            }
        }

        #region Class Level Variables
        /// <summary>
        /// COM UI Automation entry point, created last in the constructor, so it is the field left
        /// null when any earlier helper fails to construct.
        /// </summary>
        private interop.UIAutomationCore.CUIAutomation mobjUIA;
        private FOXTechUIA.CUIAWrapper mobjUIAWrapper;
        private FOXWin32.CWinTargetHelper mobjWinTargetHelper;
        private FOXCore.CRunSettings mobjRunSettings;
        private FOXCore.CAbort mobjAbort;
        private FOXTokens.CEngine_Tokens mobjEngine_Tokens;
        private FOXProject.CActionDefs mobjActionDefs;
        private FOXProject.CProject mobjProject;
        private FOXProject.CStack mobjRunStack;
        private CTarget_Helper mobjTargetHelper;
        private FOXCore.CSessionSettings mobjSessionSettings;
        private FOXTechImages.CTarget_Images mobjTarget_Images;
        private FOXCore.CCredentials mobjCredentials;
        private FOXCore.CEngine_Database mobjEngine_Database;
        private FOXCore.CVariables mobjVariables;
        private FOXCore.CLookupLists mobjLookupLists;
        private FOXEncryption.CAESEncryption mobjEncryption;
        private FOXWin32.CWin32Helper mobjWin32Helper;
        private FOXWin32API.CWin32APIHelper mobjWin32APIHelper;
        //Specific to the UIA Interface
        private System.Windows.Automation.AutomationElement mobjLastTargetElement;
        private FOXLanguage.CLanguage mobjLanguage;
        private System.Windows.Automation.AutomationElement mobjCurrentlySelectedDataGrid = null;
        /// <summary>
        /// Row and column use -1 to mean no selection; the constructor resets both to -1 and clears
        /// the selected grid element.
        /// </summary>
        private int mintDataGridCurrentlySelectedRow = -1;
        private int mintDataGridCurrentlySelectedCol = -1;
        /// <summary>
        /// The lock object is passed by ref, so the called method works on the caller's own
        /// variable and can replace it.
        /// </summary>
        private delegate void GetXAMLComboInfoDelegate(AutomationElement objElement, ref System.Object objLockObject);
        private System.Drawing.Bitmap mobjOCRBitmap;
        private System.Drawing.RectangleF mrectOCRSelection;
        private string mstrOCRExtractedText;
        private bool mblnOCRComplete;
        private bool mblnDisposedValue;
        #endregion

        #region Class Events
        /// <summary>
        /// Both elements go by ref; the second argument lets a handler hand a child text element
        /// back to the code that raised the event.
        /// </summary>
        public delegate void GetUIATextChildElemEventHandler(ref System.Windows.Automation.AutomationElement objTargetElem, ref System.Windows.Automation.AutomationElement objReturned_ChildTextElem);
        public event GetUIATextChildElemEventHandler GetUIATextChildElem;

        public delegate void OCRImageEventHandler(FOXEnum.genmTechnology venmTechnology);
        public event OCRImageEventHandler OCRImage;

        public delegate void StopOCRImageEventHandler(FOXEnum.genmTechnology venmTechnology);
        public event StopOCRImageEventHandler StopOCRImage;

        public delegate void StartMsgTimerEventHandler(FOXEnum.genmTiming venmTimingType, FOXEnum.genmCustomWaitUnit venmCustomWaitUnit, double dblCustomWaitTime, string strWaitStatus);
        public event StartMsgTimerEventHandler StartMsgTimer;

        public delegate void StopMsgTimerEventHandler();
        public event StopMsgTimerEventHandler StopMsgTimer;
        #endregion

        #region Public Properties

        public FOXCore.CAbort Abort { set => mobjAbort = value; }
        public FOXProject.CActionDefs ActionDefs { set => mobjActionDefs = value; }
        public FOXCore.CEngine_Database DataEng { set => mobjEngine_Database = value; }

        public FOXDiag.CDiag Diag
        {
            get
            {
                return (mobjDiag);
            }
            // Forwards only to helpers that are not null, so assigning Diag after a failed helper
            // construction does not throw; only the helpers that exist receive the value.
            set
            {
                mobjDiag = value;
                if (!(mobjUIAWrapper == null))
                    mobjUIAWrapper.Diag = value;
                if (!(mobjUIAElemHelper == null))
                    mobjUIAElemHelper.Diag = value;
            }
        }

        public FOXTokens.CEngine_Tokens Engine_Tokens { set => mobjEngine_Tokens = value; }
        public FOXLanguage.CLanguage LanguageEngine { set => mobjLanguage = value; }
        /// <summary>
        /// Reads and writes mobjLastTargetElement, which is null after construction until assigned.
        /// </summary>
        public AutomationElement LastTargetElement { get => mobjLastTargetElement; set => mobjLastTargetElement = value; }

        public FOXCore.CLookupLists LookupLists
        {
            set { mobjLookupLists = value; }
        }

        public FOXCore.CCredentials Credentials { set => mobjCredentials = value; }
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
        public FOXCore.CSessionSettings SessionSettings { set => mobjSessionSettings = value; }
        public FOXTechImages.CTarget_Images Target_Images { set => mobjTarget_Images = value; }
        
        public CTarget_Helper TargetHelper { set => mobjTargetHelper = value; }
        /// <summary>
        /// Exposes the element helper created in the constructor; null if its construction or an
        /// earlier one in the try block threw.
        /// </summary>
        public FOXTechUIA.CUIAElem UIAElemHelper { get => mobjUIAElemHelper; }
        public FOXCore.CVariables Variables { set => mobjVariables = value; }

        public FOXWin32.CWinTargetHelper WinTargetHelper { set => mobjWinTargetHelper = value; }

        #endregion

        public CTarget_UIA() : base()
        {
            // Every field is first set to its empty value, so a failure in the try block below
            // still leaves a known state: null references, -1 selection indexes, an all-zero OCR
            // rectangle and empty text.
            mobjDiag = null;
            mobjUIA = null;
            mobjUIAWrapper = null;
            mobjWinTargetHelper = null;
            mobjUIAElemHelper = null;
            mobjRunSettings = null;
            mobjAbort = null;
            mobjEngine_Tokens = null;
            mobjActionDefs = null;
            mobjProject = null;
            mobjRunStack = null;
            mobjTargetHelper = null;
            mobjSessionSettings = null;
            mobjTarget_Images = null;
            mobjCredentials = null;
            mobjEngine_Database = null;
            mobjVariables = null;
            mobjLookupLists = null;
            mobjEncryption = null;
            mobjWin32Helper = null;
            mobjWin32APIHelper = null;
            mobjLastTargetElement = null;
            mobjCurrentlySelectedDataGrid = null;
            mintDataGridCurrentlySelectedRow = -1;
            mintDataGridCurrentlySelectedCol = -1;
            mobjOCRBitmap = null;
            // An empty Rectangle converts implicitly to a RectangleF with zero position and size.
            mrectOCRSelection = new Rectangle();
            mstrOCRExtractedText = string.Empty;
            mblnOCRComplete = false;

            try
            {
                // Created in this order; if one throws, the catch clears the VB Err state and
                // every helper after it, ending with mobjUIA, stays null.
                mobjEncryption = new FOXEncryption.CAESEncryption();
                mobjUIAWrapper = new FOXTechUIA.CUIAWrapper();
                mobjWin32APIHelper = new FOXWin32API.CWin32APIHelper();
                mobjWin32Helper = new FOXWin32.CWin32Helper();

                mobjUIAElemHelper = new FOXTechUIA.CUIAElem();
                mobjUIA = new interop.UIAutomationCore.CUIAutomation();
            }
            catch (Exception excep)
            {
                Information.Err().Clear();
            }

        }


        #region IDisposable Support

        /// <summary>
        /// Runs the disposing path of Dispose(bool), then suppresses finalization so the GC does
        /// not run cleanup again.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
