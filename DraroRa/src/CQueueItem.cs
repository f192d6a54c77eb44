/*
 * Tracks one queued run of a project over a data set by a group of bots: its identity, run state,
 * record counts, timing, failed bots and deletion time. The main constructor, or one of the
 * initialize methods, takes the marked and total record counts from the data engine. Later
 * progress and estimate queries work from those counters plus CompletedRecords, which is set from
 * outside. Run-state changes reach listeners through QueueItemRunStateChanged, and
 * UpdateRunStateSettings starts or stops the timer to match the state. Bot questions look up the
 * assigned IDs in the bot collection passed in and check each bot's run state or owner.
 * FinalizeProject closes the project and database, while Dispose only drops references.
 */
#region Imports "CQueueItem.cs" 15.0.3
using System;
using FOXCollection;
using FOXConstants;
using FOXCore;
using FOXDiag;
using FOXProject;
using FOXTimer;
using FOXEnum;
using FOXWin32;
using System.Collections.Generic;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
#endregion

namespace DraroRa
{
    /// <summary>
    /// Holds references it does not create: the project, data engine, assigned records, bot
    /// collection and diagnostics object all come in from outside. Dispose only lets go of them and
    /// closes nothing.
    /// </summary>
    public class CQueueItem : IDisposable
    {
        #region Private Member Declarations
      
        /// <summary>
        /// Every trace call first checks this for null and for IsTraceOn, so leaving it unset turns
        /// all tracing off. It is set through Diag, and Copy replaces it with the source's object.
        /// </summary>
        private FOXDiag.CDiag mobjDiag = default;
        private CProject mobjProject = default;
        private CEngine_Database mobjDataEng = default;
        /// <summary>
        /// IDs of the bots assigned to this item, each used as a key into mobjBots. The main
        /// constructor stores a copy of the caller's list, while the BotIDs setter stores the given
        /// list object itself.
        /// </summary>
        private List<int> mlstBotIDs = default;
        /// <summary>
        /// Bot IDs reported through AddFailedBot, with no de-duplication. It is emptied whenever
        /// the change event is raised while the state is Running. HasAvailableBots skips Errored
        /// bots listed here, and UpdateErroredBotCount counts them.
        /// </summary>
        private List<int> mlstFailedBotIDs = default;
        private CAssignedRecords mobjAssignedRecords = default;
        private CWin32Helper mobjFTWin32 = default;
        private CBots mobjBots = default;
        private int mintQueueItemID = default;
        /// <summary>
        /// Records already marked in the data set when counting began, read from the data engine's
        /// MarkedRecords. Progress adds the run's own completed records to this. The estimate
        /// treats only the records beyond it as the work being timed.
        /// </summary>
        private int mintInitialCompletedRecords = default;
        /// <summary>
        /// Records finished in the current run. Code outside sets it through CompletedRecords, and
        /// an initialize method that takes a fresh snapshot resets it to 0.
        /// </summary>
        private int mintCompletedRecords = default;
        /// <summary>
        /// Current run state. Writes through QueueItemRunState raise the change event.
        /// FinalizeProject, the initialize methods and UpdateRunStateSettings write the field
        /// directly. Only InitializeRunningQueueItem and InitializeStoppedAPIQueueItem raise the
        /// event afterwards; the other direct writes raise nothing.
        /// </summary>
        private genmMgrQueueItemRunState mvenmMgrQueueItemRunState = default;
        private int mintPriority = default;
        /// <summary>
        /// A second run-state value exposed as UpdateCurrentRunState. Within this class only Copy
        /// touches it, carrying it over from the source.
        /// </summary>
        private genmMgrQueueItemRunState mvenmUpdateQueueItemRunState = default;
        /// <summary>
        /// Measures elapsed time for GetEstimate. Only the Running state starts it, through
        /// InitializeExistingQueueItem or UpdateRunStateSettings.
        /// </summary>
        private CHighPerformanceTimer mobjHighPerformanceTimer = default;
        /// <summary>
        /// Start of the run, parsed from text. GetEstimate adds the projected duration to this
        /// value. It stays DateTime.MinValue until a start date is given.
        /// </summary>
        private DateTime mdatStart = default;
        /// <summary>
        /// Tracks whether the timer was started. While it is false, GetEstimate returns placeholder
        /// text instead of reading the timer.
        /// </summary>
        private bool mblnTimerStarted = default;
        private genmMgrJobType mvenmMgrJobType = default;
        private bool mblnProjectStarted = default;
        /// <summary>
        /// Neither this field nor the next has an initializer, so both are DateTime.MinValue until
        /// parsed. A failed TryParse into either one also leaves MinValue.
        /// </summary>
        private DateTime mdatCreateDate;
        private DateTime mdatCompletedDate;
        /// <summary>
        /// Moment from which DeleteQueueItem reports true. CalculateDeleteDate or SetDeleteDate
        /// sets it. While unset it is DateTime.MinValue, which every current time has already
        /// passed.
        /// </summary>
        private DateTime mdatDeletionDate = default;
        /// <summary>
        /// Set true only when SetDeleteDate parses a date, and set false when an item without a
        /// start date is restored. CalculateDeleteDate leaves it unchanged, so it otherwise changes
        /// only through DeletQueueItemAfterTimeSpan.
        /// </summary>
        private bool mblnDeleteQueueItemAfterTimeSpan = default;
        /// <summary>
        /// Result of the last UpdateErroredBotCount pass, or a value assigned through ErroredBots.
        /// GetNumIssues reports it without recounting.
        /// </summary>
        private int mintErroredBots = default;
        private bool mblnRunAfterTask = default;
        /// <summary>
        /// This field and the next are derived by UpdateMarkedRecordsCount from the in-memory
        /// counters, not read from the database. GetProgress hands them out through its ref
        /// parameters.
        /// </summary>
        private int mintUnMarkedRecords = default;
        private int mintMarkedRecords = default;
        private genmMgrSourceType mvenmMgrSourceType = default;
        #endregion

        #region Public, Private and Protected Member variables
        private string mstrNickname = String.Empty;
        private string mstrProjectPath = String.Empty;
        private string mstrProjectFileName = String.Empty;
        /// <summary>
        /// -1 until a record count is taken. It is then replaced from the data engine's RecordCount
        /// by the main constructor or an initialize method, or set by Copy.
        /// </summary>
        private int mintTotalRecords = -1;
        private string mstrJobID = String.Empty;
        private string mstrFullDataPath = String.Empty;
        /// <summary>
        /// Set from the project's hash code in the main constructor, or by Copy when the source's
        /// ID is not empty. There is no public setter.
        /// </summary>
        private string mstrProjectID = String.Empty;
        /// <summary>
        /// The trigger ID, and the schedule ID below, start at -1. They are only stored and
        /// returned here, and Copy does not carry them over.
        /// </summary>
        private int mintTriggerID = -1;
        private string mstrTriggerFilepath = String.Empty;
        private int mintScheduleID = -1;
      
        #endregion
        #region EventDeclarations

        /// <summary>
        /// Raised only from RaiseEvent_QueueItemRunStateChanged, synchronously on the calling
        /// thread, with empty event args. Handlers read the new state from the sender.
        /// </summary>
        public event EventHandler QueueItemRunStateChanged;
     
        #endregion

        #region  Constructor & Destructor
        /// <summary>
        /// Builds an empty item with no project, data engine or bots. Only the failed-bot list, the
        /// path helper and the timer are created, so ProjectPath can be set and the timer used.
        /// mlstBotIDs stays null until BotIDs or Copy sets it.
        /// </summary>
        public CQueueItem()
        {
            try
            {
                if (mlstFailedBotIDs == null)
                {
                    mlstFailedBotIDs = new List<int>();
                }
                this.mobjFTWin32 = new CWin32Helper();
                this.mobjHighPerformanceTimer = new CHighPerformanceTimer();
                      
                }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
            }
        }

        /// <summary>
        /// objProject and objDataEng are passed by ref but never reassigned, so the item shares the
        /// caller's project, data engine and bot collection objects. An exception is traced and
        /// leaves the item partly built, keeping the fields set before it.
        /// </summary>
        public CQueueItem(string strNickname, ref CProject objProject, ref CEngine_Database objDataEng, List<int> lstBotIDs, CBots objBots)
        {
            string strDrive = "";
            string strFolder = "";
            string strFileWithoutExt = "";
            string strExt = "";
            bool blnIsUNC = false;
            try
            {
                if (objProject != null)
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjProjectCore is NOT NULL", 1, 0, false, genmTraceLineColor.Black, true, false, 0);
                        }
                    }
                    this.mobjProject = objProject;
                    // The ID is the project object's hash code as text, so items built from the
                    // same CProject instance get the same ID.
                    this.mstrProjectID = this.mobjProject.GetHashCode().ToString();
                }
                else
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjData Engine is NULL", 1, 0, false, genmTraceLineColor.Black, true, false, 0);
                        }
                    }
                }

                this.mobjDataEng = objDataEng;
                // A private copy, so later changes to the caller's list do not reach this item. A
                // null list makes CopyBotIDs return null, leaving the item without an ID list.
                this.mlstBotIDs = this.CopyBotIDs(lstBotIDs);
                this.mobjFTWin32 = new CWin32Helper();
                this.mobjBots = objBots;
                this.mobjHighPerformanceTimer = new CHighPerformanceTimer();

                if (objProject != null)
                {
                    this.mstrProjectPath = objProject.FullPath;
                    // GetPathElements fills all the ref strings. Only the file name and extension
                    // are kept, joined together as the project file name.
                    this.mobjFTWin32.GetPathElements(this.mstrProjectPath, ref strFolder, ref strFileWithoutExt, ref strExt, ref strDrive, ref blnIsUNC);
                    this.mstrProjectFileName = strFileWithoutExt + strExt;
                }

                this.mstrNickname = strNickname;
                this.mintCompletedRecords = 0;
                this.mintInitialCompletedRecords = 0;
                // Reset to -1 so that, with no data engine supplied, the item keeps the no-count
                // value.
                this.mintTotalRecords = -1;

                if (objDataEng != null)
                {
                    // Records already marked before this item runs become the baseline.
                    // GetProgress later adds CompletedRecords on top of it.
                    this.mintInitialCompletedRecords = this.mobjDataEng.MarkedRecords();
                    this.mintTotalRecords = this.mobjDataEng.RecordCount;
                }

                if (this.mlstFailedBotIDs == null)
                {
                    this.mlstFailedBotIDs = new List<int>();
                }
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
            }
        }
        #endregion

        #region Public and Privates method

        public CAssignedRecords AssignedRecords
        {
            set
            {
                this.mobjAssignedRecords = value;
            }
            get
            {
                return this.mobjAssignedRecords;
            }
        }
        public CBots Bots
        {
            get
            {
                return this.mobjBots;
            }      
        }
        /// <summary>
        /// The setter stores the list object itself, not a copy. Copy later clears and refills
        /// whatever list is stored here, so a list shared with another holder changes there too.
        /// </summary>
        public List<int> BotIDs
        {
            set
            {
                this.mlstBotIDs = value;
            }
            get
            {
                return this.mlstBotIDs;
            }
        }
        /// <summary>
        /// Stored as a DateTime and shown as text in the current culture's default format. The
        /// setter parses with Convert.ToDateTime, which throws on unreadable text and gives
        /// DateTime.MinValue for null. The text round trip drops fractions of a second.
        /// </summary>
        public string CompletedDate
        {
            get
            {
                return this.mdatCompletedDate.ToString();
            }
            set
            {
                this.mdatCompletedDate = Convert.ToDateTime(value);
            }
        }
        public int CompletedRecords
        {
            set
            {
                this.mintCompletedRecords = value;
            }
            get
            {
                return this.mintCompletedRecords;
            }
        }
        /// <summary>
        /// Exposes the baseline mintInitialCompletedRecords. Setting it moves the starting point
        /// used by GetProgress and GetEstimate.
        /// </summary>
        public int CompletedRecordsOnStartUp
        {
            set
            {
                this.mintInitialCompletedRecords = value;
            }
            get
            {
                return this.mintInitialCompletedRecords;
            }
        }
        /// <summary>
        /// Read-only here. Its value comes from InitializeExistingQueueItem or Copy.
        /// </summary>
        public string CreateDate
        {
            get
            {
                return this.mdatCreateDate.ToString();
            }
        }
        public CEngine_Database DataEng
        {
          
            set
            {
                this.mobjDataEng = value;
            }
            get
            {
                return this.mobjDataEng;
            }
        }
        public bool DeletQueueItemAfterTimeSpan
        {
            set
            {
                this.mblnDeleteQueueItemAfterTimeSpan = value;
            }
            get
            {
                return this.mblnDeleteQueueItemAfterTimeSpan;
            }
        }
        public CDiag Diag
        {
            set
            {
                this.mobjDiag = value;
            }
            get
            {
                return this.mobjDiag;
            }
        }
        public int ErroredBots
        {
            get
            {
                return this.mintErroredBots;
            }
            set
            {
                this.mintErroredBots = value;
            }
        }
        /// <summary>
        /// Replacing the list is allowed, even with null. AddFailedBot creates a new list when it
        /// finds null.
        /// </summary>
        public List<int> FailedBotIDs
        {
            set
            {
                this.mlstFailedBotIDs = value;
            }
            get
            {
                return this.mlstFailedBotIDs;
            }
        }
        public string FullDataPath
        {
            set
            {
                this.mstrFullDataPath = value;
            }
            get
            {
                return this.mstrFullDataPath;
            }
        }

        public string JobID
        {
            set
            {
                this.mstrJobID = value;
            }
            get
            {
                return this.mstrJobID;
            }
        }
        public genmMgrJobType JobType
        {
            get
            {
                return this.mvenmMgrJobType;
            }
            set
            {
                this.mvenmMgrJobType = value;
            }
        }
        public string Nickname
        {
            get
            {
                return this.mstrNickname;
            }
            set
            {
                this.mstrNickname = value;
            }
        }
        public int Priority
        {
            get
            {
                return this.mintPriority;
            }
            set
            {
                this.mintPriority = value;
            }
        }
        
        public CProject Project
        {
 
            set
            {
                this.mobjProject = value;
            }
            get
            {
                return this.mobjProject;
            }
        }

        public string ProjectFileName
        {

            set
            {
                this.mstrProjectFileName = value;
            }
            get
            {
                return this.mstrProjectFileName;
            }
        }
        public string ProjectID
        {
          
            get
            {
                return this.mstrProjectID;
            }
        }
        /// <summary>
        /// Setting the path also rewrites ProjectFileName from it, overwriting any file name set
        /// earlier.
        /// </summary>
        public string ProjectPath
        {
         
            get
            {
                return this.mstrProjectPath;
            }
            set
            {
                this.mstrProjectPath = value;

                string strDrive = "";
                string strFolder = "";
                string strFileWithoutExt = "";
                string strExt = "";
                bool blnIsUNC = false;
                this.mobjFTWin32.GetPathElements(this.mstrProjectPath, ref strFolder, ref strFileWithoutExt, ref strExt, ref strDrive, ref blnIsUNC);
                this.mstrProjectFileName = strFileWithoutExt + strExt;

            }
        }
        /// <summary>
        /// True once a non-empty start date is applied by InitializeExistingQueueItem or
        /// UpdateRunStateSettings, or when the flag is copied from another item.
        /// </summary>
        public bool  ProjectStarted
        {
            get
            {
                return this.mblnProjectStarted;
            }
        }

        public int QueueItemID
        {
            set
            {
                this.mintQueueItemID = value;
            }
            get
            {
                return this.mintQueueItemID;
            }
        }
        /// <summary>
        /// Assigning the current value does nothing. A different value is stored and the change
        /// event is raised, which also empties the failed-bot list when the new state is Running.
        /// Exceptions thrown by handlers are caught inside the raise method and do not surface
        /// here.
        /// </summary>
        public genmMgrQueueItemRunState QueueItemRunState
        {
            set
            {
                try
                {
                    if(value != this.mvenmMgrQueueItemRunState)
                    {
                        this.mvenmMgrQueueItemRunState = value;
                        this.RaiseEvent_QueueItemRunStateChanged();
                    }    
                }
                catch (Exception ex)
                {
                  
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                        }
                    }
                }
            }
            get
            {
                return this.mvenmMgrQueueItemRunState;
            }
        }
        public bool RunAfterTask
        {
            set
            {
                this.mblnRunAfterTask = value;
            }
            get
            {
                return this.mblnRunAfterTask;
            }
        }
        public int ScheduleItemID
        {
            set
            {
                this.mintScheduleID = value;
            }
            get
            {
                return this.mintScheduleID;
            }
        }
        public genmMgrSourceType SourceType
        {
            set
            {
                this.mvenmMgrSourceType = value;
            }
            get
            {
                return this.mvenmMgrSourceType;
            }
        }
        /// <summary>
        /// Parsed and shown in the same way as CompletedDate. Setting it changes neither
        /// ProjectStarted nor the timer.
        /// </summary>
        public string StartDate
        {
            get
            {
                return this.mdatStart.ToString();
            }
            set
            {
                this.mdatStart = Convert.ToDateTime(value);
            }
        }
        /// <summary>
        /// Read-only, and -1 until a record count is taken.
        /// </summary>
        public int TotalRecordsToProcess
        {
           
            get
            {
                return this.mintTotalRecords;
            }

        }
        public string TriggerFilepath
        {
           
            set
            {
                this.mstrTriggerFilepath = value;
            }
            get
            {
                return this.mstrTriggerFilepath;
            }
        }
        public int TriggerItemID
        {
            set
            {
                this.mintTriggerID = value;
            }
            get
            {
                return this.mintTriggerID;
            }
        }
        public genmMgrQueueItemRunState UpdateCurrentRunState
        {
            set
            {
                this.mvenmUpdateQueueItemRunState = value;
            }
            get
            {
                return this.mvenmUpdateQueueItemRunState;
            }
        }
    
        #endregion

        #region IDisposable Support
        #region Disposedfield
        /// <summary>
        /// Guards the cleanup, so a second Dispose call, or the finalizer running after Dispose,
        /// only sets it again.
        /// </summary>
        private bool mblnDisposedValue;
        #endregion

        #region Dispose( disposing As Boolean)
        /// <summary>
        /// Drops references only; nothing held is closed or disposed, so the project and database
        /// stay open unless FinalizeProject ran first. Both values of blnDisposing clear the same
        /// fields, and the flag changes only the trace text.
        /// </summary>
        protected virtual void Dispose(bool blnDisposing)
        {
            try
            {
                if (!this.mblnDisposedValue)
                {
                    if (this.mobjDiag != null)
                    {
                        if (this.mobjDiag.IsTraceOn)
                        {
                            this.mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod());
                            if (blnDisposing)
                            {
                                this.mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "blnDisposing = True -> Explicitly called programmatically");
                            }
                            else
                            {
                                this.mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "blnDisposing = False -> Called by Garbage Collection via Finalize() method");
                            }

                        }
                    }

                    this.mobjProject = null;
                    this.mobjDataEng = null;
                    this.mlstBotIDs = null;
                    this.mobjAssignedRecords = null;
                    this.mobjFTWin32 = null;
                    this.mobjHighPerformanceTimer = null;          
                    this.mobjBots = null;
                    this.mlstFailedBotIDs = null;
                    if (this.mobjDiag != null)
                    {
                        if (this.mobjDiag.IsTraceOn)
                        {
                            this.mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod());
                        }
                    }

                    // Cleared last so the exit trace just above can still be written.
                    this.mobjDiag = null;
                   
                }
                // Set outside the check, so it is true after any call that gets this far.
                this.mblnDisposedValue = true;

            }
            catch (Exception e)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
            }
        }

        #endregion

        #region  " IDisposable Support "
        /// <summary>
        /// Suppressing finalization after Dispose(true) keeps the finalizer from running the
        /// cleanup again.
        /// </summary>
        public void Dispose()
        {
            try
            {
                // Do not change this code.  Put cleanup code in Dispose( disposing ) above.
                Dispose(true);
                GC.SuppressFinalize(this);
            }
            catch (Exception e)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
            }
        }
        #endregion

        #region Finalize
        /// <summary>
        /// The garbage collector runs this only when finalization was not suppressed, that is when
        /// Dispose was never called.
        /// </summary>
        ~CQueueItem()
        {
            try
            {
                // Do not change this code.  Put cleanup code in Dispose( disposing ) above.
                Dispose(false);
            }
            catch (Exception e)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + e.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
            }

        }
        #endregion
        #endregion

        #region Public and Privates Methods
        /// <summary>
        /// Records a bot ID as failed and recounts errored bots. Without a bot collection, or with
        /// an empty one, nothing is recorded. The ID is appended even if it is already listed, and
        /// it is not checked against BotIDs.
        /// </summary>
        public bool AddFailedBot(int intBotID)
        {
            int intThreadID = Thread.CurrentThread.ManagedThreadId;
            try
            {

                if (this.mobjBots == null || this.mobjBots.Count == 0)
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "QueueItem(" + this.mstrNickname + ") mobjBots is Null OR mobjBots.Count = 0 NO available Bot  for QueueItem", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                        }
                    }

                    return false;
                }

                if (this.mlstFailedBotIDs == null)
                {
                    this.mlstFailedBotIDs = new List<int>();
                }

                this.mlstFailedBotIDs.Add(intBotID);

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "QueueItem(" + this.mstrNickname + ") has " + this.mlstFailedBotIDs.Count.ToString() + " FAILED Bots", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                    }
                }

                // Recounting here keeps ErroredBots and GetNumIssues in step with the new entry.
                // An Errored bot is counted once for each matching entry in the list.
                UpdateErroredBotCount();


                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "QueueItem(" + this.mstrNickname + ") has " + this.mintErroredBots + " Errored Bots", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                    }
                }

                return false;

            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
                return false;
            }
        }

        /// <summary>
        /// Makes this item mirror objSource. The project, data engine, assigned records, bot
        /// collection and diagnostics are shared references, while bot IDs are copied into this
        /// item's own list. Failed bot IDs, trigger and schedule IDs, trigger path, RunAfterTask,
        /// deletion settings and timer state are not copied. An exception, such as a null source
        /// BotIDs list, stops the copy partway, and the catch traces it.
        /// </summary>
        public void Copy(CQueueItem objSource)
        {
            try
            {
                this.AssignedRecords = objSource.AssignedRecords;

                // The existing list object is cleared and refilled rather than replaced, so anyone
                // holding it through BotIDs sees the new IDs.
                if (this.BotIDs != null)
                {
                    this.BotIDs.Clear();
                }
                else
                {
                    this.BotIDs = new List<int>();
                }
                foreach (int i in objSource.BotIDs)
                {
                    this.BotIDs.Add(i);
                }

                this.CompletedRecords = objSource.CompletedRecords;
                this.CompletedRecordsOnStartUp = objSource.CompletedRecordsOnStartUp;
                this.CopyCreateDate(objSource.CreateDate);
                this.DataEng = objSource.DataEng;
                // From here on, traces from this item go to the source's diagnostics object.
                this.Diag = objSource.Diag;
                this.ErroredBots = objSource.ErroredBots;
                this.FullDataPath = objSource.FullDataPath;
                this.JobID = objSource.JobID;
                this.JobType = objSource.JobType;
                this.Nickname = objSource.Nickname;
                this.Priority = objSource.Priority;
                this.Project = objSource.Project;
                // ProjectPath is assigned two lines later, and its setter recomputes the file name
                // from the path. The name that remains is therefore the one the path yields, not
                // necessarily the source's ProjectFileName.
                this.ProjectFileName = objSource.ProjectFileName;
                this.CopyProjectId(objSource.ProjectID);
                this.ProjectPath = objSource.ProjectPath;
                this.CopyProjectStarted(objSource.ProjectStarted);
                this.QueueItemID = objSource.QueueItemID;
                // Goes through the property, so this item raises its own change event when the
                // copied state differs from its current one.
                this.QueueItemRunState = objSource.QueueItemRunState;
                // The start date's text is never empty, so the project-started flag copied above
                // stands.
                this.CopyStartDate(objSource.StartDate);
                this.CopyTotalRecordsToProcess(objSource.TotalRecordsToProcess);
                this.UpdateCurrentRunState = objSource.UpdateCurrentRunState;
                // CopyBots keeps this item's collection when the source has none.
                this.CopyBots(objSource.Bots);
                this.SourceType = objSource.SourceType;
                // Parsed back from the source's text form by Convert.ToDateTime. Text the current
                // culture cannot read throws here, after every other field has been copied.
                this.CompletedDate = objSource.CompletedDate;
     
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 5, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
            }
        }
        /// <summary>
        /// Deletes nothing; it only reports whether the current local time has reached
        /// mdatDeletionDate. The DeletQueueItemAfterTimeSpan flag is not consulted here.
        /// </summary>
        public bool DeleteQueueItem()
        {

            int intThreadID = Thread.CurrentThread.ManagedThreadId;

            DateTime datNow = DateTime.Now;

            try
            {

                // Compare is below zero only while now is earlier. With a deletion time of 10:30,
                // a check at 10:29 gives false and a check at 10:30 or later gives true. An unset
                // date is DateTime.MinValue, so the result is then true.
                if (DateTime.Compare(datNow, this.mdatDeletionDate) < 0)
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Now(" + datNow.ToString() + ") is earlier than mdatDeletionDate(" + this.mdatDeletionDate.ToString() + ") Return FALSE!", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                        }
                    }

                    return false;
                }
                else
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Now(" + datNow.ToString() + ") is EQueal to or Greater than than mdatDeletionDate(" + this.mdatDeletionDate.ToString() + ") Return TRUE!", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                        }
                    }
                    return true;
                }


            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }

                return false;
            }
        }
        /// <summary>
        /// Ends the item: marks it Completed unless it already errored, closes the project, then
        /// closes the database. The state is written to the field directly, so no change event
        /// fires and the failed-bot list stays as it is.
        /// </summary>
        public void FinalizeProject()
        {
            int intThreadID = Thread.CurrentThread.ManagedThreadId;
            try
            {

                if (this.mobjDiag != null)
                {
                    if (this.mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "QueueItem(" + mintQueueItemID + "," + this.mstrNickname + ") -> Set mvenmMgrQueueItemRunState = Completed", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);

                    }
                }
                // An Errored item keeps that state, so listeners reading it later can tell a
                // failed run from a finished one.
                if (this.mvenmMgrQueueItemRunState != genmMgrQueueItemRunState.Errored)
                {
                    this.mvenmMgrQueueItemRunState = genmMgrQueueItemRunState.Completed;
                }

                
                if (this.mobjDiag != null)
                {
                    if (this.mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> CloseProject() -> QueueItem(" + mintQueueItemID + "," + this.mstrNickname + ") -> Set mvenmMgrQueueItemRunState = Completed", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);

                    }
                }
               
                // With no project set this call throws. The catch traces the error, and the
                // database close below does not run.
                this.mobjProject.CloseProject(false, false, false, true, true);

                if (this.mobjDiag != null)
                {
                    if (this.mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> CloseProject() -> QueueItem(" + mintQueueItemID + "," + this.mstrNickname + ") -> Set mvenmMgrQueueItemRunState = Completed", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                        this.mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> CloseDatabase() -> QueueItem(" + mintQueueItemID + "," + this.mstrNickname + ") -> Set mvenmMgrQueueItemRunState = Completed", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                    }
                }


               if (this.mobjDataEng != null)
                {
                    this.mobjDataEng.CloseDatabase();
                }
                if (this.mobjDiag != null)
                {
                    if (this.mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> CloseDatabase() -> QueueItem(" + mintQueueItemID + "," + this.mstrNickname + ") -> Set mvenmMgrQueueItemRunState = Completed", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);

                    }
                }

               

            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
            }

        }
        /// <summary>
        /// Projects when the run will finish from the elapsed timer time and the share of the
        /// remaining records done so far. blnFromQueueItemView picks the wording. Without it the
        /// text starts with "Finished by" and adds nothing for today; with it the time stands alone
        /// and today is named.
        /// </summary>
        public string GetEstimate(bool blnFromQueueItemView = false)
        {

            double dblTimeElapsed = 0;
            double dblRemainingTime = 0;
            string strResult = "";
            string strEstimate = "";

            if (!blnFromQueueItemView)
            {
                strEstimate = "Finished by ";
            }

            try
            {

                // Before the timer runs, the result is "Finished by 0:00" normally and "N/A" for
                // the queue-item view.
                if (!this.mblnTimerStarted)
                {
                    if (!blnFromQueueItemView)
                    {
                        strEstimate += "0:00";
                    }
                    else
                    {
                        strEstimate = "N/A";
                    }


                    return strEstimate;
                }

                // Milliseconds since the timer started. strResult is passed by ref and not read
                // afterwards.
                dblTimeElapsed = this.mobjHighPerformanceTimer.GetElapsedMillisecs(false, ref strResult);


                if (this.mintCompletedRecords > 0)
                {

                    // Projected total duration is elapsed divided by the fraction done, where the
                    // fraction is completed over (total minus initial). Example: 60,000 ms
                    // elapsed, 10 completed, total 110, initial 10 gives a fraction of 10/100 =
                    // 0.1, so 600,000 ms, ten minutes after the start.
                    dblRemainingTime = dblTimeElapsed / (this.mintCompletedRecords / ((double)this.mintTotalRecords - (double)this.mintInitialCompletedRecords));
                }
                else
                {
                    // With nothing completed yet, one record is treated as done. Example: 60,000
                    // ms elapsed with 100 records left projects 6,000,000 ms, which is 100
                    // minutes.
                    dblRemainingTime = dblTimeElapsed / (1.0 / ((double)this.mintTotalRecords - (double)this.mintInitialCompletedRecords));
                }


                // The projection is a whole-run duration counted from the stored start date, not
                // from now.
                var endTime = this.mdatStart.AddMilliseconds(dblRemainingTime);

                // Uses a 12-hour h:mm format with a lower-case suffix chosen from the 24-hour
                // value. Example: 13:05 becomes "1:05pm" and 00:40 becomes "12:40am".
                strEstimate += endTime.ToString("h:mm") + (endTime.Hour >= 12 ? "pm" : "am");

                // Tomorrow is named as such. Any other day that is not today gets month and day
                // numbers without leading zeros.
                if (endTime.Date == DateTime.Now.AddDays(1).Date)
                {
                    strEstimate += " tomorrow";
                }
                else if (endTime.Date != DateTime.Now.Date)
                {
                    strEstimate += " on " + endTime.Month + "/" + endTime.Day;
                }
                else
                {
                    if (blnFromQueueItemView)
                    {
                        strEstimate += " today";
                    }
                }

                return strEstimate;
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }

                // Any error, such as a failing timer read, yields an empty string.
                return "";


            }

        }
        /// <summary>
        /// Counts assigned bots whose OwnerQueueItem is this very object. This is reference
        /// equality, whereas TotalBotsUsedByQueueItem matches by QueueItemID, so a copy with the
        /// same ID counts there but not here. blnAsCount returns just that count; otherwise the
        /// text is "used/capacity", for example "2/3". An empty or null ID list gives "0/0" in both
        /// modes, and an exception gives an empty string.
        /// </summary>
        public string GetNumBotsAssigned(bool blnAsCount = false)
        {

            int intThreadID = Thread.CurrentThread.ManagedThreadId;
            int intNumBots = 0;
            int intTotalBotsUsedByQueueItem = 0;
            try
            {
                if (this.mlstBotIDs != null && this.mlstBotIDs.Count > 0)
                {
                    if (this.mvenmMgrJobType == genmMgrJobType.Project)
                    {
                        // A Project job counts as one slot, however many IDs are assigned.
                        intNumBots = 1;
                    }
                    else
                    {

                        intNumBots = this.mlstBotIDs.Count;
                    }

                    foreach (var Id in this.mlstBotIDs)
                    {
                        if (ReferenceEquals(this.mobjBots.Bot(Id).OwnerQueueItem, this))
                        {
                            intTotalBotsUsedByQueueItem += 1;
                        }
                    }

                    if (blnAsCount)
                    {
                        return intTotalBotsUsedByQueueItem.ToString();
                    }
                    else
                    {
                        return intTotalBotsUsedByQueueItem.ToString() + "/" + intNumBots.ToString();
                    }

                }
                else
                {
                    return "0/0";
                }

            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
                return String.Empty;
            }
        }
        public string GetNumIssues()
        {
            int intThreadID = Thread.CurrentThread.ManagedThreadId;

            try
            {
                // Reports the stored count without recounting. Call UpdateErroredBotCount or
                // AddFailedBot first to get a fresh value.
                return this.mintErroredBots.ToString();
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
                return String.Empty;
            }

        }

        /// <summary>
        /// Convenience overload that discards the three counts.
        /// </summary>
        public int GetProgress()
        {
            int intTotal = 0, intUnMarked = 0, intMarked = 0;
            return GetProgress(ref intTotal, ref intUnMarked, ref intMarked);
        }

        /// <summary>
        /// Percentage of all records that are marked, counting both those marked before the run and
        /// those completed in it, truncated toward zero. Example: initial 20, completed 30, total
        /// 200 gives 50/200, which is 25. With 199 of 200 marked, the result is 99, not 100.
        /// </summary>
        public int GetProgress(ref int intTotalRecords, ref int intUnMarkedRecords, ref int intMarkedRecords)
        {


            int intThreadID = Thread.CurrentThread.ManagedThreadId;

            try
            {
                // Refreshes the unmarked and marked counts from the counters before they are
                // copied out. No database query is made.
                this.UpdateMarkedRecordsCount();

                intTotalRecords = this.mintTotalRecords;
                intUnMarkedRecords = this.mintUnMarkedRecords;
                intMarkedRecords = this.mintMarkedRecords;


                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mintCompletedRecords(" + this.mintCompletedRecords + "), mintInitialCompletedRecords(" + this.mintInitialCompletedRecords + "), mintTotalRecords(" + this.mintTotalRecords + ")", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Progress = " + (int)((((double)this.mintCompletedRecords + (double)this.mintInitialCompletedRecords) / (double)this.mintTotalRecords) * 100) + "%)", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "RETURN: intTotalRecords(" + intTotalRecords + "), intUnMarkedRecords(" + intUnMarkedRecords + "), intMarkedRecords(" + intMarkedRecords + ")", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                    }
                }

                return (int)((((double)this.mintCompletedRecords + (double)this.mintInitialCompletedRecords) / (double)this.mintTotalRecords) * 100);

            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }

                return 0;
            }

        }
        /// <summary>
        /// Maps the source type to an icon key string. None, and any value not listed, fall back to
        /// "RUNNING".
        /// </summary>
        public string  GetSourceTypeIconKey()
        {
            int intThreadID = Thread.CurrentThread.ManagedThreadId;
            string strIconkey = String.Empty;
            try
            {

                switch (this.mvenmMgrSourceType)
                {

                    case genmMgrSourceType.Code:
                        strIconkey = "CODE";
                        break;
                    case genmMgrSourceType.Trigger:
                        strIconkey = "TRIGGERS";
                        break;
                    case genmMgrSourceType.Schedule:
                        strIconkey = "SCHEDULE";
                        break;
                    case genmMgrSourceType.User:
                        strIconkey = "USER";
                        break;
                    default:
                        strIconkey = "RUNNING";
                        break;
                }

                return strIconkey;

            }
            catch (Exception ex)
            {

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
                return String.Empty;

            }

        }
        /// <summary>
        /// Asks the data engine for its unmarked-record total, passing 1 and the current
        /// RecordCount. Unlike UpdateMarkedRecordsCount, this reads the data rather than the
        /// counters. It returns 0 with no data engine or on an error.
        /// </summary>
        public int GetUnmarkedRecords()
        {

            int intThreadID = Thread.CurrentThread.ManagedThreadId;


            int intTotalRecordCount = 0;
            int intTotalUnmarkedRecords = 0;

            try
            {

                if (this.mobjDataEng == null)
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjData Engine is NULL", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                        }
                    }

                    return intTotalUnmarkedRecords;
                }
                // Reading the count and querying under one lock keeps any other thread that locks
                // the engine from changing it in between.
                lock (this.mobjDataEng)
                {
                    intTotalRecordCount = this.mobjDataEng.RecordCount;
                    intTotalUnmarkedRecords = this.mobjDataEng.GetTotalUnmarkedRecords(1, intTotalRecordCount);
                }

                return intTotalUnmarkedRecords;

            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true, false, intThreadID);
                    }
                }

                return intTotalUnmarkedRecords;
            }
        }
        /// <summary>
        /// True as soon as one assigned bot that exists in the collection is in a usable state; IDs
        /// missing from the collection are skipped. Errored bots count as usable unless their ID is
        /// in the failed-bot list. Stopped bots, and the Faulted, Offline, ToOld and None states,
        /// never make the result true.
        /// </summary>
        public bool HasAvailableBots()
        {

            int intThreadID = Thread.CurrentThread.ManagedThreadId;
            CBot objBot = default;
            bool blnBotFailed = default;

            try
            {



                if (this.mobjBots == null || this.mobjBots.Count == 0)
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "QueueItem(" + this.mstrNickname + ") mobjBots is Null OR mobjBots.Count = 0 NO available Bot  for QueueItem", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                        }
                    }

                    return false;
                }

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "QueueItem(" + this.mstrNickname + ") has " + this.mlstBotIDs.Count.ToString() + " Bots", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                    }
                }
                foreach (int intBotID in mlstBotIDs)
                {

                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "QueueItem(" + this.mstrNickname + ") mobjBots.BotID(" + intBotID + ")", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                        }
                    }

                    if (this.mobjBots.ContainsKey(intBotID))
                    {
                  
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjBots.ContainsKey(" + intBotID + ") == true)", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                            }
                        }
                        objBot = this.mobjBots[intBotID];

                        // The listed states all count as available, including Completed and
                        // LossOfComm.
                        switch (objBot.BotRunState)
                        {
                            case genmBotRunState.InitializingService:
                            case genmBotRunState.Started:
                            case genmBotRunState.WaitingForClaim:
                            case genmBotRunState.WaitingForComputerAccess:
                            case genmBotRunState.Idle:
                            case genmBotRunState.Running:
                            case genmBotRunState.Stopping:
                            case genmBotRunState.WaitingForRun:
                            case genmBotRunState.Completed:
                            case genmBotRunState.LossOfComm:
                                {
                                    if (mobjDiag != null)
                                    {
                                        if (mobjDiag.IsTraceOn)
                                        {
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Found an available Bot(" + objBot.BotComputerName + ") Runstate -> " + objBot.BotRunState.ToString() + " for QueueItem -> " + this.mstrNickname + " A Non-available state is not valid in this case.", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                                        }
                                    }

                                    return true;
                                }

                            // An Errored bot that was never reported through AddFailedBot is still
                            // treated as available. Once reported, it is skipped until the list is
                            // emptied when the item next goes Running.
                            case genmBotRunState.Errored:
                                {
                                    blnBotFailed = false;
                                    
                                    if (this.mlstFailedBotIDs != null && this.mlstFailedBotIDs.Count > 0)
                                    {
                                        foreach (int i in this.mlstFailedBotIDs)
                                        {
                                            if (intBotID == i)
                                            {
                                                blnBotFailed = true;
                                                break;
                                            }
                                        }
                                    }

                                    if (!blnBotFailed)
                                    {
                                        if (mobjDiag != null)
                                        {
                                            if (mobjDiag.IsTraceOn)
                                            {
                                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Found an available Bot(" + objBot.BotComputerName + ") Runstate -> " + objBot.BotRunState.ToString() + " for QueueItem -> " + this.mstrNickname + " A Non-available state is not valid in this case.", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                                            }
                                        }

                                        return true;
                                    }
                                    blnBotFailed = false;
                                    break;
                                }

                            // For the listed detail states, a Stopped bot is only traced. Each
                            // break leaves its own switch, and the loop moves on to the next bot.
                            case genmBotRunState.Stopped:
                                {
                                    switch (objBot.BotRunState_Detail)
                                        {

                                        case genmBotRunState_Detail.ExecuteAPIScript:
                                        case genmBotRunState_Detail.ExecuteDataScript:
                                        case genmBotRunState_Detail.ExecuteExit:
                                        case genmBotRunState_Detail.ExecuteHeader:
                                        case genmBotRunState_Detail.ExecuteItem:
                                        case genmBotRunState_Detail.ExecuteTask:
                                            {
                                                if (mobjDiag != null)
                                                {
                                                    if (mobjDiag.IsTraceOn)
                                                    {
                                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Found a 'STOPPED' available Bot '" + objBot.BotComputerName + "' for QueueItem -> " + this.mstrNickname, 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                                                    }
                                                }
                                                break;
                                            }

                                        }

                                    break;
                                }

                        }
                    }
                }
               
                // Reached when no bot qualified, including when every assigned ID is missing from
                // the collection.
                return false;

            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
                return false;
            }

        }
        /// <summary>
        /// True if any assigned bot is owned by an item with this QueueItemID and is in an active
        /// state. None counts as active here; Errored, Stopped, Faulted, Offline, ToOld and
        /// unlisted states do not. Bots missing from the collection, or without an owner, are
        /// skipped. Ownership is matched by ID, so another instance with the same ID counts as this
        /// item.
        /// </summary>
        public bool HasRunningBots()
        {

            int intThreadID = Thread.CurrentThread.ManagedThreadId;

            CBot objBot = null;
            try
            {

                // With no bot collection, or an empty one, the answer is false before the ID list
                // is read.
                if (this.mobjBots == null || this.mobjBots.Count == 0)
                {
                    return false;
                }
                foreach (int intBotID in mlstBotIDs)
                {

                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Evaluate Bot Id " + intBotID.ToString(), 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                        }
                    }


                    if (this.mobjBots.ContainsKey(intBotID))
                    {

                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjBots.ContainsKey(" + intBotID.ToString() + ") = 'True'", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                            }
                        }

                        objBot = this.mobjBots[intBotID];
                        if (objBot.OwnerQueueItem != null)
                        {

                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "objBot = mobjBots[" + intBotID.ToString() + "].OwnerQueueItem != null", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                                }
                            }

                            if (objBot.OwnerQueueItem.QueueItemID == this.mintQueueItemID)
                            {

                                if (mobjDiag != null)
                                {
                                    if (mobjDiag.IsTraceOn)
                                    {
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "objBot.OwnerQueueItem.QueueItemID " + objBot.OwnerQueueItem.QueueItemID.ToString() + "== mintQueueItemID -> " + this.mintQueueItemID.ToString(), 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "objBot.BotRunState -> (" + objBot.BotRunState.ToString() + ")", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                                    }
                                }

                                switch (objBot.BotRunState)
                                {
                                    case genmBotRunState.Running:
                                    case genmBotRunState.Idle:
                                    case genmBotRunState.Completed:
                                    case genmBotRunState.Started:
                                    case genmBotRunState.Stopping:
                                    case genmBotRunState.WaitingForRun:
                                    case genmBotRunState.InitializingService:
                                    case genmBotRunState.WaitingForClaim:
                                    case genmBotRunState.WaitingForComputerAccess:
                                    case genmBotRunState.LossOfComm:
                                    case genmBotRunState.None:
                                        {
                                            if (mobjDiag != null)
                                            {
                                                if (mobjDiag.IsTraceOn)
                                                {
                                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Found a RUNNING Bot '" + objBot.BotComputerName + "' that is OWNED by  this QueueItem -> " + this.mstrNickname, 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                                                }
                                            }
                                            return true;

                                        }

                                    case genmBotRunState.Errored:
                                    case genmBotRunState.Stopped:
                                    case genmBotRunState.Faulted:
                                    case genmBotRunState.Offline:
                                    case genmBotRunState.ToOld:
                                        {
                                            if (mobjDiag != null)
                                            {
                                                if (mobjDiag.IsTraceOn)
                                                {
                                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Found a NOT running Bot '" + objBot.BotComputerName + "' that is OWNED by  this QueueItem -> " + this.mstrNickname, 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                                                }
                                            }
                                            break;

                                        }
                                        default:
                                        {
                                            if (mobjDiag != null)
                                            {
                                                if (mobjDiag.IsTraceOn)
                                                {
                                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Found a NOT running Bot '" + objBot.BotComputerName + "' that is OWNED by  this QueueItem -> " + this.mstrNickname, 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                                                }
                                            }
                                            break;
                                        }
                                }

                            }
                            else
                            {


                                if (mobjDiag != null)
                                {
                                    if (mobjDiag.IsTraceOn)
                                    {
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "objBot.OwnerQueueItem.QueueItemID " + objBot.OwnerQueueItem.QueueItemID.ToString() + "NOT EQUAL mintQueueItemID -> " + this.mintQueueItemID.ToString(), 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "objBot.BotRunState -> (" + objBot.BotRunState.ToString() + ")", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                                    }
                                }

                            }

                        }
                        else
                        {

                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "objBot = mobjBots[" + intBotID.ToString() + "].OwnerQueueItem = NULL", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                                }
                            }

                        }

                    }
                    else
                    {

                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjBots.ContainsKey(" + intBotID.ToString() + ") = 'False'", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                            }
                        }
                    }
                }

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Could NOT Find a Bot  OWNED by this  QueueItem -> " + this.mstrNickname + this.mstrNickname, 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                    }
                }
                return false;

            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
                return false;
            }

        }
        
        /// <summary>
        /// Restores an item from stored text. A non-empty strDate marks the project started, takes
        /// the given state and parses the start date; the create and completed dates are parsed
        /// only when given. A blank strDate leaves the item not started and Stopped, keeps only the
        /// create date and switches time-based deletion off. No change event is raised.
        /// </summary>
        public bool InitializeExistingQueueItem(string strDate, string strCreateDate,genmMgrQueueItemRunState venmQueueItemRunState, string strDeleteDate = "",string strCompletedDate = "")
        {
            try
            {
             
                // A null strDate throws at Trim, so the method returns false without changing any
                // field.
                if (strDate.Trim().Length > 0)
                {
                    this.mblnProjectStarted = true;
                    this.mvenmMgrQueueItemRunState = venmQueueItemRunState;
                    // DateTime.Parse throws on unreadable text, unlike the TryParse calls below. A
                    // bad start date therefore ends in the catch with a false result, keeping
                    // ProjectStarted and the state already set above.
                    this.mdatStart = DateTime.Parse(strDate);
                    if (!String.IsNullOrEmpty(strCreateDate))
                    {
                        // A failed TryParse leaves DateTime.MinValue in the field, and its result
                        // is ignored.
                        DateTime.TryParse(strCreateDate, out mdatCreateDate);
                    }
                    if (!String.IsNullOrEmpty(strCompletedDate))
                    {
                        DateTime.TryParse(strCompletedDate, out mdatCompletedDate);
                    }
 
                    switch (venmQueueItemRunState)
                    {

                        case genmMgrQueueItemRunState.Running:
                            // Only Running starts the timer, and it starts from now. Time that
                            // passed before the restore is therefore not part of the elapsed value
                            // GetEstimate uses.
                            this.mobjHighPerformanceTimer.StartTimer();
                            this.mblnTimerStarted = true;
                            break;
                        case genmMgrQueueItemRunState.ProjectCompleted:
                            this.mobjHighPerformanceTimer.StopTimer();
                            this.mblnTimerStarted = false;
                            break;
                        case genmMgrQueueItemRunState.Completed:
                            // Only a Completed item reads the delete date; every other state
                            // ignores strDeleteDate.
                            this.SetDeleteDate(strDeleteDate);
                            this.mobjHighPerformanceTimer.StopTimer();
                            this.mblnTimerStarted = false;
                            break;
                        case genmMgrQueueItemRunState.Errored:
                            this.mobjHighPerformanceTimer.StopTimer();
                            this.mblnTimerStarted = false;
                            break;
                        case genmMgrQueueItemRunState.Stopped:
                            this.mobjHighPerformanceTimer.StopTimer();
                            this.mblnTimerStarted = false;
                            break;
                        case genmMgrQueueItemRunState.Stopping:
                            this.mobjHighPerformanceTimer.StopTimer();
                            this.mblnTimerStarted = false;
                            break;
                        // None, and any state not listed such as Loaded, is restored as Stopped.
                        case genmMgrQueueItemRunState.None:
                            this.mobjHighPerformanceTimer.StopTimer();
                            this.mblnTimerStarted = false;
                            this.mvenmMgrQueueItemRunState = genmMgrQueueItemRunState.Stopped;
                            break;

                        default:
                            this.mobjHighPerformanceTimer.StopTimer();
                            this.mblnTimerStarted = false;
                            this.mvenmMgrQueueItemRunState = genmMgrQueueItemRunState.Stopped;
                            break;
                    }

                }
                else
                {
                    this.mblnProjectStarted = false;
                    this.mobjHighPerformanceTimer.StopTimer();
                    this.mblnTimerStarted = false;
                    this.mvenmMgrQueueItemRunState = genmMgrQueueItemRunState.Stopped;
                    // An item that never started cannot be removed by time: the flag is cleared
                    // even if an earlier call had set it.
                    this.mblnDeleteQueueItemAfterTimeSpan = false;

                    if (!String.IsNullOrEmpty(strCreateDate))
                    {
                        if (!DateTime.TryParse(strCreateDate, out mdatCreateDate))
                        {
                            if (mobjDiag != null)
                            {
                                if (mobjDiag.IsTraceOn)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Failed to save the Create Date for QueueItem -> " + mstrNickname, 1, 0, true, genmTraceLineColor.Black, true);

                                }
                            }

                        }
                    }

                }
                return true;
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 5, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
                return false;
            }
        }
        /// <summary>
        /// Prepares an item to run, leaving Running or Completed items untouched. Otherwise it
        /// records the source type when one is given, resets the record counters for
        /// AssignedRecords jobs, sets Loaded at start-up or Running otherwise, and raises the
        /// change event. The timer is not started here; UpdateRunStateSettings does that for
        /// Running.
        /// </summary>
        public void InitializeRunningQueueItem(bool blnStartUp = false, genmMgrSourceType venmSourceType = genmMgrSourceType.None)
        {


            int intThreadID = Thread.CurrentThread.ManagedThreadId;

            try
            {

                if (this.mvenmMgrQueueItemRunState == genmMgrQueueItemRunState.Running || this.mvenmMgrQueueItemRunState == genmMgrQueueItemRunState.Completed)
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mvenmMgrQueueItemRunState = " + mvenmMgrQueueItemRunState.ToString() + " -> Exit funct!", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);

                        }
                    }

                    return;
                }

               if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> mintInitialCompletedRecords(" + mintInitialCompletedRecords + "), mintTotalRecords(" + mintTotalRecords + "), mvenmMgrQueueItemRunState(" + mvenmMgrQueueItemRunState.ToString() + ")", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);

                    }
                }

                if (venmSourceType != genmMgrSourceType.None)
                {
                    this.mvenmMgrSourceType = venmSourceType;
                }
                // For AssignedRecords jobs, the records already marked become the new baseline and
                // the run count restarts at 0. With no data engine the lock throws, and the catch
                // ends the method before the state changes.
                if (this.mvenmMgrJobType == genmMgrJobType.AssignedRecords)
                {

                    lock (this.mobjDataEng)
                    {
                        this.mintInitialCompletedRecords = this.mobjDataEng.MarkedRecords();
                        this.mintCompletedRecords = 0;
                        mintTotalRecords = this.mobjDataEng.RecordCount;
                    }
                }

                if (blnStartUp)
                {
                    this.mvenmMgrQueueItemRunState = genmMgrQueueItemRunState.Loaded;
                }
                else
                {
                    this.mvenmMgrQueueItemRunState = genmMgrQueueItemRunState.Running;
                }

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> mintInitialCompletedRecords(" + mintInitialCompletedRecords + "), mintTotalRecords(" + mintTotalRecords + "), mvenmMgrQueueItemRunState(" + mvenmMgrQueueItemRunState.ToString() + ")" , 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);

                    }
                }

                // Raised even when the state was already this value, unlike the QueueItemRunState
                // setter. When the state is Running, this also empties the failed-bot list.
                this.RaiseEvent_QueueItemRunStateChanged();

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Run state for " + mstrNickname + " has changed to Running.", 0, 0, false, genmTraceLineColor.Black, true, false, -1);

                    }
                }

            }  
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
            }

        }
        /// <summary>
        /// Works like InitializeRunningQueueItem but ends in Stopped, and it also leaves Running or
        /// Completed items alone. The counters are refreshed from the data engine for every job
        /// type when an engine exists. The state becomes Stopped and the change event is raised;
        /// the source type is not touched.
        /// </summary>
        public void InitializeStoppedAPIQueueItem()
        {


            int intThreadID = Thread.CurrentThread.ManagedThreadId;

            try
            {

                if (this.mvenmMgrQueueItemRunState == genmMgrQueueItemRunState.Running || this.mvenmMgrQueueItemRunState == genmMgrQueueItemRunState.Completed)
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mvenmMgrQueueItemRunState = " + mvenmMgrQueueItemRunState.ToString() + " -> Exit funct!", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);

                        }
                    }

                    return;
                }

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> Setting run state mintInitialCompletedRecords(" + mintInitialCompletedRecords + "), mintTotalRecords(" + mintTotalRecords + "), mvenmMgrQueueItemRunState(" + mvenmMgrQueueItemRunState.ToString() + ")", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);

                    }
                }

                // Unlike InitializeRunningQueueItem, a missing engine is checked first, so the
                // state still changes and the event still fires without one.
                if (this.mobjDataEng != null)
                {
                    lock (this.mobjDataEng)
                    {
                        this.mintInitialCompletedRecords = this.mobjDataEng.MarkedRecords();
                        this.mintCompletedRecords = 0;
                       mintTotalRecords =  this.mobjDataEng.RecordCount;
                    }
                }



                this.mvenmMgrQueueItemRunState = genmMgrQueueItemRunState.Stopped;

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> Setting run state mintInitialCompletedRecords(" + mintInitialCompletedRecords + "), mintTotalRecords(" + mintTotalRecords + "), mvenmMgrQueueItemRunState(" + mvenmMgrQueueItemRunState.ToString() + ")", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);

                    }
                }

                this.RaiseEvent_QueueItemRunStateChanged();

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Run state for " + mstrNickname + " has changed to Stopped.", 0, 0, false, genmTraceLineColor.Black, true, false, -1);
                    }
                }
                

            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
            }

        }
        /// <summary>
        /// Counts assigned bots whose owner has this item's QueueItemID. A null ID list or bot
        /// collection gives 0, and IDs for which the collection returns no bot are skipped. An
        /// exception returns the count reached so far.
        /// </summary>
        public int TotalBotsUsedByQueueItem()
        {

            int intThreadID = Thread.CurrentThread.ManagedThreadId;
            int intTotalBotsUsedByQueueItem = 0;

            CBot objBot = null;
            CQueueItem objOwnerQueueItem = null;

            try
            {
                if (this.mlstBotIDs == null || this.mobjBots == null)
                {
                    return intTotalBotsUsedByQueueItem;
                }


                foreach (int intBotID in this.mlstBotIDs)
                {

                    objBot = this.mobjBots.Bot(intBotID);

                    if (objBot != null)
                    {

                        objOwnerQueueItem = objBot.OwnerQueueItem;


                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                if (objOwnerQueueItem == null)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bot(" + intBotID + "," + objBot.BotComputerName + ") -> objOwnerQueueItem is NULL -> QueueItem(" + this.mstrNickname + ") -> intTotalBotsUsedByQueueItem(" + intTotalBotsUsedByQueueItem + ")", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                                }
                                else
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bot(" + intBotID + "," + objBot.BotComputerName + ") -> objOwnerQueueItem.QueueItemID(" + objOwnerQueueItem.QueueItemID + ") -> QueueItem(" + this.mstrNickname + ") -> intTotalBotsUsedByQueueItem(" + intTotalBotsUsedByQueueItem + ")", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                                }

                            }
                        }
                      
                        if (objOwnerQueueItem != null)
                        {
                            // Matched by ID rather than by reference, so a copy of this item that
                            // owns a bot adds to this count.
                            if (objOwnerQueueItem.QueueItemID == this.mintQueueItemID)
                            {
                                intTotalBotsUsedByQueueItem = intTotalBotsUsedByQueueItem + 1;

                                if (mobjDiag != null)
                                {
                                    if (mobjDiag.IsTraceOn)
                                    {
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bot(" + intBotID + ", " + objBot.BotComputerName + ") is currently being USED by This QueueItem(" + mstrNickname + ") -> Increment intTotalBotsUsedByQueueItem To (" + intTotalBotsUsedByQueueItem + ")", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                                    }
                                }

                            }
                        }
                    }
                    else
                    {
                    
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bot(" + intBotID + ") is NULL! -> QueueItem(" + this.mstrNickname + ") -> intTotalBotsUsedByQueueItem(" + intTotalBotsUsedByQueueItem + ")", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                            }
                        }
                    }
                }

                return intTotalBotsUsedByQueueItem;
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true, false, intThreadID);
                    }
                }

                return intTotalBotsUsedByQueueItem;
            }

        }
        /// <summary>
        /// Recounts mintErroredBots from zero over the assigned IDs. Faulted, Stopped and
        /// LossOfComm bots count once each. An Errored bot counts once per matching entry in the
        /// failed-bot list, so an ID added twice counts twice. Returns true after a full pass. With
        /// no IDs or no collection it returns false and leaves the count unchanged, and on an
        /// exception it returns false with a partial count.
        /// </summary>
        public bool UpdateErroredBotCount()
        {

            int intThreadID = Thread.CurrentThread.ManagedThreadId;

            bool blnIsUpdated = false;

            CBot objBot = null;

            try
            {
                if (this.mlstBotIDs == null || this.mobjBots == null)
                {
                    return blnIsUpdated;
                }

                // Reset before counting so that repeated calls do not add up.
                mintErroredBots = 0;

                foreach (int intBotID in this.mlstBotIDs)
                {

                    objBot = this.mobjBots.Bot(intBotID);

                    if (objBot != null)
                    {

                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bot(" + intBotID + "," + objBot.BotComputerName + ")  -> QueueItem(" + this.mstrNickname + ") -> TotalErroredBots(" + mintErroredBots + ")", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                            }
                        }

                        switch (objBot.BotRunState )
                        {
                            case  genmBotRunState.Faulted:
                            case genmBotRunState.Stopped:
                            case genmBotRunState.LossOfComm:
                                {
                                   
                                    this.mintErroredBots = this.mintErroredBots + 1;

                                    if (mobjDiag != null)
                                    {
                                        if (mobjDiag.IsTraceOn)
                                        {
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bot(" + intBotID + ", " + objBot.BotComputerName + ") currently being USED by This QueueItem(" + mstrNickname + ") -> has ERRORED! Increment TotalErroredBots To (" + mintErroredBots + ")", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                                        }
                                    }


                                    break;
                                }

                            // An Errored bot is counted only after it has been reported through
                            // AddFailedBot.
                            case (genmBotRunState.Errored):
                                {

                                    
                                    if (this.mlstFailedBotIDs != null && this.mlstFailedBotIDs.Count > 0)
                                    {
                                        foreach (int intFailedBot in this.mlstFailedBotIDs)
                                        {
                                            if (intFailedBot == intBotID)
                                            {
                                                this.mintErroredBots = this.mintErroredBots + 1;

                                                if (mobjDiag != null)
                                                {
                                                    if (mobjDiag.IsTraceOn)
                                                    {
                                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bot(" + intBotID + ", " + objBot.BotComputerName + ") currently being USED by This QueueItem(" + mstrNickname + ") -> has ERRORED! Increment TotalErroredBots To (" + mintErroredBots + ")", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                                                    }
                                                }

                                            }
                                        }
              
                                    }
                                    break;
                                }
                                default:
                                {

                                    if (mobjDiag != null)
                                    {
                                        if (mobjDiag.IsTraceOn)
                                        {
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bot(" + intBotID + ", " + objBot.BotComputerName + ") currently being USED by This QueueItem(" + mstrNickname + ") -> Bot runstate -> " + objBot.BotRunState.ToString() + ", TotalErroredBots(" + mintErroredBots + ")", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                                        }
                                    }

                                    break;

                                }     
                        }
                    }
                    else
                    {

                        // An ID for which the collection returns no bot counts as errored.
                        mintErroredBots += 1;

                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {

                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bot(" + intBotID + ") is NULL! -> QueueItem(" + this.mstrNickname + ") -> TotalErroredBots(" + mintErroredBots + ")", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                            }
                        }

                    }

                }

                blnIsUpdated = true;
                return blnIsUpdated;
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true, false, intThreadID);
                    }
                }

                return blnIsUpdated;
            }

        }
        /// <summary>
        /// Raises the change event without changing the state. When the state is Running, this also
        /// empties the failed-bot list.
        /// </summary>
        public void UpDateQueueItemRunstate()
        {
            try
            {
                this.RaiseEvent_QueueItemRunStateChanged();
            }
            catch (Exception ex)
            {
             
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
            }
        }
        /// <summary>
        /// Starts or stops the timer to match the current state, after taking a non-empty strDate
        /// as the start date and marking the project started. Running starts the timer, Loaded
        /// leaves it as it is, and every other state stops it. Unlike InitializeExistingQueueItem,
        /// a blank date leaves ProjectStarted and the start date unchanged. An unreadable or null
        /// strDate throws first and returns false before the timer is touched.
        /// </summary>
        public bool UpdateRunStateSettings(string strDate)
        {
            try
            {
                if (strDate.Trim().Length > 0)
                {
                    this.mblnProjectStarted = true;
                    this.mdatStart = DateTime.Parse(strDate);
                }

                switch (this.mvenmMgrQueueItemRunState)
                {

                    case genmMgrQueueItemRunState.Running:
                        // Also sets the flag that GetEstimate checks before reading the timer.
                        this.mobjHighPerformanceTimer.StartTimer();
                        this.mblnTimerStarted = true;
                        break;
                    case genmMgrQueueItemRunState.ProjectCompleted:
                        this.mobjHighPerformanceTimer.StopTimer();
                        this.mblnTimerStarted = false;
                        break;
                    case genmMgrQueueItemRunState.Completed:
                        this.mobjHighPerformanceTimer.StopTimer();
                        this.mblnTimerStarted = false;
                        break;
                    case genmMgrQueueItemRunState.Errored:
                        this.mobjHighPerformanceTimer.StopTimer();
                        this.mblnTimerStarted = false;
                        break;
                    case genmMgrQueueItemRunState.Stopped:
                        this.mobjHighPerformanceTimer.StopTimer();
                        this.mblnTimerStarted = false;
                        break;
                    case genmMgrQueueItemRunState.Stopping:
                        this.mobjHighPerformanceTimer.StopTimer();
                        this.mblnTimerStarted = false;
                        break;
                    case genmMgrQueueItemRunState.None:
                        this.mobjHighPerformanceTimer.StopTimer();
                        this.mblnTimerStarted = false;
                        // None becomes Stopped. The field is written directly, so no change
                        // event is raised.
                        this.mvenmMgrQueueItemRunState = genmMgrQueueItemRunState.Stopped;
                        break;
                    // Loaded leaves both the timer and its flag as they were.
                    case genmMgrQueueItemRunState.Loaded:
                        break;

                    // This runs on every change of a live item: a paused, waiting or resuming
                    // item keeps its state (only a restored item is made Stopped).
                    default:
                        this.mobjHighPerformanceTimer.StopTimer();
                        this.mblnTimerStarted = false;
                        break;
                }

                return true;
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" +ex.ToString() + "]", 5, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
                return false;
            }
        }

        /// <summary>
        /// Derives the counts from the counters alone. Unmarked is total minus (initial plus
        /// completed), and marked is total minus unmarked, which equals initial plus completed.
        /// Example: total 200, initial 20, completed 30 gives unmarked 150 and marked 50. With
        /// total still -1 and nothing done, unmarked is -1 and marked is 0.
        /// </summary>
        public void UpdateMarkedRecordsCount()
        {

            int intThreadID = Thread.CurrentThread.ManagedThreadId;
            try
            {

                this.mintUnMarkedRecords = this.mintTotalRecords - (this.mintInitialCompletedRecords + this.mintCompletedRecords);
                this.mintMarkedRecords = this.mintTotalRecords - this.mintUnMarkedRecords;

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mintCompletedRecords(" + this.mintCompletedRecords + "), mintInitialCompletedRecords(" + this.mintInitialCompletedRecords + "), mintTotalRecords(" + this.mintTotalRecords + ")", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mintUnMarkedRecords(" + this.mintUnMarkedRecords + "), mintMarkedRecords(" + this.mintMarkedRecords + ")", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                    }
                }

            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
            }

        }
        /// <summary>
        /// Tells whether the item already has all the bots it can use. For AssignedRecords jobs the
        /// limit is one bot per unmarked record: 3 bots with 5 unmarked gives false, while 5 with
        /// 5, or any number with 0 unmarked, gives true. Other job types count as full once any bot
        /// is used, and give false with none.
        /// </summary>
        public bool UsingMaxNumberOfBotsNeeded()
        {


            int intThreadID = Thread.CurrentThread.ManagedThreadId;

            int intUnmarkedRecords = 0;
            int intTotalBotsUsedByQueueItem = 0;
            bool blnMaxBotsUsedForQueueItem = false;
            try
            {


                // GetUnmarkedRecords queries the data engine. A missing engine gives 0 unmarked
                // records and, for AssignedRecords jobs, a true result.
                intUnmarkedRecords = this.GetUnmarkedRecords();
                intTotalBotsUsedByQueueItem = this.TotalBotsUsedByQueueItem();
                if (this.mvenmMgrJobType == genmMgrJobType.AssignedRecords)
                {
                    if (intTotalBotsUsedByQueueItem < intUnmarkedRecords)
                    {
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "QueueItem(" + this.mintQueueItemID + ", '" + this.mstrNickname + "') -> Number of Bots Used (" + intTotalBotsUsedByQueueItem + ") < Unmarked Records (" + intUnmarkedRecords + ") -> Return False", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                            }
                        }


                        blnMaxBotsUsedForQueueItem = false;

                    }
                    else
                    {
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "QueueItem(" + this.mintQueueItemID + ", '" + this.mstrNickname + "') -> Number of Bots Used (" + intTotalBotsUsedByQueueItem + ") = Unmarked Records (" + intUnmarkedRecords + ") -> Return True", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                            }
                        }

                        blnMaxBotsUsedForQueueItem = true;
                    }
                }
                else
                {
                    if (intTotalBotsUsedByQueueItem > 0)
                    {
                        blnMaxBotsUsedForQueueItem = true;
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                if (intTotalBotsUsedByQueueItem > 1)
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Return = " + blnMaxBotsUsedForQueueItem + " -> JobType = " + this.mvenmMgrJobType.ToString() + "and there are [" + intTotalBotsUsedByQueueItem + "] Bots currently running the project.", 0, 0, true, genmTraceLineColor.LightRed, true, false, intThreadID);
                                }
                                else
                                {
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Return = " + blnMaxBotsUsedForQueueItem + " -> JobType = " + this.mvenmMgrJobType.ToString() + "and there is [" + intTotalBotsUsedByQueueItem + "] Bots currently running the project.", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                                }

                            }
                        }
                    }
                }
                return blnMaxBotsUsedForQueueItem;
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true, false, intThreadID);
                    }
                }
                return blnMaxBotsUsedForQueueItem;
            }
        }
        #endregion

        #region  Private Methods
        /// <summary>
        /// Sets the deletion time to now plus tsDeleteTimeSpan and hands back its text, which
        /// SetDeleteDate can parse again in the same culture. Example: a 2-hour span at 14:00 gives
        /// 16:00. It does not set DeletQueueItemAfterTimeSpan. A span that carries past
        /// DateTime.MaxValue throws; the out text is then empty and the old date stays.
        /// </summary>
        public void CalculateDeleteDate(TimeSpan tsDeleteTimeSpan, out string strDeleteDate)
        {

            int intThreadID = Thread.CurrentThread.ManagedThreadId;
            DateTime datNow = DateTime.Now;
            try
            {
                this.mdatDeletionDate = datNow.Add(tsDeleteTimeSpan);
                strDeleteDate = this.mdatDeletionDate.ToString();

                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The delete date for this QueueItem is " + this.mdatDeletionDate.ToLongTimeString(), 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                    }
                }


            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }

                strDeleteDate = "";
            }
        }
        /// <summary>
        /// Returns a new list with the same IDs in the same order. A null source throws inside and
        /// comes back as null.
        /// </summary>
        private List<int> CopyBotIDs(List<int> lstSourceBotIDs)
        {            
            List<int> lstDestinationBotIDs = default;
            try
            {
                lstDestinationBotIDs = new List<int>();


                for (int intCount = 0; intCount < lstSourceBotIDs.Count; intCount++)
                {
                    lstDestinationBotIDs.Add(lstSourceBotIDs[intCount]);
                }

                return lstDestinationBotIDs;
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }

                return null;
            }


        }
        /// <summary>
        /// A null source keeps the current collection rather than clearing it.
        /// </summary>
        private void CopyBots(CBots objBotsToCopy)
        {
            try
            {

                if (objBotsToCopy != null)
                {
                    this.mobjBots = objBotsToCopy;
                }
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
            }

        }
        /// <summary>
        /// Empty text keeps the current create date; unreadable text sets it to DateTime.MinValue.
        /// </summary>
        private void CopyCreateDate(string strDateToCopy)
        {
            try
            {
                if (!String.IsNullOrEmpty(strDateToCopy))
                {
                    DateTime.TryParse(strDateToCopy, out mdatCreateDate);
                }
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
            }


        }
        /// <summary>
        /// Empty or null text keeps the current ID.
        /// </summary>
        private void CopyProjectId(string strProjectIdToCopy)
        {
            try
            {
                if (!String.IsNullOrEmpty(strProjectIdToCopy))
                {
                    this.mstrProjectID = strProjectIdToCopy;
                }
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
            }


        }
        private void CopyProjectStarted(bool blnProjectStartedToCopy)
        {
            try
            {
                this.mblnProjectStarted = blnProjectStartedToCopy;
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
            }

        }
        private void CopyStartDate(string strStartDateToCopy)
        {
            try
            {
                if (!String.IsNullOrEmpty(strStartDateToCopy))
                {
                    // A string that fails to parse leaves mdatStart at DateTime.MinValue. The
                    // project-started flag stays the one copied from the source.
                    DateTime.TryParse(strStartDateToCopy, out mdatStart);

                }
                else
                {
                    this.mblnProjectStarted = false;
                }
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
            }

        }
        private void CopyTotalRecordsToProcess(int intTotalRecsToProcessToCopy)
        {
            try
            {
                this.mintTotalRecords = intTotalRecsToProcessToCopy;
            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
            }
        }
       
        /// <summary>
        /// Central raise point for the change event. Emptying the failed-bot list first when
        /// Running lets HasAvailableBots offer Errored bots again in the new run. An exception from
        /// a handler is caught and traced, and handlers after it in the invocation list do not run.
        /// </summary>
        private void RaiseEvent_QueueItemRunStateChanged()
        {
            try
            {
                if (this.mvenmMgrQueueItemRunState == genmMgrQueueItemRunState.Running && this.mlstFailedBotIDs != null && this.mlstFailedBotIDs.Count > 0)

                {
                    this.mlstFailedBotIDs.Clear();
                }

                // The null-conditional call does nothing when no handler is attached.
                QueueItemRunStateChanged?.Invoke(this, EventArgs.Empty);

            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }

                
            }

        }
        /// <summary>
        /// Applies a stored deletion date. Blank text is only traced. Unreadable text sets
        /// mdatDeletionDate to DateTime.MinValue through TryParse and leaves the flag as it was. A
        /// readable date is stored and switches time-based deletion on.
        /// </summary>
        private void SetDeleteDate(string strDeleteDate)
        {
            int intThreadID = Thread.CurrentThread.ManagedThreadId;
            try
            {
                if (!string.IsNullOrWhiteSpace(strDeleteDate))
                {

                    if (!DateTime.TryParse(strDeleteDate, out mdatDeletionDate))
                    {
                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The strDeleteDate -> " + strDeleteDate + "FAILED to be Parsed!", 0, 0, true, genmTraceLineColor.LightRed, true, false, intThreadID);
                            }
                        }
                    }
                    else
                    {
                        this.mblnDeleteQueueItemAfterTimeSpan = true;

                        if (mobjDiag != null)
                        {
                            if (mobjDiag.IsTraceOn)
                            {
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The delete date for this QueueItem is " + this.mdatDeletionDate.ToLongTimeString(), 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                            }
                        }

                    }
                }
                else
                {
                    if (mobjDiag != null)
                    {
                        if (mobjDiag.IsTraceOn)
                        {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "strDeleteDate is empty", 0, 0, true, genmTraceLineColor.LightRed, true, false, intThreadID);
                        }
                    }

                }


            }
            catch (Exception ex)
            {
                if (mobjDiag != null)
                {
                    if (mobjDiag.IsTraceOn)
                    {
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.LightRed, true);
                    }
                }
            }

        }
        #endregion
    }
}
