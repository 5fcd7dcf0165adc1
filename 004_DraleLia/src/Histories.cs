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
			// These field names must match those used with getFieldByName elsewhere, such as
			// idxWASActivation, Try, Result and NextCheckLicence.
			FieldDefs.Tablename = "tblHistory";
			FieldDefs.add("idHistory", SWBaseConstants.INTEGER, 4, false);
			FieldDefs.add("idxWASRequest", SWBaseConstants.INTEGER, 1, true);
			FieldDefs.add("idxWASActivation", SWBaseConstants.INTEGER, 1, true);
			FieldDefs.add("Active", SWBaseConstants.INTEGER, 1, true);
			FieldDefs.add("Try", SWBaseConstants.INTEGER, 1, true);
			FieldDefs.add("Result", SWBaseConstants.INTEGER, 1, true);
			FieldDefs.add("NextCheckLicence", 133, 1, true);
			FieldDefs.add("Created", SWBaseConstants.DATE, 1, true);
			FieldDefs.add("CreatedBy", SWBaseConstants.VARCHAR, 1, true, 40);
			FieldDefs.add("Modified", SWBaseConstants.DATE, 1, true);
			FieldDefs.add("ModifiedBy", SWBaseConstants.VARCHAR, 1, true, 40);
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
