/*
 * Holds the acknowledgement rows of tblToAcknowledge and rolls them back as a group. The
 * constructor names the element class and declares the columns. doAllRollbacks then passes the
 * same dbp to each element's doRollback, which issues SQL chosen by that element's AckType.
 */
using System.Reflection;
using de.renvonex.common.swbase;
using log4net;


namespace DraleLia
{
	/// <summary>
	/// Summary description for ToAcknowledges.
	/// </summary>
	public class ToAcknowledges : SWBaseObjects
	{
		private static ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		
		public ToAcknowledges() : base("DraleLia.ToAcknowledge")
		
		{
			InitBlock();
			if(log.IsDebugEnabled) log.Debug("ToAcknowledges is instantiated");
   
			FieldDefs.Tablename = "tblToAcknowledge";

			// These names must match the ones ToAcknowledge reads through getFieldByName, such as
			// idxHistory, idxWASActivation and AckType.
			FieldDefs.add("idToAcknowledge",SWBaseConstants.INTEGER,SWBaseConstants.FT_DBKEYID,false);
			FieldDefs.add("idxWASRequest",SWBaseConstants.INTEGER,SWBaseConstants.FT_DATABASE,false);
			FieldDefs.add("idxWASActivation",SWBaseConstants.INTEGER,SWBaseConstants.FT_DATABASE,false);
			FieldDefs.add("idxHistory",SWBaseConstants.INTEGER,SWBaseConstants.FT_DATABASE,false);
			FieldDefs.add("AckType",SWBaseConstants.INTEGER,SWBaseConstants.FT_DATABASE,false);			
			FieldDefs.add("Ticket",SWBaseConstants.VARCHAR,SWBaseConstants.FT_DATABASE,true,255);
			FieldDefs.add("Created",SWBaseConstants.TIMESTAMP,SWBaseConstants.FT_DATABASE,true);
			FieldDefs.add("CreatedBy",SWBaseConstants.VARCHAR,SWBaseConstants.FT_DATABASE,true,40);
			FieldDefs.add("Modified",SWBaseConstants.TIMESTAMP,SWBaseConstants.FT_DATABASE,true);
			FieldDefs.add("ModifiedBy",SWBaseConstants.VARCHAR,SWBaseConstants.FT_DATABASE,true,40);
			 			
		}
		private void InitBlock()
		{
			
			
		}
	
    		
		/// <summary>
		/// Do all rollbacks
		/// </summary>
		public int doAllRollbacks(SJDBProperty dbp)
		{
			int iResult = 0;
			int result;
			// A failing entry does not stop the loop, so later entries are still rolled back and
			// earlier ones are not undone.
			foreach(ToAcknowledge ack in this)
			{
				result = ack.doRollback(dbp);
				// Keeps the first nonzero code; later failures are only logged.
				if (iResult == 0)
					iResult = result;
			}
			// An empty collection returns 0.
			return iResult;
		}
	}
}
