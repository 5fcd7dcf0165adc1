using System;
using System.Reflection;
using de.renvonex.common.swbase;
using log4net;


namespace DraleLia
{
	/// <summary>
	/// Summary description for WASActivation.
	/// </summary>
	public class WASActivation: SWBaseObject
	{
		private static ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		
		Histories histories = null;
		public WASActivation()
		{
			InitBlock();
			histories = new Histories();
		}
		private void InitBlock()
		{			
			
		}
		
		/// <summary>
		/// Asks instance if it is o.k. to use this key 
		/// marking it internally as "in use"
		/// </summary>
		public bool isKeyOk(int maxTries, int idxWASRequest, History hist)
		{
			bool bFound = false;
			log.Debug("isKeyOk()...");
			if(getFieldByName("IsLocked").AsBoolean)
			{
				log.Info("Key '"+ getFieldByName("Entrykey").AsString + "' is locked!");
				bFound = false;
			}
			else
			{
				int iMaxTries = maxTries;
				// MaxTries 0 on the row means the caller's maxTries applies. Any other value
				// overrides it, and -1 means unlimited.
				if(getFieldByName("MaxTries").AsInteger != 0)
				{
					iMaxTries = getFieldByName("MaxTries").AsInteger;
					log.Info("Using MaxTries-value " + Convert.ToString(iMaxTries) + " for this WASActivation.");
				}

				// E.g. maxTries 3, MaxTries 0, Tries 2: allowed, Tries becomes 3 and hist Try is
				// 3; the next call is refused.
				if((getFieldByName("Tries").AsInteger< iMaxTries) || (iMaxTries == -1) )
				{
					log.Info("Key found but another usage is allowed.");
					bFound = true;
					this.getFieldByName("Tries").AsInteger = this.getFieldByName("Tries").AsInteger + 1;
					hist.getFieldByName("Try").AsInteger = this.getFieldByName("Tries").AsInteger;
					hist.getFieldByName("Result").AsInteger = Historyresult.OKAY.Value;
					hist.getFieldByName("idxWASActivation").AsInteger = getFieldByName("idWASActivation").AsInteger;
		
				}
				else
				{
					log.Info("Key '"+ getFieldByName("Entrykey").AsString+"' has exceeded the allowed tries (" + iMaxTries + ").");
					bFound = false;
				}
			}
			return bFound;
		}
        
		/// <summary>
		/// Asks instance if it is o.k. to use this key 
		///  without changing something at the instance
		/// </summary>
		/// <returns>0:	key is o.k.
		///			-1:	key isn't o.k. and ran out of tries
		///			-2:	key is locked
		/// </returns>
		public int checkKeyOk(int maxTries)
		{
			int iResult = -3; // Unkown error
			log.Debug("ckeckKeyOk()...");

			if(getFieldByName("IsLocked").AsBoolean)
			{
				log.Info("Key '"+ getFieldByName("Entrykey").AsString + "' is locked!");
				iResult = -2; // locked
			}
			else
			{
				int iMaxTries = maxTries;
				if(getFieldByName("MaxTries").AsInteger != 0)
				{
					iMaxTries = getFieldByName("MaxTries").AsInteger;
					log.Info("Using MaxTries-value " + Convert.ToString(iMaxTries) + " for this WASActivation.");
				}

				if(getFieldByName("Tries").AsInteger < iMaxTries)
				{
					log.Info("(Another) usage is allowed.");
					iResult = 0; // o.k.
				}
				else if (iMaxTries == -1)
				{
					log.Info("Key found but infinite usage is allowed.");
					iResult = 1; // o.k.
				}
				else
				{
					log.Info("Key '"+ getFieldByName("Entrykey").AsString+"' has exceeded the allowed tries (" + iMaxTries + ").");
					iResult = -1;
				}
			}
			return iResult;
		}
		/// <summary>
		/// Reads all sub-objects for this object
		/// </summary>
		public bool readAllData(SJDBProperty dbp)
		{
			bool bResult = true;
			log.Debug("called WASActivation.readAllData()...");
			
			if(bResult)	bResult = readHistories(dbp);
		
			
			
			log.Debug("WASActivation.readAllData leaving with " + bResult);
			return bResult;
        		
		}
		/// <summary>
		/// Read the Histories for this instance
		/// </summary>
		public bool readHistories(SJDBProperty dbp)
		{
			bool bResult = false;
			log.Debug("called WASActivation.readHistories()...");
			try
			{
				histories = new Histories();
				// Replaces the histories held in memory, including any not yet stored.
				if(histories.readCollFromDB(dbp,"select * from tblHistory where idxWASActivation = " + this.IDString))
				{ 
					log.Debug("   successful");
					bResult = true;
				}
				else 
					log.Error("   failed!");

			}
			catch (Exception e)
			{
				log.Error("WASActivation.readHistories() failed.",e);
			}			
			return bResult;
			
		}
		/// <summary>
		/// Stores all sub-objects for this object
		/// </summary>
		public bool storeAllData(SJDBProperty dbp)
		{
			log.Debug("called WASActivation.storeAllData()...");
			bool bResult = true;

			// Set parent-id's correctly for children if they exist
			histories.integrateToFamily("idxWASActivation",IDString);

			// Histories are stored only after their parent ids have been set above.
			if(!histories.storeCollInDB(dbp))
			{
				log.Error("WASActivation.storeAllData: Saving of Histories failed.");				
				bResult = false;
			}

			return bResult;
		}
		/// <summary>
		/// Removes the try for the history linked with the idxWASRequest
		/// </summary>
		public bool removeTry(SJDBProperty dbp)
		{
			log.Debug("removeTry in WASActivation");
			bool bResult = true;
			try
			{
				// Removes the history rows for this activation and request.
				if(dbp.execQuery("delete from tblHistory  where idxWASActivation = " + getFieldByName("idWASActivation").AsInteger
					+ " and idxWASRequest = " + getFieldByName("idxWASRequest").AsInteger))
				{
					log.Debug("deleted History entry successfully. Now reducing tries...");
					// Tries is lowered only in memory and clamped at 0; the caller has to store
					// the object.
					this.getFieldByName("Tries").AsInteger = this.getFieldByName("Tries").AsInteger -1;
					if(this.getFieldByName("Tries").AsInteger <= 0)
					{
						log.Debug("WASActivation has to be removed...");
						this.getFieldByName("Tries").AsInteger = 0;
					}
					else
						log.Debug("WASActivation has now " + this.getFieldByName("Tries").AsInteger + " tries done.");
				
				}
				else
				{
					log.Error("Deleting from history failed.");
					bResult = false;
				}
				
			}
			catch (Exception e)
			{
				log.Error("removeTry failed.",e);
				bResult = false;
			}
			return bResult;
			
		}

	}
}
