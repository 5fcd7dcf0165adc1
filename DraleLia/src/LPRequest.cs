/*
 * Holds the fields of one licence request and the logic the service runs on it. InstCodes is a
 * semicolon-separated list indexed by copy-protection type: getInstcodeNo picks one entry, and
 * getValidInstcode tries a list of types in order until one is non-empty. checkRequest stops at
 * the first failing check and reports its error code and message. protocolRequest copies every
 * field into a new WASRequest row, adds it to the passed collection, and stores that collection
 * and then the row's own data.
 */
using System;
using System.Collections;

namespace DraleLia
{
	/// <summary>
	/// Describes a request in LP-Word.
	/// </summary>
	public class LPRequest
	{
		/// <summary>
		/// All fields keep their initializers: strings start empty, LicFileVersion and RunNo start
		/// at -1, and LicFileDate is default(DateTime).
		/// </summary>
		public LPRequest()
		{
		}

		public string LPVersion
		{
			get
			{
				return sLPVersion;
			}
			set
			{
				sLPVersion = value;
			}
		}

		public string LicFileID
		{
			get
			{
				return sLicFileID;
			}
			set
			{
				sLicFileID = value;
			}
		}

		public int LicFileVersion
		{
			get
			{
				return iLicFileVersion;
			}
			set
			{
				iLicFileVersion = value;
			}
		}

		public int Requesttype
		{
			get
			{
				return iRequesttype;
			}
			set
			{
				iRequesttype = value;
			}
		}
		public int RunNo
		{
			get
			{
				return iRunNo;
			}
			set
			{
				iRunNo = value;
			}
		}
		public string Customername
		{
			get
			{
				return sCustomername;
			}
			set
			{
				sCustomername = value;
			}
		}
		public string EMailAdr
		{
			get
			{
				return sEMailAdr;
			}
			set
			{
				sEMailAdr = value;
			}
		}

		public string EntryKey
		{
			get
			{
				return sEntryKey;
			}
			set
			{
				sEntryKey=value;
			}
		}

		/// <summary>
		/// Entry n-1 of this semicolon-separated string is the code for type n; protocolRequest
		/// also hands the whole string to insertInstcodes.
		/// </summary>
		public string InstCodes
		{
			get
			{
				return sInstCodes;
			}
			set
			{
				sInstCodes=value;
			}
		}

		public string Modulename
		{
			get
			{
				return sModulename;
			}
			set
			{
				sModulename = value;
			}
		}

		/// <summary>
		/// protocolRequest stores the first DELIM_WS-delimited part as OEMname and the second as
		/// Hostname.
		/// </summary>
		public string OEMName
		{
			get
			{
				return sOEMName;
			}
			set
			{
				sOEMName = value;
			}
		}

		public string Projectname
		{
			get
			{
				return sProjectname;
			}
			set
			{
				sProjectname = value;
			}
		}

		public string Ticket
		{
			get
			{
				return sTicket;
			}
			set
			{
				sTicket = value;
			}
		}

		public DateTime LicFileDate
		{
			get
			{
				return dtLicFileDate;
			}
			set
			{
				dtLicFileDate = value;
			}
		}

		/// <returns>The valid instcode (usedCP found)</returns>
		/// <param name="alInstcodetypes">The list of valid CPTypeIDs</param>
		/// <param name="usedCopyProtection">The found CPTypeID</param>
		public string getValidInstcode(ArrayList alInstcodetypes,
			ref int usedCopyProtection)
		{
			// If the list is empty or no entry matches, the caller gets "" and -1.
			string sRetval = "";
			usedCopyProtection = -1;

			for(int i=0;i<alInstcodetypes.Count;i++)
			{
				// Each element must be a boxed int, or the cast throws InvalidCastException.
				int iCPTypeIDs=(int)alInstcodetypes[i];
				// Trimming makes a blank entry count as missing. For example, with list [2,1] and
				// InstCodes "A; ;B", type 2 yields "" and is skipped, while type 1 yields "A", so
				// usedCopyProtection becomes 1.
				sRetval = getInstcodeNo(iCPTypeIDs).Trim();
				// The first non-empty hit wins, so the list order sets the priority.
				if(!sRetval.Equals(""))
				{
					usedCopyProtection=iCPTypeIDs;
					break;
				}
			}

			return sRetval;
		}

		/// <summary>
		/// Gets CP of Instcode with cptype
		/// </summary>
		public string getInstcodeNo(int type)
		{
			string sRetval = "";

			// An empty InstCodes splits into one empty entry, and a null InstCodes makes Split
			// throw.
			string[] codes=InstCodes.Split(new char[] {';'});

			// Type is 1-based. With "A;B;C", type 3 reads codes[2] = "C", while type 0 or 4 falls
			// outside and returns "".
			if(type-1<codes.Length
				&& type-1>=0)
				sRetval=codes[type-1];

			log.Debug("getInstcodeNo(" + type +") returns '" + sRetval + "'.");
			return sRetval;
		}

		#region Data-Members
		int iRequesttype=0;
		string sLicFileID="";
		int iLicFileVersion=-1;
		string sLPVersion="";
		
		string sEMailAdr="";
		string sCustomername="";
		string sEntryKey="";
		string sOEMName="";
		string sInstCodes="";
		int iRunNo=-1;

		string sProjectname="";
		string sModulename="";
		string sTicket="";

		DateTime dtLicFileDate;

		private static log4net.ILog log = log4net.LogManager.GetLogger(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType);
		#endregion


		#region Check-Methoden
		/// <summary>
		/// Checks if all mandatory fields are set and correct.
		/// </summary>
		/// <param name="msg">used only if error</param>
		/// <returns>return 0 if ok else error</returns>
		public int checkRequest(
			ref string msg,
			WebProjects webprojs)
		{
			// 0 means success. Each later check runs only while iRetval is still 0, so the first
			// failure's code and msg are what the caller gets.
			int iRetval=0;

			log.Debug("called checkRequest...");

			if(iRetval==0)
			{
				// C.2: Projectname empty?
				if(Projectname.Equals(""))
				{
					log.Info("Projectname is empty");
					iRetval=3006;
					msg = "Projectname has to be set";
				}
			}

			// get webproj
			WebProject webproj=null;
			if(iRetval==0)
			{
				// A null lookup result gives 3011 and also skips the ticket check, which reads
				// webproj.
				webproj = webprojs.findProject(Projectname);
				if(webproj==null)
				{
					log.Warn("Projectname '" + Projectname
						+ "' could not be found in config");
					iRetval=3011;
					msg = "Project '" + Projectname
						+ "' could not be found";
				}
			}


			// C.3: Ticket
			if(iRetval==0)
			{
				// The key is built by joining three parts, and the allowed age comes from the
				// project's TicketValidMinutes.
				if(!de.renvonex.common.swbase.SWUtil.isTicketValid(
						this.Ticket,
						WSWorker.sTicketKey1 + DraleLiaConstants.sTicketKey2 + WSWorker.sTicketKey3,
						webproj.TicketValidMinutes))
				{
					log.Warn("Ticket in WASRequest is invalid");
					iRetval=3014;
					// The message stays generic, while the log records the actual cause.
					msg = "Access denied";
				}
			}

			return iRetval;
		}
		#endregion
		#region Protokoll-Methoden
		/// <summary>
		/// If everything works fine, then return of WASrequest-object
		/// is not null. 
		/// </summary>
		public WASRequest protocolRequest(
			de.renvonex.common.swbase.SJDBProperty dbp,
			string ip,
			WASRequests reqs)
		{
			WASRequest retval = null;

			log.Debug("called protocolRequest()...");

			try
			{
				WASRequest wr = new WASRequest();
				// The row is added to reqs before it is filled, so storeCollInDB below includes
				// it.
				wr.initObject(reqs);
				reqs.Add(wr);

				wr.getFieldByName("Projectname").AsString=this.Projectname;
				wr.getFieldByName("LicenceID").AsString=this.LicFileID;
				wr.getFieldByName("eMail").AsString=this.EMailAdr;
				wr.getFieldByName("TheKey").AsString=this.EntryKey;
				wr.getFieldByName("FileVersion").AsInteger=this.LicFileVersion;
				wr.getFieldByName("FileDate").AsDate=this.LicFileDate;
				wr.getFieldByName("LPVersion").AsString=this.LPVersion;
				wr.getFieldByName("Customername").AsString=this.Customername;
				wr.getFieldByName("OEMname").AsString=de.renvonex.common.swbase.SWUtil.getNthSubstrDelimitedBy(
					OEMName, DraleLiaConstants.DELIM_WS, 1);
				wr.getFieldByName("Hostname").AsString=de.renvonex.common.swbase.SWUtil.getNthSubstrDelimitedBy(
					OEMName, DraleLiaConstants.DELIM_WS, 2);

				wr.getFieldByName("RunNo").AsInteger=this.RunNo;
				wr.getFieldByName("ModuleID").AsString=this.Modulename;
				wr.getFieldByName("IPAddress").AsString=ip;
				// The request time uses the server's local clock, not the client's.
				wr.getFieldByName("RequestTime").AsDate=DateTime.Now;
				wr.getFieldByName("Requesttype").AsInteger=this.Requesttype;
				// Result is set to lpwDatabaseError here, and this method never changes it.
				wr.getFieldByName("Result").AsInteger=DraleLiaConstants.lpwDatabaseError;
				wr.insertInstcodes(InstCodes);

				// The collection is stored first, then the row's extra data. If either step fails,
				// null is returned, but wr stays in reqs.
				if(!reqs.storeCollInDB(dbp))
				{
					log.Warn("WASRequest could not be stored.");
					retval=null;
				}
				else
				{
					if(!wr.storeAllData(dbp))
					{
						log.Warn("WASRequest data could not be stored.");
						retval=null;
					}
					else
					{ 
						retval=wr;
					}
				}
			}
			catch(Exception ex)
			{
				log.Error("protocolRequest failed",ex);
				retval=null;
			}

			return retval;
		}
		#endregion

	}
}
