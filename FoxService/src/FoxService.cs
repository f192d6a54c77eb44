/*
 * Runs a Windows service that can turn on a diagnostic trace file when a setting in a session
 * control file asks for it, then creates a listener and writes the listener's notification
 * messages to the service's event log. The constructor sets the service properties and a custom
 * event log source, creates the diagnostics and Win32 helper objects and works out the paths that
 * OnStart reads. A failure in the constructor is logged and returns early, leaving later fields
 * null. OnStart checks for those null helpers, and OnStop disposes the listener and detaches the
 * handler. An installer class registers the service to start automatically under the LocalSystem
 * account.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Configuration.Install;
using System.Diagnostics;
using System.ServiceProcess;
using System.Threading;
using Microsoft.VisualBasic.ApplicationServices;
using FOXDiag;
using FOXEnum;
using DraroRa;
using FOXWin32;

namespace FoxService
{
    public class CService : ServiceBase
    {
        /// <summary>
        /// Created in OnStart and released and cleared in OnStop.
        /// </summary>
        private DraroRa.CServiceListener mobjListener;
        private FOXDiag.CDiag mobjDiag;
        private FOXWin32.CWin32Helper mobjFTWin32;

        private string mstrFTSessionControlPath;
        private string mstrFoxtrotProgramDataPath; 

        /// <summary>
        /// True only when the session control file's LOG/FoxService entry parses to a nonzero
        /// integer; reset to false on every start.
        /// </summary>
        private bool mblnDiagMode;

        /// <summary>
        /// Set on the thread that runs OnStart and stamped on every trace item written from
        /// OnStart.
        /// </summary>
        private int mintThreadID;
		// ---------------------------------------------------------------------------------------------
		// ---------------------------------------------------------------------------------------------
		private static void  Main()
		{
            // Any exception while running the service is swallowed, so the process ends without
            // writing anything.
            try
            {
                ServiceBase.Run(new ServiceBase[] { new CService() });
            }
            catch { }
		}
		// ---------------------------------------------------------------------------------------------
		// ---------------------------------------------------------------------------------------------
		public  CService()
		{
			// Local to the constructor; the field mintThreadID is only set later, in OnStart.
			int intThreadID = System.Threading.Thread.CurrentThread.ManagedThreadId;

			try
			{
				ServiceName = "FoxService";
				CanStop = true;
				CanPauseAndContinue = false;
				AutoLog = true;
				// If checking for or creating the source throws, the constructor returns at once,
				// leaving the diagnostics object, the Win32 helper and both paths unset.
				if(System.Diagnostics.EventLog.SourceExists("Fox_Service")==false)
				{
					EventLog.CreateEventSource("Fox_Service", "Fox_Log");
				}
				// Points the service's EventLog at the custom source and log, so every later
				// WriteEntry in this class goes there.
				EventLog.Source = "Fox_Service";
				EventLog.Log = "Fox_Log";
			}
			catch
			{
				return;
			}
			// -----------------------------------------------------------------
			// -----------------------------------------------------------------
			try
			{
				mobjDiag = new FOXDiag.CDiag();
			}
			catch(System.Exception obex)
			{
				EventLog.WriteEntry("Failed to Create CDiag object. Make sure FOXDiag.dll is installed -> Error: '" + obex.Message + "'");
				// Returning here also leaves mobjFTWin32 null, so OnStart skips trace setup but
				// still creates the listener.
				return;
			}
			// -----------------------------------------------------------------
			try
			{
                AssemblyInfo objAssemblyInfo = new AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly());
				mstrMgrExeVersion = objAssemblyInfo.Version.Major.ToString() + "." + objAssemblyInfo.Version.Minor.ToString() + "." + objAssemblyInfo.Version.Build.ToString() + "." + objAssemblyInfo.Version.Revision.ToString();
				if(mobjDiag!=null && mobjDiag.IsTraceOn==true)
					mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Version: " + mstrMgrExeVersion, 0, 0, false, genmTraceLineColor.None, true, false, intThreadID);
				EventLog.WriteEntry("Instantiating " + ServiceName + " v" + mstrMgrExeVersion);
			}
			catch(System.Exception obex)
			{
				EventLog.WriteEntry("Failed to obtain Version info -> Error: '" + obex.Message + "'");
			}

			// -----------------------------------------------------------------
			try
			{
                mobjFTWin32 = new FOXWin32.CWin32Helper();
			}
			catch(System.Exception obex)
			{
				EventLog.WriteEntry("Failed to Create CWin32Helper object. Make sure FOXWin32.dll is installed -> Error: '" + obex.Message + "'");
				// Both paths stay null after this return.
				return;
			}
			// -----------------------------------------------------------------
			try
			{
				// -----------------------------
				string strErrorMessage = ""; 
				// Appends the file name to the default preferences folder; the error text the
				// helper may fill in is not checked.
				mstrFTSessionControlPath = mobjFTWin32.FinishPath(mobjFTWin32.GetDefaultPrefsPath(ref strErrorMessage), "FTSessionControl.cfg");
				// OnStart appends "Logs\\" directly to this value without adding a separator.
				mstrFoxtrotProgramDataPath = mobjFTWin32.GetFoxtrotProgramDataFolder();
			}
			catch(System.Exception obex)
			{
				EventLog.WriteEntry("Call to GetFoxtrotProgramDataFolder() Failed -> Error: '" + obex.Message + "'");
			}
		}
		// ---------------------------------------------------------------------------------------------
		// ---------------------------------------------------------------------------------------------
		// ---------------------------------------------------------------------------------------------
		private string mstrMgrExeVersion = "";
		// ---------------------------------------------------------------------------------------------
		// ---------------------------------------------------------------------------------------------
		protected override void OnStart(string[] args)
		{
            try
            {
				// -------------------------
                EventLog.WriteEntry("OnStart.");
                mintThreadID = Thread.CurrentThread.ManagedThreadId;
				mblnDiagMode = false;
                if(mobjDiag != null && mobjFTWin32 != null)
                {
                    if(mobjFTWin32.FileExists(mstrFTSessionControlPath))
                    {
                        // A missing key falls back to "0", because Convert.ToInt32(false) is 0.
                        // The text is parsed as an integer, then any nonzero value counts as true,
                        // so "1" turns tracing on and "0" leaves it off. Text that is not a number
                        // throws and is logged by the catch below.
                        mblnDiagMode = Convert.ToBoolean(Convert.ToInt32(mobjFTWin32.GetPrivateProfileString("LOG", "FoxService", Convert.ToInt32(false).ToString(), mstrFTSessionControlPath)));
                        if(mblnDiagMode)
                        {
                            string strDiagPath;
                            string strErrorMessage;
                            strDiagPath = mstrFoxtrotProgramDataPath + "Logs\\";
                            strErrorMessage = "";
                            if(mobjFTWin32.CreateFolderPath(strDiagPath, ref strErrorMessage))
                            {
                                // "hh" is a 12-hour clock with no AM/PM marker, so traces started
                                // at 03 and at 15 o'clock get the same time part.
                                strDiagPath = mobjFTWin32.FinishPath(strDiagPath, "FoxServiceLog_" + DateTime.Now.ToString("yyMMdd_hhmmss") + ".txt");
                                mobjDiag.StartTrace(false, ref strDiagPath);
                            }
                        }
                    }
                }
			}
            catch(System.Exception obex)
			{
                EventLog.WriteEntry("OnStart: Diagnostic Trace Failed -> Error [" + obex.Message + "]");
			}

			
			// Kept in its own try block, so a failed trace setup does not stop the listener from
			// being created.
			try
			{
                if(mobjDiag != null && mobjDiag.IsTraceOn == true)
                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Bef -> mobjListener = new DraroRa.CServiceListener();" ,0  , 0 , false , genmTraceLineColor.None , true , false , mintThreadID);
				mobjListener = new DraroRa.CServiceListener();
                if(mobjDiag != null && mobjDiag.IsTraceOn == true)
                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Aft -> mobjListener = new DraroRa.CServiceListener();" ,0  , 0 , false , genmTraceLineColor.None , true , false , mintThreadID);

				// Diag and the handler are set before Initialize runs, so both are in place during
				// initialization.
				if(mobjListener!=null)
					mobjListener.Diag = mobjDiag;
								
				EventLog.WriteEntry("Successfully instantiated Listener.");
				mobjListener.NotifyEvent += new System.EventHandler<string>(HandleNotifyEvent);
                mobjListener.Initialize();
			}
			catch(System.Exception obex)
			{
                EventLog.WriteEntry("OnStart: Failed to instantiate Listener -> Error [" + obex.Message + "]");
			}
		}

        // ---------------------------------------------------------------------------------------------
		// ---------------------------------------------------------------------------------------------
		protected override void OnStop()
		{
			// -------------------------
			try
			{
                EventLog.WriteEntry("OnStop");
                // If OnStart never created the listener, this throws on null and the empty catch
                // swallows it. Because Dispose runs before the handler is removed, any NotifyEvent
                // raised during disposal still reaches HandleNotifyEvent.
                mobjListener.Dispose();
                // A new delegate for the same method on the same instance compares equal, so this
                // removes the handler added in OnStart.
                mobjListener.NotifyEvent -= new System.EventHandler<string>(HandleNotifyEvent);
                mobjListener = null;
			}
			// -------------------------
			catch
			{
			}
		}
		// ---------------------------------------------------------------------------------------------
		// ---------------------------------------------------------------------------------------------
		private void HandleNotifyEvent(object sender, string strMessage)
		{
			try
			{
				// The sender argument doubles as a severity: a boxed EventLogEntryType sets the
				// entry type, and any other sender gets the default Information entry.
				if(sender is EventLogEntryType)
				{
					EventLog.WriteEntry(strMessage, (EventLogEntryType)sender);
				}
				else
				{
					EventLog.WriteEntry(strMessage);
				}
			}
			catch
			{
				
			}
		}
    }

    // ---------------------------------------------------------------------------------------------
    // ---------------------------------------------------------------------------------------------
    [RunInstaller(true)]
    public class FoxServiceProjectInstaller : System.Configuration.Install.Installer
    {
        /// <summary>
        /// Sets the account the service process runs under.
        /// </summary>
        private ServiceProcessInstaller FoxServiceProcessInstaller;
        /// <summary>
        /// Sets the service name, description and automatic start mode; the name must match the
        /// ServiceName set in CService.
        /// </summary>
        private ServiceInstaller FoxServiceInstaller;

        /// <summary>
        /// The RunInstaller attribute lets installation tools find this class and run the
        /// installers added in InitializeComponent.
        /// </summary>
        public FoxServiceProjectInstaller()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Hooked to the service installer, but it takes no action after install.
        /// </summary>
        private void FoxServiceInstaller_AfterInstall(object sender, InstallEventArgs e)
        {

        }

        /// <summary>
        /// Hooked to the service installer, but it takes no action after uninstall.
        /// </summary>
        private void FoxServiceInstaller_AfterUninstall(object sender, InstallEventArgs e)
        {

        }

    
        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.FoxServiceProcessInstaller = new ServiceProcessInstaller();
            this.FoxServiceInstaller = new ServiceInstaller();
            // 
            // FoxServiceProcessInstaller
            // 
            this.FoxServiceProcessInstaller.Account = ServiceAccount.LocalSystem;
            this.FoxServiceProcessInstaller.Password = null;
            this.FoxServiceProcessInstaller.Username = null;

            this.FoxServiceInstaller.Description = "Communication bridge between FoxHub and FoxBot Clients";
            this.FoxServiceInstaller.ServiceName = "FoxService";
            this.FoxServiceInstaller.StartType = ServiceStartMode.Automatic;
            this.FoxServiceInstaller.AfterInstall += new InstallEventHandler(this.FoxServiceInstaller_AfterInstall);
            this.FoxServiceInstaller.AfterUninstall += new InstallEventHandler(this.FoxServiceInstaller_AfterUninstall);

            this.Installers.AddRange(new System.Configuration.Install.Installer[] {
                FoxServiceProcessInstaller, FoxServiceInstaller});

        }

        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Disposes the designer container only when it exists and disposal was explicit, then lets
        /// the base installer release its own resources.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion
    }
}
