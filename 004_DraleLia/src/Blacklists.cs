using log4net;
using System.Reflection;
using de.renvonex.common.swbase;

namespace DraleLia
{
	public class Blacklists : SWBaseObjects
	{
		private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		public Blacklists() : base("DraleLia.Blacklist")
		{
            if (log.IsDebugEnabled) log.Debug("Blacklists is instantiated");
			// Each entry pairs a Projectname with a Condition string, both declared with 255
			// characters.
			FieldDefs.Tablename = "tblBlacklist";
	
			//defaultvalues for the handled atrribute itypes
			FieldDefs.add("idBlacklist"     ,dataTypes.dtInteger,   fieldub.UB4, false);    

			FieldDefs.add("Projectname"     ,dataTypes.dtString,    fieldub.UB1, true, 255);	
			FieldDefs.add("Condition"       ,dataTypes.dtString,    fieldub.UB1, true, 255);	
			FieldDefs.add("Created"			,dataTypes.dtDateTime,  fieldub.UB1, true ); 
			FieldDefs.add("CreatedBy"		,dataTypes.dtString,    fieldub.UB1, true, 40 ); 
			FieldDefs.add("Modified"		,dataTypes.dtDateTime,  fieldub.UB1, true ); 
			FieldDefs.add("ModifiedBy"		,dataTypes.dtString,    fieldub.UB1, true, 40 ); 
		}
	}
}
