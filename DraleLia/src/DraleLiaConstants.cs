namespace DraleLia
{
	public struct DraleLiaConstants
	{
		public const string ALGOUTPUTFILE = "algoutput.xml";
		public const string ALGORDERFILE = "lpweborder.xml";
		
		// different keytypes
		public const int KEYTYPE_STANDARD = 0;
		/// <summary>
		/// These values overlap KEYTYPE_CHECKKEY and KEYTYPE_ACTIVATEMODULE below, so a number
		/// alone does not tell which group is meant.
		/// </summary>
		public const int KEYTYPE_COPYPROTECT = 1;
		public const int KEYTYPE_COPYUNPROTECT = 2;

        /// <summary>
        /// Only lpwNoError is 0. Specific errors sit in the 3000 range, with 3998 and 3999 for
        /// unexpected failures.
        /// </summary>
        public const int lpwNoError = 0;

		// specific error codes
		public const int lpwLoadConfigFailed    = 3002;
		public const int lpwUnsufficientProjectData = 3003;
		public const int lpwUnknownInstCodeType = 3004;
		public const int lpwNoProjects          = 3005;
		public const int lpwBadInput            = 3006;
		public const int lpwUnknownRequesttype  = 3007;
		public const int lpwStoreError          = 3008;
		public const int lpwDatabaseError       = 3009;
		public const int lpwKeyAlreadyUsed      = 3010;
		public const int lpwUnknownProject      = 3011;
		public const int lpwBadALGOutput        = 3012;
        public const int lpwALGfailed = 3013;
		public const int lpwSecurityError       = 3014;
		public const int lpwKeyDoesNotExist     = 3015;
		public const int lpwLoadOutputFailed    = 3016;
		public const int lpwNoOutput            = 3017;
		public const int lpwKeyIsLocked         = 3018;
        public const int lpwFilteredByBlacklist = 3020;

        public const int lpwDeactivationNotPossible = 3030;

		public const int lpwUnknownError        = 3999;
		public const int lpwUnhandledError      = 3998;

		// Requesttype in tblWASRequest
		public const int REQ_CHECKKEY           = 1;
		public const int REQ_ACTIVATEMODULE     = 2;
        /// <summary>
        /// No request type uses 3. These are the values stored in tblWASRequest.
        /// </summary>
        public const int REQ_CHECKLICENCE = 4;
        public const int REQ_DEACTIVATELICENCE = 5;

		public const int KEYTYPE_CHECKKEY       = 1;
		public const int KEYTYPE_ACTIVATEMODULE = 2;
		public const int KEYTYPE_CHECKLICENCE   = 3;

		// tblWASActivation.iWebActivation codes
		public const int WEBACTIVATION_NONE     = 0;
		public const int WEBACTIVATION_REQUIRED = 1;
		public const int WEBACTIVATION_ACTIVATED= 2;
		public const int WEBACTIVATION_ERRONEOUS= 3;

		// ticket management
		public const string sTicketKey2     = "<TICKET_KEY_2>";
		public const string sCallTicketKey1 = "<CALL_TICKET_KEY_1>";
		public const string sCallTicketKey3 = "<CALL_TICKET_KEY_3>";
		
		// scrambling keys
		public const string KEYALGSCRAMBLE1 = "<SCRAMBLE_KEY_1>";
		
		// generic strings
		public const string crlf = "\n";               /*!< cr lf on this system */

		// codes for tblHistory
		public const int HIST_ACTIVATION_SUCC  = 1;
		/// <summary>
		/// A failure code is the matching success code plus 100, e.g. HIST_CHECKLICENCE_SUCC 2
		/// gives 102.
		/// </summary>
		public const int HIST_ACTIVATION_FAILED  = 101;
		public const int HIST_CHECKLICENCE_SUCC  = 2;
		public const int HIST_CHECKLICENCE_FAILED  = 102;
		public const int HIST_CHECKLICENCE_FREEZE  = 3;
		public const int HIST_CHECKLICENCE_FREEZE_FAILED  = 103;
		public const int HIST_DEACTIVATELICENCE_SUCC  = 4;
		public const int HIST_DEACTIVATELICENCE_FAILED  = 104;

		public const int HIST_ACTIVE_NEVER  = 0;
		public const int HIST_ACTIVE_YES  = 1;
		public const int HIST_ACTIVE_NO  = 2;

		// codes for to be acknowledged calls
		public const int ACK_NONE = 0;		/*!< no rollback neccessary/possible */
		/// <summary>
		/// Stored per pending acknowledge. ACK_NONE means the call leaves nothing to confirm or
		/// roll back.
		/// </summary>
		public const int ACK_STANDARD_NEW = 1;		/*!< check key with key is new, no rollback required */
		public const int ACK_STANDARD = 2;		/*!< check key rollback activation */
		public const int ACK_CHECKLIC_NEW = 3;		/*!< check licence with key is new, no rollback required */
		public const int ACK_CHECKLIC = 4;		/*!< check licence rollback activation */
		public const int ACK_DEACTIVATELIC = 5;		/*!< deactivate licence rollback */
		public const int ACK_CHECKLIC_FREEZE = 6;		/*!< check licence freeze rollback */
		public const int ACK_STANDARD_REACTIVATION  = 7;		/*!< reactivation of key, no rollback required */
        
        public const string DELIM_WS = "-+##.#";

	} // DraleLiaConstants

} // DraleLia
