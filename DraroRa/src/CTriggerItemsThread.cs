/*
 * Keeps a collection of CTriggerItemThread workers and runs one background STA thread that starts
 * a worker for each trigger item whose run state is Started and which has no worker yet.
 * StartThread stores the CDiag, the CTriggerItems set and the service client, subscribes to
 * AddedTriggerItem and launches ThreadWorker_ProcessTriggerItems. That thread blocks in
 * Monitor.Wait on mobjLockObject while every active item already has a worker. WakeThreadWorker
 * pulses it (on item added, or on resume with no matching worker), and StopThread pulses it with a
 * stop flag and then aborts it after 3000 ms. Pause, stop and resume requests find the worker by
 * TriggerItemID and forward the call; exceptions are caught and written to the optional trace
 * rather than rethrown.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Threading;
using System.Windows.Forms;
using FOXCollection;
using FOXConstants;
using FOXDiag;
using FOXEncryption;
using FOXEnum;
using FOXTimer;
using FOXWin32;
using FOXProject;

namespace DraroRa
{
	/// <summary>
	/// Elements of this collection are CTriggerItemThread objects, enumerated with foreach and
	/// addressed by position or string key through the CGeneric_Collection base.
	/// </summary>
	public class CTriggerItemsThread : CGeneric_Collection
	{

		#region Properties
			#region Object Properties
		/// <summary>
		/// Optional trace sink: every trace call first checks it for null and IsTraceOn, so leaving
		/// it null silences logging without raising errors. StartThread overwrites it with its
		/// objDiag argument.
		/// </summary>
		private CDiag mobjDiag;
		public CDiag Diag
		{
			set {  mobjDiag = value; }
			get { return mobjDiag; }
		}
			#endregion

		/// <summary>
		/// Passed unchanged to each CTriggerItemThread that the worker thread creates, so it must
		/// be set before items are started.
		/// </summary>
		private string mstrMgrExeVersion = "";
		public string MgrExeVersion
		{
			set { mstrMgrExeVersion = value; }
			get { return mstrMgrExeVersion; }
		}
			#endregion

		/// <summary>
		/// Source of trigger items; it has no setter and is assigned only in StartThread. Until
		/// then, lookups that read it throw, and the catch blocks log those errors.
		/// </summary>
		private CTriggerItems mobjTriggerItems;
		public CTriggerItems TriggerItems
		{
			get { return mobjTriggerItems; }
		}
		
		/// <summary>
		/// Shared Monitor target: the worker waits on it, and WakeThreadWorker and StopThread pulse
		/// it. It is created in the constructor so both sides always use the same object, and
		/// Dispose sets it to null only after StopThread.
		/// </summary>
		private object mobjLockObject;

		/// <summary>
		/// Background thread running ThreadWorker_ProcessTriggerItems; it stays null until
		/// StartThread passes its null checks.
		/// </summary>
		private Thread mobjThread;

		/// <summary>
		/// Stored by StartThread and cleared in Dispose; it is not passed on to the
		/// CTriggerItemThread workers.
		/// </summary>
		private CServiceClient mobjServiceClient;
		public CServiceClient ServiceClient
		{
			set { mobjServiceClient = value; }
			get { return mobjServiceClient; }
		}

		/// <summary>
		/// Handed to each new CTriggerItemThread. It is set only through this property, so it must
		/// be assigned before the worker thread starts items.
		/// </summary>
		private FOXWin32.CWin32Helper mobjFTWin32Helper;
		public FOXWin32.CWin32Helper Win32Helper
		{
			set { mobjFTWin32Helper = value; }
			get { return mobjFTWin32Helper; }
		}

		public Thread Thread
		{
			get { return mobjThread; }
		}

		/// <summary>
		/// True only while the worker holds the lock around Monitor.Wait. WakeThreadWorker and
		/// StopThread pulse only when it is true, because a pulse with no waiter has no effect; a
		/// busy worker instead sees new items at its next check.
		/// </summary>
		private bool mblnWorkerEnteredWaitState;
		/// <summary>
		/// Stop request set by StopThread. The worker reads it only right after Monitor.Wait
		/// returns, so the flag ends the loop only when it is followed by a pulse.
		/// </summary>
		private bool mblnStopThread;
		
		/// <summary>
		/// Makes the Dispose body run once; later calls, including the finalizer path, skip
		/// straight to setting it again.
		/// </summary>
		private bool mblnDisposedValue = false;        // To detect redundant calls


		#region Constructors, Initializations, and Destructors
		/// <summary>
		/// Only the lock object is created here; the collaborators arrive later through StartThread
		/// and the public properties.
		/// </summary>
		public CTriggerItemsThread()
		{
			try
			{
				mobjLockObject = new object();
			}
			catch (Exception ex)
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red);
					}
				}
			}
		}


		#region IDisposable Support
		/// <summary>
		/// Cleanup order matters. First, ClearCollection disposes the child workers. Next, the
		/// AddedTriggerItem handler is removed so no new pulses arrive. Then the own thread is
		/// stopped, and only after that are the references dropped. The explicit path and the
		/// finalizer path run the same steps; blnDisposing only changes the trace text.
		/// </summary>
		protected virtual void Dispose(bool blnDisposing)
		{
			genmTraceLineColor enmTraceLineColor = genmTraceLineColor.Null;

			int intThreadID;

			intThreadID = Thread.CurrentThread.ManagedThreadId;
			
			try
			{
				if (!mblnDisposedValue)
				{
					if (mobjDiag != null)
					{
						if (mobjDiag.IsTraceOn)
						{
							mobjDiag.AddTraceEnter(
								System.Reflection.MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intThreadID);

							if (blnDisposing)
							{
								mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
									"blnDisposing = True -> Explicitly called programmatically",
									0, 0, false, enmTraceLineColor, true, false, intThreadID);
							}
							else
							{
								mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
									"blnDisposing = False -> Called by Garbage Collection via Finalize() method",
									0, 0, false, enmTraceLineColor, true, false, intThreadID);
							}
						}
					}

					// Passing true makes each CTriggerItemThread be disposed before it is removed,
					// not merely dropped from the collection.
					ClearCollection(true);


					// Unsubscribing before StopThread keeps HandleAddedTriggerItem from pulsing a
					// thread that is being shut down.
					mobjTriggerItems.AddedTriggerItem -= new EventHandler(HandleAddedTriggerItem);


					if (mobjThread != null)
					{
						// StopThread also calls StopThread on each child, but ClearCollection has
						// already emptied the collection, so only this object's own thread is
						// affected here.
						StopThread();
					}
					
					mobjTriggerItems = null;
					mobjLockObject = null;
					mobjServiceClient = null;
					mobjThread = null;
					

					// Adding EXIT keeps a running total of Call Stack -> re MemLeaks etc
					if (mobjDiag != null)
					{
						if (mobjDiag.IsTraceOn)
						{
							mobjDiag.AddTraceExit(
								System.Reflection.MethodBase.GetCurrentMethod(), 0, enmTraceLineColor, intThreadID);
						}
					}

					// Cleared last so that the exit trace just above can still be written.
					mobjDiag = null;
				}
				
				// Set outside the if block, so it also stays true when the body was already
				// skipped.
				mblnDisposedValue = true;
			}
			catch (Exception ex)
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadID);
					}
				}
			}
		}
		
		// Disposes the object and all its child objects synchronously.
		public void Dispose()
		{
			try
			{
				// Do not change this code. Put cleanup code in Dispose(blnDisposing) above.
				Dispose(true);
				// Stops the finalizer from running Dispose(false) again on an object that has
				// already been cleaned up.
				GC.SuppressFinalize(this);
			}
			catch (Exception ex)
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red);
					}
				}
			}
		}
		
		// Overrides Finalize method --> notice call to Dispose(False)
		~CTriggerItemsThread()        // this is C# destructor syntax
		{
			// Runs on the finalizer thread with blnDisposing false; the cleanup steps are the same
			// as for an explicit Dispose.
			try
			{
				Dispose(false);
			}
			catch (Exception ex)
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red);
					}
				}
			}
		}
		#endregion
		#endregion

		/// <summary>
		/// Looks up whether a worker already serves the incoming item: it returns true at the first
		/// CTriggerItemThread whose TriggerItem has the same TriggerItemID, and false when none
		/// matches or an exception occurs. Neither the worker nor objTriggerItem is modified. On
		/// every path, intIndex receives intPositionIndex, which this method never changes from 0.
		/// </summary>
		public bool SetNewTriggerItem(ref CTriggerItem objTriggerItem, out int intIndex)
		{
			int intThreadID;
			
			// Declarations
			bool blnReturnValue = false;
			int intPositionIndex = 0;


			//***************************************************************
			// This method looks up whether an incoming TriggerItem already
			// has a CTriggerItemThread in this Collection.
			//***************************************************************

			intThreadID = Thread.CurrentThread.ManagedThreadId;

			try
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceEnter(
							System.Reflection.MethodBase.GetCurrentMethod(), 0,
							genmTraceLineColor.Null, intThreadID);
					}
				}


				// A worker whose TriggerItem is null makes this comparison throw, and the catch
				// then returns false.
				foreach (CTriggerItemThread objTriggerItemThread in this)
				{
					if (objTriggerItemThread.TriggerItem.TriggerItemID == 
						objTriggerItem.TriggerItemID)
					{
						if (mobjDiag != null)
						{
							if (mobjDiag.IsTraceOn)
							{
								mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
									"CTriggerTriggerItem(" + objTriggerItem.TriggerItemID + ", " +
									objTriggerItem.TriggerItemName + ") will be set to Thread Id " +
									objTriggerItemThread.Thread.ManagedThreadId,
									0, 0, false, genmTraceLineColor.Null, true, false, intThreadID);
							
								mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
									"Call to SetBotThreadNewTriggerItem(" + objTriggerItem.TriggerItemID +
									", " + objTriggerItem.TriggerItemName + ") for Thread Id" +
									objTriggerItemThread.Thread.ManagedThreadId + " FAILED!",
									0, 0, false, genmTraceLineColor.Null, true, false, intThreadID);
							}
						}
					
						// C# requires the out parameter to be assigned before every return, which
						// is why each exit path sets it.
						intIndex = intPositionIndex;
			
						blnReturnValue = true;

						return blnReturnValue;
					}
				}


				if (!blnReturnValue)
				{
					if (mobjDiag != null)
					{
						if (mobjDiag.IsTraceOn)
						{
							mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
								"NO TriggerItemThread found for TriggerItem(" + objTriggerItem.TriggerItemID +
								", " + objTriggerItem.TriggerItemName + ")", 0, 0, false, genmTraceLineColor.Blue,
								true, false, intThreadID);
						}
					}
				}

				intIndex = intPositionIndex;

				return blnReturnValue;
			}
			catch (Exception ex)
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Error: [" + ex.ToString() + "]", 5, 0, true, genmTraceLineColor.Red);
					}
				}

				intIndex = intPositionIndex;

				return blnReturnValue;
			}
			finally
			{
				// Runs after both return statements above, so the exit trace is written whether or
				// not a worker was found.
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceExit(
							System.Reflection.MethodBase.GetCurrentMethod(), 0,
							genmTraceLineColor.Null, -1);
					}
				}
			}
		}

		/// <summary>
		/// With blnDisposeChildObjects, each worker is removed through RemoveByIndex, which
		/// disposes it first. Clear then empties whatever remains. With false, only Clear runs, and
		/// the workers are dropped without Dispose.
		/// </summary>
		public void ClearCollection(bool blnDisposeChildObjects)
		{
			try
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceEnter(
							System.Reflection.MethodBase.GetCurrentMethod(), 0,
							genmTraceLineColor.Null, -1);
					}
				}

				if (blnDisposeChildObjects)
				{
					while (Count > 0)
					{
						// Each pass removes the position equal to Count. The loop ends only if
						// that position exists, so that RemoveByIndex succeeds and Count drops; a
						// false return would leave Count unchanged.
						RemoveByIndex(Count);
					}
				}

				Clear();
			}
			catch (Exception ex)
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Error: [" + ex.ToString() + "]", 5, 0, true, genmTraceLineColor.Red);
					}
				}
			}
			finally
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceExit(
							System.Reflection.MethodBase.GetCurrentMethod(), 0,
							genmTraceLineColor.Null, -1);
					}
				}
			}
		}

		/// <summary>
		/// Returns null instead of throwing when the position is absent or when the lookup or the
		/// cast fails.
		/// </summary>
		public CQueueItemThread Item(int intPositionIndex)
		{
			try
			{
				if (ItemExists(intPositionIndex))
				{
					return (CQueueItemThread)(get_ItemByIndex(intPositionIndex));
				}
				else
				{
					return null;
				}
			}
			catch (Exception ex)
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Error: [" + ex.ToString() + "]", 5, 0, true, genmTraceLineColor.Red);
					}
				}

				return null;
			}
		}

		/// <summary>
		/// Same contract as Item, but keyed by string: null when the key is absent or the lookup
		/// fails.
		/// </summary>
		public CQueueItemThread ItemByStrKey(string strKey)
		{
			try
			{
				if (ItemExists(strKey))
				{
					return (CQueueItemThread)(get_ItemByKey(strKey));
				}
				else
				{
					return null;
				}
			}
			catch (Exception ex)
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Error: [" + ex.ToString() + "]", 5, 0, true, genmTraceLineColor.Red);
					}
				}

				return null;
			}
		}


		/// <summary>
		/// Resolves the ID through mobjTriggerItems. An unknown ID is traced and ignored. Otherwise
		/// the item's TriggerType is set to Stopped, and PauseTriggerItem is called on the first
		/// worker with that ID. If no worker exists, only the TriggerType change happens.
		/// TriggerItemRunState is left unchanged here, unlike in StopTriggerItem.
		/// </summary>
		public void PauseQueueItem(int intTriggerItemID)
		{
			int intThreadID;

			// Declarations
			CTriggerItem objTriggerItem = null;


			intThreadID = Thread.CurrentThread.ManagedThreadId;

			try
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceEnter(
							System.Reflection.MethodBase.GetCurrentMethod(), 0,
							genmTraceLineColor.Null, intThreadID);
					}
				}

				// Before StartThread has run, mobjTriggerItems is null; this call then throws, and
				// the catch logs the error.
				objTriggerItem = mobjTriggerItems.TriggerItem(intTriggerItemID);

				if (objTriggerItem == null)
				{
					if (mobjDiag != null)
					{
						if (mobjDiag.IsTraceOn)
						{
							mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), 
								"intTriggerItemID(" + intTriggerItemID + ") is INVALID -> Abort!", 0, 0, false, 
								genmTraceLineColor.Null, true, false, intThreadID);
						}
					}
			
					return;
				}

				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Current objTriggerItem.TriggerItemType(" + objTriggerItem.TriggerType.ToString() +
							") -> Change to Stopped!", 0, 0, false, genmTraceLineColor.Null, true, false, intThreadID);
					}
				}

				objTriggerItem.TriggerType = genmMgrTriggerType.Stopped;


				foreach (CTriggerItemThread objTriggerItemThread in this)
				{
					if (objTriggerItemThread.TriggerItem.TriggerItemID == intTriggerItemID)
					{
						if (mobjDiag != null)
						{
							if (mobjDiag.IsTraceOn)
							{
								mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), 
									"Found running CTriggerItemThread(" + intTriggerItemID + ")", 0, 0, false, 
									genmTraceLineColor.Null, true, false, intThreadID);
							}
						}

						objTriggerItemThread.PauseTriggerItem();

						// Only the first match is paused. The worker thread creates a
						// CTriggerItemThread only when no existing one has the ID, so one match is
						// expected.
						break;
					}
				}
			}
			catch (Exception ex)
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadID);
					}
				}
			}
			finally
			{
				// Runs on every exit, including the early return for an unknown ID.
				objTriggerItem = null;

				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceExit(
							System.Reflection.MethodBase.GetCurrentMethod(), 0,
							genmTraceLineColor.Null, intThreadID);
					}
				}
			}
		}

		/// <summary>
		/// Positional lookup that returns null when ItemExists reports no element at that position
		/// or when the cast fails.
		/// </summary>
		public CTriggerItemThread TriggerItemThread(int intPositionIndex)
		{
			try
			{
				if (ItemExists(intPositionIndex))
				{
					return (CTriggerItemThread)(get_ItemByIndex(intPositionIndex));
				}
				else
				{
					return null;
				}
			}
			catch (Exception ex)
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Error: [" + ex.ToString() + "]", 5, 0, true, genmTraceLineColor.Red);
					}
				}

				return null;
			}
		}

		/// <summary>
		/// Key-based counterpart of the positional overload, with the same null-on-missing rule.
		/// </summary>
		public CTriggerItemThread TriggerItemThread(string strKey)
		{
			try
			{
				if (ItemExists(strKey))
				{
					return (CTriggerItemThread)(get_ItemByKey(strKey));
				}
				else
				{
					return null;
				}
			}
			catch (Exception ex)
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Error: [" + ex.ToString() + "]", 5, 0, true, genmTraceLineColor.Red);
					}
				}

				return null;
			}
		}

		/// <summary>
		/// Linear scan that returns the first worker whose TriggerItem has the ID. It returns null
		/// when none matches, and also when a worker with a null TriggerItem makes the comparison
		/// throw.
		/// </summary>
		public CTriggerItemThread TriggerItemThreadByTriggerItemID(int intTriggerItemID)
		{
			try
			{
				foreach (CTriggerItemThread objTriggerItemThread in this)
				{
					if (objTriggerItemThread.TriggerItem.TriggerItemID == intTriggerItemID)
					{
						return objTriggerItemThread;
					}
				}

				return null;
			}
			catch (Exception ex)
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Error: [" + ex.ToString() + "]", 5, 0, true, genmTraceLineColor.Red);
					}
				}

				return null;
			}
		}

		/// <summary>
		/// Returns true only when a worker existed at the position. That worker is disposed before
		/// it leaves the collection, so it is never removed undisposed.
		/// </summary>
		public bool RemoveByIndex(int intPositionIndex)
		{
			// declarations
			CTriggerItemThread objTriggerItemThread = null;
			bool blnReturnValue = false;

			
			try
			{
				objTriggerItemThread = TriggerItemThread(intPositionIndex);
				
				if (objTriggerItemThread != null)
				{
					objTriggerItemThread.Dispose();
					objTriggerItemThread = null;

					// Uses the same position that the lookup above just succeeded with.
					RemoveAt(intPositionIndex);

					blnReturnValue = true;
				}

				return blnReturnValue;
			}
			catch (Exception ex)
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Error: [" + ex.ToString() + "]", 5, 0, true, genmTraceLineColor.Red);
					}
				}

				return blnReturnValue;
			}
			finally
			{
				objTriggerItemThread = null;
			}
		}

		/// <summary>
		/// Forwards the resume to the matching worker's own WakeThreadWorker. When no worker has
		/// the ID, it pulses this class's worker thread instead, which then rescans and starts a
		/// worker if the item's run state is Started. The item's run state is not changed here.
		/// </summary>
		public void ResumeTriggerItemThread(int intTriggerItemID)
		{
			int intThreadID;

			// declarations
			bool blnFound = false;


			intThreadID = Thread.CurrentThread.ManagedThreadId;

			try
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceEnter(
							System.Reflection.MethodBase.GetCurrentMethod(),
							"Resume running TriggerItem(" + intTriggerItemID + ")",
							0, genmTraceLineColor.Null, intThreadID);
					}
				}


				foreach (CTriggerItemThread objTriggerItemThread in this)
				{
					if (objTriggerItemThread.TriggerItem.TriggerItemID == intTriggerItemID)
					{
						blnFound = true;

						if (mobjDiag != null)
						{
							if (mobjDiag.IsTraceOn)
							{
								mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), 
									"Found paused CTriggerItemThread(" + intTriggerItemID + ")", 0, 0, false, 
									genmTraceLineColor.Null, true, false, intThreadID);
							}
						}

						objTriggerItemThread.WakeThreadWorker();

						break;
					}
				}

				if (!blnFound)
				{
					// This pulses only if the worker thread is currently waiting; otherwise its
					// next scan picks up the item anyway.
					WakeThreadWorker();
				}
			}
			catch (Exception ex)
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadID);
					}
				}
			}
			finally
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceExit(
							System.Reflection.MethodBase.GetCurrentMethod(), 0,
							genmTraceLineColor.Null, intThreadID);
					}
				}
			}
		}

		/// <summary>
		/// The fields are assigned before the null check, so even a rejected call replaces
		/// mobjDiag, mobjTriggerItems and mobjServiceClient. If any argument is null, the call
		/// returns without subscribing or creating a thread.
		/// </summary>
		public void StartThread(CDiag objDiag, CTriggerItems objTriggerItems, CServiceClient objServiceClient)
		{
			try
			{
				mobjDiag = objDiag;

				mobjTriggerItems = objTriggerItems;

				mobjServiceClient = objServiceClient;

				if (objTriggerItems == null || objDiag == null || objServiceClient == null)
				{
					if (mobjDiag != null)
					{
						if (mobjDiag.IsTraceOn)
						{
							mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
								"Error -> Invalid incoming Param -> Abort!");
						}
					}
					
					return;
				}

				// Raising AddedTriggerItem pulses the worker thread when it is waiting, so new
				// items are processed without polling.
				mobjTriggerItems.AddedTriggerItem += new EventHandler(HandleAddedTriggerItem);
				mblnStopThread = false;

				mobjThread = new Thread(ThreadWorker_ProcessTriggerItems);

				// A background thread does not keep the process alive when the foreground threads
				// end.
				mobjThread.IsBackground = true;

				// SetApartmentState must be called before Start; once the thread is running, the
				// apartment can no longer be changed.
				mobjThread.SetApartmentState(ApartmentState.STA);

				// Reset before Start so that a stale true does not make StopThread or
				// WakeThreadWorker pulse before the thread has reached Monitor.Wait.
				mblnWorkerEnteredWaitState = false;

				mobjThread.Start();
			}
			catch (Exception ex)
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red);
					}
				}
			}
		}

		/// <summary>
		/// Returns false at the first active item that has no worker with the same TriggerItemID.
		/// An item is active when its run state is not Stopped, Paused, TriggerItemCompleted or
		/// Disabled, and its Disabled flag is false. Example: items A (Started, has worker) and B
		/// (Paused, no worker) give true; adding C (Started, no worker) gives false. An empty set
		/// gives true. Any exception gives false, which sends the worker loop back to processing.
		/// </summary>
		private bool AllTriggerItemsHaveRunningThreads()
		{
			// declarations
			bool blnReturnValue = true;
			bool blnFound = false;


			try
			{
				foreach (CTriggerItem objTriggerItem in mobjTriggerItems.Values)
				{
					blnFound = false;

					if (objTriggerItem.TriggerItemRunState 
						!= genmTriggerItemRunState.Stopped
						&& objTriggerItem.TriggerItemRunState 
						!= genmTriggerItemRunState.Paused
						&& objTriggerItem.TriggerItemRunState 
						!= genmTriggerItemRunState.TriggerItemCompleted
						&& objTriggerItem.TriggerItemRunState 
						!= genmTriggerItemRunState.Disabled
						&& objTriggerItem.Disabled == false)
					{
						// This inner scan matches by ID only; the state of the worker itself is
						// not checked.
						foreach (CTriggerItemThread objTriggerItemThread in this)
						{
							if (objTriggerItemThread.TriggerItem.TriggerItemID == objTriggerItem.TriggerItemID)
							{
								blnFound = true;
								break;
							}
						}

						if (!blnFound)
						{
							blnReturnValue = false;
							break;
						}
					}
				}

				return blnReturnValue;
			}
			catch (Exception ex)
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red);
					}
				}

				return false;
			}
		}

		/// <summary>
		/// Runs on whichever thread raised AddedTriggerItem. It only pulses when the worker is
		/// waiting; a busy worker sees the new item at its own recheck.
		/// </summary>
		private void HandleAddedTriggerItem(object sender, System.EventArgs e)
		{
			int intThreadID;

			// Declarations
			intThreadID = Thread.CurrentThread.ManagedThreadId;

			try
			{
				WakeThreadWorker();
			}
			catch (Exception ex)
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red);
					}
				}
			}
		}

		/// <summary>
		/// Each pass of the do loop scans from the start and removes the first worker whose
		/// TriggerItem is null or has run state TriggerItemCompleted. It then restarts, because the
		/// foreach enumerator cannot continue over a changed collection. The method ends after a
		/// full pass removes nothing. Example: workers [A running, B completed]: B is seen with
		/// intLoopCount 2, RemoveByIndex(2) runs, and the next pass finds nothing.
		/// </summary>
		public void RemoveCompletedTriggerItemThreads()
		{
			int intThreadID;

			// Declarations

			bool blnFound = false;
			int intLoopCount = 0;


			intThreadID = Thread.CurrentThread.ManagedThreadId;

			try
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceEnter(
							System.Reflection.MethodBase.GetCurrentMethod(), 0,
							genmTraceLineColor.Null, intThreadID);
					}
				}

				do 
				{
					blnFound = false;
					intLoopCount = 0;

					foreach (CTriggerItemThread objTriggerItemThread in this)
					{
						// Incremented before the checks, so it holds the 1-based position of the
						// current worker when RemoveByIndex is called below.
						intLoopCount++;

						if (objTriggerItemThread.TriggerItem == null)
						{
							if (mobjDiag != null)
							{
								if (mobjDiag.IsTraceOn)
								{
									mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
										"Found CTriggerItemThread that has a TriggerItem that is Nothing -> Remove from Collection!",
										0, 0, false, genmTraceLineColor.Null, true, false, intThreadID);
								}
							}
						}

						else if (objTriggerItemThread.TriggerItem.TriggerItemRunState ==
							genmTriggerItemRunState.TriggerItemCompleted)
						{
							if (mobjDiag != null)
							{
								if (mobjDiag.IsTraceOn)
								{
									mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
										"Found CTriggerItemThread that has been COMPLETED -> TriggerItem(" +
										objTriggerItemThread.TriggerItem.TriggerItemID + "," +
										objTriggerItemThread.TriggerItem.TriggerItemName + ") -> Remove from Collection!",
										0, 0, false, genmTraceLineColor.Null, true, false, intThreadID);
								}
							}
						}
						else
						{
							// Workers whose items are still active are skipped without removal.
							continue;
						}

						// Removal happens inside the foreach, so the break below must follow
						// before the enumerator advances again.
						RemoveByIndex(intLoopCount);

						blnFound = true;

						// Exit For Loop, manipulated variable due to the removal of the CTriggerItemThread from the collection
						break;
					}
				}
				while (blnFound);
			}
			catch (Exception ex)
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadID);
					}
				}
			}
			finally
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceExit(
							System.Reflection.MethodBase.GetCurrentMethod(), 0,
							genmTraceLineColor.Null, intThreadID);
					}
				}
			}
		}

		/// <summary>
		/// Unknown IDs are traced and ignored. Otherwise the run state becomes Stopped unless it is
		/// Paused, and StopTriggerItem is called on the first worker with the ID. The worker stays
		/// in the collection, because RemoveCompletedTriggerItemThreads removes only workers whose
		/// items are null or completed.
		/// </summary>
		public void StopTriggerItem(int intTriggerItemID)
		{
			int intThreadID;

			// Declarations
			CTriggerItem objTriggerItem = null;


			intThreadID = Thread.CurrentThread.ManagedThreadId;

			try
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceEnter(
							System.Reflection.MethodBase.GetCurrentMethod(), 0,
							genmTraceLineColor.Null, intThreadID);
					}
				}

				objTriggerItem = mobjTriggerItems.TriggerItem(intTriggerItemID);

				if (objTriggerItem == null)
				{
					if (mobjDiag != null)
					{
						if (mobjDiag.IsTraceOn)
						{
							mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), 
								"intTriggerItemID(" + intTriggerItemID + ") is INVALID -> Abort!", 0, 0, 
								false, genmTraceLineColor.Null, true, false, intThreadID);
						}
					}
			
					return;
				}

				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Current objTriggerItem.TriggerItemRunState(" + objTriggerItem.TriggerItemRunState.ToString() +
							") -> Change to Stopped!" , 0, 0, false,
							genmTraceLineColor.Null, true, false, intThreadID);
					}
				}

				// A paused item keeps Paused, so its state still shows that it was paused rather
				// than stopped.
				if (objTriggerItem.TriggerItemRunState != genmTriggerItemRunState.Paused)
				{
					objTriggerItem.TriggerItemRunState = genmTriggerItemRunState.Stopped;
				}


				foreach (CTriggerItemThread objTriggerItemThread in this)
				{
					if (objTriggerItemThread.TriggerItem.TriggerItemID == intTriggerItemID)
					{
						if (mobjDiag != null)
						{
							if (mobjDiag.IsTraceOn)
							{
								mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
									"Found running CTriggerItemThread(" + intTriggerItemID + ")",
									0, 0, false, genmTraceLineColor.Null, true, false, intThreadID);
							}
						}

						objTriggerItemThread.StopTriggerItem();

						break;
					}
				}
			}
			catch (Exception ex)
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadID);
					}
				}
			}
			finally
			{
				objTriggerItem = null;

				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceExit(
							System.Reflection.MethodBase.GetCurrentMethod(), 0,
							genmTraceLineColor.Null, intThreadID);
					}
				}
			}
		}

		/// <summary>
		/// Child workers are asked to stop first. The method then returns early if the own thread
		/// is null, unstarted, aborted or stopped. Otherwise it sets mblnStopThread, pulses if the
		/// worker is waiting, and polls IsAlive for up to 3000 ms, then aborts and polls for up to
		/// 50 ms more. When the worker is not waiting at that moment, no pulse is sent. Because the
		/// flag is only read after a pulse, the thread then runs until the 3000 ms limit and the
		/// Abort.
		/// </summary>
		public void StopThread()
		{
			genmTraceLineColor enmTraceLineColor = genmTraceLineColor.Null;
			CHighPerformanceTimer objHighPerformanceTimer = null;
			double dblTimeOut = 0;
			string strTimeUnits = "";


			try
			{
				foreach (CTriggerItemThread objCTriggerItemThread in this)
				{
					objCTriggerItemThread.StopThread();
				}

				// These exact-value comparisons decide whether there is any live thread left to
				// signal.
				if (mobjThread == null || (mobjThread != null && (mobjThread.ThreadState == 
					System.Threading.ThreadState.Unstarted ||
					mobjThread.ThreadState == System.Threading.ThreadState.Aborted ||
					mobjThread.ThreadState == System.Threading.ThreadState.Stopped)))
				{
					if (mobjDiag != null)
					{
						if (mobjDiag.IsTraceOn)
						{
							if (mobjThread != null)
							{
								mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
									"mobjThread.ThreadState = " + mobjThread.ThreadState.ToString() +
									" -> Thread is ALREADY STOPPED! -> Exit Function");
							}
							else
							{
								mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
									"NO Thread to STOP! -> mobjThread Is NOTHING -> Exit Function");
							}
						}
					}

					return;
				}
				
				// Must be set before the pulse below, because the worker reads it immediately
				// after Monitor.Wait returns.
				mblnStopThread = true;

				if (mblnWorkerEnteredWaitState)
				{
					if (mobjDiag != null)
					{
						if (mobjDiag.IsTraceOn)
						{
							mobjDiag.AddTraceDivider(">-", 0, 50);
							mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
								"mblnWorkerEnteredWaitState = True -> PULSE the Lock Object to RELEASE the Lock and TERMINATE the STA ThreadWorker funct!",
								0, 0, false, enmTraceLineColor);
							mobjDiag.AddTraceDivider(">-", 0, 50);
						}
					}

					try
					{
						// Pulse requires owning the lock. Enter blocks until the worker's Wait has
						// released it, so the pulse reaches a thread that is actually waiting.
						System.Threading.Monitor.Enter(mobjLockObject);

						try
						{
							// the monitor enter grants "pulse" rights
							System.Threading.Monitor.Pulse(mobjLockObject);
						}
						finally
						{
							System.Threading.Monitor.Exit(mobjLockObject);
						}
					}
					catch (System.Exception ex)
					{
						if (mobjDiag != null)
						{
							if (mobjDiag.IsTraceOn)
							{
								mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Red);
								mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
									"Error: [" + ex.ToString() + "] -> After trying to PULSE the Lock Object to UNPause it!",
									0, 0, true, genmTraceLineColor.Red);
								mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Red);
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
							mobjDiag.AddTraceDivider(">-", 0, 50);
							mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
								"mblnWorkerEnteredWaitState = False -> Thread is NOT Locked", 0, 0, false, enmTraceLineColor);
							mobjDiag.AddTraceDivider(">-", 0, 50);
						}
					}
				}

				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceDivider("*", 0, 100);
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Start WAITING for mobjThread to STOP!");
						mobjDiag.AddTraceDivider("*", 0, 100);
					}
				}

				// Grace period in milliseconds for the worker to leave its loop after the stop
				// flag and pulse.
				dblTimeOut = 3000;

				objHighPerformanceTimer = new CHighPerformanceTimer();
				objHighPerformanceTimer.StartTimer();

				// Busy-polls IsAlive rather than calling Join.
				while (mobjThread.IsAlive)
				{
					if (objHighPerformanceTimer.GetElapsedMillisecs(false, ref strTimeUnits) > dblTimeOut)
					{
						break;
					}

					// Keeps the Windows Forms message queue processing while the calling thread
					// spins.
					System.Windows.Forms.Application.DoEvents();
				}

				if (mobjThread.IsAlive)
				{
					if (mobjDiag != null)
					{
						if (mobjDiag.IsTraceOn)
						{
							mobjDiag.AddTraceDivider("*", 0, 100);
							mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
								"Timer EXPIRED (after Waiting for " + dblTimeOut.ToString() +
								" ms) -> Thread is STILL RUNNING -> FORCE the Thread to STOP -> Call mobjThread.Abort()");
							mobjDiag.AddTraceDivider("*", 0, 100);
						}
					}

					// Forces the worker out; the ThreadAbortException lands in the worker's outer
					// catch.
					mobjThread.Abort();

					// Short second wait, only to let the abort complete before the outcome is
					// traced.
					dblTimeOut = 50;

					// The timer is started again before the second polling loop.
					objHighPerformanceTimer.StartTimer();

					while (mobjThread.IsAlive)
					{
						if (objHighPerformanceTimer.GetElapsedMillisecs(false, ref strTimeUnits) > dblTimeOut)
						{
							break;
						}

						System.Windows.Forms.Application.DoEvents();
					}

					if (!mobjThread.IsAlive)
					{
						if (mobjDiag != null)
						{
							if (mobjDiag.IsTraceOn)
							{
								mobjDiag.AddTraceDivider("*", 0, 100);
								mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
									"THREAD STOPPED");
							}
						}
					}
					else
					{
						if (mobjDiag != null)
						{
							if (mobjDiag.IsTraceOn)
							{
								mobjDiag.AddTraceDivider("*", 0, 100);
								mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
									"TIMEOUT has been reached (" + dblTimeOut.ToString() +
									"ms) but it is EXPECTED to be ABORTED");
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
							mobjDiag.AddTraceDivider("<>", 0, 100);
							mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
								"Thread has been SUCCESSFULLY STOPPED!");
							mobjDiag.AddTraceDivider("<>", 0, 100);
						}
					}
				}

				return;
			}
			catch (Exception ex)
			{
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Error: [" + ex.ToString() + "]", 5, 0, true, genmTraceLineColor.Red);
					}
				}
				
				return;
			}
			finally
			{
				// Runs after both returns, including the early one, when the timer was never
				// created.
				objHighPerformanceTimer = null;
			}
		}

		/// <summary>
		/// Pulses the waiting worker so that it rescans the items. This is done only when
		/// mblnWorkerEnteredWaitState is true. The worker sets that flag while holding the lock,
		/// and Monitor.Enter here blocks until its Wait releases the lock, so the pulse arrives
		/// during the wait and is not lost.
		/// </summary>
		private void WakeThreadWorker()
		{
			// declarations
			genmTraceLineColor enmTraceLineColor = genmTraceLineColor.Null;
			int intThreadID;

			
			intThreadID = Thread.CurrentThread.ManagedThreadId;

			try
			{
				//*****************************************************************
				// This Method is Private, and implemented by other Methods in the Class
				//*****************************************************************
				if (mblnWorkerEnteredWaitState == true)
				{
					if (mobjDiag != null)
					{
						if (mobjDiag.IsTraceOn)
						{
							mobjDiag.AddTraceDivider(">-", 0, 50);
							mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
								"mblnWorkerEnteredWaitState = True -> PULSE the Lock Object to UNPause it!",
								0, 0, false, enmTraceLineColor, true, false, intThreadID);
							mobjDiag.AddTraceDivider(">-", 0, 50);
						}
					}


					try
					{
						// Entering the lock is required before Pulse; Pulse on an object whose
						// lock is not held throws SynchronizationLockException.
						System.Threading.Monitor.Enter(mobjLockObject);

						try
						{
							// the monitor enter grants "pulse" rights
							System.Threading.Monitor.Pulse(mobjLockObject);
						}
						finally
						{
							System.Threading.Monitor.Exit(mobjLockObject);
						}
					}
					catch (Exception ex)
					{
						if (mobjDiag != null)
						{
							if (mobjDiag.IsTraceOn)
							{
								mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Red);
								mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
									"Error -> '" + ex.ToString() + "' -> After trying to PULSE the Lock Object to UNPause it!",
									0, 0, true, genmTraceLineColor.Red, true, false, intThreadID);
								mobjDiag.AddTraceDivider(">-", 0, 50, genmTraceLineColor.Red);
							}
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
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red);
					}
				}
			}
		}

		/// <summary>
		/// Body of the background thread. Each pass either waits for a pulse, when there are no
		/// items or all active items have workers, or scans the items. The scan starts a
		/// CTriggerItemThread for each item whose run state is Started and has no worker, and
		/// repeats when another thread changed the item collection during enumeration. Only a pulse
		/// that follows mblnStopThread, an abort, or an escaping exception ends the thread.
		/// </summary>
		private void ThreadWorker_ProcessTriggerItems()
		{
			// Declarations
			int intThreadID = Thread.CurrentThread.ManagedThreadId;
			CHighPerformanceTimer objHighPerformanceTimer = null;
			bool blnFound = false;
			bool blnDetectedCollectionMoveNextError = false;
			int intDetectedCollectionMoveNextErrorRetryCount = 0;


			// Used only for the 100 ms pause before entering the wait state.
			objHighPerformanceTimer = new CHighPerformanceTimer();

			try
			{
				//*************************************************************************
				// Loop until the stop request is received.  Each pass starts a
				// CTriggerItemThread for every started CTriggerItem that does not
				// have one yet, then waits until it is pulsed again.
				//*************************************************************************
				while (true)
				{
					// An empty item set and a fully served set are treated alike: both lead to the
					// wait path.
					if (mobjTriggerItems.Count == 0 || AllTriggerItemsHaveRunningThreads())
					{
						if (mobjDiag != null)
						{
							if (mobjDiag.IsTraceOn)
							{
								mobjDiag.AddTraceDivider("<-", 0, 50);
								mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
									"mobjTriggerItems.Count(" + mobjTriggerItems.Count +
									") -> AllTriggerItemsHaveRunningThreads(" + AllTriggerItemsHaveRunningThreads().ToString() +
									") -> BEFORE going into WAIT STATE, Wait 100ms to ensure NO New CTriggerItem objects are Added to the Queue",
									0, 0, false, genmTraceLineColor.Null, true, false, intThreadID);
								mobjDiag.AddTraceDivider("<-", 0, 50);
							}
						}

						//Wait for 100 ms to ensure NO New CTriggerItem objects are Added to the Queue
						objHighPerformanceTimer.Pause(100, 0);

						// Rechecks after the pause. Items added during those 100 ms are processed
						// at once, since a pulse sent while the worker was not waiting would have
						// been skipped.
						if (mobjTriggerItems.Count != 0 && !AllTriggerItemsHaveRunningThreads())
						{
							//New CTriggerItem object HAVE been Added to the Queue -> Continue with the Processing
							continue;
						}

						if (mobjDiag != null)
						{
							if (mobjDiag.IsTraceOn)
							{
								mobjDiag.AddTraceDivider("<-", 0, 50);
								mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
									"mobjTriggerItems.Count(" + mobjTriggerItems.Count +
									") -> AllTriggerItemsHaveRunningThreads(" + AllTriggerItemsHaveRunningThreads().ToString() +
									") -> Enter Wait state", 0, 0, false, genmTraceLineColor.Null, true,
									false, intThreadID);
								mobjDiag.AddTraceDivider("<-", 0, 50);
							}
						}


						// The lock is taken before the flag is set, so a waker that sees the flag
						// then blocks in Monitor.Enter until Wait releases the lock.
						System.Threading.Monitor.Enter(mobjLockObject);

						try
						{
							// Set while holding the lock, which WakeThreadWorker and StopThread
							// rely on to decide whether to pulse.
							mblnWorkerEnteredWaitState = true;
							// Monitor.Wait( ) releases the lock on mobjLockObject so
							// other threads can use it.  The ONLY way out of the Wait( )
							// is another thread calling Monitor.Pulse( ) on the object.
							if (System.Threading.Monitor.Wait(mobjLockObject))
							{
								// After the pulse the lock is held again; the flag is cleared so
								// that later wakers stop pulsing until the next wait.
								mblnWorkerEnteredWaitState = false;

								// This is the only place the stop flag is read; break leaves the
								// outer loop, and the finally below still releases the lock.
								if (mblnStopThread == true)
								{
									break;
								}

								if (mobjDiag != null)
								{
									if (mobjDiag.IsTraceOn)
									{
										mobjDiag.AddTraceDivider("+>", 0, 50);
										mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
											"mobjTriggerItems.Count = " + mobjTriggerItems.Count +
											" -> WAITING Thread has been PULSED .. continue processing", 0, 0, false,
											genmTraceLineColor.Null, true, false, intThreadID);
										mobjDiag.AddTraceDivider("+>", 0, 50);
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
									mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
										"Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red);
								}
							}
						}
						finally
						{
							// Release the Monitor( )
							mblnWorkerEnteredWaitState = false;
							// Releases the lock that Wait reacquired. The flag is also cleared
							// here in case Wait threw before reaching the line above.
							System.Threading.Monitor.Exit(mobjLockObject);
						}
					}
					//***********************************************
					// Processing of the TriggerItem objects
					else
					{
						if (mobjDiag != null)
						{
							if (mobjDiag.IsTraceOn)
							{
								mobjDiag.AddTraceDivider("+>", 0, 50);
								mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
									"The Queue is NOT empty -> Queue Count = " +
									mobjTriggerItems.Count +
									" -> Process FIRST CTriggerItem in the queue.", 0, 0, false,
									genmTraceLineColor.Null, true, false, intThreadID);
								mobjDiag.AddTraceDivider("+>", 0, 50);
							}
						}

						// Retry the check when the collection was modified while it was being enumerated.
						while (true)
						{
							blnDetectedCollectionMoveNextError = false;

							try
							{
								// Other threads can add items while this runs. The resulting
								// InvalidOperationException is caught below and leads to a fresh
								// scan rather than ending the thread.
								foreach (CTriggerItem objTriggerItem in mobjTriggerItems.Values)
								{
									blnFound = false;

									//************************************************************************
									// Only process TriggerItems that have been Started
									if (objTriggerItem.TriggerItemRunState
										== genmTriggerItemRunState.Started)
									{
										// Walk the collection of CTriggerItemThread objects to determine
										// whether or not the CTriggerItem already has a running thread
										foreach (CTriggerItemThread objTriggerItemThread in this)
										{
											if (objTriggerItemThread.TriggerItem.TriggerItemID ==
												objTriggerItem.TriggerItemID)
											{
												blnFound = true;
												break;
											}
										}

										// No worker matched the ID, so exactly one new worker is
										// made for this item in this pass.
										if (!blnFound)
										{
											//Create a new CTriggerItemThread object and start the thread
											CTriggerItemThread objTriggerItemThread = new CTriggerItemThread();

											// Added before its thread starts, so later ID checks
											// on any thread already see a worker for this item.
											Add(objTriggerItemThread);

											// Receives the trace, its own item, the whole item
											// set, the Win32 helper and the version string; the
											// service client is not passed.
											objTriggerItemThread.StartThread(mobjDiag, objTriggerItem,
												mobjTriggerItems, 
												mobjFTWin32Helper, mstrMgrExeVersion);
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
										mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
											"Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red);
									}
								}

								// The retry case is recognised by the exception text: the
								// collection-modified message together with MoveNext in the stack
								// trace. Any other exception leaves the flag false, so the retry
								// loop ends.
								if (ex.ToString().Contains(
									"System.InvalidOperationException: Collection was modified; enumeration operation may not execute")
									&& ex.ToString().Contains("MoveNext"))
								{
									blnDetectedCollectionMoveNextError = true;
									if (mobjDiag != null)
									{
										if (mobjDiag.IsTraceOn)
										{
											mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
												"mobjTriggerIem( ) -> Detected Special Error when using MoveNext while looping through mobjTriggerItems -> Set blnDetectedCollectionMoveNextError = True",
												0, 0, false, genmTraceLineColor.Null, true, false, intThreadID);
										}
									}
								}
							}

							// Without the special error, processing for this pass is finished and
							// the outer loop re-evaluates whether to wait.
							if (!blnDetectedCollectionMoveNextError)
							{
								break;
							}

							// Counts retries over the thread's whole life and is never reset; it
							// only feeds the trace and does not limit the retries.
							intDetectedCollectionMoveNextErrorRetryCount++;
							if (mobjDiag != null)
							{
								if (mobjDiag.IsTraceOn)
								{
									mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
										"mobjTriggerItme() -> blnDetectedCollectionMoveNextError = True -> RETRY Bot Check -> ReTry #" + intDetectedCollectionMoveNextErrorRetryCount, 0, 0, false,
										genmTraceLineColor.Null, true, false, intThreadID);
								}
							}

						} // blnDetectedCollectionMoveNextError
					} //mobjTriggerItems.Count <= 0
				} //Looper While Loop
			}
			catch (Exception ex)
			{
				// Any exception that escapes the loop ends the thread, including the
				// ThreadAbortException from StopThread, which the runtime rethrows at the end of
				// this catch.
				if (mobjDiag != null)
				{
					if (mobjDiag.IsTraceOn)
					{
						mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
							"Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red);
					}
				}

				return;
			}
			finally
			{
				// Runs whether the loop ended by the stop flag or through the catch.
				objHighPerformanceTimer = null;
			}
		}
	}
}
