/*
 * Answers describes the tblAnswer table for its base collection. It names DraleLia.Answer as the
 * element type and declares each field with a type from SWBaseConstants, a field kind and a flag.
 */
using log4net;
using System.Reflection;
using de.renvonex.common.swbase;

namespace DraleLia
{
	public class Answers : SWBaseObjects
	{
		private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		public Answers() : base("DraleLia.Answer")
		{
            if (log.IsDebugEnabled) log.Debug("Answers is instantiated");
			FieldDefs.Tablename = "tblAnswer";
	
			//defaultvalues for the handled atrribute itypes
			FieldDefs.add("idAnswer"        ,SWBaseConstants.INTEGER,   SWBaseConstants.FT_DBKEYID, false);    
			// idxWASRequest is declared as an FT_DATABASE field like the rest; only idAnswer uses
			// FT_DBKEYID.
			FieldDefs.add("idxWASRequest"   ,SWBaseConstants.INTEGER,   SWBaseConstants.FT_DATABASE, false ); 
			// Sentkey is the only field given a length of 255; CreatedBy and ModifiedBy take 40.
			FieldDefs.add("Sentkey"			,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true, 255 ); 
			FieldDefs.add("Keytype"			,SWBaseConstants.INTEGER,   SWBaseConstants.FT_DATABASE, true ); 
			FieldDefs.add("IsAcknowledged"	,SWBaseConstants.BOOLEAN,       SWBaseConstants.FT_DATABASE, true ); 

			FieldDefs.add("Created"			,SWBaseConstants.TIMESTAMP,  SWBaseConstants.FT_DATABASE, true ); 
			FieldDefs.add("CreatedBy"       ,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true, 40 ); 
			FieldDefs.add("Modified"		,SWBaseConstants.TIMESTAMP,  SWBaseConstants.FT_DATABASE, true ); 
			FieldDefs.add("ModifiedBy"      ,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true, 40 ); 
		}
	}
}
