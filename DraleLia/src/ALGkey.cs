/*
 * Holds one activation key read from an ActKey XML element: its module ID, module name, key text
 * and key type. readFromNodeList overwrites all four from child elements of the same names. A
 * missing text element becomes an empty string, and a missing or non-numeric KeyType becomes
 * KEYTYPE_STANDARD. It then returns the result of checkData, which is 0. logMe writes the fields
 * to the debug log.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using System.Xml;
using log4net;
using de.renvonex.common.swbase;

namespace DraleLia
{
	public class ALGkey
	{
		private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
		private string sModuleID = "";
		private string sModulename = "";
		private string sTheKey = "";
		private int iKeyType = 0;

		public string Modulename
		{
			set { sModulename = value; }
			get { return sModulename; }
		}

		public string ModuleID
		{
			set { sModuleID = value; }
			get { return sModuleID; }
		}

		public string TheKey
		{
			set { sTheKey = value; }
			get { return sTheKey; }
		}

		public int KeyType
		{
			set { iKeyType = value; }
			get { return iKeyType; }
		}

		public ALGkey()
		{
		}


		/// <summary>
		/// Returns 0, or lpwLoadConfigFailed when an exception escapes, for instance a
		/// NullReferenceException when item is null.
		/// </summary>
		public int readFromNodeList(XmlNode item)
		{
			int rc = 0;

			try
			{
				XmlNode mi = item.SelectSingleNode("ModuleID");
				if (mi != null) ModuleID = mi.InnerText;
				else ModuleID = "";

				mi = item.SelectSingleNode("Modulename");
				if (mi != null) Modulename = mi.InnerText;
				else Modulename = "";

				mi = item.SelectSingleNode("TheKey");
				if (mi != null) TheKey = mi.InnerText;
				else TheKey = "";

				mi = item.SelectSingleNode("KeyType");
				if (mi != null)
				{
					try
					{
						// Convert.ToInt16 rejects text outside -32768..32767. "70000" throws
						// OverflowException, and "abc" or an empty string throws FormatException;
						// each of these ends in the standard type.
						KeyType = Convert.ToInt16(mi.InnerText);
					}
					catch
					{
						KeyType = DraleLiaConstants.KEYTYPE_STANDARD;
						log.Error("KeyType is no number. Setting to KEYTYPE_STANDARD...");
					}
				}
				else KeyType = DraleLiaConstants.KEYTYPE_STANDARD;

				if (rc == 0)
				{
					rc = checkData();
				}
			}
			catch (Exception e)
			{
				log.Error("readFromNodeList in config failed", e);
				rc = DraleLiaConstants.lpwLoadConfigFailed;
			}

			return rc;
		}


		/// <summary>
		/// Check for data that is inconsistent, missing or the like
		/// </summary>
		/// <returns></returns>
		private int checkData()
		{
			int rc = 0;
			return rc;
		}


		public void logMe(int idx)
		{
			log.Debug("algalgalgalg  content of ALGkey "+Convert.ToString(idx)+":");
			log.Debug("  ModuleID     = "+ModuleID);
			log.Debug("  Modulename   = "+Modulename);
			// The key text itself is never logged; a non-empty key shows as ***.
			log.Debug("  TheKey       = "+(string.IsNullOrEmpty(TheKey) ? "" : "***"));
			log.Debug("  KeyType      = "+Convert.ToString(KeyType));
		}

	} // ALGkey
}
