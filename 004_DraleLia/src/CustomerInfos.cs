using log4net;
using System.Reflection;
using de.renvonex.common.swbase;

namespace DraleLia
{
	/// <summary>
	/// Stores additional customer data from registration
	/// </summary>
	public class CustomerInfos : SWBaseObjects
	{
		private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		public CustomerInfos() : base("DraleLia.CustomerInfo")
		{
            if (log.IsDebugEnabled) log.Debug("CustomerInfos is instantiated");
			// Text columns are declared with 250 characters, except EntryKey with 255 and
			// Projectname with 50. Input longer than these limits must be shortened before
			// storing. Newsletter1 to Newsletter4 are bit flags. The last four audit columns have
			// the same names and sizes as in the answer and blacklist tables.
			FieldDefs.Tablename = "tblCustomerInfo";
	
			//defaultvalues for the handled atrribute itypes
			FieldDefs.add("idCustomerInfo"	,dataTypes.dtInteger,   fieldub.UB4, true    ) ; // Primary Key - only required for addRow of this table
			FieldDefs.add("idxWASActivation"        ,dataTypes.dtInteger,    fieldub.UB1, true    ) ;
			FieldDefs.add("CompanyName"		,dataTypes.dtString,    fieldub.UB1, true,250) ; 
			FieldDefs.add("FirstName"		,dataTypes.dtString,    fieldub.UB1, true,250) ; 
			FieldDefs.add("LastName"		,dataTypes.dtString,    fieldub.UB1, true,250) ; 
			FieldDefs.add("Salutation"		,dataTypes.dtString,    fieldub.UB1, true,250) ; 
			FieldDefs.add("AcademicTitle"	,dataTypes.dtString,    fieldub.UB1, true,250) ; 
			FieldDefs.add("JobTitle"		,dataTypes.dtString,    fieldub.UB1, true,250) ; 
			FieldDefs.add("StreetAddress1"	,dataTypes.dtString,    fieldub.UB1, true,250) ; 
			FieldDefs.add("StreetAddress2"	,dataTypes.dtString,    fieldub.UB1, true,250) ; 
			FieldDefs.add("ZIP"				,dataTypes.dtString,    fieldub.UB1, true,250) ; 
			FieldDefs.add("City"			,dataTypes.dtString,    fieldub.UB1, true,250) ; 
			FieldDefs.add("State"			,dataTypes.dtString,    fieldub.UB1, true,250) ; 
			FieldDefs.add("Country"			,dataTypes.dtString,    fieldub.UB1, true,250) ; 
			FieldDefs.add("Phone1"			,dataTypes.dtString,    fieldub.UB1, true,250) ; 
			FieldDefs.add("Phone2"			,dataTypes.dtString,    fieldub.UB1, true,250) ; 
			FieldDefs.add("eMail"			,dataTypes.dtString,    fieldub.UB1, true,250) ; 
			FieldDefs.add("Language"		,dataTypes.dtString,    fieldub.UB1, true,250) ; 
			FieldDefs.add("WebAddress"		,dataTypes.dtString,    fieldub.UB1, true,250) ; 
			FieldDefs.add("Newsletter1"		,dataTypes.dtBit,       fieldub.UB1, true) ; 
			FieldDefs.add("Newsletter2"		,dataTypes.dtBit,       fieldub.UB1, true) ; 
			FieldDefs.add("Newsletter3"		,dataTypes.dtBit,       fieldub.UB1, true) ; 
			FieldDefs.add("Newsletter4"		,dataTypes.dtBit,       fieldub.UB1, true) ; 
			FieldDefs.add("Customer1"		,dataTypes.dtString,    fieldub.UB1, true,250) ; 
			FieldDefs.add("Customer2"		,dataTypes.dtString,    fieldub.UB1, true,250) ; 

			FieldDefs.add("EntryKey"		,dataTypes.dtString,    fieldub.UB1, true,255) ; 
			FieldDefs.add("Projectname"		,dataTypes.dtString,    fieldub.UB1, true,50 ); 
			FieldDefs.add("Created"			,dataTypes.dtDateTime,  fieldub.UB1, true ); 
			FieldDefs.add("CreatedBy"		,dataTypes.dtString,    fieldub.UB1, true,40 ); 
			FieldDefs.add("Modified"		,dataTypes.dtDateTime,  fieldub.UB1, true ); 
			FieldDefs.add("ModifiedBy"		,dataTypes.dtString,    fieldub.UB1, true,40 ); 
		}
	}
}
