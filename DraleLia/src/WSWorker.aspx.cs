/*
 * Serves the web service calls: the constructor and refresh load the project settings from the XML
 * config and open the shared database handle, and every later call works through those two
 * members. ActivateModule validates a request, records it through a DataWorker, dispatches on the
 * request type to the key check, module activation, licence check or deactivation, then stores
 * everything and returns the acknowledge id with a fresh call ticket. checkIncreaseAndSecureEntry
 * decides whether an entry key may be used and sets the history and acknowledge state on the
 * DataWorker. Acknowledge and cleanToAcknowledge remove pending acknowledge rows and roll back
 * their actions on a negative answer. TestConfiguration produces a readable report of config
 * files, database, projects and a trial activation.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.Reflection;

using de.renvonex.common.swbase;

namespace DraleLia
{
	/// <summary>
	/// This class does the main work for all WebService calls.
	/// </summary>
	public class WSWorker
	{
        /// <summary>
        /// Logger named after the declaring type, found by reflection so the name follows the
        /// class.
        /// </summary>
        private static log4net.ILog log = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
		// ticket management
		public const string sCallTicketKey2 = "<CALL_TICKET_KEY_2>";
		/// <summary>
		/// Parts 1 and 3 of the request ticket key; part 2 is in DraleLiaConstants, and
		/// TestConfiguration joins them in order 1, 2, 3 before passing the result to
		/// SWUtil.getTicket.
		/// </summary>
		public const string sTicketKey1     = "<TICKET_KEY_1>";
		public const string sTicketKey3     = "<TICKET_KEY_3>";

		// Database Connection
        private string dbconnection;
        /// <summary>
        /// Set by refresh from the "db" application setting, which defaults to an empty string.
        /// </summary>
        public string DBConnection
        {
            get { return dbconnection; }
            set { dbconnection = value; }
        }


		// all web projects with their settings
		public WebProjects webprojs = new WebProjects();
        /// <summary>
        /// Replaced by a new instance on every refresh; all request handling, acknowledges and
        /// tests read and write through this single handle.
        /// </summary>
        private SJDBProperty dbp = null;
        // the one and only instance of a SJDBProperty to use during calls

		/// <summary>
		/// Constructor. Sets up serverside instance with all configuration data
		/// and the database access.
		/// </summary>
		public WSWorker()
		{
			// All loading happens in refresh, which catches and logs its own exceptions, so
			// construction succeeds even when the config or the database cannot be reached.
			refresh();
		}  // Constructor

		/// <summary>
		/// (Re-)loads all configuration data from xml file.
		/// </summary>
		public void refresh()
		{
            // Every step sits in one try block, so an exception skips the remaining steps; for
            // example, if readFromXML throws, dbp keeps the instance from the previous refresh.
            log.Info("calling refresh()...");

            try
            {

                // get new config path
                string sConfigPath = SWUtil.getAppConfig("licprotectorwsconfig", "licprotectorws.config");
                log.Debug("Used LicProtectorWS config is '" + sConfigPath + "'");

                // A non-zero code is only logged as a warning; loading continues so the database
                // is still opened with whatever projects were read.
                int iErr = webprojs.readFromXML(sConfigPath);
                if (iErr == DraleLiaConstants.lpwNoError)
                {
                    log.Debug(" LicProtectorWS config file successfully read.");
                }
                else
                {
                    log.Warn("Read of LicProtectorWS config failed with errorcode " + iErr);
                }

                // read database connections
                DBConnection = SWUtil.getAppConfig("db", "");
                // An empty connection string is only logged; the SJDBProperty below is still built
                // with it.
                if (DBConnection.Equals("")) log.Error("DBConnection is not properly set!");

                dbp = new SJDBProperty("DraleLiaDB", DBConnection);
                dbp.CurrentUser = SWUtil.getAppConfig("dbuser", "licprotector");

                // The open result is only logged, so dbp is kept even when it is closed;
                // TestConfiguration reopens it if needed.
                if (dbp.open("", ""))
                    log.Debug("DB opened successfully");
                else
                    log.Debug("DB open failed");
                
                log.Debug("cleaning ToAcknowledge removed...");

            }
            catch (Exception e)
            {
                log.Error("refresh failed", e);
            }

		}  // refresh

		/// <summary>
		/// Clean old acknowledges from database. Normally done at wepapp start
		/// but could also be done to clean a specific acknowledge. All actions waiting
		/// for this acknowledge will be rolled back.
		/// </summary>
		/// <param name='dbp'>valid DB access instance</param>
		/// <param name='idxAct'>
		/// idToAcknowledge entry in acknowledge table to delete including it's direct
		/// pending rollback actions. Set 0 to clean all.
		/// </param>
		public bool cleanToAcknowledge(SJDBProperty dbp, int idxAct)
		{
            // Works in fixed order: read the activations with pending acknowledges, roll them
            // back, store the changed activations, and delete the acknowledge rows only if all of
            // that succeeded.
            log.Info("calling cleanToAcknowledge()...");

            bool bRet = true;

            try
            {
                
                WASActivations wrko = new WASActivations();
                // The join yields each activation that has a pending acknowledge row, together
                // with the request id of that row.
                string sSQL = "select e.*, a.idxWASRequest " +
                    " from tblWASActivation e, tblToAcknowledge a " +
                    " where a.idxWASActivation = e.idWASActivation";

                // Any idxAct of 0 or below selects all rows. With idxAct = 42 the query gains "
                // and a.idxWASRequest = 42", and the delete further down uses the same
                // idxWASRequest filter, so both act on the same set.
                if (idxAct > 0)
                    sSQL = sSQL + " and a.idxWASRequest = " + Convert.ToString(idxAct);

                // The read goes through the field this.dbp, while rollback, store and delete use
                // the dbp parameter.
                if (wrko.readCollFromDB(this.dbp, sSQL))
                {
                    // storeCollInDB runs even when the rollback reports false; bRet stays false in
                    // that case, so the delete step is skipped.
                    bRet = wrko.doRollbackByAcknowledge(dbp);
                    if (!wrko.storeCollInDB(dbp))
                    {
                        log.Error("Error at storing entries in cleanToAcknowledge.");
                        bRet = false;
                    }
                }
                else
                {
                    log.Error("Clean up ToAcknowledge failed at filtering entries.");
                    bRet = false;
                }

                // and finally delete the ToAcknowledge entries selected above
                if (bRet)
                    if (dbp.execQuery("delete from tblToAcknowledge" + (idxAct > 0 ? " where idxWASRequest = " + Convert.ToString(idxAct) : "")))
                        log.Info("Cleared tblToAcknowledge successfully.");
                    else
                    {
                        // A failed delete leaves the acknowledge rows in place after their
                        // rollback has already been stored.
                        log.Error("Could not clean tblToAcknowledge.");
                        bRet = false;
                    }

            }
            catch (Exception e)
            {
                // An exception at any step returns false; a throw before the delete means no
                // acknowledge rows are removed.
                log.Error("cleanToAcknowledge failed", e);
                bRet = false;
            }

            log.Debug("leaving cleanToAcknowledge...");

			return bRet;  // cleanToAcknowledge
		}

		/// <summary>
		/// performs a direct call of ALG (generation/check) to answer
		/// an activation request from a customer/licprotector. It checks
		/// keys if project has activated key checking . The result can
		/// either contain keys or only ok/failure.
		///
		/// Using GUI,SmartHTTP or WebRegister as answer channel can be mixed
		/// at this point. It also has no influence of normal answer channel setting
		/// of ALG project.
		/// </summary>
		/// <param name='req'>LPRequest containing all request data</param>
		/// <param name='ip'>Non-spoofed ip from which the request came</param>
		public LPResult ActivateModule(LPRequest req, string ip)
		{
			// Each path below sets Returncode; the ticket is attached after the try/catch, so even
			// error results carry one.
			LPResult retVal = new LPResult();

			try
			{
				log.Info("Called ActivateModule for project " + req.Projectname + "/" + req.Modulename +
				         " entry " + req.EntryKey + " from ip " + ip);

				string resString = "";
				// On a validation error the result only holds the code and message; no DataWorker
				// is created and nothing about the request is written to the database.
				int iErr = req.checkRequest(ref resString, webprojs);
				if (iErr != DraleLiaConstants.lpwNoError)
				{
					retVal.Returncode    = iErr;
					retVal.Errormessage  = resString;
				}
				else
				{
					// A missing project throws into the outer catch, which reports
					// lpwUnknownError.
					WebProject wp = webprojs.findProject(req.Projectname);
					if (wp == null)
					    throw new Exception("Can not find project " + req.Projectname);

					retVal.NewWebActivationState = wp.NewWebActivationForModule;

		            DataWorker dw = new DataWorker(dbp);

		            // The request is recorded with the caller ip before any dispatch, and
		            // createObjects must succeed before any handler runs; either failure gives
		            // lpwStoreError.
		            if (dw.protocolRequest(ip, req))
		            {
		                if (dw.createObjects())
		                {
		                    // Each handler returns a new LPResult that replaces retVal, so values
		                    // set on retVal before the switch do not survive into those results.
		                    switch (req.Requesttype)
		                    {
		                        case DraleLiaConstants.REQ_CHECKKEY:
		                            retVal = doCheckKey(req.Projectname, req.EntryKey, wp, dw);
		                            break;
		                        case DraleLiaConstants.REQ_ACTIVATEMODULE:
		                            {
		                                string custName = req.Customername;
		                                int iCopyProt = -1;
		                                // getValidInstcode chooses an install code matching the
		                                // project's configured types and reports the copy
		                                // protection used through the ref argument, which starts
		                                // at -1.
		                                string instCode = req.getValidInstcode(wp.InstCodeTypes, ref iCopyProt);
		                                retVal = doActivateModule(req.Projectname, req.Modulename, req.EntryKey,
		                                    wp, custName, instCode, iCopyProt, dw);
		                                break;
		                            }
		                        case DraleLiaConstants.REQ_DEACTIVATELICENCE:
		                            retVal = doDeactivateLicence(req.Projectname, req.EntryKey, dw, wp);
		                            break;
		                        case DraleLiaConstants.REQ_CHECKLICENCE:
		                            {
		                                int iCopyProt = -1;
		                                string instCode = req.getValidInstcode(wp.InstCodeTypes, ref iCopyProt);
		                                retVal = doCheckLicence(req.Projectname, req.EntryKey, req.Modulename,
		                                    req.Customername, iCopyProt, instCode, wp, dw);
		                                break;
		                            }
		                        // An unknown type only has its request stored, with
		                        // lpwUnknownRequesttype as the result.
		                        default:
		                            log.Error("No valid Requesttype '" + req.Requesttype + "'");
		                            retVal.Returncode = DraleLiaConstants.lpwUnknownRequesttype;
		                            dw.onlyStoreRequest = true;
		                            break;
		                    }

		                    // store everything done in database
		                    int iAck = -1;
		                    // storeAll runs after every dispatched case, successful or not, and
		                    // receives the operation's return code and request type; iAck starts
		                    // at -1 and receives the acknowledge id to hand back to the caller.
		                    int iStoreErr = dw.storeAll(retVal.Returncode, req.Requesttype, ref iAck);
		                    if (iStoreErr != DraleLiaConstants.lpwNoError)
		                        log.Error("Storing failed!");
		                    retVal.Ack = iAck;
		                    // A store error only replaces a successful result; for example, a
		                    // handler result of 3015 with a store error of 3008 is still returned
		                    // as 3015.
		                    if (retVal.Returncode == DraleLiaConstants.lpwNoError)
		                        retVal.Returncode = iStoreErr;

		                }
		                else
		                {
		                    log.Error("Objects in DataWorker could not be created");
		                    retVal.Returncode = DraleLiaConstants.lpwStoreError;
		                }
		            }
					else
					{
						log.Error("Request could not be stored");
						retVal.Returncode = DraleLiaConstants.lpwStoreError;
					}
				}
			}
			catch (Exception e)
			{
				// Any exception, including one thrown inside a handler without its own catch,
				// becomes lpwUnknownError (3999).
				log.Error("Worker:ActivateModule failed.", e);
				retVal.Returncode = DraleLiaConstants.lpwUnknownError;
			}

			// Call ticket key built from parts 1, 2 and 3 in that order, with part 2 taken from
			// this class.
			retVal.Ticket = SWUtil.getTicket(DraleLiaConstants.sCallTicketKey1 + sCallTicketKey2 + DraleLiaConstants.sCallTicketKey3);
			return retVal;
		}  // ActivateModule

		/// <summary>
		/// Core check key method.
		/// </summary>
		public LPResult doCheckKey(string project, string entrykey, WebProject
		    proj, DataWorker dw)

		{
			// With key checking switched off the result is lpwNoError and only the request is
			// stored.
			LPResult retVal = new LPResult();
			retVal.Returncode = DraleLiaConstants.lpwNoError;
			
			log.Debug("called doCheckKey(" + project + ", " + entrykey + ", Request=" + dw.getWASRequestID() + ")...");

			try 
			{
				if (proj.CheckActivationKeys)
				{
                    // Preset before the check; checkIncreaseAndSecureEntry sets onlyStoreRequest
                    // again in each of its branches.
                    dw.onlyStoreRequest = false;
					// A key check has no module, so an empty module name is passed; the try limit
					// and the "key must exist" rule come from the project's key settings.
					retVal.Returncode = checkIncreaseAndSecureEntry (project, "",
						entrykey, DraleLiaConstants.KEYTYPE_CHECKKEY, proj.NoOfAllowedKeyOccur, proj.ActivationKeyRequired, dw);
				}
				else
				{
                    dw.onlyStoreRequest = true;
					log.Warn("Key checking is off...");
				}
			}
			catch (Exception e)
			{
				log.Error("doCheckKey failed.", e);
				// Exceptions here give lpwUnhandledError (3998), unlike the 3999 reported by
				// ActivateModule's own catch.
				retVal.Returncode = DraleLiaConstants.lpwUnhandledError;
			}				
				
			return retVal;
		}  // doCheckKey			

		/// <summary>
		/// Core activate module method. Checks activation key (if configured) and
		/// starts ALG to generate answer keys.
		/// </summary>
		public LPResult doActivateModule(string project, string module, string entrykey,
		                                 WebProject proj, string regname, string instcode, int usedCopyProtection, DataWorker dw)
		{
			LPResult retVal = new LPResult();
			retVal.Returncode = DraleLiaConstants.lpwNoError;
			
			log.Debug("called doActivateModule(project=" + project + ", module=" + module + ", entrykey=" + entrykey + ", request=" +
			          dw.getWASRequestID() + ", regname=" + regname + ", instcode=" + instcode + ", usedCopyProtection= " +
			          Convert.ToString(usedCopyProtection) + ")...");

			try 
			{
				// CheckEntries gates the whole path, including key generation: when it is off no
				// ALG run happens, no keys are returned and the result is still lpwNoError.
				if (proj.CheckEntries)
				{
                    dw.onlyStoreRequest = false;
					// ALG only runs when the entry key passed the check; otherwise its error code
					// is returned without generating keys.
					retVal.Returncode = checkIncreaseAndSecureEntry (project, module,
						entrykey, DraleLiaConstants.KEYTYPE_ACTIVATEMODULE, proj.NoOfAllowedEntryOccur, proj.EntryRequired, dw);
					if (retVal.Returncode == DraleLiaConstants.lpwNoError)
					{
						log.Debug("Now do ALG...");
						
						// Do ALG
                        ALGWorker wrkw = new ALGWorker();
                        // Filled by execALG through the ref argument; only read when execALG
                        // returns lpwNoError.
                        ALGkeys algOutput = new ALGkeys();

						string errStr = "";
						// The generator is started from the project's path, application and
						// config, with the module, customer name, install code and copy protection
						// of this request.
						int iErr = wrkw.execALG(proj.GeneratorPath, proj.GeneratorApp, proj.GeneratorConfig,
						                              module, regname, instcode, usedCopyProtection, ref algOutput, ref errStr);

						if (iErr == DraleLiaConstants.lpwNoError)
						{
							// store in output object
							string keys = "";
                            // The answer keys are recorded through the DataWorker and returned as
                            // one string in keys; their return code becomes the call result.
                            retVal.Returncode = algOutput.returnAndProtocollAnswerKeys(dbp, dw, ref keys);
							retVal.Keys = keys;
							log.Debug("returnAndProtocollAnswerKeys returns " + Convert.ToString(retVal.Returncode));

						} // ALG finished successfully
						else
						{
							// ALG has failed
							dw.invalidateTry (DraleLiaConstants.KEYTYPE_ACTIVATEMODULE);
							// After a failed ALG run the DataWorker invalidates the try for the
							// module key type, and the ALG error code and text go back to the
							// caller.
							log.Error("execALG failed with error " + iErr + ": " +
							          errStr);
							retVal.Returncode = iErr;
							retVal.Errormessage = errStr;
						}
						

					}  // ActivateModule
					else
						log.Debug("ActivateModule failed.");
				}
				else
				{
                    // With entry checking off only the request is stored.
                    dw.onlyStoreRequest = true;
					log.Warn("WASActivation check not activated.");
				}
			}
			catch (Exception e)
			{
				log.Error("doActivateModule failed.", e);
				retVal.Returncode = DraleLiaConstants.lpwUnhandledError;
			}				
				
			return retVal;

		}  // doActivateModule

		/// <summary>
		/// Hands the work to DataWorker.processDeactivateLicence; on any non-zero result the
		/// acknowledge type is reset to ACK_NONE so no rollback entry remains for this call.
		/// </summary>
		public LPResult doDeactivateLicence(string project, string entrykey,
		                                    DataWorker dw, WebProject proj)
		{
			LPResult retVal = new LPResult();
			retVal.Returncode = DraleLiaConstants.lpwNoError;
			
			log.Debug("called doDeactivateLicence(" + project + ", " + 
			       entrykey + ", Act=" + dw.getWASRequestID() + ")...");

			try 
			{
				retVal.Returncode = dw.processDeactivateLicence(project, entrykey, proj);
			}
			catch (Exception e)
			{
				log.Error("doDeactivateLicence failed.", e);
				retVal.Returncode = DraleLiaConstants.lpwUnhandledError;
			}				
			
			// some points we need to remove the (previously generated) ToAcknowledge entry
			if (retVal.Returncode != DraleLiaConstants.lpwNoError)
				dw.setAckType(DraleLiaConstants.ACK_NONE);
			
			return retVal;
		}  // doDeactivateLicence

		/// <summary>
		/// Has no try/catch, so an exception from processCheckLicence reaches ActivateModule's
		/// catch and is reported as lpwUnknownError. The product argument receives the request's
		/// module name.
		/// </summary>
		public LPResult doCheckLicence(string project, string entrykey,
		                               string product, string regname, int usedCopyProtection, string instcode, WebProject proj, DataWorker dw)		                          
		{
			LPResult retVal = new LPResult();
			retVal.Returncode = DraleLiaConstants.lpwNoError;
			
			log.Debug("called doCheckLicence(" + project + ", " + 
			       entrykey + ", Request=" + dw.getWASRequestID() + ")...");

			string keys = "";
			string errmsg = "";
			retVal.Returncode = dw.processCheckLicence(project, entrykey, product, regname, 
			                                           usedCopyProtection, instcode, proj, ref keys,
			                                           ref errmsg);
			retVal.Keys = keys;
			retVal.Errormessage = errmsg;
			
			return retVal;
		}  // doCheckLicence

		/// <summary>
		/// Decides whether an entry key may be used for this request, creates or updates its
		/// activation through the DataWorker, and in all cases writes the history result, active
		/// flag and, on failure, the acknowledge type.
		/// </summary>
		private int checkIncreaseAndSecureEntry (string project, string module, string entrykey,
            int keytype, int maxTries, bool entryRequired, DataWorker dw)
		{
			log.Debug("checkIncreaseAndSecureEntry(" + project + ", " + module +
				", " + entrykey + ", type=" + keytype + ", maxTries=" + maxTries
                + ", request=" + dw.getWASRequestID() + ")...");

			int iRetVal = DraleLiaConstants.lpwNoError;

			try 
			{
				// A negative count means the activation table could not be read; zero means the
				// key is new, and a positive count means an activation already exists.
				int iNoOfActKeys = dw.getNumberOfActivations (project, module, entrykey, keytype);
				if (iNoOfActKeys >= 0)
				{
					if (iNoOfActKeys == 0)
					{
                        dw.onlyStoreRequest = false;
                        if (keytype == DraleLiaConstants.KEYTYPE_CHECKKEY)
                        {
                            // For key checks, a key that appears as SentKey in an answer to a
                            // request of the same project is rejected, so keys handed out by this
                            // service cannot be entered as activation keys.
                            if (dbp.existsRecord("select * from tblAnswer w, tblWASRequest a where a.Projectname = '" +
                                sqlQuote(project) + "' and w.idxWASRequest = a.idWASRequest and w.SentKey = '" +
                                sqlQuote(entrykey) + "' "))
                            {
                                log.Warn("This key was sent by the web service and is not allowed to be inserted directly");
                                dw.onlyStoreRequest = true;
                                iRetVal = DraleLiaConstants.lpwKeyAlreadyUsed;
                            }
                        }
						// Try to find key in WASActivation table
						if (iRetVal == DraleLiaConstants.lpwNoError)
						{
							// A new key is refused when the project requires known keys; otherwise
							// a fresh activation is created for it.
							if (entryRequired)
							{
								log.Warn("Key " + entrykey + " could not be found in database!");
                                dw.onlyStoreRequest = true;
                                iRetVal = DraleLiaConstants.lpwKeyDoesNotExist;
							}
							else
							{
								log.Debug ("This key is a new one.");
                                dw.onlyStoreRequest = false;
                                dw.createWASActivation(project, module, entrykey, keytype);
							}
						}
					}
					else
					{
                        // Unlike the new-key branch, a known key always has its full request data
                        // stored, whatever the outcome of the checks below.
                        dw.onlyStoreRequest = false;
						// an Activation for this key was found, so do some checks
						
                        dw.processFoundActivation();
                        
                        // Used only for the reactivation checks below, which compare the install
                        // codes of this request with those of the found activation.
                        Instcodes ai = new Instcodes();
                        WebProject wp = webprojs.findProject(project);
                        if (wp != null)
                        {

                            // Status codes handled below: -1 maximum tries reached, -2 locked, -3
                            // error, 1 unlimited use, 0 still usable.
                            int iKeyStatus = dw.act.checkKeyOk(maxTries);
                            switch (iKeyStatus)
                            {
                                // With reactivation allowed, a matching install code set lets the
                                // exhausted key through and records history without counting a
                                // further try.
                                case -1:
                                    // Max tries reached, key not usable unless it is
                                    // a reactivation...
                                    if (wp.AllowReactivation)
                                    {
                                        if (ai.isThisAReActivation(dbp, dw.getWASActivationID(), dw.req,
                                            wp.CheckInstCodeTypes, wp.MinIdenticalInstcodes, wp.IgnoreLocalInstCodes))
                                        {
                                            log.Info("Reactivation of key");
                                            // entry History
                                            dw.enterHistoryWithoutTry(DraleLiaConstants.KEYTYPE_CHECKKEY);
                                        }
                                        else
                                        {
                                            log.Info("This key is already used and the call does not match an AllowReactivation condition");
                                            iRetVal = DraleLiaConstants.lpwKeyAlreadyUsed;
                                        }
                                    }
                                    else
                                    {
                                        log.Info("This key is already used and AllowReactivation is turned off");
                                        iRetVal = DraleLiaConstants.lpwKeyAlreadyUsed;
                                    }
                                    break;

                                // A locked key is refused with lpwKeyIsLocked (3018).
                                case -2:
                                    // key locked
                                    log.Info("This key is locked");
                                    iRetVal = DraleLiaConstants.lpwKeyIsLocked;
                                    break;

                                // An internal error in the check is reported to the caller as
                                // lpwKeyAlreadyUsed.
                                case -3:
                                    // default error
                                    log.Warn("Unknown error in CheckKeyOk");
                                    iRetVal = DraleLiaConstants.lpwKeyAlreadyUsed;
                                    break;

                                // Unlimited keys still get a history entry and have their try
                                // count increased.
                                case 1:
                                    log.Debug("Infinite usage of key");
                                    dw.enterHistoryAndIncTries(DraleLiaConstants.KEYTYPE_CHECKKEY);
                                    break;

                                // The reactivation test comes first, so a matching reinstallation
                                // does not use up one of the remaining tries.
                                case 0:
                                    if (wp.AllowReactivation && ai.isThisAReActivation(dbp, dw.getWASActivationID(), dw.req,
                                            wp.CheckInstCodeTypes, wp.MinIdenticalInstcodes, wp.IgnoreLocalInstCodes))
                                    {
                                        log.Debug("Key exists and is now reactivated");
                                        // entry History
                                        dw.enterHistoryWithoutTry(DraleLiaConstants.KEYTYPE_CHECKKEY);
                                    }
                                    else
                                    {
                                        log.Debug("Key exists but can be used another time");
                                        dw.enterHistoryAndIncTries(DraleLiaConstants.KEYTYPE_CHECKKEY);
                                    }
                                    break;

                                // Any other status gives lpwUnhandledError.
                                default:
                                    log.Debug("Unknown returncode of checkKeyok: " + iKeyStatus);
                                    iRetVal = DraleLiaConstants.lpwUnhandledError;
                                    break;
                            }        //switch iKeyStatus

                        }
                        else
                        {
                            log.Error("Error in checkIncreaseAndSecureEntry: Project '" + project +
                                "' is not configured!");
                            iRetVal = DraleLiaConstants.lpwUnhandledError;
                        }

					} // Key was found at all

                    
				}
				else
				{
					// Error at reading tblWASActivation
					log.Error("Error at reading from tblWASActivation");
					// A failed read of the activation table gives lpwDatabaseError (3009).
					iRetVal = DraleLiaConstants.lpwDatabaseError;
				}
			}
			catch (Exception e)
			{
				log.Error("checkIncreaseAndSecureEntry failed", e);
				iRetVal = DraleLiaConstants.lpwUnhandledError;
			}
			
            log.Debug("checkIncreaseAndSecureEntry returns " + iRetVal);
            // Runs on every path, including after an exception. For example, a locked key returns
            // 3018, so the history gets HIST_ACTIVATION_FAILED (101), HIST_ACTIVE_NO (2) and the
            // acknowledge type is cleared to ACK_NONE.
            if (iRetVal == DraleLiaConstants.lpwNoError)
            {
                dw.setHistResult(DraleLiaConstants.HIST_ACTIVATION_SUCC);
                dw.setHistActive(DraleLiaConstants.HIST_ACTIVE_YES);
            }
            else
            {
                dw.setHistResult(DraleLiaConstants.HIST_ACTIVATION_FAILED);
                dw.setHistActive(DraleLiaConstants.HIST_ACTIVE_NO);
                dw.setAckType(DraleLiaConstants.ACK_NONE);
            }
			
			return iRetVal;
		}  // checkIncreaseAndSecureEntry



		/// <summary>
		/// Ckeck for an acknowledge and perfom a rollback if neccessary.
		/// </summary>
		public int Acknowledge(string ip, string ticket, int ackID, bool ok)
		{
			// A positive acknowledge only deletes the pending row; a negative one first rolls back
			// the actions it covers.
			int iRetVal = DraleLiaConstants.lpwNoError;
			
			try 
			{
				log.Info("Called Acknowledge from ip " + ip);
				// The acknowledge is accepted only when its id exists and the request it belongs
				// to came from the same ip as this call; otherwise lpwSecurityError is returned.
				if (dbp.existsRecord("select * from tblToAcknowledge t, tblWASRequest a " +
				    "where t.idToAcknowledge = " + ackID + " and t.idxWASRequest = a.idWASRequest " +
				    "and a.IPAddress = '" + sqlQuote(ip) + "'"))
				{
					log.Info ("IP " + ip + " of Acknowledge and WASRequest do match");
					
					// if not ok, we need to do a rollback
					if (!ok)
					{
						// Reads just the one acknowledge row and runs all its rollbacks; their
						// return code decides whether the row is deleted.
						log.Debug("negative Acknowledge, do rollback...");
						
						// get the coords
						ToAcknowledges wrko = new ToAcknowledges();
						if (wrko.readCollFromDB(dbp, "select * from tblToAcknowledge where idToAcknowledge = " + ackID))
						    iRetVal = wrko.doAllRollbacks(dbp);
						else
						{
							log.Error("Can not read ToAcknowledge record.");
							iRetVal = DraleLiaConstants.lpwDatabaseError;
						}
					}
					
					// The row stays in place when the rollback failed, so it remains pending.
					if (iRetVal == DraleLiaConstants.lpwNoError)
					  if (dbp.execQuery("delete from tblToAcknowledge where idToAcknowledge = " + ackID))
						log.Debug("ToAcknowledge entry removed.");
					else
					{
						log.Error("Failed to remove ToAcknowledge entry.");
						iRetVal = DraleLiaConstants.lpwStoreError;
					}

				} // IP etc ok
				else
				{
					log.Error("Acknowledge for non-existent record or from wrong ip.");
					iRetVal = DraleLiaConstants.lpwSecurityError;
				}
			}
			catch (Exception e)
			{
				log.Error("Acknowledge failed", e);
				iRetVal = DraleLiaConstants.lpwUnknownError;
			}
			
			return iRetVal;
		}

		/// <summary>
		/// Core refresh method.
		/// </summary>
		public int Refresh()
		{
			// Always reports lpwNoError, because refresh catches and logs its own failures.
			refresh();
            return DraleLiaConstants.lpwNoError;
		}

		/// <summary>
		/// Core version method.
		/// </summary>
		public string Version(bool fullInfo)
		{
			string sVersion;
			// The full assembly name includes name, version, culture and public key token;
			// otherwise only the four-part version number is returned.
			if (fullInfo)
				sVersion = Assembly.GetExecutingAssembly().GetName().FullName;
			else
				sVersion = Assembly.GetExecutingAssembly().GetName().Version.ToString();

			log.Info ("Called Version returns " + sVersion);
			return sVersion;
		}

		/// <summary>
		/// Core test configuration method.
		/// </summary>
		public string TestConfiguration(string project, string moduleID)
		{
	        // Appends one line per check to the report; any failed check sets bResult to false,
	        // which also suppresses the trial activation at the end.
	        string sMsg = "";
	        bool bResult = true;
	        
	        try 
	        {
	        	// The config is reloaded before testing so the report reflects the files as they
	        	// are now.
	        	log.Info("Called TestConfiguration for project " + project + "/" + moduleID);
		        
	        	// refresh config
	        	refresh();
		        
		        // 1. Test if configured log4net & config file exists
		        sMsg 			= sMsg + "Checking log.config: " + DraleLiaConstants.crlf;
		        // Both file checks use the same settings and defaults as the running service, so a
		        // missing file here is the one the service would fail to read.
		        string logCfg 	= SWUtil.getAppConfig("logconfig", "log.config");
		        if (File.Exists(logCfg))         
		        	sMsg = sMsg + "configured file '" + logCfg + "' found." + DraleLiaConstants.crlf;
		        else
		        {
		        	sMsg = sMsg + ">>> configured file '" + logCfg + "' NOT found." + DraleLiaConstants.crlf;
		        	bResult = false;
		        }
		        
		        sMsg = sMsg + "Checking licprotectorws.config: " + DraleLiaConstants.crlf;
		        string sClientConfigPath = SWUtil.getAppConfig("licprotectorwsconfig", "licprotectorws.config");
		        if (File.Exists(sClientConfigPath))         
		        	sMsg = sMsg + "configured file '" + sClientConfigPath + "' found." + DraleLiaConstants.crlf;
		        else
		        {
		        	sMsg = sMsg + ">>> configured file '" + sClientConfigPath + "' NOT found." + DraleLiaConstants.crlf;
		        	bResult = false;
		        }
		        
		        // 2. Test Database
		        sMsg = sMsg + "Checking database: " + DraleLiaConstants.crlf;
		        try
		        {
	                // The handle from refresh may be closed if its open failed, so the test opens
	                // it again before reading.
	                if (!dbp.Open)
                        dbp.open("", "", true);

                    WASRequests wrko = new WASRequests();
		        	// Reading id 0 only tests that the table can be queried; success does not
		        	// depend on whether any row is returned.
		        	if (wrko.readCollFromDB(dbp, "select * from tblWASRequest where idWASRequest = 0"))
		        		sMsg = sMsg + "  Reading...ok" + DraleLiaConstants.crlf;
		        	else
		        	{
		        		sMsg = sMsg + "  Reading...failed" + DraleLiaConstants.crlf;
		        		bResult = false;
		        	}
		        	// and now test writing
		        	if (bResult)
		        	{
		        		try 
		        		{
                            // Writes a marker row and deletes it again by the same Projectname;
                            // setFree in finally releases the query even when execSQL throws.
                            SJQuery q = dbp.SJQuery;
                            try
                            {
                                q.SQL = "insert into tblWASRequest(Projectname) values ('##only a test##')";
                                q.execSQL();
                                sMsg = sMsg + "  Writing...ok" + DraleLiaConstants.crlf;

                                q.SQL = "delete from tblWASRequest where Projectname = '##only a test##'";
                                q.execSQL();
                            }
                            finally
                            {
                                q.setFree();
                            }
		        		
		        		}
		        		catch (Exception e) 
		        		{
		        			sMsg = sMsg + "  >>> writing failed with '" + e.Message + "'" + DraleLiaConstants.crlf;
		        			bResult = false;
		        		}
		        	}

		        	// and finally check version
		        	int iVersion = dbp.getInt("select max(VersionNo) as maxvers from tblVersion", "maxvers", 0);
		        	// The schema must be at least version 20500; getInt falls back to 0, so an
		        	// empty tblVersion fails this test.
		        	if (iVersion >= 20500)
		        		sMsg = sMsg + "  Version(" + iVersion + ")...ok" + DraleLiaConstants.crlf;
		        	else
		        	{
		        		sMsg = sMsg + "  Version(" + iVersion + ") too old...failure" + DraleLiaConstants.crlf;
		        		bResult = false;
		        	}
		        }
		        catch (Exception e) 
		        {
		        	sMsg = sMsg + "  >>> database connection failed with '" + e.Message + "'" + DraleLiaConstants.crlf;
		        	bResult = false;
		        }

		        // 3. More test only makes sense if at least one project could be read.
		        if (webprojs.Count == 0)
		        {
		        	// With no projects the project tests and the trial activation are skipped.
		        	sMsg = sMsg + "  >>> no projects configured in licprotectorws.config." + DraleLiaConstants.crlf;
		        	bResult = false;
		        }
		        else
		        {
		        	// An empty project name tests every configured project, and the overall result
		        	// is the AND of all single results.
		        	if (project.Equals(""))
		        	{
		        		// Test all
		        		sMsg = sMsg + "Checking all projects:" + DraleLiaConstants.crlf;
			            // iterate through all projects
			            for (int i=0; i < webprojs.Count; i++)
			            {
			            	bool bSingleResult = true;
			            	bool bActivated = false;
			            	
			            	// Each project appends its own report text and sets its own result
			            	// through the ref arguments.
			            	sMsg = sMsg + ((WebProject) webprojs[i]) .testConfiguration(
			            	                 ref bSingleResult, ref bActivated);
			            	bResult = bResult && bSingleResult;
			            }
		        	}
		        	else
		        	{
		        		// Test only one project
		        		WebProject wp = webprojs.findProject (project);
		        		if (wp == null)
		        		{
		        			sMsg = sMsg + "  >>> project '" + project + 
		        				"' could not be found in licprotectorws.config." + DraleLiaConstants.crlf;
		        			bResult = false;
		        		}
		        		else
		        		{
	            			bool bSingleResult = true;
	            			bool bActivated = false;
		        			sMsg = sMsg + wp.testConfiguration(
		        			    ref bSingleResult, ref bActivated);
		        			bResult = bResult && bSingleResult;
		        		}
		        	}
		        	
		        	// 4. Now try webregister as a dummy, but only if
		        	// all was fine to now.
		        	if (bResult && !project.Equals("") && !moduleID.Equals(""))
		        	{
                        // The trial runs through the full ActivateModule path from the loopback
                        // address, so it writes a real request and activation to the database; the
                        // entry key includes the current time so each run uses a new key.
                        string ip = "127.0.0.1";
		        		LPRequest req = new LPRequest();
		        		req.Customername = "TestConfiguration";
		        		req.EMailAdr = "support@vendor.example";
		        		req.EntryKey = "TestConfiguration-" + System.DateTime.Now.ToString();
		        		// Nine install codes separated by semicolons, so getValidInstcode has a
		        		// code to choose from.
		        		req.InstCodes = "11111111;22222222;33333333;44444444;55555555;66666666;77777777;88888888;99999999;";
		        		req.LicFileDate = System.DateTime.Now;
		        		req.LicFileID = "1";
		        		req.LicFileVersion = 2300;
		        		req.LPVersion = "2.3";
		        		req.Modulename = moduleID;
		        		req.OEMName = "TestConfiguration";
		        		req.Projectname = project;
		        		// KEYTYPE_ACTIVATEMODULE and REQ_ACTIVATEMODULE are both 2, so
		        		// ActivateModule dispatches this as a module activation.
		        		req.Requesttype = DraleLiaConstants.KEYTYPE_ACTIVATEMODULE;
		        		req.RunNo = 1;
		        		// Request ticket built from key parts 1, 2 and 3, with part 2 taken from
		        		// DraleLiaConstants.
		        		req.Ticket = SWUtil.getTicket(sTicketKey1 + DraleLiaConstants.sTicketKey2 + sTicketKey3);
				        sMsg = sMsg + "Test WebRegister for project " + project + 
                            " and module " + moduleID + ":" + DraleLiaConstants.crlf;

		        		LPResult res = ActivateModule(req, ip);
                        if (res.Returncode == DraleLiaConstants.lpwNoError)
		        		{
		        			// The key string is read as pairs and only the first item of each pair
		        			// is listed; for example "A;x;B;y" splits into 4 parts, reported as 2
		        			// keys, A and B.
		        			string[] keys = res.Keys.Split(';');
		        			sMsg = sMsg + "  successful: Set WebActivation to " + 
		        			    Convert.ToString(res.NewWebActivationState) + ". Created " +
		        			    Convert.ToString(keys.Length/2) + " keys:" + DraleLiaConstants.crlf;
		        			for (int i=0; i < keys.Length; i = i  + 2)
		        				sMsg = sMsg + "    Key " + Convert.ToString(i/2 + 1) + ": " + keys[i] + DraleLiaConstants.crlf;
		        		}
		        		else
		        		{
		        			sMsg = sMsg + "  >>> failed with error " + Convert.ToString(res.Returncode) + DraleLiaConstants.crlf;
		        			sMsg = sMsg + "    " + res.Errormessage + DraleLiaConstants.crlf;
		        			bResult = false;
		        		}
		        	} // only if no errors to now, except no project given.

                }  //more tests (project works)

            }  // main try
	        catch (Exception e)
	        {
	        	// Any unexpected exception ends the tests and its message is appended to the
	        	// report.
	        	sMsg = sMsg + DraleLiaConstants.crlf;
	        	sMsg = sMsg + "Error at testing configuration: " + 
	        		e.Message;
	        	bResult = false;
	        }
	        
	        // Some messages dependent on test result is added
	        sMsg = sMsg + DraleLiaConstants.crlf;
	        sMsg = sMsg + DraleLiaConstants.crlf;
	        // The closing verdict depends only on bResult, so a single failed check marks the
	        // whole configuration as faulty.
	        if (bResult)
	        	sMsg = sMsg + "No problem recognized at testing configuration. Continue with further setup tests.";
	        else
	        	sMsg = sMsg + ">>> Problem at testing configuration. Please correct and try again!";

			return sMsg;
		}

		/// <summary>
		/// Core send customerinfo method.
		/// </summary>
		public int SendCustomerinfo (LPCustomerinfo cust)
		{
			// Starts as lpwUnhandledError and is overwritten on every path through the try.
			int iRetVal = DraleLiaConstants.lpwUnhandledError;
			
			try 
			{
				log.Info("Called SendCustomerinfo...");
				
				// check received data for completeness
				int iErr = cust.checkCustomerinfo(webprojs);
				// Any validation error is reported as lpwBadInput, without the detailed code
				// returned by checkCustomerinfo.
				if (iErr != DraleLiaConstants.lpwNoError)
					iRetVal = DraleLiaConstants.lpwBadInput;
				else
				{
					CustomerInfos wrka = new CustomerInfos();
					// The records already stored for this project and entry key are read first and
					// passed to saveCustomerInfo together with the new data.
					if (wrka.readCollFromDB (dbp, "select * from tblCustomerInfo where Projectname = '" + 
					                         sqlQuote(cust.Projectname) + 					             
					                         "' and EntryKey = '" + sqlQuote(cust.EntryKey) + "'"))
						iRetVal = cust.saveCustomerInfo (dbp, wrka);
					else
					{
						iRetVal = DraleLiaConstants.lpwDatabaseError;
						log.Error("Can not read CustomerInfo for '" +
						          cust.Projectname + "', '" + cust.EntryKey + "'");
					}
				}
			}
			catch (Exception e)
			{
				log.Error("Worker:SendCustomerinfo failed.", e);
				iRetVal = DraleLiaConstants.lpwUnknownError;
			}
				
			return iRetVal;			
		} // SendCustomerinfo

		/// <summary>
		/// Escapes a value for use inside a quoted SQL string literal.
		/// </summary>
		private static string sqlQuote(string value)
		{
			// Null becomes an empty string; otherwise each single quote is doubled, so "it's"
			// becomes "it''s" inside the quoted SQL literal.
			if (value == null)
				return "";
			return value.Replace("'", "''");
		}
		
	}  // class	

}  // namespace DraleLia
