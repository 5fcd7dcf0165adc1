/*
 * A list of ALGkey objects loaded from the ALG's XML output and turned into the key string sent
 * back as the answer. readFromXML clears the list, parses every ActKey element and adds only the
 * keys that read with 0. returnAndProtocollAnswerKeys then walks the list three times, collecting
 * campus keys, then demo keys, then standard keys into one string. It records each collected key
 * through the DataWorker. logAll dumps the list to the debug log.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Diagnostics;
using System.Xml;
using log4net;
using de.renvonex.common.swbase;

namespace DraleLia
{
	public class ALGkeys : ArrayList
	{
		private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		public int readFromXML(string filename)
		{
			int rc = 0;

			try
			{
				XmlDocument xmlDoc = new XmlDocument();
				if (xmlDoc != null)
				{
					// Clearing before Load means a failed load leaves the list empty rather than
					// holding keys from an earlier file.
					Clear();

					xmlDoc.Load(filename);
                    if (log.IsDebugEnabled) log.Debug("ALGkeys-file '"+filename+"' successfully opened...");

					XmlNodeList keyNodes = xmlDoc.GetElementsByTagName("ActKey");
					if (keyNodes.Count != 0)
					{
                        if (log.IsDebugEnabled) log.Debug("Reading " + Convert.ToString(keyNodes.Count) + " ActKeys...");
						for (int i = 0; i < keyNodes.Count; i++)
						{
							ALGkey key = new ALGkey();
							int nrc = key.readFromNodeList(keyNodes.Item(i));
							if (nrc != 0)
							{
								log.Warn("Reading of ALGkey failed with "+Convert.ToString(nrc));
								// A failing key is skipped and the loop goes on, so rc ends as the
								// code of the last failure.
								rc = nrc;
							}
							else
							{
								this.Add(key);
							}
						}
						if (rc == 0 && Count == 0) rc = DraleLiaConstants.lpwNoOutput;
					}
					else rc = DraleLiaConstants.lpwNoOutput;
				}
				else rc = DraleLiaConstants.lpwLoadOutputFailed;
			}
			catch (Exception e)
			{
				log.Error("Error in readFromXML", e);
				// A missing file or malformed XML thrown from Load lands here as
				// lpwLoadConfigFailed.
				rc = DraleLiaConstants.lpwLoadConfigFailed;
			}

			return rc;
		}


		//
		// KeyType:		0 = Default;	1 = Demo; 2 = Campus
		// returns the complete list of keys as the answer for WebApplicationServer
		// and protocolls the keys as sent
		public int returnAndProtocollAnswerKeys(SJDBProperty dbp, DataWorker dw, ref string keys)
		{
            if (log.IsDebugEnabled) log.Debug("Protocolling answer keys...");
			int rc = 0;
			keys = "";
			try
			{
				// Each call runs only while rc is 0, so the first failure skips the later types,
				// but keys keeps what was already appended.
				if (rc == 0) rc = getAndProtocollAllKeysOfType(
					(int)DataWorker.LP_KEYTYPES.DRALELIA_KEYTYPE_CAMPUS, dbp, dw, ref keys);
				if (rc == 0) rc = getAndProtocollAllKeysOfType(
					(int)DataWorker.LP_KEYTYPES.DRALELIA_KEYTYPE_DEMO, dbp, dw, ref keys);
				if (rc == 0) rc = getAndProtocollAllKeysOfType(
					(int)DataWorker.LP_KEYTYPES.DRALELIA_KEYTYPE_STANDARD, dbp, dw, ref keys);
			}
			catch (Exception e)
			{
				log.Error("Protocolling answer keys failed", e);
				rc = DraleLiaConstants.lpwUnknownError; // general error
			}
			return rc;
		}


		//
		// KeyType: 0 = Standard, 1 = Demo, 2 = Campus
		// returns all keys of given type in keys and protocolls them for tblAnswer
		public int getAndProtocollAllKeysOfType(int keytype, SJDBProperty dbp, DataWorker dw, ref string keys)
		{
			int rc = 0;
			try
			{
				foreach (ALGkey ackey in this)
				{
					if (ackey.KeyType == keytype)
					{
						if (! keys.Equals("")) keys += ";";
						// Entries join into one flat list, so two keys give "K1;M1;K2;M2".
						keys += ackey.TheKey + ";" + ackey.ModuleID; 

						//protocol this key in answer-table
						dw.addUnacknowledgedAnswerKey(ackey.TheKey, ackey.KeyType);
					}
				}
			}
			catch (Exception e)
			{
				log.Error("getAndProtocollAllKeysOfType() failed.", e);
				rc = DraleLiaConstants.lpwUnknownError;
			}
			return rc;
		}


		public void logAll()
		{
			log.Debug("ALGALGALG All "+Convert.ToString(Count)+" ALGkeys:");
			int i = 0;
			foreach (ALGkey key in this)
			{
				key.logMe(i++);
			}
		}

	} // ALGkeys
}
