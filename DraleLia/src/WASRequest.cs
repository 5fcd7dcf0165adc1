using System;
using System.Reflection;
using de.renvonex.common.swbase;
using log4net;

using System.Collections;


namespace DraleLia
{
	/// <summary>
	/// Summary description for WASRequest.
	/// </summary>
	public class WASRequest: SWBaseObject
	{   
		private static ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		Instcodes instcodes = null;
		public WASRequest()
		{
			InitBlock();
			instcodes= new Instcodes();
		}
		private void InitBlock()
		{
		}
		// Insert all instcodes
		public bool insertInstcodes(string codes)
		{
			bool bResult = true;
			string[] codearray = codes.Split(';');
			
			for(int i = 0; i < codearray.Length; i++)
			{
				Instcode ic = new Instcode();
				ic.initObject(instcodes);
				instcodes.Add(ic);
				// The request id copied here may not be final; storeAllData sets it again through
				// integrateToFamily.
				ic.getFieldByName("idxWASRequest").AsInteger = getFieldByName("idWASRequest").AsInteger;
				ic.getFieldByName("Code").AsInteger = i+1;
				ic.getFieldByName("Instcode").AsString = codearray[i];
			}
			return bResult;
		}
		/// <summary>
		/// Reads all sub-objects for this object
		/// </summary>
		public bool readAllData(SJDBProperty dbp)
		{
			bool bResult = true;
			log.Debug("called WASRequest.readAllData()...");
			
			if(bResult)	bResult = readInstcodes(dbp);
		
			log.Debug("WASRequest.readAllData leaving with " + bResult);
			return bResult;
        		
		}
		/// <summary>
		/// Read the Instcodes for this instance
		/// </summary>
		public bool readInstcodes(SJDBProperty dbp)
		{
			bool bResult = false;
			log.Debug("called WASRequest.readInstcodes()...");
			try
			{
				// Replaces the install codes held in memory, including ones not yet stored.
				instcodes = new Instcodes();
				if(instcodes.readCollFromDB(dbp,"select * from tblInstcode where idxWASRequest = " + this.IDString))
				{ 
					log.Debug("   successful");
					bResult = true;
				}
				else 
					log.Error("   failed!");

			}
			catch (Exception e)
			{
				log.Error("WASRequest.readInstcodes() failed.",e);
			}			
			return bResult;
			
		}
		/// <summary>
		/// Stores all sub-objects for this object
		/// </summary>
		public bool storeAllData(SJDBProperty dbp)
		{
			log.Debug("called WASRequest.storeAllData()...");
			bool bResult = true;

			// Set parent-id's correctly for children if they exist
			instcodes.integrateToFamily("idxWASRequest",IDString);

			if(!instcodes.storeCollInDB(dbp))
			{
				log.Error("WASRequest.storeAllData: Saving of Instcodes failed.");				
				bResult = false;
			}
			
			return bResult;
		}
		/// <summary>
		/// Get instcode from code
		/// </summary>
		public string getInstcode(int code)
		{
			string sResult = "";
			sResult = instcodes.getCode(code);
			return sResult;
		}
		/// <summary>
		/// Check if thisRequest matches ActivationRequest so it should be possible
		/// to set a Ticket for this Entry
		/// </summary>
		public bool matches(WASRequest act, ArrayList alCheckInstCodeTypes, 
			int iMinIdenticalInstcodes, bool ignoreLocalInstCodes)
		{
			// Whether two requests match is decided by the install code comparison alone.
			bool bResult = 
				instcodes.checkSameInstcodes(act,alCheckInstCodeTypes, iMinIdenticalInstcodes, ignoreLocalInstCodes);
			return bResult;
		}
	}
}
