/*
 * Declares the column layout of tblCustomerInfo, the extra customer data kept from a registration,
 * for the SWBaseObjects base class. The constructor sets the table name and then registers every
 * column in order with its data type, field kind and, for text columns, a length. The class adds
 * no other members.
 */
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
		/// <summary>
		/// Static, so one logger serves every instance; it is used only to report construction.
		/// </summary>
		private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		/// <summary>
		/// The base receives "DraleLia.CustomerInfo", the same namespace plus singular name pattern
		/// the answer and blacklist collections pass.
		/// </summary>
		public CustomerInfos() : base("DraleLia.CustomerInfo")
		{
            // The IsDebugEnabled check skips building the message when debug logging is off.
            if (log.IsDebugEnabled) log.Debug("CustomerInfos is instantiated");
			// Text columns are declared with 250 characters, except EntryKey with 255 and
			// Projectname with 50. Input longer than these limits must be shortened before
			// storing. Newsletter1 to Newsletter4 are bit flags. The last four audit columns have
			// the same names and sizes as in the answer and blacklist tables.
			FieldDefs.Tablename = "tblCustomerInfo";
	
			//defaultvalues for the handled atrribute itypes
			FieldDefs.add("idCustomerInfo"	,SWBaseConstants.INTEGER,   SWBaseConstants.FT_DBKEYID, true    ) ; // Primary Key - only required for addRow of this table
			// Unlike idAnswer and idBlacklist, idCustomerInfo above passes true as its fourth
			// argument. idxWASActivation is a plain integer column, like idxWASRequest in the
			// answer table.
			FieldDefs.add("idxWASActivation"        ,SWBaseConstants.INTEGER,    SWBaseConstants.FT_DATABASE, true    ) ;
			FieldDefs.add("CompanyName"		,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,250) ; 
			FieldDefs.add("FirstName"		,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,250) ; 
			FieldDefs.add("LastName"		,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,250) ; 
			FieldDefs.add("Salutation"		,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,250) ; 
			FieldDefs.add("AcademicTitle"	,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,250) ; 
			FieldDefs.add("JobTitle"		,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,250) ; 
			FieldDefs.add("StreetAddress1"	,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,250) ; 
			FieldDefs.add("StreetAddress2"	,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,250) ; 
			// ZIP and the phone numbers are text columns, not integers, so leading zeros and
			// formatting characters are kept.
			FieldDefs.add("ZIP"				,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,250) ; 
			FieldDefs.add("City"			,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,250) ; 
			FieldDefs.add("State"			,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,250) ; 
			FieldDefs.add("Country"			,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,250) ; 
			FieldDefs.add("Phone1"			,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,250) ; 
			FieldDefs.add("Phone2"			,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,250) ; 
			FieldDefs.add("eMail"			,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,250) ; 
			FieldDefs.add("Language"		,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,250) ; 
			FieldDefs.add("WebAddress"		,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,250) ; 
			FieldDefs.add("Newsletter1"		,SWBaseConstants.BOOLEAN,       SWBaseConstants.FT_DATABASE, true) ; 
			FieldDefs.add("Newsletter2"		,SWBaseConstants.BOOLEAN,       SWBaseConstants.FT_DATABASE, true) ; 
			FieldDefs.add("Newsletter3"		,SWBaseConstants.BOOLEAN,       SWBaseConstants.FT_DATABASE, true) ; 
			FieldDefs.add("Newsletter4"		,SWBaseConstants.BOOLEAN,       SWBaseConstants.FT_DATABASE, true) ; 
			FieldDefs.add("Customer1"		,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,250) ; 
			FieldDefs.add("Customer2"		,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,250) ; 

			FieldDefs.add("EntryKey"		,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,255) ; 
			// Projectname is far shorter here than in tblBlacklist, where it takes 255 characters,
			// so a project name that fits the blacklist can still be too long for this table.
			FieldDefs.add("Projectname"		,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,50 ); 
			// The audit columns close the list, as in the other table definitions.
			FieldDefs.add("Created"			,SWBaseConstants.TIMESTAMP,  SWBaseConstants.FT_DATABASE, true ); 
			FieldDefs.add("CreatedBy"		,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,40 ); 
			FieldDefs.add("Modified"		,SWBaseConstants.TIMESTAMP,  SWBaseConstants.FT_DATABASE, true ); 
			FieldDefs.add("ModifiedBy"		,SWBaseConstants.VARCHAR,    SWBaseConstants.FT_DATABASE, true,40 ); 
		}
	}
}
