/*
 * Keeps a keyed collection of connections, each stored under a single letter, and lets callers
 * add, rename, edit, look up and delete them. Adds, updates and deletes mark the shared Dirty
 * object and flag Publish for republishing when a connection's identity changes. They also
 * announce the change through static events so other parts of the program can mirror it.
 * AddNWCConnection checks the letter, then either builds a new entry through
 * AddNWCConnectionByObject or hands off to UpdateNWCConnection when the letter is already used. A
 * rename re-keys the entry and raises a separate event carrying the old and new letters. Dirty
 * must be assigned before any change, and Core before ConnectionExists; Publish and Diag are
 * optional, and most methods catch their own errors and return false or null.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Threading;
using Microsoft.VisualBasic;
using FOXCollection;
using FOXCore;
using FOXDiag;
using FOXEnum;

namespace IxsaZo
{
	/// <summary>
	/// Items are held by the base collection under their letter as key, so the same entry can be
	/// reached by key or by position.
	/// </summary>
	public class CNWCConnections : CGeneric_Collection
	{
		/// <summary>
		/// Catch blocks write to this only when it is set and tracing is on; otherwise errors are
		/// swallowed with no record.
		/// </summary>
		private CDiag mobjDiag;

		/// <summary>
		/// Used without a null check in the add, update and delete paths, so it must be assigned
		/// before any of them run.
		/// </summary>
		private CDirty mobjDirty;

		/// <summary>
		/// Read only by ConnectionExists, which translates each stored name through it before
		/// comparing.
		/// </summary>
		private CCore mobjCore;
		/// <summary>
		/// Null-checked before use in the add and delete paths, so a collection without a publisher
		/// can still be changed.
		/// </summary>
		private CPublish mobjPublish;

		/// <summary>
		/// These events are static, so subscribers hear from every instance of this class, not just
		/// one collection.
		/// </summary>
		public static event EventHandler<string> HighlightNWCConnectionEvent;
		public static event EventHandler<CNWCConnection> NWCConnectionAdded;
		public static event EventHandler<Tuple<CNWCConnection, string>> NWCConnectionChanged;
		public static event EventHandler<string> NWCConnectionDeleted;
		public static event EventHandler<Tuple<string, string>> UpdateNWCConnectionLetterInAllActionsEvent;

		public CCore Core
		{
			get
			{
				return mobjCore;
			}
			set
			{
				mobjCore = value;
			}
		}

		public override int Count
		{
			get
			{
				return base.Count;
			}
		}

		public CDiag Diag
		{
			get
			{
				return mobjDiag;
			}
			set
			{
				mobjDiag = value;
			}
		}

		public CDirty Dirty
		{
			get
			{
				return mobjDirty;
			}
			set
			{
				mobjDirty = value;
			}
		}

		/// <summary>
		/// Returns null rather than throwing when the position is missing; Item gives the same
		/// result for the same position.
		/// </summary>
		public CNWCConnection NWCConnection(int intPositionIndex)
		{
			if (base.ItemExists(intPositionIndex))
			{
				return (CNWCConnection)base.get_ItemByIndex(intPositionIndex);
			}
			else
			{
				return null;
			}
		}

		/// <summary>
		/// Same lookup as ItemByStrKey: null when no entry has this key.
		/// </summary>
		public CNWCConnection NWCConnection(string strKey)
		{
			if (base.ItemExists(strKey))
			{
				return (CNWCConnection)base.get_ItemByKey(strKey);
			}
			else
			{
				return null;
			}
		}

		public CNWCConnection Item(int intPositionIndex)
		{
			if (base.ItemExists(intPositionIndex))
			{
				return (CNWCConnection)base.get_ItemByIndex(intPositionIndex);
			}
			else
			{
				return null;
			}
		}

		public CNWCConnection ItemByStrKey(string strKey)
		{
			if (base.ItemExists(strKey))
			{
				return (CNWCConnection)base.get_ItemByKey(strKey);
			}
			else
			{
				return null;
			}
		}

		public CPublish Publish
		{
			get
			{
				return mobjPublish;
			}
			set
			{
				mobjPublish = value;
			}
		}


		/// <summary>
		/// Drops the Dirty, Publish and Diag references and empties the base collection when the
		/// object is collected.
		/// </summary>
		~CNWCConnections()
		{
			int intCurrentThreadID = Thread.CurrentThread.ManagedThreadId;
			try
			{
				mobjDirty = null;

				mobjPublish = null;

				mobjDiag = null;

				base.Clear();
			}
			catch (Exception objException)
			{
				if (mobjDiag != null && mobjDiag.IsTraceOn) mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + objException.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intCurrentThreadID);
			}
		}



		//-------------------------------------------------------------------------------------------
		public bool AddNWCConnection(string strLetter, string strNWCName, string strAccessToken, string strNote)
		{
			int intCurrentThreadID = Thread.CurrentThread.ManagedThreadId;
			bool blnAdded = false;
			CNWCConnection objNWCConnection = null;
			bool blnExit = false;
			try
			{
				// Only one character from A to Z passes, after upper-casing: "b" becomes "B" (Asc
				// 66) and is accepted, "AB" fails on length, and "1" (Asc 49) fails on range. A
				// null letter throws here and the catch returns false.
				strLetter = strLetter.ToUpper();
				if (strLetter.Length != 1)
				{
					blnExit = true;
				}
				else
				{
					if (Strings.Asc(strLetter) < 65 || Strings.Asc(strLetter) > 90) blnExit = true;
				}
				if (blnExit) return blnAdded;


				// A letter already in use turns the add into an update of that entry, and the
				// method then returns true even if the update changed nothing.
				if (ItemExists(strLetter))
				{
					UpdateNWCConnection(strLetter, strLetter, strNWCName, strAccessToken, strNote);
				}
				else
				{
					objNWCConnection = new CNWCConnection();
					objNWCConnection.Diag = mobjDiag;
					objNWCConnection.Letter = strLetter;
					objNWCConnection.NWCName = strNWCName;
					objNWCConnection.AccessToken = strAccessToken;
					objNWCConnection.Note = strNote;

					blnAdded = AddNWCConnectionByObject(objNWCConnection);
					if (!blnAdded) return blnAdded;
				}

				blnAdded = true;
			}
			catch (Exception objException)
			{
				if (mobjDiag != null && mobjDiag.IsTraceOn) mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + objException.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intCurrentThreadID);
			}
			return blnAdded;
		}


		//---------------------------------------------------------------------------------------------------------
		public bool AddNWCConnectionByObject(CNWCConnection objNWCConnection)
		{
			int intCurrentThreadID = Thread.CurrentThread.ManagedThreadId;
			bool blnAdded = false;
			try
			{
				// The check trims and upper-cases the letter, but the key stored by base.Add is
				// the object's Letter exactly as given.
				if (!LetterIsAvailable(objNWCConnection.Letter)) return blnAdded;

				base.Add(objNWCConnection, objNWCConnection.Letter);

				// The event is raised once the item is in the collection, so handlers can already
				// look it up by its letter.
				NWCConnectionAdded?.Invoke(this, objNWCConnection);

				// If Dirty is unset this throws after the item was added and the event raised, and
				// the caller gets false.
				mobjDirty.Dirty = true;
				if (mobjPublish != null) mobjPublish.RequiresPublishing = true;

				blnAdded = true;
			}
			catch (Exception objException)
			{
				if (mobjDiag != null && mobjDiag.IsTraceOn) mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + objException.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intCurrentThreadID);
			}
			return blnAdded;
		}


		public override void Clear()
		{
			int intCurrentThreadID = Thread.CurrentThread.ManagedThreadId;
			try
			{
				base.Clear();
			}
			catch (Exception objException)
			{
				if (mobjDiag != null && mobjDiag.IsTraceOn) mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + objException.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intCurrentThreadID);
			}
		}

		//---------------------------------------------------------------------------------------------------------
		public bool ConnectionExists(string strNWCName, ref string strLetter)
		{
			int intCurrentThreadID = Thread.CurrentThread.ManagedThreadId;
			int intIndex;
			CNWCConnection objNWCConnection = null;
			bool blnFound = false;
			try
			{
				// The loop runs from 1 through base.Count, so with one-based positions every
				// entry is checked; an empty collection always returns false.
				for (intIndex = 1; intIndex <= base.Count; intIndex++)
				{
					objNWCConnection = NWCConnection(intIndex);
					if (mobjDiag != null && mobjDiag.IsTraceOn) mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Checking Connection " + objNWCConnection.Letter + " -> (objNWCConnection.NWCName=//" + objNWCConnection.NWCName + "//)", 0, 0, false, genmTraceLineColor.Black, true, false);
					// The stored name is translated through Core before the comparison, while
					// strNWCName is compared as passed, with case-sensitive equality.
					if (mobjCore.TranslateEntireString(objNWCConnection.NWCName) == strNWCName)
					{
						blnFound = true;
						// strLetter is written only on a match, so after a false result it keeps
						// whatever the caller passed in.
						strLetter = objNWCConnection.Letter;
						if (mobjDiag != null && mobjDiag.IsTraceOn) mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "FOUND a matching Connection!  Stop searching.", 0, 0, false, genmTraceLineColor.Black, true, false);
						break;
					}
				}
			}
			catch (Exception objException)
			{
				if (mobjDiag != null && mobjDiag.IsTraceOn) mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + objException.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intCurrentThreadID);
			}
			finally
			{
				objNWCConnection = null;
				if (mobjDiag != null && mobjDiag.IsTraceOn) mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod());
			}
			return blnFound;
		}


		//-------------------------------------------------------------------------------------------
		public void DeleteNWCConnection(string strLetter)
		{
			// The entry is removed before NWCConnectionDeleted is raised, so handlers see the
			// collection without it; Dirty and Publish are then flagged.
			int intCurrentThreadID = Thread.CurrentThread.ManagedThreadId;
			try
			{
				//Remove the item from the collection
				base.Remove(strLetter);

				//Raise an event so the MainForm knows that it needs to do the same
				NWCConnectionDeleted?.Invoke(this, strLetter);

				mobjDirty.Dirty = true;

				if (mobjPublish != null) mobjPublish.RequiresPublishing = true;
			}
			catch (Exception objException)
			{
				if (mobjDiag != null && mobjDiag.IsTraceOn) mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + objException.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intCurrentThreadID);
			}
		}


		//---------------------------------------------------------------------------------------------------------
		public void DeleteAllNWCConnections(bool blnRaiseEvents)
		{
			int intCurrentThreadID = Thread.CurrentThread.ManagedThreadId;
			try
			{
				// One deletion event is raised per entry while the entries are still in the
				// collection; the clear below happens whether or not events are raised.
				if (blnRaiseEvents)
				{
					foreach (CNWCConnection objNWCConnection in this)
					{
						//Raise an event so the MainForm knows that it needs to do the same
						NWCConnectionDeleted?.Invoke(this, objNWCConnection.Letter);
					}
				}

				//Remove all Connections from the collection
				base.Clear();

				// Dirty and Publish are flagged even when the collection was already empty.
				mobjDirty.Dirty = true;

				if (mobjPublish != null) mobjPublish.RequiresPublishing = true;
			}
			catch (Exception objException)
			{
				if (mobjDiag != null && mobjDiag.IsTraceOn) mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + objException.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intCurrentThreadID);
			}
		}



		//-------------------------------------------------------------------------------------------
		public CNWCConnection GetConnectionFromLetter(string strLetter)
		{
			int intCurrentThreadID = Thread.CurrentThread.ManagedThreadId;
			CNWCConnection objNWCConnection = null;
			try
			{
				// Exact, case-sensitive match on Letter, unlike LetterIsAvailable, which trims and
				// upper-cases its input; returns null when nothing matches.
				foreach (CNWCConnection objNWCConnectionTemp in this)
				{
					if (objNWCConnectionTemp.Letter == strLetter)
					{
						objNWCConnection = objNWCConnectionTemp;
						break;
					}
				}
			}
			catch (Exception objException)
			{
				if (mobjDiag != null && mobjDiag.IsTraceOn) mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + objException.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intCurrentThreadID);
			}
			return objNWCConnection;
		}


		//-------------------------------------------------------------------------------------------
		public bool GetNextAvailableLetter(ref string strLetter, string strExcludedLetters = "")
		{
			int intCurrentThreadID = Thread.CurrentThread.ManagedThreadId;
			bool blnFound = false;
			try
			{
				blnFound = false;
				int intIndex;
				// Scans A to Z and stops at the first letter that is both free and not excluded.
				// With A and B in use and "C" excluded, the result is "D". The exclusion check is
				// case-sensitive, so "c" does not exclude "C".
				for (intIndex = Strings.Asc("A"); intIndex <= Strings.Asc("Z"); intIndex++)
				{
					if (LetterIsAvailable(Strings.Chr(intIndex).ToString()) && !strExcludedLetters.ToCharArray().Contains(Strings.Chr(intIndex)))
					{
						blnFound = true;
						break;
					}
				}
				// Without a match the loop leaves intIndex one past "Z", so the blnFound guard
				// keeps strLetter unchanged and the method returns false.
				if (blnFound) strLetter = Strings.Chr(intIndex).ToString();
			}
			catch (Exception objException)
			{
				if (mobjDiag != null && mobjDiag.IsTraceOn) mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + objException.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intCurrentThreadID);
			}
			return blnFound;
		}


		//---------------------------------------------------------------------------------------------------------
		public void HighlightNWCConnection(string strLetter)
		{
			int intCurrentThreadID = Thread.CurrentThread.ManagedThreadId;
			try
			{
				// Raises the event for any letter passed in, without checking that a connection
				// holds it.
				HighlightNWCConnectionEvent?.Invoke(this, strLetter);
			}
			catch (Exception objException)
			{
				if (mobjDiag != null && mobjDiag.IsTraceOn) mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + objException.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intCurrentThreadID);
			}
		}

		//---------------------------------------------------------------------------------------------------------
		public override bool ItemExists(string strLetter)
		{
			bool blnExists = false;
			try
			{
				// Any exception from the base lookup, such as one raised for a null key, is
				// reported as "not found".
				blnExists = base.ItemExists(strLetter);
			}
			catch
			{
				blnExists = false;
			}
			return blnExists;
		}


		public bool ItemExistsByKey(string strKey)
		{
			bool blnExists = false;
			try
			{
				// Gives the same result as ItemExists for the same key.
				blnExists = base.ItemExists(strKey);
			}
			catch
			{
				blnExists = false;
			}
			return blnExists;
		}


		public bool ItemExistsByPosIndex(int intPositionIndex)
		{
			bool blnExists = false;
			try
			{
				// Position lookup with the same exception-to-false handling as the key version.
				blnExists = base.ItemExists(intPositionIndex);
			}
			catch
			{
				blnExists = false;
			}
			return blnExists;
		}


		//---------------------------------------------------------------------------------------------------------
		public bool LetterIsAvailable(string strLetter)
		{
			int intCurrentThreadID = Thread.CurrentThread.ManagedThreadId;
			bool blnIsAvailable = false;
			try
			{
				// " a " is normalised to "A", which is free only if no stored Letter equals "A".
				// An empty or blank input counts as unavailable, and a null one throws and returns
				// false.
				strLetter = strLetter.Trim().ToUpper();
				if (strLetter == "") return blnIsAvailable;


				foreach (CNWCConnection objNWCConnection in this)
				{
					if (objNWCConnection.Letter == strLetter)
					{
						return blnIsAvailable;
					}
				}

				blnIsAvailable = true;
			}
			catch (Exception objException)
			{
				if (mobjDiag != null && mobjDiag.IsTraceOn) mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + objException.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intCurrentThreadID);
			}
			return blnIsAvailable;
		}


		//---------------------------------------------------------------------------------------------------------
		public List<CNWCConnection> ToList()
		{
			int intCurrentThreadID = Thread.CurrentThread.ManagedThreadId;
			List<CNWCConnection> objNWCConnectionList = null;
			try
			{
				// The list is created before the loop, so a failure part-way returns the entries
				// copied up to that point rather than null.
				objNWCConnectionList = new List<CNWCConnection>();
				foreach (CNWCConnection objNWCConnection in this)
				{
					objNWCConnectionList.Add(objNWCConnection);
				}
			}
			catch (Exception objException)
			{
				if (mobjDiag != null && mobjDiag.IsTraceOn) mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + objException.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intCurrentThreadID);
			}
			return objNWCConnectionList;
		}


		//-------------------------------------------------------------------------------------------
		public void UpdateNWCConnection(string strOrigLetter, string strNewLetter, string strNWCName, string strWebhookURL, string strNote, bool blnUpdateNote = true)
		{
			int intCurrentThreadID = Thread.CurrentThread.ManagedThreadId;
			CNWCConnection objNewNWCConnection = null;
			bool blnNewNWCConnectionEstablished = false;

			try
			{
				// An unknown original letter ends the call with nothing changed and no events
				// raised.
				objNewNWCConnection = NWCConnection(strOrigLetter);
				if (objNewNWCConnection == null) return;

				strNewLetter = strNewLetter.Trim().ToUpper();
				// A new letter that belongs to a different connection is refused before any field
				// is touched. A new letter that maps back to this same object passes.
				if (strOrigLetter != strNewLetter && ItemExists(strNewLetter) && NWCConnection(strNewLetter) != objNewNWCConnection) return;

				// If the letter, name, token and note all match the current values, the call
				// returns without marking Dirty or raising any event.
				if (objNewNWCConnection.Letter == strNewLetter && objNewNWCConnection.NWCName == strNWCName && objNewNWCConnection.AccessToken == strWebhookURL && objNewNWCConnection.Note == strNote)
				{
					objNewNWCConnection = null;
					return;
				}
				else if (objNewNWCConnection.Letter != strNewLetter || objNewNWCConnection.NWCName != strNWCName || objNewNWCConnection.AccessToken != strWebhookURL)
				{
					// Only a change of letter, name or token counts as a new connection and later
					// triggers republishing; a note-only edit marks Dirty but does not.
					blnNewNWCConnectionEstablished = true;
				}

				objNewNWCConnection.Letter = strNewLetter;
				objNewNWCConnection.NWCName = strNWCName;
				objNewNWCConnection.AccessToken = strWebhookURL;
				// With blnUpdateNote false the stored note is kept, while the other three fields
				// are still overwritten.
				if (blnUpdateNote) objNewNWCConnection.Note = strNote;


				// strOrigLetter is not trimmed or upper-cased, so " a" against "A" counts as a
				// letter change and re-keys the entry even though the letter is the same. A
				// strNewLetter already held by another connection is rejected earlier, before
				// anything is changed.
				if (strOrigLetter != strNewLetter)
				{
					//Remove the item from the collection under this strOrigLetter
					base.Remove(strOrigLetter);

					//Add back to the collection but under the new strOrigLetter/Key
					base.Add(objNewNWCConnection, strNewLetter);
				}

				//Update all actions so that the key is up to date
				if (strOrigLetter != strNewLetter) UpdateNWCConnectionLetterInAllActions(strOrigLetter, strNewLetter);


				//Raise an event so the MainForm knows that it needs to do the same
				NWCConnectionChanged?.Invoke(this, new Tuple<CNWCConnection, string>(objNewNWCConnection, strOrigLetter));

				// Set for every update that gets this far, including note-only edits.
				mobjDirty.Dirty = true;

				// Here Publish is used without the null check made in the add and delete paths.
				if (blnNewNWCConnectionEstablished) mobjPublish.RequiresPublishing = true;
			}
			catch (Exception objException)
			{
				if (mobjDiag != null && mobjDiag.IsTraceOn) mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + objException.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intCurrentThreadID);
				return;
			}
			finally
			{
				objNewNWCConnection = null;
			}
		}

		/// <summary>
		/// Tells listeners that references to the old letter should now use the new one; it runs
		/// only when the letter actually changed.
		/// </summary>
		private void UpdateNWCConnectionLetterInAllActions(string strOldLetter, string strNewLetter)
		{
			int intCurrentThreadID = Thread.CurrentThread.ManagedThreadId;
			try
			{
				// The tuple carries the old letter first and the new letter second, for example
				// ("A", "B") after renaming A to B.
				UpdateNWCConnectionLetterInAllActionsEvent?.Invoke(this, new Tuple<string, string>(strOldLetter, strNewLetter));
			}
			catch (Exception objException)
			{
				if (mobjDiag != null && mobjDiag.IsTraceOn) mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + objException.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intCurrentThreadID);
			}
		}

	}

}
