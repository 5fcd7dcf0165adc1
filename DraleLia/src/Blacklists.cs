/*
 * Declares the layout of tblBlacklist for the SWBaseObjects base: the constructor sets the table
 * name and registers each column with its data type, field kind and, for text, a length.
 */
using log4net;
using System.Reflection;
using de.renvonex.common.swbase;

namespace DraleLia
{
	public class Blacklists : SWBaseObjects
	{
		/// <summary>
		/// Static, so one logger serves every instance; it only reports construction when debug
		/// output is on.
		/// </summary>
		private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		public Blacklists() : base("DraleLia.Blacklist")
		{
            if (log.IsDebugEnabled) log.Debug("Blacklists is instantiated");
			// Each entry pairs a Projectname with a Condition string, both declared with 255
			// characters.
			FieldDefs.Tablename = "tblBlacklist";
	
			//defaultvalues for the handled atrribute itypes
			FieldDefs.add("idBlacklist"     ,SWBaseConstants.INTEGER,   SWBaseConstants.FT_DBKEYID, false);    

			FieldDefs.add("Projectname"     ,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true, 255);	
			FieldDefs.add("Condition"       ,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true, 255);	
			// The text audit columns hold at most 40 characters.
			FieldDefs.add("Created"			,SWBaseConstants.TIMESTAMP,  SWBaseConstants.FT_DATABASE, true ); 
			FieldDefs.add("CreatedBy"		,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true, 40 ); 
			FieldDefs.add("Modified"		,SWBaseConstants.TIMESTAMP,  SWBaseConstants.FT_DATABASE, true ); 
			FieldDefs.add("ModifiedBy"		,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true, 40 ); 
		}
	}
}
