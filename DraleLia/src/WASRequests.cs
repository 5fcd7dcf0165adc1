/*
 * Holds WASRequest objects read from tblWASRequest and works on them as a group. The constructor
 * names the element type for the base collection and declares the table and its columns.
 * readAllData loads each request's sub-objects. deactivateHistories switches the active history
 * rows of the requests to inactive and records the first such row's id in a ToAcknowledge.
 * filterForThisWASRequest removes elements in place, depending on how each request's instcodes
 * match those of a given request.
 */
using System.Reflection;
using de.renvonex.common.swbase;
using log4net;

using System.Collections;


namespace DraleLia
{
	/// <summary>
	/// Summary description for WASRequests.
	/// </summary>
	public class WASRequests : SWBaseObjects
	{
		private static ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		
		public WASRequests() : base("DraleLia.WASRequest")
		
		{
			InitBlock();
			if(log.IsDebugEnabled) log.Debug("Activations is instantiated");
   
			FieldDefs.Tablename = "tblWASRequest";

			// The key column is declared with FT_DBKEYID while the data columns use FT_DATABASE;
			// the trailing number is given only for VARCHAR columns.
			FieldDefs.add("idWASRequest",SWBaseConstants.INTEGER,SWBaseConstants.FT_DBKEYID,false);
			FieldDefs.add("Projectname",SWBaseConstants.VARCHAR,SWBaseConstants.FT_DATABASE,true,50);
			FieldDefs.add("LicenceID",SWBaseConstants.VARCHAR,SWBaseConstants.FT_DATABASE,true,255);	
			FieldDefs.add("eMail",SWBaseConstants.VARCHAR,SWBaseConstants.FT_DATABASE,true,255);	

			FieldDefs.add("TheKey",SWBaseConstants.VARCHAR,SWBaseConstants.FT_DATABASE,true,255);
			FieldDefs.add("FileVersion",SWBaseConstants.INTEGER,SWBaseConstants.FT_DATABASE,true);
			FieldDefs.add("FileDate",SWBaseConstants.TIMESTAMP,SWBaseConstants.FT_DATABASE,true);
			FieldDefs.add("LPVersion",SWBaseConstants.VARCHAR,SWBaseConstants.FT_DATABASE,true,50);	
			FieldDefs.add("Customername",SWBaseConstants.VARCHAR,SWBaseConstants.FT_DATABASE,true,255);	
			FieldDefs.add("OEMname",SWBaseConstants.VARCHAR,SWBaseConstants.FT_DATABASE,true,255);	
			FieldDefs.add("RunNo",SWBaseConstants.INTEGER,SWBaseConstants.FT_DATABASE,true);
			FieldDefs.add("ModuleID",SWBaseConstants.VARCHAR,SWBaseConstants.FT_DATABASE,true,50);	
			FieldDefs.add("IPAddress",SWBaseConstants.VARCHAR,SWBaseConstants.FT_DATABASE,true,50);	
			FieldDefs.add("RequestTime",SWBaseConstants.TIMESTAMP,SWBaseConstants.FT_DATABASE,true);
			FieldDefs.add("Ticket",SWBaseConstants.VARCHAR,SWBaseConstants.FT_DATABASE,true,255);	
			FieldDefs.add("Requesttype",SWBaseConstants.INTEGER,SWBaseConstants.FT_DATABASE,true);
			FieldDefs.add("Result",SWBaseConstants.INTEGER,SWBaseConstants.FT_DATABASE,true);
			FieldDefs.add("Hostname",SWBaseConstants.VARCHAR,SWBaseConstants.FT_DATABASE,true,255);	
			FieldDefs.add("Created",SWBaseConstants.TIMESTAMP,SWBaseConstants.FT_DATABASE,true);
			FieldDefs.add("CreatedBy",SWBaseConstants.VARCHAR,SWBaseConstants.FT_DATABASE,true,40);
			FieldDefs.add("Modified",SWBaseConstants.TIMESTAMP,SWBaseConstants.FT_DATABASE,true);
			FieldDefs.add("ModifiedBy",SWBaseConstants.VARCHAR,SWBaseConstants.FT_DATABASE,true,40);
			// Unlike the other non-key columns, idxHistory is declared with FT_DBIFEXISTS rather
			// than FT_DATABASE.
			FieldDefs.add("idxHistory",SWBaseConstants.INTEGER,SWBaseConstants.FT_DBIFEXISTS,false);
					 
		}
		private void InitBlock()
		{
			
			
		}
	
    		
		/// <summary>
		/// Read all data of this collection
		/// </summary>
		public bool readAllData(SJDBProperty dbp)
		{
			bool bResult = true;
			// Stops at the first element whose readAllData returns false, so later elements stay
			// unread; an empty collection returns true.
			for (int i = 0; i < this.Count; i++)
			{
				bResult = bResult && ((WASRequest)this[i]).readAllData(dbp);
				if(!bResult)
				{
					log.Error("WASRequests.readAllData failed.");				
					bResult = false;
					break;
				}
			}
			return bResult;
		}
	
		/// <summary>
		/// deactivates histories for the WASRequests in this collection
		/// </summary>
		/// <returns> 0 or errorcode</returns>
		public int deactivateHistories(SJDBProperty dbp, ToAcknowledge ack)
		{
			int iResult = 0;
			// Zero means "not found yet" for the check further down, so ack ends up holding the id
			// of the first active history met, in request order and then in read order. For
			// example, request A with active rows 17 and 18 gives 17. If no row is active, the id
			// stays 0.
			ack.getFieldByName("idxHistory").AsInteger = 0;
			for (int i = 0; i < this.Count; i++)
			{
				// A request whose histories cannot be read is skipped without changing the result
				// code.
				Histories hists = new Histories();
				if(hists.readCollFromDB(dbp, "select * from tblHistory where idxWASRequest = " 
					+ ((WASRequest)this[i]).getFieldByName("idWASRequest").AsInteger))
				{
					foreach(History hist in hists)
						if(hist.getFieldByName("Active").AsInteger == DraleLiaConstants.HIST_ACTIVE_YES)
						{
							if (ack.getFieldByName("idxHistory").AsInteger == 0)
								ack.getFieldByName("idxHistory").AsInteger = hist.getFieldByName("idHistory").AsInteger;
							hist.getFieldByName("Active").AsInteger = DraleLiaConstants.HIST_ACTIVE_NO;
							// The whole collection is stored after each row is changed. A failed
							// store sets lpwStoreError and leaves only the loop over this
							// request's histories; later requests are still processed, and a later
							// success does not clear the code.
							if (!hists.storeCollInDB(dbp))
							{
								iResult = DraleLiaConstants.lpwStoreError;
								break;
							}
						}
				}
			}
			return iResult;
		}
		/// <summary>
		/// Check all items in this list and store numbers for those which match the information given
		/// </summary>
		/// <returns>filters the arbitrary collection</returns>
		public bool filterForThisWASRequest(WASRequest act, ArrayList alCheckInstCodeTypes, 
			int iMinIdenticalInstcodes, bool notContained, bool ignoreLocalInstCodes)
		{
			bool bResult = true;
			// Walks from the end so that RemoveAt does not shift the indices still to be visited.
			for(int i = this.Count - 1; i >= 0 ; i--)
			{
				bool bMtch = ((WASRequest)this[i]).matches(act, alCheckInstCodeTypes, iMinIdenticalInstcodes, ignoreLocalInstCodes);
				// With notContained true only the matches stay; with false only the non-matches
				// stay. Always returns true.
				if(bMtch != notContained)
					this.RemoveAt(i);
			}
			return bResult;
		}
	}
}
