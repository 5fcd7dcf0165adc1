namespace de.renvonex.common.swbase
{
    /// <summary>
    /// Constants used in SWBase
    /// </summary>
    public struct SWBaseConstants
	{
		/* SJQuery (query status) */
		public const int QRY_NEW			= 0;			//!< query is new, no query given
		/// <summary>
		/// QRY_NEW is 0 and the other states use 1, 2 and 4.
		/// </summary>
		public const int QRY_INIT			= 1;			//!< Hard initalized by SWBase, no PreparedStatement
		public const int QRY_FREE			= 2;			//!< query is not used, has query, maybe prepared query
		public const int QRY_USED			= 4;			//!< USED

		/* obj status */
		public const int OS_NEW				= 1;
		public const int OS_NORM			= 0;
		public const int OS_DELETE			= 2;
		public const int OS_DELETED			= 4;
		
		/* INFO-codes for SJDBProperty::insertObject */
		public const int INFO_EFGD_FAILED							= -107;
		public const int INFO_EFOD_FAILED							= -106;
		public const int INFO_READ_FAILED							= -105;   // Read Error
		public const int INFO_INSERT_FAILED							= -104;  // 2.2, was GDBP_INSERTOBJECTFAILED
		public const int INFO_UPDATE_FAILED							= -103;  // 2.2, was GDBP_UPDATEOBJECTFAILED
		public const int INFO_DELETE_FAILED							= -102;  // 2.2, was GDBP_DELETEOBJECTFAILED
		public const int INFO_INTERNAL_ERROR						= -101; // 2.2, was GDBP_INTERNAL_ERROR
        public const int INFO_NOINFO = 0;                              // 2.2, was GDBP_INSERTED	 0
		// Constants for INFO and WARNING > 100
		public const int INFO_NOCONFLICT							= 100;  // 2.2, was GDBP_WARN_IGNORE_THIS	100
		public const int INFO_RECORD_WAS_DELETED					= 101;  // 2.2, was GDBP_DB_DELETED		101
		public const int INFO_OTHERUSER_HAS_DATALOSS_DUE_TS			= 102;  // 2.2, was GDBP_DB_DIRTY	102
		public const int INFO_DATALOSS_DUE_TS						= 103;  // 2.2, was GDBP_LOCAL_DIRTY	103
		public const int INFO_OTHERUSER_HAS_DATALOSS_DUE_USER_PRIORITY= 104;  // 2.2, was GDBP_DB_DIRTY_DUE_PRIO	104
		public const int INFO_DATALOSS_DUE_USER_PRIORITY			= 105;  // 2.2, was GDBP_LOCAL_DIRTY_DUE_PRIO	105
		public const int INFO_OTHERUSER_HAS_DATALOSS_DUE_LOSTUPDATE_POLICY = 106;//2.2, was GDBP_DB_DIRTY_DUE_LP	106
		public const int INFO_DATALOSS_DUE_LOSTUPDATE_POLICY				= 107;//2.2, was GDBP_LOCAL_DIRTY_DUE_LP	107
		public const int INFO_READ_SUCCEEDED						= 108;
		public const int INFO_INSERT_SUCCEEDED						= 109;
		public const int INFO_UPDATE_SUCCEEDED						= 110;
		public const int INFO_DELETE_SUCCEEDED						= 111;
		
		
		/* Fieldtypes */
		public const int FT_UNKNOWN				= 0;
		/// <summary>
		/// Each value is a separate bit, so combinations such as FT_DATABASE | FT_DBKEY = 3 stay
		/// distinguishable.
		/// </summary>
		public const int FT_DATABASE			= 1;
		public const int FT_DBKEY				= 2;
		public const int FT_DBKEYID				= 4;
		public const int FT_ADD					= 8;
		public const int FT_DYNAMIC				= 16;
		public const int FT_DBIFEXISTS			= 32;

		/* datatypes */
	    // taken out of SJQuery to reunify to avoid potential confusion during casting (CC later).
		
		public const int BIGINT= 20;             //!< retrieved as java.long*
		public const int INTEGER= 3;             //!< retrieved as java.lang.Integer
		public const int SMALLINT= 2;         //!< retrieved as java.lang.Integer
		public const int TINYINT= 16;          //!< retrieved as java.lang.Integer
	
		public const int CHAR= 129;              //!< retrieved as java.lang.String
		public const int VARCHAR= 200;           //!< retrieved as java.lang.String
		public const int LONGVARCHAR= 201;       //!< retrieved as java.lang.String
		public const int BOOLEAN= 11;            //!< retrieved as java.lang.Boolean
		public const int FLOAT= 4;             //!< retrieved as java.lang.Float
		public const int DOUBLE= 5;           //!< retrieved as java.lang.Double
		public const int NUMERIC= 131;             //!< retrieved as java.math.BigDecimal
		public const int DATE= 133;              //!< retrieved as java.lang.Date
		public const int TIME= 134;              //!< retrieved as java.lang.Time
		public const int TIMESTAMP= 135;         //!< retrieved as java.lang.Timestamp
		public const int OTHER= 13;              //!< These are SWB custom datatypes.

		/* FIELDTYPES */
		public const int FKTOVERWRITE=0;
		/// <summary>
		/// Sequential values from 0 to 5, not bits, so only one applies at a time.
		/// </summary>
		public const int FKTIGNORE=1;
		public const int FKTSUM=2;
		public const int FKTSUB=3;
		public const int FKTMULT=4;
		public const int FKTDIV=5;

		public const string SWDELIMETER					    = "@@"; /*!< default delimiter */
		
		/// <summary>
		/// The flag means null allowed, so NULLOK is true and NOTNULL is false.
		/// </summary>
		public const bool NOTNULL				= false; 
		public const bool NULLOK				= true; 

		/*! minimum number of sjquery objects.*/
		public const int MINSJQUERIES			= 20;

		/*! maximum number of sjquery objects.*/
		public const int MAXSJQUERIES			= 100;

		public const int MODE_MSSQL				= 1; /*!< This means there is a true full (!) ms sql server jdbc */
		public const int MODE_OLEDB				= 2; /*!< This means there is an old Sun OLEDB Driver. This driver claims to be jdbc but is not... */
	}
}
