/*
 * Answer derives from SWBaseObject, adding only a logger and an empty constructor.
 */
using log4net;
using System.Reflection;
using de.renvonex.common.swbase;

namespace DraleLia
{
	public class Answer : SWBaseObject
	{
		private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		public Answer()
		{
		}
	}
}
