/*
 * Maps tblHistory. Histories names its element type by the string "DraleLia.History" and declares
 * each column with a data type, a role and a flag that is false only for the key. History is the
 * per-row object. idHistory is the database-assigned key, which DataWorker.storeAll reads back
 * after storing. idxWASRequest and idxWASActivation link each row to a request and an activation.
 */
using log4net;
using System.Reflection;

using de.renvonex.common.swbase;

namespace DraleLia
{
	/// <summary>
	/// Collection for protocoll of Requests
	/// </summary>
	public class Histories : SWBaseObjects
	{
		private static readonly ILog log = 
			LogManager.GetLogger(MethodInfo.GetCurrentMethod().DeclaringType);

		/// <summary>
		/// Constructor
		/// </summary>
		public Histories() : base("DraleLia.History")
		{
			if (log.IsDebugEnabled)
				log.Debug("Histories is instantiated");
			FieldDefs.Tablename = "tblHistory";
			FieldDefs.add("idHistory", SWBaseConstants.INTEGER, SWBaseConstants.FT_DBKEYID, false);
			FieldDefs.add("idxWASRequest", SWBaseConstants.INTEGER, SWBaseConstants.FT_DATABASE, true);
			FieldDefs.add("idxWASActivation", SWBaseConstants.INTEGER, SWBaseConstants.FT_DATABASE, true);
			FieldDefs.add("Active", SWBaseConstants.INTEGER, SWBaseConstants.FT_DATABASE, true);
			FieldDefs.add("Try", SWBaseConstants.INTEGER, SWBaseConstants.FT_DATABASE, true);
			FieldDefs.add("Result", SWBaseConstants.INTEGER, SWBaseConstants.FT_DATABASE, true);
			FieldDefs.add("NextCheckLicence", SWBaseConstants.DATE, SWBaseConstants.FT_DATABASE, true);
			FieldDefs.add("Created", SWBaseConstants.DATE, SWBaseConstants.FT_DATABASE, true);
			FieldDefs.add("CreatedBy", SWBaseConstants.VARCHAR, SWBaseConstants.FT_DATABASE, true, 40);
			FieldDefs.add("Modified", SWBaseConstants.DATE, SWBaseConstants.FT_DATABASE, true);
			FieldDefs.add("ModifiedBy", SWBaseConstants.VARCHAR, SWBaseConstants.FT_DATABASE, true, 40);
		}
	}

	/// <summary>
	/// DO for history
	/// </summary>
	public class History : SWBaseObject
	{
		private static readonly ILog log = 
			LogManager.GetLogger(MethodInfo.GetCurrentMethod().DeclaringType);

		/// <summary>
		/// Constructor (Histories-DO)
		/// </summary>
		public History()
		{
		}
	}
}
