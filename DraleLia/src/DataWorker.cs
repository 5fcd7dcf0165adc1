/*
 * Holds the working records for one incoming request in memory and writes them to the database in
 * one transaction. These records are the logged request, one history row, one acknowledgement row,
 * answer keys and activation rows. protocolRequest must run first to set req. createObjects then
 * builds hist and ack from it, along with the empty answs and acts collections. The later methods
 * use hist, ack and acts directly. Those lookup and processing methods find or create an
 * activation and adjust act, hist and ack; storeAll then persists everything. AckType on ack
 * decides whether an acknowledgement row is written, and ack and hist receive their foreign keys
 * only once activations and histories have been stored.
 */
using System;
using log4net;
using System.Reflection;
using System.Data.Odbc;

using de.renvonex.common.swbase;


namespace DraleLia
{
	/// <summary>
	/// Worker-Class for Datahandling
	/// </summary>
	public class DataWorker
	{
		/// <summary>Key types of the generator's keys.</summary>
		public enum LP_KEYTYPES
		{
			DRALELIA_KEYTYPE_STANDARD = 0,
			DRALELIA_KEYTYPE_DEMO = 1,
			DRALELIA_KEYTYPE_CAMPUS = 2
		}

		/// <summary>
		/// dbp is the connection passed to every read, store and transaction call. reqs is created
		/// in the constructor and handed to LPRequest.protocolRequest; storeAll writes the request
		/// by storing reqs after setting req's result.
		/// </summary>
		private SJDBProperty        dbp = null;
		private WASRequests         reqs = null;
		public WASRequest           req = null;
		/// <summary>
		/// acts can hold several rows read from the database, or the one row added by
		/// createWASActivation or processCheckLicence; act points at the row in use, normally
		/// acts[0].
		/// </summary>
		private WASActivations      acts = null;
		public  WASActivation       act = null;
		/// <summary>
		/// hists and acks each hold only the single object beside them, created in createObjects.
		/// </summary>
		private Histories           hists = null;
		private History             hist = null;
		private ToAcknowledges      acks = null;
		public  ToAcknowledge       ack = null;
		private Answers             answs = null;
		/// <summary>
		/// When true, storeAll skips activations, histories, answers and acknowledgements and
		/// writes only the request; processDeactivateLicence sets it when no activation is found or
		/// the read fails.
		/// </summary>
		public  bool                onlyStoreRequest = false;
		
		private static readonly ILog log = 
			LogManager.GetLogger(MethodInfo.GetCurrentMethod().DeclaringType);


		/// <summary>
		/// Constructor (DataWorker)
		/// </summary>
		/// <param name="dbp">SJDBProperty with connection and dbtype</param>
		public DataWorker(SJDBProperty dbp) 
		{
			// Only reqs is created here; the other collections are built in createObjects, since
			// hist and ack need req's id.
			this.dbp = dbp;
			reqs = new WASRequests();
		}

		/// <summary>
		/// Protocolls a Request to data structures
		/// </summary>
		public bool protocolRequest(string ip, LPRequest webreq)
		{
			// A null result means the request was not logged, and createObjects will then refuse
			// to build anything.
			req = webreq.protocolRequest(dbp, ip, reqs);
			return req != null;
		}


		/// <summary>
		/// Creates specified objects and stores them in collections
		/// </summary>
		public bool createObjects()
		{
			// hist and ack are each attached to their collection with initObject before Add, and
			// both copy req's idWASRequest into idxWASRequest so they link to the request row.
			if (req != null)
			{
				hists = new Histories();
				hist  = new History();
				hist.initObject(hists);
				hists.Add(hist);
				hist.getFieldByName("idxWASRequest").AsInteger = req.getFieldByName("idWASRequest").AsInteger;
				acks = new ToAcknowledges();
				ack  = new ToAcknowledge();
				ack.initObject(acks);
				acks.Add(ack);
				// Starts as ACK_NONE; later steps set a real type, and only then does storeAll
				// write the acknowledgement.
				ack.getFieldByName("AckType").AsInteger = DraleLiaConstants.ACK_NONE;
				ack.getFieldByName("idxWASRequest").AsInteger = req.getFieldByName("idWASRequest").AsInteger;
				// answs and acts start empty; acts is filled later by a database read or by
				// createWASActivation.
				answs = new Answers();
				acts = new WASActivations();
				return true;
			}
			else
			{
				// Returns false with nothing built, so hist, ack, acts and answs stay null.
				log.Error("No request-object availlable in DataWorker!");
				return false;
			}
		}


		/// <summary>
		/// Searches the db for activations with given data
		/// </summary>
		public int getNumberOfActivations(string project, string module, string entrykey, int keytype)
		{
			// -1 is only the starting value; the result is the row count (0 or more) on a
			// successful read, or -2 when the read fails.
			int iret = -1;
            
			// String values are passed through quoteSQL; e.g. a project named it's becomes 'it''s'
			// in the statement.
			string strSQL = "select * from tblWASActivation " +
				" where Projectname = '" + quoteSQL(project) + "' ";
			// An empty module matches rows whose ModuleID is NULL or empty, because ModuleID = ''
			// alone would not match NULL columns; the entry key is handled the same way below.
			if (module.Equals(""))
				strSQL = strSQL + " and ((ModuleID is null) or (ModuleID = '')) ";
			else
				strSQL = strSQL + " and ModuleID = '" + quoteSQL(module) + "' ";
			if (entrykey.Equals(""))
				strSQL = strSQL + " and ((Entrykey is null) or (Entrykey = '')) ";
			else
				strSQL = strSQL + " and Entrykey = '" + quoteSQL(entrykey) + "' ";
			strSQL = strSQL + " and Keytype = " + keytype;
			// The rows read stay in acts, so a later processFoundActivation can take acts[0].
			if (acts.readCollFromDB(dbp, strSQL))
				iret = acts.Count;
			else
			{
				log.Error("Error at reading from tblWASActivation");
				iret = -2;
			}
			return iret;
		}


		/// <summary>
		/// Store/Update the db with collected Data
		/// </summary>
		public int storeAll(int errCode, int cmdtype, ref int ackId)
		{
			// Returns lpwNoError on success and lpwStoreError on any storage failure; ackId stays -1
			// unless an acknowledgement row is written.
			int iret = DraleLiaConstants.lpwNoError;
			ackId = -1;

			log.Debug("Now storing data...");
			// The order of stores matters. Activations come first, because storing gives them the
			// id copied into ack and hist. Histories come next so ack gets idxHistory, then
			// answers and the acknowledgement, and the request comes last.
			try
			{
				log.Debug("START TRANSACTION");
				dbp.startTransaction();
				if (!onlyStoreRequest)
				{
					log.Debug("Store all data.");
					// Each stage runs only while every earlier stage has succeeded.
					if (iret == DraleLiaConstants.lpwNoError)
					{
						log.Debug("" + acts.Count + " records of WASActivations...");
						if (!acts.storeCollInDB(dbp))
						{
							log.Error("Storing of WASActivation failed.");
							iret = DraleLiaConstants.lpwStoreError;
						}
						else
						{
							// act's id is read after the store, when a new activation has its
							// database id. hist keeps an id already above 0, such as one set by
							// processFoundActivation. It takes act's id when it holds -1, as set
							// by createWASActivation or enterHistoryAndIncTries.
							ack.getFieldByName("idxWASActivation").AsInteger = act.getFieldByName("idWASActivation").AsInteger;
							if (hist.getFieldByName("idxWASActivation").AsInteger <= 0)
								hist.getFieldByName("idxWASActivation").AsInteger = act.getFieldByName("idWASActivation").AsInteger;
						}
					}
					if (iret == DraleLiaConstants.lpwNoError)
					{
						log.Debug("" + hists.Count + " records of Histories...");
						if (!hists.storeCollInDB(dbp))
						{
							log.Error("Storing of Histories failed.");
							iret = DraleLiaConstants.lpwStoreError;
						}
						else
							ack.getFieldByName("idxHistory").AsInteger = hist.getFieldByName("idHistory").AsInteger;
					}
					// A nonzero errCode from the caller skips answers and the acknowledgement,
					// while activations and histories are still stored.
					if (errCode == DraleLiaConstants.lpwNoError)
					{
						if (iret == DraleLiaConstants.lpwNoError)
						{
							log.Debug("" + answs.Count + " records of Answers...");
							if (!answs.storeCollInDB(dbp))
							{
								log.Error("Storing of Answers failed.");
								iret = DraleLiaConstants.lpwStoreError;
							}
						}
						if (iret == DraleLiaConstants.lpwNoError)
							if (ack.getFieldByName("AckType").AsInteger != DraleLiaConstants.ACK_NONE)
							{
								log.Debug("" + acks.Count + " records of ToAcknowledges...");
								if (!acks.storeCollInDB(dbp))
								{
									log.Error("Storing of ToAcknowledges failed.");
									iret = DraleLiaConstants.lpwStoreError;
								}
								else
									ackId = ack.getFieldByName("idToAcknowledge").AsInteger;
							}
							else
								log.Debug("No Acknowledge has to be made");
					}
				}
				else
				{
					log.Debug("Storing only the WASRequest...");
				}
				// After any storage failure the partial writes are rolled back and a new
				// transaction is opened, so the request row is still written, with result
				// lpwStoreError.
				if (iret == DraleLiaConstants.lpwStoreError)
				{
					log.Debug("ROLLBACK");
					dbp.rollback();
					req.getFieldByName("result").AsInteger = DraleLiaConstants.lpwStoreError;
					log.Debug("START TRANSACTION");
					dbp.startTransaction();
				}
				else
					req.getFieldByName("result").AsInteger = errCode;
				
				// Storing the request is the last step. If it fails, the whole transaction is
				// rolled back, and a failed commit also yields lpwStoreError.
				if (!reqs.storeCollInDB(dbp))
				{
					log.Error("WASRequest could not be stored.");
					iret = DraleLiaConstants.lpwStoreError;
					log.Debug("ROLLBACK");
					dbp.rollback();
				}
				else
				{
					log.Debug("COMMIT");
					if (!dbp.commit())
						iret = DraleLiaConstants.lpwStoreError;
				}
			}
			catch (Exception e)
			{
				// An exception from any step gives lpwStoreError, with a rollback only if a
				// transaction is still open.
				log.Error("store to Database failed.", e);
				iret = DraleLiaConstants.lpwStoreError;
				if (dbp.inTransactionMode)
				{
					log.Debug("ROLLBACK");
					dbp.rollback();
				}
			}
			return iret;
		}

		/// <summary>
		/// Returns the ID of the last inserted request
		/// </summary>
		public int getWASRequestID()
		{
			// Requires a successful protocolRequest; addUnacknowledgedAnswerKey copies this id
			// into each answer.
			return req.getFieldByName("idWASRequest").AsInteger;
		}

		/// <summary>
		/// Creates a new WASActivation and fills it with standard-data
		/// </summary>
		public bool createWASActivation(string project, string module, string entrykey, int keytype)
		{
			// The new activation counts this request as its first try (Tries 1). MaxTries and
			// CheckLicenceDays are set to 0 and then flagged Null. processCheckLicence treats a 0
			// in these fields as a request to use the project's setting.
			act = new WASActivation();
			act.initObject(acts);
			acts.Add(act);
			act.getFieldByName("Projectname").AsString = project;
			act.getFieldByName("ModuleID").AsString = module;
			act.getFieldByName("Keytype").AsInteger = keytype;
			act.getFieldByName("Entrykey").AsString = entrykey;
			act.getFieldByName("IsLocked").AsBoolean = false;
			act.getFieldByName("Tries").AsInteger = 1;
			act.getFieldByName("MaxTries").AsInteger = 0;
			act.getFieldByName("MaxTries").Null = true;
			act.getFieldByName("CheckLicenceDays").AsInteger = 0;
			act.getFieldByName("CheckLicenceDays").Null = true;
			// -1 lets storeAll replace the history's activation id with the new row's id;
			// ACK_STANDARD_NEW makes storeAll write an acknowledgement.
			hist.getFieldByName("idxWASActivation").AsInteger = -1;
			hist.getFieldByName("Try").AsInteger = 1;
			ack.getFieldByName("AckType").AsInteger = DraleLiaConstants.ACK_STANDARD_NEW;
			return true;
		}

		public int processFoundActivation()
		{
			// Takes the first row of acts, so call it only after getNumberOfActivations returned a
			// count above 0; the method always returns 0.
			act = (WASActivation) acts[0];
			hist.getFieldByName("idxWASActivation").AsInteger = act.getFieldByName("idWASActivation").AsInteger;
			ack.getFieldByName("AckType").AsInteger = DraleLiaConstants.ACK_STANDARD;
			return 0;
		}

		/// <summary>
		/// Returns the ID of the current activation
		/// </summary>
		public int getWASActivationID()
		{
			// Requires act to be set by createWASActivation, processFoundActivation or one of the
			// licence methods.
			return act.getFieldByName("idWASActivation").AsInteger;
		}

		/// <summary>
		/// Set the next date for check-licence
		/// </summary>
		public void setHistNextCheckLicence(DateTime next)
		{
			// Stored with the history; processCheckLicence sets it only when the licence days are
			// above 0.
			hist.getFieldByName("NextCheckLicence").AsDate = next;
		}

		/// <summary>
		/// Increments Tries in WASActivation and enters a fitting History
		/// </summary>
		public bool enterHistoryAndIncTries(int res)
		{
			bool bRet = true;
			// Tries counts uses of the key. For example, Tries 2 becomes 3, and the history
			// records Try 3 with the given result, marked active. The -1 lets storeAll fill in
			// act's id. The method always returns true.
			act.getFieldByName("Tries").AsInteger = act.getFieldByName("Tries").AsInteger + 1;
			hist.getFieldByName("idxWASActivation").AsInteger = -1;
			hist.getFieldByName("Try").AsInteger = act.getFieldByName("Tries").AsInteger;
			hist.getFieldByName("Result").AsInteger = res;
			hist.getFieldByName("Active").AsInteger = DraleLiaConstants.HIST_ACTIVE_YES;
			return bRet;
		}

		/// <summary>
		/// Enters a fitting History without Increment of Tries
		/// </summary>
		public bool enterHistoryWithoutTry(int res)
		{
			bool bRet = true;
			// The current Tries is recorded unchanged, so this path does not consume a try.
			hist.getFieldByName("Try").AsInteger = act.getFieldByName("Tries").AsInteger;
			hist.getFieldByName("Result").AsInteger = res;
			hist.getFieldByName("Active").AsInteger = DraleLiaConstants.HIST_ACTIVE_YES;
			// Both a re-activation and a new activation become ACK_STANDARD_REACTIVATION; any other type
			// is left unchanged and logged.
			if (ack.getFieldByName("AckType").AsInteger == DraleLiaConstants.ACK_STANDARD)
				ack.getFieldByName("AckType").AsInteger = DraleLiaConstants.ACK_STANDARD_REACTIVATION;
			else if (ack.getFieldByName("AckType").AsInteger == DraleLiaConstants.ACK_STANDARD_NEW)
				ack.getFieldByName("AckType").AsInteger = DraleLiaConstants.ACK_STANDARD_REACTIVATION;
			else
				log.Error("Unexpected AckType in enterHistoryWithoutTry");
			return bRet;
		}			

		/// <summary>
		/// Sets Result at history to specified value
		/// </summary>
		public void setHistResult(int resultval)
		{
			hist.getFieldByName("Result").AsInteger = resultval;
		}

		/// <summary>
		/// Sets Active at history to specified value
		/// </summary>
		public void setHistActive(int active)
		{
			hist.getFieldByName("Active").AsInteger = active;
		}

		/// <summary>
		/// Sets the AckType to specified value
		/// </summary>
		public void setAckType(int acktype)
		{
			// Setting ACK_NONE here stops storeAll from writing an acknowledgement.
			ack.getFieldByName("AckType").AsInteger = acktype;
		}

		/// <summary>
		/// Processes a check of the Licence-Entry
		/// </summary>
		/// <param name="keys">String with answerkeys</param>
		public int processCheckLicence(string project, string entrykey, string product,
			string regname, int usedCopyProtection, string instcode, WebProject proj, 
			ref string keys, ref string errormessage)
		{
			// Returns lpwNoError, lpwKeyIsLocked or an error code. On success keys holds the next
			// check date or the day count, followed by ';' and the activation keys when a product
			// is given.
			int			iret = DraleLiaConstants.lpwNoError;
			try
			{
				// The defaults describe a successful check that is never active. Later branches
				// set Active to YES when use is granted, or mark a freeze.
				setHistResult(DraleLiaConstants.HIST_CHECKLICENCE_SUCC);
				setHistActive(DraleLiaConstants.HIST_ACTIVE_NEVER);

				//Search for Activations in db
				if (acts.readCollFromDB(dbp, getSQLforLicenceEntry(project, entrykey)))
				{
					if (acts.Count > 0)
					{
						// Only the first matching licence activation is used, and it keeps its
						// stored Tries.
						act = (WASActivation) acts[0];
						ack.getFieldByName("AckType").AsInteger = DraleLiaConstants.ACK_CHECKLIC;
						hist.getFieldByName("idxWASActivation").AsInteger = 
							act.getFieldByName("idWASActivation").AsInteger;
					}
					else
					{
						// A missing licence activation is created with Tries 0, ModuleID 'Licence'
						// and the check-licence key type; storeAll inserts it.
						log.Debug("New Licence-WASActivation to insert...");
						ack.getFieldByName("AckType").AsInteger = DraleLiaConstants.ACK_CHECKLIC_NEW;
						act = new WASActivation();
						act.initObject(acts);
						acts.Add(act);
						act.getFieldByName("Projectname").AsString = project;
						act.getFieldByName("ModuleID").AsString = "Licence";
						act.getFieldByName("Keytype").AsInteger = DraleLiaConstants.KEYTYPE_CHECKLICENCE;
						act.getFieldByName("Entrykey").AsString = entrykey;
						act.getFieldByName("IsLocked").AsBoolean = false;
						act.getFieldByName("Tries").AsInteger = 0;
						act.getFieldByName("MaxTries").AsInteger = 0;
						act.getFieldByName("MaxTries").Null = true;
						act.getFieldByName("CheckLicenceDays").AsInteger = 0;
						act.getFieldByName("CheckLicenceDays").Null = true;
					}
				}
				else
				{
					log.Error("Error at reading from tblWASActivation");
					iret = DraleLiaConstants.lpwDatabaseError;
					// lpwDatabaseError is set before the throw, so the catch block keeps it instead of
					// replacing it with lpwUnhandledError.
					throw (new Exception("Error at reading from tblWASActivation"));
				}

				// A locked key still produces an acknowledgement, because the closing switch keeps
				// ACK_CHECKLIC_FREEZE for lpwKeyIsLocked.
				if (act.getFieldByName("IsLocked").AsBoolean)
				{
					log.Debug("WASActivation is locked. Freeze licence...");
					iret = DraleLiaConstants.lpwKeyIsLocked;
					setHistResult(DraleLiaConstants.HIST_CHECKLICENCE_FREEZE);
					setHistActive(DraleLiaConstants.HIST_ACTIVE_NO);
					ack.getFieldByName("AckType").AsInteger = DraleLiaConstants.ACK_CHECKLIC_FREEZE;
				}
				else
				{
					//Check if this is a re-activation
					WASRequests	reqsSameInfo = new WASRequests();
					// Reads, in request-id order, every request linked through an active history
					// to this activation. readAllData loads their further data. After
					// filterForThisWASRequest applies the project's instcode settings, any request
					// that remains counts as a re-activation.
					if (reqsSameInfo.readCollFromDB(dbp,
						"select a.*" +
						" from tblWASRequest a, tblHistory h" +
						" where h.idxWASActivation = " + act.getFieldByName("idWASActivation").AsInteger +
						" and h.idxWASRequest = a.idWASRequest" +
						" and h.Active = " + DraleLiaConstants.HIST_ACTIVE_YES +
						" order by a.idWASRequest"))
					{
						if (reqsSameInfo.readAllData(dbp))
						{
							int	cntBefore = reqsSameInfo.Count;
							reqsSameInfo.filterForThisWASRequest(req, proj.CheckInstCodeTypes, 
								proj.MinIdenticalInstcodes, true, proj.IgnoreLocalInstCodes);
							if (reqsSameInfo.Count > 0)
							{
								//This is a re-activation
								iret = DraleLiaConstants.lpwNoError;
								// A re-activation keeps Tries unchanged and records the current
								// count.
								hist.getFieldByName("Try").AsInteger = act.getFieldByName("Tries").AsInteger;
								hist.getFieldByName("Result").AsInteger = DraleLiaConstants.HIST_CHECKLICENCE_SUCC;
								hist.getFieldByName("Active").AsInteger = DraleLiaConstants.HIST_ACTIVE_YES;
							}
							else
							{
								int	nofoe;
								//Find nofe
								if (act.getFieldByName("MaxTries").AsInteger != 0)
									nofoe = act.getFieldByName("MaxTries").AsInteger;
								else
									nofoe = proj.NoOfAllowedEntryOccur;
								//Check if the key is allowed
								
								int retCode = act.checkKeyOk(nofoe);
								// In this mapping, -1 and -3 become lpwKeyAlreadyUsed and -2
								// becomes lpwKeyIsLocked. A 1 grants use without raising Tries,
								// and a 0 grants use and raises Tries, e.g. from 2 to 3. Any other
								// value is lpwUnhandledError.
								switch (retCode)
								{
									case -1:
										log.Info("No more tries for that key allowed");
										iret = DraleLiaConstants.lpwKeyAlreadyUsed;
										break;
									case -2:
										log.Info("This key is locked");
										iret = DraleLiaConstants.lpwKeyIsLocked;
										break;
									case -3:
										log.Warn("Unknown error in CheckKeyOk");
										iret = DraleLiaConstants.lpwKeyAlreadyUsed;
										break;
									case 1:
										log.Debug("Infinite usage of key");
										hist.getFieldByName("Try").AsInteger = act.getFieldByName("Tries").AsInteger;
										hist.getFieldByName("Result").AsInteger = DraleLiaConstants.HIST_CHECKLICENCE_SUCC;
										hist.getFieldByName("Active").AsInteger = DraleLiaConstants.HIST_ACTIVE_YES;
										break;
									case 0:
										log.Debug("Key can be used (another time)");
										act.getFieldByName("Tries").AsInteger = act.getFieldByName("Tries").AsInteger + 1;
										hist.getFieldByName("Try").AsInteger = act.getFieldByName("Tries").AsInteger;
										hist.getFieldByName("Result").AsInteger = DraleLiaConstants.HIST_CHECKLICENCE_SUCC;
										hist.getFieldByName("Active").AsInteger = DraleLiaConstants.HIST_ACTIVE_YES;
										break;
									default:
										log.Debug("Unknown returncode of checkKeyok: " + retCode);
										iret = DraleLiaConstants.lpwUnhandledError;
										break;
								}
							}
							// The next check date and keys are produced only when the key was
							// granted.
							if (iret == DraleLiaConstants.lpwNoError)
							{
								//Find out the days
								int iThisCheckLicenceDays = 0;
								// The activation's own CheckLicenceDays wins when it is nonzero,
								// otherwise the project's value applies. With 30 days, keys
								// becomes now plus 30 days in ISO form and the history gets that
								// date. With 0, keys is "0" and no next date is stored.
								if (act.getFieldByName("CheckLicenceDays").AsInteger != 0)
									iThisCheckLicenceDays = act.getFieldByName("CheckLicenceDays").AsInteger;
								else
									iThisCheckLicenceDays = proj.CheckLicenceDays;

								//Find out the date of next check-licence
								/*************************
								 If CheckLicenceDays is not defined (=0)
								 There will be no NEXT-Date (nextDate=null)
								*************************/
								if (iThisCheckLicenceDays > 0)
								{
									TimeSpan	tspan = new TimeSpan(iThisCheckLicenceDays, 0, 0, 0);
									DateTime	next = DateTime.Now.Add(tspan);
									this.setHistNextCheckLicence(next);
									keys = SWUtil.getDateTimeToISOStr(next);
								}
								else
									keys = iThisCheckLicenceDays.ToString();
								
								//Check ALGKeys
								if (!product.Equals(""))
								{
									log.Debug("Now do ALG for product " + product + "...");
									ALGWorker	alg = new ALGWorker();
									ALGkeys		algk = new ALGkeys();

									string		deliverydb = "";
									// On success, the generated keys are recorded through this
									// worker and appended after a ';', giving "<date>;<keys>";
									// iret then takes the recording step's result. On failure,
									// deliverydb becomes errormessage.
									int algerr = alg.execALG(proj.GeneratorPath, proj.GeneratorApp, proj.GeneratorConfig, 
										product, regname, instcode, usedCopyProtection, ref algk, ref deliverydb);
									if (algerr == DraleLiaConstants.lpwNoError)
									{
										string	activations = "";
										iret = algk.returnAndProtocollAnswerKeys(dbp, this, ref activations);
										keys = keys + ";" + activations;
										log.Error("returnAndProtocollAnswerKeys returns " + Convert.ToString(iret));
									}
									else
									{
										log.Error("execALG for product " + product + " failed");
										iret = algerr;
										errormessage = deliverydb;
									}
								}
							}
						}
						else
						{
							//Error at reading InstCodes
							log.Error("Error at reading InstCode date for Activations");
							iret = DraleLiaConstants.lpwDatabaseError;
						}
					}
					else
					{
						//Error at reading WASRequests
						log.Error("Error at reading from tblWASRequest");
						iret = DraleLiaConstants.lpwDatabaseError;
					}
				}
					
			}
			catch (Exception e)
			{
				log.Error("processCheckLicence failed.", e);
				// An exception keeps any error code already set and reports lpwUnhandledError only if none
				// was set.
				if (iret == DraleLiaConstants.lpwNoError)
					iret = DraleLiaConstants.lpwUnhandledError;
			}
			// Any result other than success or a locked key clears AckType, so storeAll writes no
			// acknowledgement.
			switch (iret)
			{
				case DraleLiaConstants.lpwNoError:
					break;
				case DraleLiaConstants.lpwKeyIsLocked:
					break;
				default:
					ack.getFieldByName("AckType").AsInteger = DraleLiaConstants.ACK_NONE;
					break;
			}
			return iret;
		}

		/// <summary>
		/// Processes a deactivate-licence
		/// </summary>
		public int processDeactivateLicence(string project, string entrykey, WebProject proj)
		{
			int	err = DraleLiaConstants.lpwNoError;
			setHistResult(DraleLiaConstants.HIST_DEACTIVATELICENCE_SUCC);
			setHistActive(DraleLiaConstants.HIST_ACTIVE_NEVER);
			// A found activation gets ACK_DEACTIVATELIC, and both ack and hist point at it.
			if (acts.readCollFromDB(dbp, getSQLforLicenceEntry(project, entrykey)))
			{
				if (acts.Count > 0)
				{
					act = (WASActivation) acts[0];
					ack.getFieldByName("AckType").AsInteger = DraleLiaConstants.ACK_DEACTIVATELIC;
					ack.getFieldByName("idxWASActivation").AsInteger = act.getFieldByName("idWASActivation").AsInteger;
					hist.getFieldByName("idxWASActivation").AsInteger = 
						act.getFieldByName("idWASActivation").AsInteger;
					onlyStoreRequest = false;
				}
				else
				{
					log.Debug("Licence entrykey to deactivate not found.");
					err = DraleLiaConstants.lpwKeyDoesNotExist;
					onlyStoreRequest = true;
				}
			}
			else
			{
				log.Error("Error at reading from tblWASActivation");
				err = DraleLiaConstants.lpwDatabaseError;
				onlyStoreRequest = true;
			}
			// Comparing with 0, the release steps run only when an activation was found and read
			// without error.
			if (err == 0)
			{
				//Search for WASRequests with same instcode-information
				WASRequests reqsSameInfo = new WASRequests();
				// This is the same active-history query as in processCheckLicence, with
				// h.idHistory also selected.
				if (reqsSameInfo.readCollFromDB(dbp,
					"select a.*, h.idHistory" +
						" from tblWASRequest a, tblHistory h" +
						" where h.idxWASActivation = " + act.getFieldByName("idWASActivation").AsInteger +
						" and h.idxWASRequest = a.idWASRequest" +
						" and h.active = " + (DraleLiaConstants.HIST_ACTIVE_YES) +
						" order by a.idWASRequest"))
				{
					if (reqsSameInfo.readAllData(dbp))
					{
						reqsSameInfo.filterForThisWASRequest(req, proj.CheckInstCodeTypes, 
							proj.MinIdenticalInstcodes, true, proj.IgnoreLocalInstCodes);
						if (reqsSameInfo.Count > 0)
						{
							// A matching machine gives back one try, never below 0. Its histories
							// are then deactivated, and acts is stored right here rather than
							// waiting for storeAll.
							if (act.getFieldByName("Tries").AsInteger > 0)
								act.getFieldByName("Tries").AsInteger = 
									act.getFieldByName("Tries").AsInteger - 1;
							err = reqsSameInfo.deactivateHistories(dbp, ack);
							if (err == 0)
								if (!acts.storeCollInDB(dbp))
									err = DraleLiaConstants.lpwDatabaseError;
								else
									hist.getFieldByName("Result").AsInteger = 
										DraleLiaConstants.HIST_DEACTIVATELICENCE_SUCC;
						}
						else
						{
							// No active history matches this machine's data, so nothing is
							// released and Tries stays unchanged.
							log.Warn("Deactivation from that machine is not possible anymore");
							err = DraleLiaConstants.lpwDeactivationNotPossible;
						}
					}
				}
				else
				{
					//Error at reading from tblInstcode/tblHistory
					log.Error("Error at reading from tblInstcode/tblHistory");
					err = DraleLiaConstants.lpwDatabaseError;
				}
			}
	
			return err;
		}

		/// <summary>
		/// Builds the standard-SQL for search through WASActivation
		/// </summary>
		private string getSQLforLicenceEntry(string project, string entrykey)
		{
			// Unlike getNumberOfActivations, ModuleID may be 'Licence', empty or NULL, and the key
			// type is fixed to KEYTYPE_CHECKLICENCE.
			string strSQL = 
				"select * from tblWASActivation " +
				" where Projectname = '" + quoteSQL(project) + "' " +
				" and ((ModuleID = 'Licence') " +
				" or (ModuleID = '') or (ModuleID is null)) ";
			if (entrykey.Equals(""))
				strSQL = strSQL + " and ((Entrykey is null) or (Entrykey = '')) ";
			else
				strSQL = strSQL + " and Entrykey = '" + quoteSQL(entrykey) + "' ";
			strSQL = strSQL + " and Keytype = " + DraleLiaConstants.KEYTYPE_CHECKLICENCE;
			return strSQL;
		}

		/// <summary>
		/// Doubles single quotes so a value can be used inside an SQL string literal
		/// </summary>
		private static string quoteSQL(string value)
		{
			// For example, it's becomes it''s. A null stays null, which string concatenation turns
			// into an empty value between the quotes.
			return value == null ? null : value.Replace("'", "''");
		}

		/// <summary>
		/// Invalidates the current try
		/// </summary>
		public bool invalidateTry(int cmd)
		{
			// Gives back one try, never going below 0. An activation still new (OS_NEW) is
			// switched, together with its history, to OS_DELETED, so neither is stored.
			if (act.getFieldByName("Tries").AsInteger > 0)
			{
				act.getFieldByName("Tries").AsInteger = act.getFieldByName("Tries").AsInteger - 1;
				if (act.State == SWBaseConstants.OS_NEW)
				{
					act.State = SWBaseConstants.OS_DELETED;
					hist.State = SWBaseConstants.OS_DELETED;
				}
			}
			// Try records the reduced count, e.g. Tries 3 becomes Try 2. Activation and renewal
			// both map to HIST_ACTIVATION_SUCC.
			if (hist != null)
			{
				hist.getFieldByName("Try").AsInteger = act.getFieldByName("Tries").AsInteger;
				// An unknown command is logged and leaves Result unchanged; Active is always set
				// to HIST_ACTIVE_NO.
				switch (cmd)
				{
					case (int) E_Commandtype.CT_ActivateLicence:
						hist.getFieldByName("Result").AsInteger = DraleLiaConstants.HIST_ACTIVATION_SUCC;
						break;
					case (int) E_Commandtype.CT_RenewOrInfoLicence:
						hist.getFieldByName("Result").AsInteger = DraleLiaConstants.HIST_ACTIVATION_SUCC;
						break;
					case (int) E_Commandtype.CT_CheckLicence:
						hist.getFieldByName("Result").AsInteger = DraleLiaConstants.HIST_CHECKLICENCE_SUCC;
						break;
					case (int) E_Commandtype.CT_DeactivateLicence:
						hist.getFieldByName("Result").AsInteger = 
							DraleLiaConstants.HIST_DEACTIVATELICENCE_SUCC;
						break;
					default:
						log.Error("Unknown commandtype " + cmd);
						break;
				}
				hist.getFieldByName("Active").AsInteger = DraleLiaConstants.HIST_ACTIVE_NO;
			}
			return true;
		}

		/// <summary>
		/// Adds an unacknowledged answerkey to answers
		/// </summary>
		public void addUnacknowledgedAnswerKey(string theKey, int theKeyType)
		{
			// Each call adds one answer row linked to the request and marked unacknowledged.
			// Requires createObjects for answs and a logged request. storeAll writes answers only
			// when errCode is lpwNoError.
			Answer	answ = new Answer();
			answ.initObject(answs);
			answs.Add(answ);
			answ.getFieldByName("idxWASRequest").AsInteger = getWASRequestID();
			answ.getFieldByName("Sentkey").AsString = theKey;
			answ.getFieldByName("Keytype").AsInteger = theKeyType;
			answ.getFieldByName("IsAcknowledged").AsBoolean = false;
		}
	}
}
