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
			// Each key sent is stored here with its key type. Sentkey is declared with 255
			// characters, so this is the longest key text the column holds.
			FieldDefs.Tablename = "tblAnswer";
	
			//defaultvalues for the handled atrribute itypes
			FieldDefs.add("idAnswer"        ,dataTypes.dtInteger,   fieldub.UB4, false);    
			FieldDefs.add("idxWASRequest"   ,dataTypes.dtInteger,   fieldub.UB1, false ); 
			FieldDefs.add("Sentkey"			,dataTypes.dtString,    fieldub.UB1, true, 255 ); 
			FieldDefs.add("Keytype"			,dataTypes.dtInteger,   fieldub.UB1, true ); 
			FieldDefs.add("IsAcknowledged"	,dataTypes.dtBit,       fieldub.UB1, true ); 

			FieldDefs.add("Created"			,dataTypes.dtDateTime,  fieldub.UB1, true ); 
			FieldDefs.add("CreatedBy"       ,dataTypes.dtString,    fieldub.UB1, true, 40 ); 
			FieldDefs.add("Modified"		,dataTypes.dtDateTime,  fieldub.UB1, true ); 
			FieldDefs.add("ModifiedBy"      ,dataTypes.dtString,    fieldub.UB1, true, 40 ); 
		}
	}
}
