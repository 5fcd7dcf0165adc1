/*
 * Loads activation records from tblWASActivation and hands back tries for those marked for
 * rollback. The constructor declares the table and its columns. doRollbackByAcknowledge walks the
 * loaded entries and combines each removeTry result into one flag.
 */
using System.Reflection;
using de.renvonex.common.swbase;
using log4net;


namespace DraleLia
{
	/// <summary>
	/// Summary description for WASActivations.
	/// </summary>
	public class WASActivations : SWBaseObjects
	{
		private static ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		
		/// <summary>
		/// Maps WASActivation objects to tblWASActivation with the fields below.
		/// </summary>
		public WASActivations() : base("DraleLia.WASActivation")
		
		{
			InitBlock();
			if(log.IsDebugEnabled) log.Debug("WASActivations is instantiated");
   
			FieldDefs.Tablename = "tblWASActivation";

			FieldDefs.add("idWASActivation",SWBaseConstants.INTEGER,SWBaseConstants.FT_DBKEYID,false);
			FieldDefs.add("Projectname",SWBaseConstants.VARCHAR,SWBaseConstants.FT_DATABASE,true,50);
			FieldDefs.add("ModuleID",SWBaseConstants.VARCHAR,SWBaseConstants.FT_DATABASE,true,50);
			FieldDefs.add("Keytype",SWBaseConstants.INTEGER,SWBaseConstants.FT_DATABASE,true);
			FieldDefs.add("Entrykey",SWBaseConstants.VARCHAR,SWBaseConstants.FT_DATABASE,true,255);
			FieldDefs.add("IsLocked",SWBaseConstants.BOOLEAN,SWBaseConstants.FT_DATABASE,true);
			// ToAcknowledge.doRollback also changes Tries through direct SQL: it raises it by one
			// for ACK_THINKLIC and lowers it by one, but not below zero, for ACK_ROLLBACK.
			FieldDefs.add("Tries",SWBaseConstants.INTEGER,SWBaseConstants.FT_DATABASE,true);
			FieldDefs.add("MaxTries",SWBaseConstants.INTEGER,SWBaseConstants.FT_DATABASE,true);
			FieldDefs.add("CheckLicenceDays",SWBaseConstants.INTEGER,SWBaseConstants.FT_DATABASE,true);
			FieldDefs.add("Created",SWBaseConstants.TIMESTAMP,SWBaseConstants.FT_DATABASE,true);
			FieldDefs.add("CreatedBy",SWBaseConstants.VARCHAR,SWBaseConstants.FT_DATABASE,true,40);
			FieldDefs.add("Modified",SWBaseConstants.TIMESTAMP,SWBaseConstants.FT_DATABASE,true);
			FieldDefs.add("ModifiedBy",SWBaseConstants.VARCHAR,SWBaseConstants.FT_DATABASE,true,40);
			 			
		}
		private void InitBlock()
		{
			
			
		}
	
		/// <summary>
		/// Removes a try only for activations whose AckType is ACK_ROLLBACK.
		/// </summary>
		public bool doRollbackByAcknowledge(SJDBProperty dbp)
		{
			bool bResult = true;
			foreach (WASActivation activation in this)
				if (activation.getFieldByName("AckType").AsInteger == AckType.ACK_ROLLBACK)
					bResult = bResult && activation.removeTry(dbp);
			// With no entries, or none that match, the result stays true.
			return bResult;

		}
	}
}
