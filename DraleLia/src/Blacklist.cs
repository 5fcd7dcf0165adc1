using log4net;
using System.Reflection;
using de.renvonex.common.swbase;

namespace DraleLia
{
	/// <summary>
	/// Row object for tblBlacklist. Its columns are defined in Blacklists.
	/// </summary>
	public class Blacklist : SWBaseObject
	{
		private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		public Blacklist()
		{
		}

        //
        // check if the value of a particular request - field is registered in the backlist-table
        public bool isARequestValueOnBlacklist(LPRequest req, string ip)
        {
            bool rc = false;

            return rc;
        }
	}
}
