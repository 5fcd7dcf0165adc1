/*
 * Keeps a list of SWBaseObject items that are read from and written back to a database, and pages
 * through them either in memory or one database part at a time. In-memory paging moves listpos by
 * listlen within Listsize or Count. Database paging keeps partQuery and countQuery, caches the
 * total from countQuery in totalAtParts, and hands listpos and listlen to readPartFromDB. Deleting
 * takes two steps: objects are first marked OS_DELETE, storeCollInDB asks each object to store
 * itself, and removeDeleted then drops those whose state became OS_DELETED. Every findObjectBy
 * method skips objects in either delete state, so marked objects stay in the list but are hidden
 * from those searches.
 */
using System;
using System.Reflection;
using System.Collections;
using log4net;

namespace de.renvonex.common.swbase
{
	public partial class SWBaseObjects : System.Collections.ArrayList
	{
		/// <summary>
		/// One logger, named after this class, is shared by all instances. Every Debug call is
		/// guarded by IsDebugEnabled, so the string concatenation is skipped when debug logging is
		/// off.
		/// </summary>
		private static log4net.ILog log = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
		
		private void InitBlock()
		{
		}
		// Public attributes
		public string sObjectname;

		// Private attributes
		private SWDataFieldDefs fFieldDefs; // structure of used fields of the collection
		private DateTime fTSread;
		private DateTime fTSrefresh;
		private DateTime fTSstored;
		private SWBaseObject fParentObj;
		private string fSQL;
		private int lastdel;
		private int lastins;
		private int lastupd;
		// variables for paging
		private int listsize; // length of list
		private int listpos;  // position in list
		private int listlen;  // length of part to show
		private string sSortfield; // sortfield
		private bool bSortAscending;
		private bool fUseSelection;
		// variables for paging at DB level - only parts of a big listsize should be readed
		private string partQuery;
		private string countQuery;
		/// <summary>
		/// Total row count from countQuery, cached by getTotalRecords; a negative value means it
		/// has not been fetched yet. Only the PartQuery setter puts it back to -1, and a failed or
		/// empty count query caches 0.
		/// </summary>
		private int totalAtParts;

		public virtual string PartQuery
		{
			set
			{
				if (log.IsDebugEnabled)
				{
					log.Debug("called SWBaseObjects.setPartQuery('" + value + "')...");
				}
				// Resetting the cache here makes the next getTotalRecords run countQuery again, so
				// a new part query gets a fresh total. Setting CountQuery alone does not reset it.
				totalAtParts = -1;
				this.partQuery = value;
			}
			
			get
			{
				return partQuery;
			}
			
		}
		public virtual string CountQuery
		{
			set
			{
				if (log.IsDebugEnabled)
				{
					log.Debug("called SWBaseObjects.setCountQuery('" + value + "')...");
				}
				this.countQuery = value;
			}
			
			get
			{
				return countQuery;
			}
			
		}
		// Getter & Setter for attributes
		public virtual SWDataFieldDefs FieldDefs
		{
			get
			{
				return fFieldDefs;
			}
			
		}
		public virtual int Listsize
		{
			set
			{
				if (log.IsDebugEnabled)
				{
					log.Debug("called SWBaseObjects.setListsize(" + value + ")...");
				}
				this.listsize = value;
			}
			
			get
			{
				if (log.IsDebugEnabled)
				{
					log.Debug("called SWBaseObjects.getListsize()...");
				}
				int returnint;
				// A negative listsize means no explicit size was given, so the number of loaded
				// objects is used instead; e.g. after Listsize = -1 with 25 objects loaded, the
				// getter returns 25.
				if (listsize >= 0)
				{
					returnint = listsize;
				}
				else
				{
					returnint = this.Count;
				}
				if (log.IsDebugEnabled)
				{
					log.Debug("leaving SWBaseObjects.getListsize() returning " + returnint);
				}
				return returnint;
			}
			
		}
		public virtual int Listpos
		{
			set
			{
				if (log.IsDebugEnabled)
				{
					log.Debug("called SWBaseObjects.setListpos(" + value + ")...");
				}
				this.listpos = value;
			}
			
			get
			{
				return listpos;
			}
			
		}
		public virtual int Listlen
		{
			set
			{
				if (log.IsDebugEnabled)
				{
					log.Debug("called SWBaseObjects.setListlen(" + value + ")...");
				}
				this.listlen = value;
			}
			
			get
			{
				return listlen;
			}
			
		}
		public virtual string Sortfield
		{
			set
			{
				sSortfield = value;
			}
			
			get
			{
				return sSortfield;
			}
			
		}
		public virtual bool SortAscending
		{
			set
			{
				bSortAscending = value;
			}
			
			get
			{
				return bSortAscending;
			}
			
		}
		public virtual int ListposPageStart
		{
			get
			{
				if (log.IsDebugEnabled)
				{
					log.Debug("called SWBaseObjects.getListposPageStart()...");
				}
				int returnint;
				// Gives a 1-based position for display: listpos 0 with 25 objects gives 1. When
				// listpos + 1 is not below Count, the value is capped at Count, so an empty list
				// gives 0.
				if (listpos + 1 < this.Count)
				{
					returnint = listpos + 1;
				}
				else
				{
					returnint = this.Count;
				}
				if (log.IsDebugEnabled)
				{
					log.Debug("leaving SWBaseObjects.getListposPageStart() returning " + returnint);
				}
				return returnint;
			}
			
		}
		public virtual int ListposPageEnd
		{
			get
			{
				if (log.IsDebugEnabled)
				{
					log.Debug("called SWBaseObjects.getListposPageEnd()...");
				}
				int returnint;
				// The page end is listpos + listlen capped at Count: with 25 objects and listlen
				// 10, listpos 0 gives 10 and listpos 20 gives 25. Together with ListposPageStart
				// this reads as items 1 to 10 or 21 to 25.
				if (listpos + listlen < this.Count)
				{
					returnint = listpos + listlen;
				}
				else
				{
					returnint = this.Count;
				}
				if (log.IsDebugEnabled)
				{
					log.Debug("leaving SWBaseObjects.getListposPageEnd() returning " + returnint);
				}
				return returnint;
			}
			
		}
		public virtual bool EndReached
		{
			get
			{
				if (log.IsDebugEnabled)
				{
					log.Debug("called SWBaseObjects.isEndReached()...");
				}
				bool returnbool;
				// True when the capped page end equals Count, meaning the current page reaches the
				// last loaded object. An empty list counts as being at the end, because both
				// values are 0.
				if (this.ListposPageEnd == this.Count)
				{
					returnbool = true;
				}
				else
				{
					returnbool = false;
				}
				if (log.IsDebugEnabled)
				{
					log.Debug("leaving SWBaseObjects.isEndReached() returning " + returnbool);
				}
				return returnbool;
			}
			
		}
		public virtual bool AtStart
		{
			get
			{
				if (log.IsDebugEnabled)
				{
					log.Debug("called SWBaseObjects.isAtStart()...");
				}
				bool returnbool;
				if (listpos == 0)
				{
					returnbool = true;
				}
				else
				{
					returnbool = false;
				}
				if (log.IsDebugEnabled)
				{
					log.Debug("leaving SWBaseObjects.isAtStart() returning " + returnbool);
				}
				return returnbool;
			}
			
		}
		public virtual bool AtStartPart
		{
			get
			{
				if (log.IsDebugEnabled)
				{
					log.Debug("called SWBaseObjects.isAtStartPart()...");
				}
				bool returnbool;
				// Same test as AtStart: both look only at listpos, which the database paging
				// methods also move.
				if (this.listpos == 0)
				{
					returnbool = true;
				}
				else
				{
					returnbool = false;
				}
				if (log.IsDebugEnabled)
				{
					log.Debug("leaving SWBaseObjects.isAtStartPart() returning " + returnbool);
				}
				return returnbool;
			}
			
		}
		public virtual int MaxIdx
		{
			get
			{
				if (log.IsDebugEnabled)
				{
					log.Debug("called SWBaseObjects.getMaxIdx()...");
				}
				// Starts at -1, so an empty list returns -1. Unlike the findObjectBy methods,
				// objects in either delete state are counted here.
				int returnint = - 1;
				for (int i = 0; i < this.Count; i++)
				{
					if (((SWBaseObject) this[i]).Index > returnint)
					{
						returnint = ((SWBaseObject) this[i]).Index;
					}
				}
				if (log.IsDebugEnabled)
				{
					log.Debug("leaving SWBaseObjects.getMaxIdx() returning " + returnint);
				}
				return returnint;
			}
			
		}
		public virtual int LastDel
		{
			get
			{
				return lastdel;
			}
			
		}
		public virtual int LastIns
		{
			get
			{
				return lastins;
			}
			
		}
		public virtual int LastUpd
		{
			get
			{
				return lastupd;
			}
			
		}
		public virtual int LastModified
		{
			get
			{
				// Sum of the three counters from the latest storeCollInDB pass; e.g. 2 inserted, 1
				// updated and 0 deleted gives 3.
				return lastdel + lastins + lastupd;
			}
			
		}
		public virtual int RealSize
		{
			get
			{
				if (log.IsDebugEnabled)
				{
					log.Debug("called SWBaseObjects.getRealSize()...");
				}
				int returnint = 0;
				// Counts only objects in neither delete state, so the result can be below Count
				// while marked objects are still in the list; e.g. 10 objects with 2 marked
				// OS_DELETE give 8.
				for (int i = 0; i < this.Count; i++)
				{
					SWBaseObject objectx = (SWBaseObject)this[i];
					if (objectx.State != SWBaseConstants.OS_DELETE && objectx.State != SWBaseConstants.OS_DELETED)
					{
						returnint++;
					}
				}
				if (log.IsDebugEnabled)
				{
					log.Debug("leaving SWBaseObjects.getRealSize() returning " + returnint);
				}
				return returnint;
			}
			
		}
		
		// Methods
		public System.Object CreateNewInstance(System.Type classType)
		{
			System.Object returnObj = null;
			System.Type[] types = new System.Type[]{};
			ConstructorInfo[] ci = null;
			// GetConstructors returns only public instance constructors; when there are none, the
			// method throws UnauthorizedAccessException.
			ci = classType.GetConstructors();
			if (ci.Length == 0)
				throw new System.UnauthorizedAccessException();
			// Looks for a public parameterless constructor and invokes it with an empty argument
			// array. If the last constructor checked still takes parameters, none exists and
			// MethodAccessException is thrown.
			for (int i = 0; i < ci.Length; i++)
			{
				ParameterInfo[] pi = ci[i].GetParameters();
				if (pi.Length == 0)
				{
					ConstructorInfo cit = classType.GetConstructor(types);
					System.Object[] args = new System.Object[]{};
					returnObj = cit.Invoke(args);
					break;
				}
				else if (i == ci.Length - 1)
				{
					throw new System.MethodAccessException();
				}
			}
			return returnObj;
		}
		public virtual int getTotalRecords(SJDBProperty dbp)
		{
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.getTotalRecords()...");
			}
			// returns - only at first passing - the total count of possible objects at paging
			if (totalAtParts < 0)
			{
				// The count query runs only while the cache is negative; later calls return the
				// cached value without touching dbp. The count is read from the column named in
				// the getInt call, so countQuery must return its count under that column name.
				if (countQuery != null && !countQuery.Equals(""))
				{
					try
					{
						if (log.IsDebugEnabled)
						{
							log.Debug("getTotalRecords now executes count query....");
						}
						totalAtParts = dbp.getInt(countQuery, "anz");
					}
					catch (System.Exception e)
					{
						log.Error("Error in SWBaseObjects::getTotalRecords: " + e.Message, e);
						// A failure caches 0 rather than -1, so the query is not retried until
						// PartQuery is set again, and callers meanwhile see a total of zero.
						totalAtParts = 0;
					}
				}
				else
				{
					log.Warn("  getTotalRecords has no countQuery");
					totalAtParts = 0;
				}
			}
			if (log.IsDebugEnabled)
			{
				log.Debug("leaving SWBaseObjects.getTotalRecords() returning " + totalAtParts);
			}
			return totalAtParts;
		}
		public virtual bool readCollFromDBasPart(SJDBProperty dbp, System.String partQry, System.String countQry)
		{
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.readCollFromDBasPart('" + partQry + "', '" + countQry + "')...");
			}
			// PartQuery is set first so that its setter clears the cached total. The first page is
			// then read from position 0 with whatever value listlen currently holds.
			this.PartQuery = partQry;
			this.CountQuery = countQry;
			this.listpos = 0;
			return this.readPartFromDB(dbp, listpos, listlen);
		}
		public virtual SWBaseObject findObjectByID(System.String sID)
		{
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.findObjectByID('" + sID + "')...");
			}
			SWBaseObject returnobj = null;
			for (int i = 0; i < this.Count; i++)
			{
				// Returns the first object in list order that is in neither delete state and whose
				// Fields.ID equals sID.
				if (((SWBaseObject) this[i]).State != SWBaseConstants.OS_DELETE && ((SWBaseObject) this[i]).State != SWBaseConstants.OS_DELETED && ((SWBaseObject) this[i]).Fields.ID.Equals(sID))
				{
					returnobj = (SWBaseObject) this[i];
					break;
				}
			}
			if (log.IsDebugEnabled)
			{
				if (returnobj == null)
				{
					log.Debug("SWBaseObjects.findObjectByID found none.");
				}
				else
				{
					log.Debug("SWBaseObjects.findObjectByID found an object.");
				}
			}
			return returnobj;
		}
		public virtual SWBaseObject findObject(SWBaseObject obj)
		{
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.findObject()...");
			}
			SWBaseObject returnobj = null;
			for (int i = 0; i < this.Count; i++)
			{
				// Compares references, not field values, and does not skip deleted objects. It
				// returns obj itself when obj is in the list, otherwise null.
				if (this[i] == obj)
				{
					returnobj = (SWBaseObject) this[i];
					break;
				}
			}
			if (log.IsDebugEnabled)
			{
				if (returnobj == null)
				{
					log.Debug("SWBaseObjects.findObject found none.");
				}
				else
				{
					log.Debug("SWBaseObjects.findObject found an object.");
				}
			}
			return returnobj;
		}
		public virtual SWBaseObject findObjectByVal(System.String sField, System.String sVal)
		{
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.findObjectByVal(field='" + sField + "', value='" + sVal + "')...");
			}
			SWBaseObject returnobj = null;
			for (int i = 0; i < this.Count; i++)
			{
				// Compares the field's AsString text with sVal, so values are matched in their
				// string form. Deleted objects are skipped, and the first match in list order
				// wins.
				if (((SWBaseObject) this[i]).State != SWBaseConstants.OS_DELETE && ((SWBaseObject) this[i]).State != SWBaseConstants.OS_DELETED && ((SWBaseObject) this[i]).getFieldByName(sField).AsString.Equals(sVal))
				{
					returnobj = (SWBaseObject) this[i];
					break;
				}
			}
			if (log.IsDebugEnabled)
			{
				if (returnobj == null)
				{
					log.Debug("SWBaseObjects.findObjectByVal found none.");
				}
				else
				{
					log.Debug("SWBaseObjects.findObjectByVal found an object.");
				}
			}
			return returnobj;
		}
		public virtual SWBaseObject findObjectByIndex(int idx)
		{
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.findObjectByIndex(" + idx + ")...");
			}
			SWBaseObject returnobj = null;
			for (int i = 0; i < this.Count; i++)
			{
				// Index is the object's own number, not its list position, so the whole list is
				// scanned. A deleted object is skipped even when its Index matches.
				if (((SWBaseObject) this[i]).State != SWBaseConstants.OS_DELETE && ((SWBaseObject) this[i]).State != SWBaseConstants.OS_DELETED && ((SWBaseObject) this[i]).Index == idx)
				{
					returnobj = (SWBaseObject) this[i];
					break;
				}
			}
			if (log.IsDebugEnabled)
			{
				if (returnobj == null)
				{
					log.Debug("SWBaseObjects.findObjectByIndex found none.");
				}
				else
				{
					log.Debug("SWBaseObjects.findObjectByIndex found an object.");
				}
			}
			return returnobj;
		}
		public virtual SWBaseObject findObjectByIndexNext(int idx)
		{
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.findObjectByIndexNext(" + idx + ")...");
			}
			SWBaseObject returnobj = null;

			// try to get the next bigger object
			for (int i = 0; i < this.Count; i++)
			{
				// Takes the first object in list order whose Index is above idx, which is not
				// necessarily the smallest such Index: with Indexes 7, 5, 2 and idx 3, the object
				// with Index 7 is returned.
				if (((SWBaseObject) this[i]).State != SWBaseConstants.OS_DELETE && ((SWBaseObject) this[i]).State != SWBaseConstants.OS_DELETED && ((SWBaseObject) this[i]).Index > idx)
				{
					returnobj = (SWBaseObject) this[i];
					break;
				}
			}
			// Only when nothing lies above idx does it walk down from idx - 1 to 0, returning the
			// nearest lower Index: with Indexes 1 and 2 and idx 4, it checks 3 and then finds 2.
			// Negative Indexes are never reached by this walk, and each step rescans the whole
			// list.
			if (returnobj == null)
			{
				// try to get the next smaller object
				for (int i = idx - 1; i >= 0; i--)
				{
					SWBaseObject tmpobj = findObjectByIndex(i);
					if (tmpobj != null)
					{
						returnobj = tmpobj;
						break;
					}
				}
			}
			if (log.IsDebugEnabled)
			{
				if (returnobj == null)
				{
					log.Debug("SWBaseObjects.findObjectByIndexNext found none.");
				}
				else
				{
					log.Debug("SWBaseObjects.findObjectByIndexNext found an object.");
				}
			}
			return returnobj;
		}
		public virtual bool storeCollInDB(SJDBProperty dbp)
		{
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.storeCollInDB()...");
			}
			bool returnbool = true;

			// set new counters to zero
			lastdel = 0;
			lastins = 0;
			lastupd = 0;
			// store all necessary things back into DB
			try
			{
				if (log.IsDebugEnabled)
				{
					log.Debug(" now storing necessary items out of " + System.Convert.ToString(this.Count));
				}
				// Because of &&, once one object's storeInRecord returns false the remaining
				// objects are not called at all: with A, B and C where B fails, C is not stored
				// and the result is false. The counters were zeroed first so LastModified reflects
				// only this pass.
				for (int i = 0; i < this.Count; i++)
				{
					returnbool = returnbool && ((SWBaseObject) this[i]).storeInRecord(dbp);
				}
				// The store timestamp is set even when some object returned false; only an
				// exception skips it.
				fTSstored = System.DateTime.Now;

				if (log.IsDebugEnabled)
				{
					log.Debug(" Results --> out of " + System.Convert.ToString(this.Count) + ": inserted=" + System.Convert.ToString(lastins) + ", updated=" + System.Convert.ToString(lastupd) + ", deleted=" + System.Convert.ToString(lastdel));
				}

				// and finally remove all deleted objects from collection
				this.removeDeleted();
			}
			catch (Exception e)
			{
				// An exception also skips removeDeleted, so objects already in OS_DELETED stay in
				// the list until a later removeDeleted call.
				log.Error("Error in SWBaseObjects.storeCollInDB.", e);
				returnbool = false;
			}
			if (log.IsDebugEnabled)
			{
				log.Debug("leaving SWBaseObjects.storeCollInDB() returning " + returnbool);
			}
			return returnbool;
		}
		public virtual bool isInCollAndNotDeleted(SWBaseObject obj)
		{
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.isInCollAndNotDeleted()...");
			}
			bool returnbool = false;
			for (int i = 0; i < this.Count; i++)
			{
				if (this[i] == obj)
				{
					// The result is true only when obj is in the list and not marked deleted. It is
					// false when obj is absent or deleted.
					if (((SWBaseObject) this[i]).State != SWBaseConstants.OS_DELETE && ((SWBaseObject) this[i]).State != SWBaseConstants.OS_DELETED)
					{
						returnbool = true;
					}
					break;
				}
			}
			if (log.IsDebugEnabled)
			{
				log.Debug("leaving SWBaseObjects.isInCollAndNotDeleted() returning " + returnbool);
			}
			return returnbool;
		}
		public virtual bool deleteObject(SJDBProperty dbp, SWBaseObject obj)
		{
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.deleteObject()...");
			}
			bool returnbool = true;
			try
			{
				// A state other than these four leaves the object untouched, and the method
				// returns true. A null obj throws inside the try and yields false.
				switch (obj.State)
				{
					
					case SWBaseConstants.OS_NEW: 
						if (log.IsDebugEnabled)
						{
							log.Debug("Object to delete is new...");
						}
						// A new object has no database row, so it leaves the list at once. Its
						// Index is no list position, so the object itself is removed.
						this.Remove(obj);
						break;
					
					// The object is only marked deleted here. The database row goes in the
					// storeCollInDB call below, and the object leaves the list only if storing
					// moved its state to OS_DELETED.
					case SWBaseConstants.OS_NORM: 
						// storeCollInDB stores the whole collection, so any other pending changes
						// in the list are written by this same call.
						obj.State = SWBaseConstants.OS_DELETE;
						// storeCollInDB also calls removeDeleted, which already takes the deleted
						// object out of the list; Remove below then finds nothing to remove.
						if (!this.storeCollInDB(dbp))
						{
							log.Error("Saving data after deletion failed.");
							returnbool = false;
						}
						else if (obj.State == SWBaseConstants.OS_DELETED)
						{
							if (log.IsDebugEnabled)
							{
								log.Debug("Remove deleted object from collection...");
							}
							this.Remove(obj);
						}
						break;
					
					// An object already marked for deletion is left alone, and the result stays
					// true.
					case SWBaseConstants.OS_DELETE: 
						log.Info("Object already deleted...");
						break;

					case SWBaseConstants.OS_DELETED: 
						log.Info("Object already deleted...");
						break;
				}
			}
			catch (Exception e)
			{
				log.Error("Error in SWBaseObjects::deleteObject.", e);
				returnbool = false;
			}
			if (log.IsDebugEnabled)
			{
				log.Debug("leaving SWBaseObjects.deleteObject() returning " + returnbool);
			}
			return returnbool;
		}
		public virtual void removeDeleted()
		{
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.removeDeleted()...");
			}
			int i = 0;
			// The index advances only when nothing was removed, because RemoveAt shifts the
			// following objects down. Objects still in OS_DELETE are kept.
			while (i < this.Count)
			{
				if (((SWBaseObject) this[i]).State == SWBaseConstants.OS_DELETED)
				{
					this.RemoveAt(i);
				}
				else
				{
					i++;
				}
			}
		}
		public virtual void integrateToFamily(System.String sFieldname, System.String sVal)
		{
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.integrateToFamily(field='" + sFieldname + "', value='" + sVal + "')...");
			}
			for (int i = 0; i < this.Count; i++)
			{
				// Every object, including those marked for deletion, gets sVal written into the
				// field unless its text already equals sVal. Only objects that were actually
				// changed are flagged with setChanged(true).
				if (! ( ((SWBaseObject) this[i]).getFieldByName(sFieldname).AsString.Equals(sVal)) )
				{
					((SWBaseObject) this[i]).getFieldByName(sFieldname).putAsString(sVal);
					((SWBaseObject) this[i]).setChanged(true);
				}
			}
		}
		public virtual void integrateToFamily(System.String sFieldname1, System.String sVal1, System.String sFieldname2, System.String sVal2)
		{
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.integrateToFamily(field1='" + sFieldname1 + "', value1='" + sVal1 + "', field2='" + sFieldname2 + "', value2='" + sVal2 + "')...");
			}
			for (int i = 0; i < this.Count; i++)
			{
				// Every object whose two fields do not both equal the given values is overwritten
				// with them and flagged as changed.
				if (! (((SWBaseObject) this[i]).getFieldByName(sFieldname1).AsString.Equals(sVal1) && ((SWBaseObject) this[i]).getFieldByName(sFieldname2).AsString.Equals(sVal2)) )
				{
					((SWBaseObject) this[i]).getFieldByName(sFieldname1).putAsString(sVal1);
					((SWBaseObject) this[i]).getFieldByName(sFieldname2).putAsString(sVal2);
					((SWBaseObject) this[i]).setChanged(true);
				}
			}
		}
		public virtual void selectAll()
		{
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.selectAll()...");
			}
			// Covers every object in the list, including those marked deleted; unselectAll below
			// does the same.
			for (int i = 0; i < this.Count; i++)
			{
				((SWBaseObject) this[i]).Selected = true;
			}
		}
		public virtual void unselectAll()
		{
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.unselectAll()...");
			}
			for (int i = 0; i < this.Count; i++)
			{
				((SWBaseObject) this[i]).Selected = false;
			}
		}
		public virtual int getListposPageStartPart(SJDBProperty dbp)
		{
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.getListposPageStartPart()...");
			}
			int returnint;
			// Database counterpart of ListposPageStart, capped at the cached total instead of
			// Count. getTotalRecords is called twice, but only the first call can run the count
			// query.
			if (listpos + 1 < this.getTotalRecords(dbp))
			{
				returnint = listpos + 1;
			}
			else
			{
				returnint = this.getTotalRecords(dbp);
			}
			if (log.IsDebugEnabled)
			{
				log.Debug("leaving SWBaseObjects.getListposPageStartPart() returning " + returnint);
			}
			return returnint;
		}
		public virtual int getListposPageEndPart(SJDBProperty dbp)
		{
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.getListposPageEndPart()...");
			}
			int returnint;
			// Example: with a total of 25 and listlen 10, listpos 10 gives 20 and listpos 20 gives
			// 25.
			if (listpos + listlen < this.getTotalRecords(dbp))
			{
				returnint = listpos + listlen;
			}
			else
			{
				returnint = this.getTotalRecords(dbp);
			}
			if (log.IsDebugEnabled)
			{
				log.Debug("leaving SWBaseObjects.getListposPageEndPart() returning " + returnint);
			}
			return returnint;
		}
		public virtual bool isEndReachedPart(SJDBProperty dbp)
		{
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.isEndReachedPart()...");
			}
			bool returnbool;
			// True when the page end equals the total. A total of 0, after a failed or empty count
			// query, reads as the end for any non-negative listpos + listlen.
			if (this.getListposPageEndPart(dbp) == this.getTotalRecords(dbp))
			{
				returnbool = true;
			}
			else
			{
				returnbool = false;
			}
			if (log.IsDebugEnabled)
			{
				log.Debug("leaving SWBaseObjects.isEndReachedPart() returning " + returnbool);
			}
			return returnbool;
		}
		public virtual bool nextParts()
		{
			// In-memory paging: listpos moves forward by listlen only while a further item exists,
			// and the result says whether it moved. With Listsize 25 and listlen 10, listpos 10
			// becomes 20 and the call returns true; the next call leaves 20 and returns false.
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.nextParts()...");
			}
			// position zeigt auf das zuerst angezeigte Element
			bool returnbool = false;
			// hasMoreElements ??
			if (listpos + listlen < this.Listsize)
			{
				// jaa
				listpos = listpos + listlen;
				returnbool = true;
			}
			// wenn immer noch zu weit hinten
			if (listpos >= this.Listsize)
			{
				// Pulls a listpos set beyond Listsize back to one page before the end: listpos 30,
				// Listsize 25 and listlen 10 give 15.
				listpos = this.Listsize - listlen;
			}
			if (log.IsDebugEnabled)
			{
				log.Debug("leaving SWBaseObjects.nextParts() returning " + returnbool);
			}
			return returnbool;
		}
		public virtual bool prevParts()
		{
			// Moves back by listlen whenever listpos is above 0, then clamps at 0: listpos 5 with
			// listlen 10 becomes 0 and the call still returns true.
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.prevParts()...");
			}
			bool returnbool = false;
			// hasMoreElements ??
			if (listpos > 0)
			{
				// jaa
				listpos = listpos - listlen;
				returnbool = true;
			}
			// wenn immer noch zu weit vorn
			if (listpos < 0)
			{
				listpos = 0;
			}
			if (log.IsDebugEnabled)
			{
				log.Debug("leaving SWBaseObjects.prevParts() returning " + returnbool);
			}
			return returnbool;
		}
		public virtual bool loadNextParts(SJDBProperty dbp)
		{
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.loadNextParts()...");
			}
			// Steps like nextParts, but against the database total. When no further page exists,
			// listpos stays where it is and the current page is read again; e.g. with a total of
			// 25, listlen 10 and listpos 20, it rereads from 20.
			bool returnbool = false;
			// only for DB-part-queries...
			if (listpos + listlen < this.getTotalRecords(dbp))
			{
				listpos += listlen;
			}
			if (listpos >= this.getTotalRecords(dbp))
			{
				// A listpos at or past the total is moved to total - listlen; e.g. total 25,
				// listlen 10 and listpos 30 give 15.
				listpos = this.getTotalRecords(dbp) - listlen;
			}
			try
			{
				// The next page is read from listpos, as readCollFromDBasPart and loadPrevParts
				// read theirs.
				returnbool = this.readPartFromDB(dbp, listpos, listlen);
			}
			catch (System.Exception e)
			{
				// An exception from the read is only logged; the method then returns false, and
				// listpos keeps its new value.
				log.Error("loadNextParts failed.", e);
			}
			if (log.IsDebugEnabled)
			{
				log.Debug("leaving SWBaseObjects.loadNextParts() returning " + returnbool);
			}
			return returnbool;
		}
		public virtual bool loadPrevParts(SJDBProperty dbp)
		{
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.loadPrevParts()...");
			}
			// Steps back by listlen, clamps at 0 and reads again; at position 0 it reads the first
			// page again instead of doing nothing.
			bool returnbool = false;
			// only for DB-part-queries...
			if (listpos > 0)
			{
				listpos -= listlen;
			}
			if (listpos < 0)
			{
				listpos = 0;
			}
			try
			{
				returnbool = this.readPartFromDB(dbp, listpos, listlen);
			}
			catch (System.Exception e)
			{
				log.Error("loadPrevParts failed.", e);
			}
			if (log.IsDebugEnabled)
			{
				log.Debug("leaving SWBaseObjects.loadPrevParts() returning " + returnbool);
			}
			return returnbool;
		}
		public virtual void addDel()
		{
			// These three counters back LastDel, LastIns, LastUpd and LastModified. storeCollInDB
			// zeroes them before storing, so they count only the calls made during the latest
			// store.
			lastdel++;
		}
		public virtual void addIns()
		{
			lastins++;
		}
		public virtual void addUpd()
		{
			lastupd++;
		}
		public virtual void setAllNew()
		{
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.setAllNew()...");
			}
			for (int i = 0; i < this.Count; i++)
			{
				// Objects marked for deletion keep their state; every other object, including
				// unchanged ones, becomes OS_NEW.
				if (((SWBaseObject) this[i]).State != SWBaseConstants.OS_DELETE && ((SWBaseObject) this[i]).State != SWBaseConstants.OS_DELETED)
				{
					((SWBaseObject) this[i]).State = SWBaseConstants.OS_NEW;
				}
			}
		}
		public virtual void setAllDel()
		{
			if (log.IsDebugEnabled)
			{
				log.Debug("called SWBaseObjects.setAllDel()...");
			}
			for (int i = 0; i < this.Count; i++)
			{
				// Only states change here; no row is deleted until storeCollInDB runs, and its
				// removeDeleted step then drops the objects that are in OS_DELETED.
				switch (((SWBaseObject) this[i]).State)
				{
					
					// New objects have no database row, so they go straight to OS_DELETED.
					// All others become OS_DELETE so that storeCollInDB deletes their rows.
					case SWBaseConstants.OS_NEW:  case SWBaseConstants.OS_DELETED: 
						((SWBaseObject) this[i]).State = SWBaseConstants.OS_DELETED;
						break;
					
					default: 
						((SWBaseObject) this[i]).State = SWBaseConstants.OS_DELETE;
						break;
					
				}
			}
		}
		public virtual void logObjects(bool showOrg)
		{
			if (this.Count > 0)
			{
				// FieldDefs is read for the table name in both branches, so it must not be null
				// when logging.
				log.Info("Logging all " + this.Count + " objects of " + FieldDefs.Tablename + "\n" + "---------------------------");
				for (int i = 0; i < this.Count; i++)
				{
					log.Info("  item no " + i + ": ");
					// A null entry is reported by its position instead of being logged, so one
					// empty slot does not stop the loop.
					if (this[i] != null)
					{
						((SWBaseObject) this[i]).logObject(showOrg);
					}
					else
					{
						log.Info("   object is null!");
					}
				}
			}
			else
			{
				log.Info("No items of " + FieldDefs.Tablename);
			}
		}
	}
}
