/*
 * Maps tblInstcode rows, each holding one code type and value for a request. It compares the codes
 * stored for earlier requests with the current request's codes to decide whether the same client
 * has returned. isThisAReActivation reads every code linked through active histories to one
 * activation, sorted by request and then code. It splits them into one Instcodes group per request
 * and passes each group to checkSameInstcodes, stopping at the first match. checkSameInstcodes
 * either requires every listed code type to match or counts matches against a minimum, with
 * isLocal able to drop machine-local codes from the comparison.
 */
using System;
using log4net;
using System.Reflection;
using System.Collections;

using de.renvonex.common.swbase;


namespace DraleLia
{
	/// <summary>
	/// DO for collected instcodes
	/// </summary>
	public class Instcode : SWBaseObject
	{
		private static readonly ILog log = 
			LogManager.GetLogger(MethodInfo.GetCurrentMethod().DeclaringType);

		/// <summary>
		/// Constructor (Instcode-DO)
		/// </summary>
		public Instcode() 
		{
		}

		/// <summary>
		/// A linear search; the list entries must be boxed ints, since the (int) cast throws for
		/// any other type.
		/// </summary>
		public bool isCodeInArrayList(ArrayList alCheckInstCodeTypes)
		{
			bool	bRet = false;
			for (int i = 0; i < alCheckInstCodeTypes.Count; i++)
			{
				if (this.getFieldByName("Code").AsInteger == (int) alCheckInstCodeTypes[i])
				{
					bRet = true;
					break;
				}
			}
			return bRet;
		}

		/// <summary>
		/// Only IC_004 and code types not listed here count as local; unknown types also log a
		/// warning.
		/// </summary>
		public bool isLocal()
		{
			bool	bRet = true;
											
			switch (this.getFieldByName("Code").AsInteger)
			{
				case (int) E_InstanceCode.IC_001_LOOP_BACK:
					bRet = false;
					break;
				case (int) E_InstanceCode.IC_002_MAC_ADDRESS:
					bRet = false;
					break;
				case (int) E_InstanceCode.IC_003_PRIMARY_HARRDISK_ID:
					bRet = false;
					break;
				case (int) E_InstanceCode.IC_004_WASCOMPUTER_NAME:
					bRet = true;
					break;
				case (int) E_InstanceCode.IC_005_WASDOMAIN_NAME:
					bRet = false;
					break;
				case (int) E_InstanceCode.IC_006_IP_ADDRESS:
					bRet = false;
					break;
				case (int) E_InstanceCode.IC_007_REMOTE_MAC_ADDRESS:
					bRet = false;
					break;
				case (int) E_InstanceCode.IC_008_EXTERN_IP_ADDRESS:
					bRet = false;
					break;
				case (int) E_InstanceCode.IC_009_NET_ID_STRING:
					bRet = false;
					break;
				default:
					bRet = true;
					log.Warn("Instcode type " + this.getFieldByName("Code").AsInteger + 
						" is unknown! It is assumed as local!");
					break;
			}
			return bRet;
		}

		/// <summary>
		/// Assigns one InstCode-Object to another
		/// </summary>
		public void assign(SWBaseObject icSrc)
		{
			// Copies every column from icSrc, including the key idInstcode and the audit fields.
			this.getFieldByName("idInstcode").AsInteger = icSrc.getFieldByName("idInstcode").AsInteger;
			this.getFieldByName("idxWASRequest").AsInteger = icSrc.getFieldByName("idxWASRequest").AsInteger;
			this.getFieldByName("Code").AsInteger = icSrc.getFieldByName("Code").AsInteger;
			this.getFieldByName("Instcode").AsString = icSrc.getFieldByName("Instcode").AsString;
			this.getFieldByName("Created").AsDate = icSrc.getFieldByName("Created").AsDate;
			this.getFieldByName("CreatedBy").AsString = icSrc.getFieldByName("CreatedBy").AsString;
			this.getFieldByName("Modified").AsDate = icSrc.getFieldByName("Modified").AsDate;
			this.getFieldByName("ModifiedBy").AsString = icSrc.getFieldByName("ModifiedBy").AsString;
		}
	}

	/// <summary>
	/// Collection for collected Instcodes
	/// </summary>
	public class Instcodes : SWBaseObjects
	{
		private static readonly ILog log = 
			LogManager.GetLogger(MethodInfo.GetCurrentMethod().DeclaringType);

		/// <summary>
		/// Constructor (Instcodes-Collection)
		/// </summary>
		public Instcodes() : base("DraleLia.Instcode")
		{
			if (log.IsDebugEnabled)
				log.Debug("Instcodes is instantiated");
			FieldDefs.Tablename = "tblInstcode";
			FieldDefs.add("idInstcode", SWBaseConstants.INTEGER, SWBaseConstants.FT_DBKEYID, false);
			FieldDefs.add("idxWASRequest", SWBaseConstants.INTEGER, SWBaseConstants.FT_DATABASE, true);
			FieldDefs.add("Code", SWBaseConstants.INTEGER, SWBaseConstants.FT_DATABASE, true);
			FieldDefs.add("Instcode", SWBaseConstants.VARCHAR, SWBaseConstants.FT_DATABASE, true, 50);
			FieldDefs.add("Created", SWBaseConstants.DATE, SWBaseConstants.FT_DATABASE, true);
			FieldDefs.add("CreatedBy", SWBaseConstants.VARCHAR, SWBaseConstants.FT_DATABASE, true, 40);
			FieldDefs.add("Modified", SWBaseConstants.DATE, SWBaseConstants.FT_DATABASE, true);
			FieldDefs.add("ModifiedBy", SWBaseConstants.VARCHAR, SWBaseConstants.FT_DATABASE, true, 40);
		}

		/// <summary>
		/// Checks if the a certain WASActivation-part of the db is a Re-Activation from the same client
		/// </summary>
		public bool isThisAReActivation(SJDBProperty dbp, int idxWASActivation, 
			WASRequest req, ArrayList alCheckInstCodeTypes, int iMinIdenticalInstcodes, 
			bool ignoreLocalInstCodes)
		{
			// Fills this collection itself with the rows read. Returns false on a read error, on
			// an exception, or when no group matches.
			bool				bret = false;
			Instcodes			instcodes;
			try
			{
				log.Debug("Checking if this is a re-activation for WASActivation " + idxWASActivation + "....");
				if (this.readCollFromDB(dbp,
					"select i.*" +
						" from tblInstcode i, tblHistory h" +
						" where h.idxWASActivation = " + idxWASActivation +
						" and h.idxWASRequest = i.idxWASRequest" +
						" and h.Active = " + (DraleLiaConstants.HIST_ACTIVE_YES) +
						" order by i.idxWASRequest, i.Code "))
				{
					// The Instcodes are sorted, so every section in the list belongs 
					// to one WASRequest - starting with the least Code
					int			idxWASReqCur = -1;
					instcodes = null;
					log.Debug(" checking " + this.Count + " InstCodes...");
					for (int i = 0; i < this.Count; i++)
					{
						// A change of idxWASRequest ends a group, which is checked before a new
						// one starts. On the first row instcodes is still null, which only logs a
						// warning.
						if (idxWASReqCur != ((Instcode) this[i]).getFieldByName("idxWASRequest").AsInteger)
						{
							//Check is the instcodes already collected contain enough identical instcodes
							if (instcodes != null)
							{
								if (instcodes.checkSameInstcodes(req, alCheckInstCodeTypes, 
									iMinIdenticalInstcodes, ignoreLocalInstCodes))
								{
									log.Debug(" identified as Re-Activation");
									bret = true;
									break;
								}
							}
							else 
								log.Warn(" InstCodes to compare against are null!");
							idxWASReqCur = ((Instcode) this[i]).getFieldByName("idxWASRequest").AsInteger;
							//Start new Instcode-Collection
							instcodes = new Instcodes();
							log.Debug("  now checking WASRequest " + idxWASReqCur + "...");
						}
						// Each row is copied into the current group with assign, leaving this
						// collection unchanged.
						Instcode ic = new Instcode();
						ic.initObject(instcodes);
						ic.assign((Instcode) this[i]);
						instcodes.Add(ic);
					}
					//last Instcodes (or the first if there was only one DS) to check
					if (!bret)
					{
						if (instcodes != null)
						{
							if (instcodes.checkSameInstcodes(req, alCheckInstCodeTypes, iMinIdenticalInstcodes, 
								ignoreLocalInstCodes))
							{
								log.Debug(" identified as Re-Activation (b)");
								bret = true;
							}
						}
						else 
							log.Warn(" InstCodes to compare against are null (b)!");
					}
				}
				else
				{
					//Error at reading
					log.Error("Error at reading Instcodes for WASActivation " + 
						idxWASActivation + ".");
				}
			}
			catch (Exception e)
			{
				log.Error("Check for ReActivation failed.", e);
				bret = false;
			}
			return bret;
		}	

		/// <summary>
		/// Checks if all Instcodetypes in alCheckInstCodeTypes are identical in 
		/// InstCode-collection and the instcode values to compare against
		/// </summary>
		public bool checkSameInstcodes(WASRequest req, ArrayList alCheckInstCodeTypes, 
			int iMinIdenticalInstcodes, bool ignoreLocalInstCodes)
		{
			bool		bret = false;
			// With code types configured, each stored code of a listed type must equal the
			// request's value, ignoring case; local codes may be skipped, and unlisted types are
			// ignored.
			if (alCheckInstCodeTypes.Count > 0)
			{
				log.Debug("  checking " + alCheckInstCodeTypes.Count + " InstCodeTypes...");
				for (int j = 0; j < this.Count; j++)
				{
					// bret is reset to true for each stored code. An empty group therefore returns
					// false, and a group with no listed types returns true.
					bret = true;
					if (((Instcode) this[j]).isCodeInArrayList(alCheckInstCodeTypes))
					{
						log.Debug(" Instcode " + ((Instcode) this[j]).getFieldByName("Code").AsInteger + 
							" used to compare...");
						bool currIsLocal = ((Instcode) this[j]).isLocal();
						if (!ignoreLocalInstCodes || !currIsLocal)
						{
							// req.getInstcode supplies the request's value for the same code type;
							// both sides are lowercased before the comparison.
							if (((Instcode) this[j]).getFieldByName("Instcode").AsString.ToLower() 
								!= req.getInstcode(((Instcode) this[j]).getFieldByName("Code").AsInteger).ToLower())
							{
								log.Debug("Required Instcode type " + ((Instcode) this[j]).getFieldByName("Code").AsInteger +
									" does not match with Request!"); 
								bret = false;
								break;
							}
						}
						else
							log.Debug("   Instcode is local and local Instcodes will be ignored.");
					}
				}
			}
			else
			{
				// Without a type list, every code that is not ignored is compared, counted in
				// cntUsedInstcode, and each match is counted in cntOKInstcode.
				int				cntOKInstcode = 0;
				int				cntUsedInstcode = 0;

				log.Debug("  checking number of matches...");
				for (int j = 0; j < this.Count; j++)
				{
					bool currIsLocal = ((Instcode) this[j]).isLocal();
					if (!ignoreLocalInstCodes || !currIsLocal)
					{
						cntUsedInstcode++;
						if (((Instcode) this[j]).getFieldByName("Instcode").AsString.ToLower() 
							== req.getInstcode(((Instcode) this[j]).getFieldByName("Code").AsInteger).ToLower())
							cntOKInstcode ++;
					}
					else
						log.Debug("   Instcode is local and local Instcodes will be ignored.");
				}
				// A minimum above 1 needs at least that many matches, e.g. minimum 2 with 3 of 4
				// matching passes. Otherwise every used code must match, so 3 of 4 fails, and with
				// no used codes 0 <= 0 passes.
				if (iMinIdenticalInstcodes > 1)
				{
					if (iMinIdenticalInstcodes <= cntOKInstcode)
						bret = true;
					else
					{
						log.Debug("Necessary amount of identical instcodes (" +
							iMinIdenticalInstcodes + ") not reached. Only " + cntOKInstcode + 
							" are identical.");
						bret = false;
					}
				}
				else
					if (cntUsedInstcode<=cntOKInstcode)
					bret = true;
				else
				{
					log.Debug("Not all instcodes are identical. Only " + cntOKInstcode + 
						" of " + cntUsedInstcode + 
						" are matching.");
					bret = false;
				}
			}
			return bret;
		}

		/// <summary>
		/// Returns the value of instcode of code defined in parameter
		/// </summary>
		public string getCode(int code)
		{
			// The code is looked up as a string; when the lookup yields null, an empty string is
			// returned.
			string		retVal = "";
			Instcode	ic;
			ic = (Instcode) this.findObjectByVal("Code", Convert.ToString(code));
			if (ic != null)
				retVal = ic.getFieldByName("Instcode").AsString;
			return retVal;
		}
	}
}
