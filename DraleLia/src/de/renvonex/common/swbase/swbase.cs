/*
 * Wraps SQL Server access through ADO.NET in a small pool of reusable query objects, and gives
 * record objects a way to insert, update or delete themselves. SJDBProperty keeps the connection
 * string and checks the credentials in open. Only a successful open creates the SJQueries pool, so
 * it must come before the SJQuery property is read outside a transaction. Each caller takes an
 * SJQuery, sets SQL, runs open or execSQL, then calls close and setFree to hand it back. While a
 * transaction is active, every caller gets the same transactional query instead. SWBaseObject
 * picks its SQL from its object state, stores through this layer, and orders itself by the
 * collection's sort field.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Reflection;
using log4net;

namespace de.renvonex.common.swbase
{
	/// <summary>
	/// SJDBProperty.
	/// </summary>
	public class SJDBProperty
	{
		/// <summary>
		/// Written into the CreatedBy and ModifiedBy fields when SWBaseObject.storeInRecord inserts
		/// or updates a record.
		/// </summary>
		private string sCurrentUser = "";
		private bool bCheckConflicts = false;
		private string sDBName;
		private string sConnectionString;
		private string sUsername, sPassword;
		
		/// <summary>
		/// Becomes true only after the test connection in _open succeeds; close resets it but
		/// leaves the pool alone.
		/// </summary>
		private bool bOpen = false;
		/// <summary>
		/// Stays null until _open succeeds; the SJQuery getter dereferences it whenever no
		/// transaction is active.
		/// </summary>
		private SJQueries queries = null;
		private System.Collections.ArrayList alQueries;
		private int mode = SWBaseConstants.MODE_MSSQL;

		private static log4net.ILog log = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
		/// <summary>
		/// Shared state: each SJQuery reads this flag in open, execSQL, close and setFree, and
		/// commitTA and rollbackTA clear it.
		/// </summary>
		public bool inTransactionMode = false;
		/// <summary>
		/// The single query handed to every caller while inTransactionMode is set, so that all
		/// statements run inside one SqlTransaction.
		/// </summary>
		private SJQuery qryTA = null;

		public SJDBProperty(string databaseName, string connectionString)
		{
			alQueries = new System.Collections.ArrayList();
			if (log.IsDebugEnabled)
				log.Debug("SJDBProperty is instantiated for database '" + databaseName +
					"'");
			sConnectionString = connectionString;
			sDBName = databaseName;
		}
		/// <summary>
		/// Runs close, which only resets the open flag; the catch stops an error from escaping the
		/// finalizer.
		/// </summary>
		~SJDBProperty()
		{
			try
			{
				close();
			}
			catch(Exception ex)
			{
				log.Error("  error at SJDBProperty finalizing...", ex);
			}
		}

		public virtual string Databasename
		{
			get
			{
				return sDBName;
			}
		}

		public virtual string ConnectionString
		{
			get
			{
				return sConnectionString;
			}
			set
			{
				sConnectionString = value;
			}
		}

		/// <summary>
		/// Locks on this instance so that checking the flag and choosing a query happen as one
		/// step; whoever receives the query must later call setFree.
		/// </summary>
		public virtual SJQuery SJQuery
		{
			get
			{
				lock(this)
				{
					SJQuery qry;
					if(inTransactionMode)
					{
						log.Debug("Providing transactional query(" + System.Convert.ToString(qryTA.Index) + ")");
						qry = qryTA;
					}
					else
					{
						// The pool getter throws SWBaseException at its size limit instead of
						// returning null, so the warning below covers only an unexpected null.
						qry = queries.SJQuery;
						if(qry == null)
							log.Warn(" SJDBProperty.getSJQuery returning null!");
					}
					return(qry);
				}
			}

		}

		public virtual string CurrentUser
		{
			get
			{
				return sCurrentUser;
			}
			set
			{
				sCurrentUser = value;
			}

		}

		public virtual bool open(string theUser, string thePassword)
		{
			return _open(theUser, thePassword, false);
		}
		public virtual bool open(string theUser, string thePassword, bool throwException)
		{
			return _open(theUser, thePassword, throwException);
		}

		/// <summary>
		/// Adds User ID and Password to the stored connection string only if they are missing, and
		/// changes sConnectionString in place. Example: "Data Source=x" with user u and password p
		/// becomes "Data Source=x;User ID=u;Password=\"p\"". A trial connection then proves the
		/// credentials before the pool is built.
		/// </summary>
		public virtual bool _open(string theUser, string thePassword, bool throwException)
		{
			bool res = false;
			if (log.IsDebugEnabled)
				log.Debug("called SJDBProperty.open('" + theUser + "','***') ...");

			try
			{
				sUsername = theUser;
				sPassword = thePassword;

				// Prüfen ob User im ConnectionString vorhanden: wenn nicht, ergänzen
				// Prüfen ob Password im ConnectionString vorhanden: wenn nicht, ergänzen
				string  username = SWUtil.extractParamValue(sConnectionString, "user id");
				if(username.Trim().Equals(""))
				{
					log.Debug(" no 'user id' in connection string. Using user '" + theUser + "'...");
					if(!sConnectionString.EndsWith(";"))
						sConnectionString += ";";
					sConnectionString = sConnectionString + "User ID=" + theUser;
				}
				else
					log.Debug("  found and use 'user id' in connection string...");

				string password = SWUtil.extractParamValue(sConnectionString, "Password");
				if(password.Trim().Equals(""))
				{
					log.Debug(" no 'Password' in connection string. Using password from open...");
					if(!sConnectionString.EndsWith(";"))
						sConnectionString += ";";
					// quoted, so that a ';' or '"' in the password stays part of it
					sConnectionString = sConnectionString + "Password=\"" + thePassword.Replace("\"", "\"\"") + "\"";
				}
				else
					log.Debug("  found and use 'Password' in connection string...");

				log.Debug("Test of connection...");
				// The trial connection is opened and closed only to validate the string; each
				// query opens its own connection later.
				SqlConnection conn = new SqlConnection(ConnectionString);
				conn.Open();
				log.Debug("  Connection successfully opened.");
				conn.Close();

				res = true;
				// The open flag and a fresh pool are set only on success; on failure res stays
				// false and queries keeps its previous value, which is null on the first call.
				bOpen = true;

				if (log.IsDebugEnabled)
					log.Debug(" successfully opened.");
				// queries anlegen
				queries = new SJQueries(this);
			}
			catch(Exception ex)
			{
				// When throwException is set, the error goes to the caller unlogged; otherwise it
				// is logged and false is returned.
				if (throwException)
					throw ex;
				log.Error(" open failed!", ex);
			}
			if (log.IsDebugEnabled)
				log.Debug("leaving SJDBProperty.open() with result " + res);
			
			return res;
		}

		public virtual void close()
		{
			if (log.IsDebugEnabled)
				log.Debug(" SJDBProperty: closing...");
			bOpen = false;
		}

		public virtual bool Open
		{
			get
			{
				return bOpen;
			}

		}

		/// <summary>
		/// Returns true when the query yields at least one row. The query is closed and freed on
		/// both the success and the error path, and the error is rethrown after that cleanup.
		/// </summary>
		public virtual bool existsRecord(string sSQL)
		{
			if (log.IsDebugEnabled)
				log.Debug("called SJDBProperty.existsRecord('" + sSQL + "')...");

			bool res = false;
			// nun die SQL
			SJQuery qry = this.SJQuery;
			try 
			{
				qry.SQL = sSQL;
				qry.open();
				// Read moves to the first row, and its result is the answer, so the columns
				// selected do not matter.
				res = qry.ResultSet.Read();
			}
			catch(Exception e)
			{
				log.Error("existsRecord(" + sSQL + ") failed.", e);
				qry.close();
				qry.setFree();
				throw e;
			}
			qry.close();
			qry.setFree();

			if (log.IsDebugEnabled)
				log.Debug("leaving SJDBProperty.existsRecord returning " + res);
			return res;
		}
		
		/// <summary>
		/// Returns true or throws; it never returns false.
		/// </summary>
		public virtual bool execQuery(string sSQL)
		{
			if (log.IsDebugEnabled)
				log.Debug("called SJDBProperty.execQuery('" + sSQL + "')...");

			bool res;
			SJQuery qry = this.SJQuery;
			try
			{
				qry.SQL = sSQL;
				qry.execSQL();
				res = true;
			}
			catch(Exception e)
			{
				log.Error("execQuery(" + sSQL + ") failed.", e);
				qry.close();
				qry.setFree();
				throw e;
			}
			qry.close();
			qry.setFree();

			if (log.IsDebugEnabled)
				log.Debug("leaving SJDBProperty.execQuery returning " + res);
			return res;
		}
		
		/// <summary>
		/// Reads the named column of the first row only; with no rows the result is 0. A NULL value
		/// makes Convert.ToInt32 throw, and the finally still frees the query.
		/// </summary>
		public int getInt(string sql, string field)
		{
			int res = 0;
			
			SJQuery qry = this.SJQuery;
			try
			{
				qry.SQL = sql;
				qry.open();
				if(qry.ResultSet.Read())
					res = System.Convert.ToInt32(qry.ResultSet[field]);
				qry.close();
			}
			catch(Exception exc)
			{
				throw exc;
			}
			finally
			{
				qry.setFree();
			}
			return res;
		}
		/// <summary>
		/// Any exception, such as bad SQL, an unknown column or a NULL value, yields defaultValue.
		/// A query with no rows still returns 0 from getInt, not defaultValue.
		/// </summary>
		public int getInt(string sql, string field, int defaultValue)
		{
			// Rückgabe von Int - , im Fehlerfall Default Wert
			int res = defaultValue;
			try
			{
				 res =getInt(sql,field);
			}
			catch(Exception)
			{
				return defaultValue;
			}
			return res;
		}
		/// <summary>
		/// Works like getInt but converts the first row's column to a string; with no rows it
		/// returns an empty string.
		/// </summary>
		public string getStr(string sql, string field)
		{
			string res = "";
			
			SJQuery qry = this.SJQuery;
			try
			{
				qry.SQL = sql;
				qry.open();
				if(qry.ResultSet.Read())
					res = System.Convert.ToString(qry.ResultSet[field]);
				qry.close();
			}
			catch(Exception exc)
			{
				throw exc;
			}
			finally
			{
				qry.setFree();

			}
			return res;
		}
		
		public virtual string getSQLTimestamp(System.DateTime dt)
		{
			string strTSstr = SWUtil.getDateTimeToMSSQLStr(dt);
			if (log.IsDebugEnabled)
				log.Debug(" SJDBProperty.getSQLTimestamp returning '" + strTSstr + "'");
			return strTSstr;
		}

		public virtual string getSQLDate(System.DateTime dt)
		{
			string strTSstr = SWUtil.getDateToMSSQLStr(dt);
			if (log.IsDebugEnabled)
				log.Debug(" SJDBProperty.getSQLDate returning '" + strTSstr + "'");
			return strTSstr;
		}

		/// <summary>
		/// Bit literals for SQL text: true gives "1", false gives "0".
		/// </summary>
		public virtual string getSQLBoolean(bool b)
		{
			string res;
			if (b)
				res = "1";
			else
				res = "0";
			if (log.IsDebugEnabled)
				log.Debug(" SJDBProperty.getSQLBoolean returning '" + res + "'");
			return res;
		}

		/// <summary>
		/// Convert.ToString uses the thread's current culture, so the decimal separator in the
		/// literal depends on that setting; getSQLDouble behaves the same way.
		/// </summary>
		public virtual string getSQLFloat(float f)
		{
			string res = System.Convert.ToString(f);
			if (log.IsDebugEnabled)
				log.Debug(" SJDBProperty.getSQLFloat returning '" + res + "'");
			return res;
		}
		public virtual string getSQLDouble(double d)
		{
			string res = System.Convert.ToString(d);
			if (log.IsDebugEnabled)
				log.Debug(" SJDBProperty.getSQLDouble returning '" + res + "'");
			return res;
		}
		/// <summary>
		/// The leading semicolon separates this from the statement it is appended to, and the
		/// selected value comes back in a column named id.
		/// </summary>
		public string addInsertStmtIDphrase()
		{
			string res = ";SELECT @@IDENTITY AS id";
			// dies muss an den SQL-Text in 2 SQL-Anweisungen auftrennen
			// und die 2. darf nicht per ExecSQL ausgeführt werden, sondern
			// muss per open() gestartet werden.
			return res;
		}
		/// <summary>
		/// Takes a query from the pool, opens its own connection and transaction, and only then
		/// sets the flag, because the getter would otherwise return the still-empty qryTA. A second
		/// call while a transaction is active returns false and leaves the running transaction
		/// alone. If startTA throws, the flag stays false and the error reaches the caller.
		/// </summary>
		public bool startTransaction()
		{
			bool result = true;
			if(inTransactionMode)
			{
				log.Warn("Already in Transaction Mode!");
				result = false;
			}
			else
			{
				qryTA = this.SJQuery;
				qryTA.startTA();
				inTransactionMode = true;
			}
			return result;
		}
		/// <summary>
		/// commitTA clears inTransactionMode before setFree runs, so setFree takes its
		/// non-transaction path: it closes the connection and marks the query QRY_FREE. If commitTA
		/// fails it also clears the flag, so the catch frees the query the same way and false is
		/// returned.
		/// </summary>
		public bool commit()
		{
			bool result = false;
			try
			{
				if(inTransactionMode)
				{
					log.Debug("Committing transaction...");
					qryTA.commitTA();
					qryTA.setFree();
					result = true;
				}
				else
				{
					log.Warn("Not in Transaction Mode, cannot commit.");
					result = false;
				}
			}
			catch(Exception e)
			{
				log.Error("Error at commiting transaction.", e);
				qryTA.setFree();
				result = false;
			}
			return result;
		}
		/// <summary>
		/// Mirrors commit: rollbackTA clears the flag first, so the following setFree gives the
		/// query back to the pool whether or not the rollback succeeded.
		/// </summary>
		public bool rollback()
		{
			bool result = false;
			try
			{
				if(inTransactionMode)
				{
					log.Debug("Rollback of transaction...");
					qryTA.rollbackTA();
					qryTA.setFree();
					result = true;
				}
				else
				{
					log.Warn("Not in Transaction Mode, cannot rollback.");
					result = false;
				}
			}
			catch(Exception e)
			{
				log.Error("Error at Rollback of transaction.", e);
				qryTA.setFree();
				result = false;
			}
			return result;
		}
	}// Ende Klasse SJDBProperty
	/// <summary>
	/// Holds the pooled queries for one SJDBProperty; it starts with MINSJQUERIES entries, and each
	/// query's Index equals its position in the list.
	/// </summary>
	public class SJQueries : System.Collections.ArrayList
	{

		/// <summary>
		/// Position of the query handed out last; the search starts just after it, so queries are
		/// tried round robin, and -1 makes the first search start at 0.
		/// </summary>
		private int lastqry = -1;
		private SJDBProperty dbp;

		private static log4net.ILog log = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
		// das haelt die Queries fuer eine DB
		public SJQueries(SJDBProperty dbp)
		{
			log.Debug("SJQueries instantiated...");
			this.dbp = dbp;
			for(int i = 0; i < SWBaseConstants.MINSJQUERIES; i++)
			{
				SJQuery q = new SJQuery(dbp, i);
				this.Add(q);
			}
		}

		/// <summary>
		/// Locks the list so that two callers cannot claim the same free query, then grows the pool
		/// up to MAXSJQUERIES when every entry is in use.
		/// </summary>
		public virtual SJQuery SJQuery
		{
			get
			{
				lock(this)
				{
					log.Debug("called SJQueries.getSJQuery...");
					SJQuery res = null;
					// suchen nach einem freien SJQuery
					for(int i = 0; i < this.Count; i++)
					{
						// Example: with Count 4 and lastqry 2, positions are tried in the order 3,
						// 0, 1, 2.
						int idx = (lastqry + i + 1) % this.Count;
						SJQuery q = (SJQuery)this[idx];
						// Any state other than QRY_USED counts as available, including QRY_INIT on
						// entries that have never been used.
						if(q.State != SWBaseConstants.QRY_USED)
						{
							q.State = SWBaseConstants.QRY_USED;
							res = q;
							lastqry = idx;
							log.Info("  use SJQuery (" + idx + ")");
							// Each hand-out gets a new connection and command, because setFree
							// sets the command to null outside a transaction.
							q.Connection = new SqlConnection(dbp.ConnectionString);
							q.Statement = new SqlCommand();
							break;
						}
						else
							log.Debug(" SJQuery (" + idx + ") is already used...");
					}
					if(res == null)
					{	// keinen Freien gefunden
						log.Info("  no free SJQuery found...");
						if(this.Count < SWBaseConstants.MAXSJQUERIES)
						{
							log.Info("    create a new SJQuery (" + this.Count + 1 +
								")...");
							// A new entry takes the next position as its Index and is marked used
							// before it is added, so no other caller can claim it.
							res = new SJQuery(dbp, this.Count);
							res.State = SWBaseConstants.QRY_USED;
							this.Add(res);
							lastqry = this.Count - 1;
						}
						else
						{	// zu viele
							log.Error("  limit (" + SWBaseConstants.MAXSJQUERIES +
								") exceeded.");
							throw new SWBaseException("Can not create new SJQuery. Too many in use!");
						}
							
					}
					if(res != null)
						log.Debug("use SJQuery no " + lastqry + "...");
					else
						log.Error("no SJQuery to return!");
					return(res);
				}
			}

		}

	}// class SJQueries

	/// <summary>
	/// SJQuery.
	/// </summary>
	public class SJQuery
	{
		private static log4net.ILog log = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		/// <summary>
		/// Position in the pool; iState moves from QRY_INIT to QRY_USED when handed out and to
		/// QRY_FREE in setFree.
		/// </summary>
		private int idx = -1;
		private int iState = SWBaseConstants.QRY_NEW;
		private SqlConnection con = null;
		private SqlCommand cmd = null;
		private SqlDataReader datareader = null;
		/// <summary>
		/// Set only by startTA; open and execSQL attach it to the command while the parent is in
		/// transaction mode.
		/// </summary>
		private SqlTransaction transaction = null;

		private SJDBProperty dbpParent;
		private string sSQLStmt;
		private long lRecordCount;

		/// <summary>
		/// Errors are logged rather than thrown, so a failed construction still returns an object
		/// whose connection or command may be null.
		/// </summary>
		public SJQuery(SJDBProperty dbp, int idx)
		{
			try
			{
				if(log.IsDebugEnabled)
					log.Debug("SJQuery no " + idx + " instantiates...");
				this.idx = idx;
				iState = SWBaseConstants.QRY_INIT;
				dbpParent = dbp;
				this.con = new SqlConnection(dbpParent.ConnectionString);
				this.cmd = new SqlCommand();
			}
			catch (Exception ex)
			{
				log.Error("Error creating a SJQuery", ex);
			}
		}

		public virtual string SQL
		{
			get
			{
				return sSQLStmt;
			}
			set
			{
				sSQLStmt = value;
			}

		}

		public virtual System.Data.SqlClient.SqlDataReader ResultSet
		{
			get
			{
				return datareader;
			}

		}

		public virtual SqlCommand Statement
		{
			get
			{
				return this.cmd;
			}
			set
			{
				this.cmd = value;
			}
		}

		public virtual int State
		{
			get
			{
				return iState;
			}
			set
			{
				iState = value;
			}
		}

		/// <summary>
		/// Closes any open reader and drops the command. Outside a transaction it also closes the
		/// connection and marks the query QRY_FREE so the pool can reuse it. During a transaction
		/// it keeps the connection and the QRY_USED state and only supplies a new command for the
		/// next statement on the shared query.
		/// </summary>
		public virtual void  setFree()
		{
			lock(this)
			{
				if(log.IsDebugEnabled)
					log.Debug("called SJQuery:setFree (" + Index + ")...");

				try
				{

					if(datareader != null)
					{
						datareader.Close();
						datareader = null;
					}
					if(cmd != null)
						cmd = null;
				
					// The parent's flag decides the path, so any query freed while a transaction
					// is active stays QRY_USED and is not returned to the pool.
					if(!dbpParent.inTransactionMode)
					{
						if(con.State == System.Data.ConnectionState.Open)
						{
							log.Debug("closing open connection in setFree");
							con.Close();
						}
						if(log.IsDebugEnabled)
							log.Debug("  return connection to pool.");
						this.State = SWBaseConstants.QRY_FREE;
					}
					else
					{
						Statement = new SqlCommand();
						log.Debug("Virtually setting free transactional query(" + Index + ").");
					}
				}
				catch(Exception e)
				{
					log.Error("SJQuery.setFree failed.", e);
				}
			}
		}

		public virtual int Index
		{
			get
			{
				return idx;
			}
		}
		/// <summary>
		/// Replaces the connection with a newly opened one and begins the transaction on it. On
		/// failure the parent's flag is still false, so setFree returns the query to the pool
		/// before the error is rethrown.
		/// </summary>
		public virtual void startTA()
		{
			try
			{
				if(log.IsDebugEnabled)
					log.Debug("called SJQuery:startTA()...");
				log.Debug("Create Connection in startTA");
				this.con = new SqlConnection(dbpParent.ConnectionString);
				this.con.Open();
				transaction = this.con.BeginTransaction();
			}
			catch(Exception e)
			{
				log.Error("Error at starting transaction.", e);
				setFree();
				throw;
			}
		}
		/// <summary>
		/// Clears the parent's transaction flag on success and on failure alike, so the parent
		/// leaves transaction mode even when Commit throws.
		/// </summary>
		public virtual void commitTA()
		{
			try
			{
				if(log.IsDebugEnabled)
					log.Debug("called SJQuery:commitTA()...");
				transaction.Commit();
				dbpParent.inTransactionMode = false;
				if(con.State == System.Data.ConnectionState.Open)
				{
					log.Debug("closing open connection in commitTA");
					con.Close();
				}

			}
			catch(Exception e)
			{
				log.Error("Error at commiting transaction.", e);
				dbpParent.inTransactionMode = false;
				throw;
			}
		}
		public virtual void rollbackTA()
		{
			try
			{
				if(log.IsDebugEnabled)
					log.Debug("called SJQuery:rollbackTA()...");
				transaction.Rollback();
				dbpParent.inTransactionMode = false;
				if(con.State == System.Data.ConnectionState.Open)
				{
					log.Debug("closing open connection in rollbackTA");
					con.Close();
				}

			}
			catch(Exception e)
			{
				log.Error("Error at transaction Rollback.", e);
				dbpParent.inTransactionMode = false;
				throw;
			}
		}
		/// <summary>
		/// Reuses the connection while it is open, which is the case during a transaction;
		/// otherwise it opens a new one that stays open until close or setFree. The command joins
		/// the transaction only when the parent's flag is set.
		/// </summary>
		public virtual void execSQL()
		{
			if(log.IsDebugEnabled)
				log.Debug("called SJQuery:execSQL()...");
			if(con.State != System.Data.ConnectionState.Open)
			{
				log.Debug("Create Connection in execSQL");
				this.con = new SqlConnection(dbpParent.ConnectionString);
				this.con.Open();
			}
			cmd.Connection = this.con;
			if(dbpParent.inTransactionMode)
				cmd.Transaction = this.transaction;
			cmd.CommandText = this.sSQLStmt;
			cmd.ExecuteNonQuery();
		}
		
		/// <summary>
		/// Opens a connection in the same way as execSQL and keeps the reader, which ResultSet
		/// exposes until close or setFree closes it.
		/// </summary>
		public virtual void  open()
		{
			if(log.IsDebugEnabled)
				log.Debug("called SJQuery:open()...");

			if(cmd == null)
				log.Error(" statement is NULL!");


			if(log.IsDebugEnabled)
				log.Debug(" executing Query '" + sSQLStmt + "'...");
			if(con.State != System.Data.ConnectionState.Open)
			{
				log.Debug("Create Connection in open");
				this.con = new SqlConnection(dbpParent.ConnectionString);
				this.con.Open();
			}
			cmd.Connection = this.con;
			cmd.CommandText = this.sSQLStmt;
			if(dbpParent.inTransactionMode)
				cmd.Transaction = this.transaction;
			// The reader needs the connection to stay open while rows are read, which is why
			// closing the connection is left to close or setFree.
			datareader = cmd.ExecuteReader();
	
			if(log.IsDebugEnabled)
				log.Debug("leaving SJQuery:open().");
			
			return ;
		}

		/// <summary>
		/// Closes the reader and, outside a transaction, the connection. It does not change State,
		/// so setFree is still needed to give the query back to the pool.
		/// </summary>
		public virtual void  close()
		{
			if(log.IsDebugEnabled)
				log.Debug("called SJQuery:close()...");
			
			if(datareader != null && ! datareader.IsClosed)
				datareader.Close();

			// a transaction keeps its connection open until commit or rollback
			if(!dbpParent.inTransactionMode && con.State == System.Data.ConnectionState.Open)
			{
				log.Debug("close Connection in close()");
				con.Close();
			}
		}

		public virtual SqlConnection Connection
		{
			get
			{
				return con;
			}
			set
			{
				this.con = value;
			}
		}

	} // end class SJQuery



	/// <summary>
	/// Exception, die in der SWBase zum Einsatz kommt.
	/// </summary>
	public class SWBaseException : System.SystemException
	{
		public SWBaseException():base()
		{
		}
		public SWBaseException(string sInfo): base(sInfo)
		{
		}
	}

	/// <summary>
	/// SWBaseObject.
	/// </summary>
	[Serializable]public class SWBaseObject : IComparable 
	{
		private static log4net.ILog log = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
		
		/// <summary>
		/// The owning collection supplies FieldDefs, the table name, Sortfield, SortAscending and
		/// the insert, update and delete counters.
		/// </summary>
		private SWBaseObjects collection = null;
		private SWDataFields fFields;
		private int fState = SWBaseConstants.OS_NEW;
		/// <summary>
		/// Outcome code of the last read or store, set alongside sLastInfo, which holds the
		/// matching error message.
		/// </summary>
		int fInfo = SWBaseConstants.INFO_NOINFO;
		private bool fInForm = false;
		
		private int fIndex = -1;
		private bool fChanged = false;
		private bool fValid = true;
		private bool fSelected = false;

		private string sLastInfo = "";

		public SWBaseObject()
		{
		}
		/// <summary>
		/// Gives the new object the index one past the collection's current MaxIdx.
		/// </summary>
		public virtual void initObject(SWBaseObjects coll)
		{
			if (log.IsDebugEnabled)
				log.Debug("called SWBaseObject.initObject(coll)...");
			initObject(coll, coll.MaxIdx + 1);
		}
		/// <summary>
		/// Must run before Fields or any field accessor is used, because fFields stays null until
		/// the field definitions are copied here.
		/// </summary>
		public virtual void initObject(SWBaseObjects coll, int theIndex)
		{
			if (log.IsDebugEnabled)
				log.Debug("called SWBaseObject.initObject(coll, " + theIndex + ")...");
			collection = coll;
			fIndex = theIndex;
			
			fFields = new SWDataFields(collection.FieldDefs);
			fFields.createAll();

			// Objekt und SWDataFields referenzieren sich gegenseitig
			fFields.Object = this;

		}
		public virtual SWBaseObjects Collection
		{
			get
			{
				return collection;
			}
			set
			{
				collection = value;
			}
		}

		public virtual string IDString
		{
			get
			{
				// Ermittlung des PrimaryKeys und als String zurückgeben
				return fFields.ID;
			}
		}

		public virtual SWDataFields Fields
		{
			get
			{
				return fFields;
			}
		}

		/// <summary>
		/// Skips OS_DELETED objects. On success it marks the object OS_NORM and unchanged; on
		/// failure it keeps the previous state, records the message and INFO_READ_FAILED, and
		/// returns false.
		/// </summary>
		public virtual bool readFromRecord(SJDBProperty dbp, System.Data.SqlClient.SqlDataReader ds)
		{
			if (log.IsDebugEnabled)
				log.Debug("called SWBaseObject.readFromRecord()...");
			bool res = true;
			if(fState != SWBaseConstants.OS_DELETED)
			{
				try
				{
					fFields.readFromRecord(ds);
					fState = SWBaseConstants.OS_NORM;
					fChanged = false;
					fValid = true;
					fInfo = SWBaseConstants.INFO_READ_SUCCEEDED;
					sLastInfo = "";
				}
				catch (Exception e)
				{
					log.Error("Error in SWBaseObject.readFromRecord(table " + collection.FieldDefs.Tablename + ").", e);
					sLastInfo = e.Message;
					res = false;
					fInfo = SWBaseConstants.INFO_READ_FAILED;
				}
			}
			else
				if (log.IsDebugEnabled)
					log.Debug("object is deleted: no read.");
			if (log.IsDebugEnabled)
				log.Debug("leaving SWBaseObject.readFromRecord() returning " + res);
			return res;
		}
		/// <summary>
		/// Chooses the SQL from the state: OS_NEW inserts, OS_NORM with changes updates, OS_DELETE
		/// deletes, and anything else does nothing. Errors are caught, so the method returns false
		/// with the state left as it was. setOrgData runs in every case, which makes the current
		/// values the new baseline even after a failure.
		/// </summary>
		public virtual bool storeInRecord(SJDBProperty dbp)
		{
			if (log.IsDebugEnabled)
				log.Debug("called SWBaseObject.storeInRecord()...");
			bool res = true;
			bool doStore = true;
			SJQuery sQRY = null;

			// Abbruch wenn das ganze Objekt nicht valide ist.
			if(!fValid)
				doStore = false;

			// nur speichern, wenn neues Object oder
			// wenn Objekt im OS_READ steht und Felder angefasst wurden.
			if((fState == SWBaseConstants.OS_NEW) || (fState == SWBaseConstants.OS_DELETE) || 
				((fState == SWBaseConstants.OS_NORM) && (fChanged || fFields.hasChanges())))
			{
				// some fields have been changed
				doStore = true;
				// A query is taken only when something will be stored; in transaction mode this is
				// the shared transactional query.
				sQRY = dbp.SJQuery;
			}
			else
				doStore = false;

			if(doStore)
			{
				if(fState == SWBaseConstants.OS_NEW)
				{
					if (log.IsDebugEnabled)
						log.Debug(" storeInRecord() inserting new...");
					// Insert

					// when a new record is inserted, the createdby-user und created-date
					// should be set.
					if(getFieldByName("CreatedBy") != null)
						fFields.setStringField("CreatedBy", dbp.CurrentUser);
					if(getFieldByName("Created") != null)
						fFields.setDateField("Created", System.DateTime.Now);

					try
					{
						string statement = "";
						// The code reads the result like this: 0 means a plain insert, 1 means the
						// statement also returns the new identity, and any other value is treated
						// as having no fields to insert.
						int insertRes = fFields.buildInsertStmt(dbp, collection.FieldDefs.Tablename, ref statement);
						sQRY.SQL = statement;
						if(insertRes == 0)
						{	// insert without ID
							sQRY.execSQL();
							// add the insert-Stat to the Info-Object
							collection.addIns();
						}
						else
							if(insertRes == 1)
						{	// insert with ID
							// The statement returns a row, so it runs through open instead of
							// execSQL, and the new key is read from the id column of the first
							// row.
							sQRY.open();
							sQRY.ResultSet.Read();
							if(!sQRY.ResultSet.HasRows)
								log.Warn("no rows for identity!");

							log.Debug("No of fields: " + System.Convert.ToInt32(sQRY.ResultSet.FieldCount));
							if(sQRY.ResultSet.IsDBNull(0))
								log.Warn("identity value is null!");
							int idVal = sQRY.ResultSet.IsDBNull(0) ? 0 : System.Convert.ToInt32(sQRY.ResultSet["id"]);
							if(!sQRY.ResultSet.IsDBNull(0))
								fFields.valueToIDField(idVal);
							else
								log.Warn("identity value is null!");
						}
						else
							log.Warn("no fields for INSERT-Operation!");
						
						// Runs for every insert result that did not throw, including the case with
						// no fields to insert.
						fState = SWBaseConstants.OS_NORM;
						fChanged = false;
						fValid = true;
						fInfo = SWBaseConstants.INFO_INSERT_SUCCEEDED;
						sLastInfo = "";
					}
					catch(Exception e)
					{
						sLastInfo = e.Message;
						log.Error("Error in SWBaseObject.storeInRecord().", e);
						log.Error("Failed insert-query: " + sQRY.SQL);
						res = false;
						fInfo = SWBaseConstants.INFO_INSERT_FAILED;
					}
				}
				else
					if(fState == SWBaseConstants.OS_NORM)
				{
					if(fChanged || fFields.hasChanges())
					{
						if (log.IsDebugEnabled)
							log.Debug(" storeInRecord() modifying..." + collection.FieldDefs.Tablename + " (" + fFields.getPKString(dbp) + ")");
						// Update

						// when a record is updated, the modifiedby-user und modified-date
						// should be set.
						if(getFieldByName("ModifiedBy") != null)
							fFields.setStringField("ModifiedBy", dbp.CurrentUser);
						if(getFieldByName("Modified") != null)
							fFields.setDateField("Modified", System.DateTime.Now);

						try
						{
							// An empty statement skips the update, leaving the state, the changed
							// flag and fInfo as they were.
							string updateStatement = fFields.buildUpdateStmt(dbp, collection.FieldDefs.Tablename);
							if(!updateStatement.Equals(""))
							{
								sQRY.SQL = updateStatement;
								sQRY.execSQL();
								collection.addUpd();
								fState = SWBaseConstants.OS_NORM;
								fChanged = false;
								fInfo = SWBaseConstants.INFO_UPDATE_SUCCEEDED;
								sLastInfo = "";
							}
						}
						catch(Exception e)
						{
							sLastInfo = e.Message;
							log.Error("Error in SWBaseObject.storeInRecord().", e);
							log.Error("Failed update-query: " + sQRY.SQL);
							res = false;
							fInfo = SWBaseConstants.INFO_UPDATE_FAILED;
						}
					}
				}
				else
					if(fState == SWBaseConstants.OS_DELETE)
				{
					if (log.IsDebugEnabled)
						log.Debug(" storeInRecord() deleting..." + collection.FieldDefs.Tablename + " (" + fFields.getPKString(dbp) + ")");
					// Delete
					sQRY.SQL = "DELETE FROM " + collection.FieldDefs.Tablename +
						" WHERE " + fFields.getPKString(dbp);
					try
					{
						sQRY.execSQL();
						collection.addDel();
						fState = SWBaseConstants.OS_DELETED;
						fInfo = SWBaseConstants.INFO_DELETE_SUCCEEDED;
						fChanged = false;
						sLastInfo = "";
					}
					catch(Exception e)
					{
						sLastInfo = e.Message;
						log.Error("Error in SWBaseObject.storeInRecord().", e);
						log.Error("Failed delete-query: " + sQRY.SQL);
						res = false;
						fInfo = SWBaseConstants.INFO_DELETE_FAILED;
					}
				}
			} // end if doStore
			// Org wird für Update und Delete gebraucht.
			setOrgData();
			// The query is freed after setOrgData, so a transactional query only gets a fresh
			// command and stays with the transaction.
			if(sQRY != null)
				sQRY.setFree();
			if (log.IsDebugEnabled)
				log.Debug("leaving SWBaseObject.storeInRecord() returning " + res);
			return res;
		}
		
		/// <summary>
		/// Get the field from the DataFields by fieldname
		/// </summary>
		/// <param name="sFName"></param>
		/// <returns>The field</returns>
		public virtual SWDataField getFieldByName(string sFName)
		{
			if(sFName == null)
				log.Warn("getFieldByName(null) will fail!");
			if(fFields == null)
				log.Warn("getFieldByName(" + sFName + ") on null-fields will fail!");
				

			return fFields.getItemByName(sFName);
		}

		public virtual string getFieldValString(string sFName, string sDef)
		{
			return fFields.fieldValString(sFName, sDef);
		}
		public virtual double getFieldValDouble(string sFName, double dDef)
		{
			return fFields.fieldValDouble(sFName, dDef);
		}
		public virtual bool getFieldValBoolean(string sFName, bool bDef)
		{
			return fFields.fieldValBoolean(sFName, bDef);
		}
		public virtual int getFieldValInteger(string sFName, int iDef)
		{
			return fFields.fieldValInteger(sFName, iDef);
		}
		public virtual void setOrgData()
		{
			if (log.IsDebugEnabled)
				log.Debug("called SWBaseObject.setOrgData()...");
			fFields.setOrgData();
		}
		public virtual void resetData()
		{
			if (log.IsDebugEnabled)
				log.Debug("called SWBaseObject.resetData()...");
			fFields.resetData();
		}

		public virtual bool getChanged()
		{
			return fChanged;
		}
		public virtual void setChanged(bool hasChanged)
		{
			this.fChanged = hasChanged;
		}
		public virtual bool isChanged()
		{
			return fFields.hasChanges();
		}
		public virtual int State
		{
			get
			{
				return fState;
			}
			set
			{
				this.fState = value;
			}
		}
		public virtual void logObject(bool showOrg)
		{
			string logText = "Object of " + collection.FieldDefs.Tablename + "\n---------------------------\n" +
				" state is " + State.ToString() + ", changed is " + getChanged().ToString() + 
				", index is " + Index.ToString() + "\n";
			
			log.Info(logText + fFields.getValuesToLog(showOrg) + "++++++++++++++++++++++++++++++++++");
		}
		public virtual int Index
		{
			get
			{
				return fIndex;
			}
			set
			{
				fIndex = value;
			}
		}
		/// <summary>
		/// A new object that was never stored goes straight to OS_DELETED, so no DELETE is sent. A
		/// stored object becomes OS_DELETE, and storeInRecord later issues the DELETE. Other states
		/// are left unchanged.
		/// </summary>
		public virtual void deleteMe()
		{
			if (log.IsDebugEnabled)
				log.Debug("called SWBaseObject.deleteMe()...");
			if(State == SWBaseConstants.OS_NEW)
			{
				State = SWBaseConstants.OS_DELETED;
				if (log.IsDebugEnabled)
					log.Debug("deleteMe() set idx " + Index + " to OS_DELETED");
			}
			if(State == SWBaseConstants.OS_NORM)
			{
				State = SWBaseConstants.OS_DELETE;
				if (log.IsDebugEnabled)
					log.Debug("deleteMe() set idx " + Index + " to OS_DELETE");
			}

		}
		public virtual bool Selected
		{
			get
			{
				return fSelected;
			}

			set
			{
				fSelected = value;
			}

		}

		public virtual string LastInfo
		{
			get
			{
				return sLastInfo;
			}
		}
		/// <summary>
		/// Compares by the collection's sort field according to that field's defined datatype. An
		/// empty Sortfield or a missing field gives 0, and a descending sort negates the result.
		/// The other object must have the same field; an unlisted datatype throws SWBaseException.
		/// </summary>
		public virtual int CompareTo(Object o)
		{
			int iResult = 0;
			SWBaseObject p = (SWBaseObject)o;
			
			// Vergleich also von this und dem Übergabeobject
			if(!(collection.Sortfield).Equals(""))
			{
				SWDataField myField = getFieldByName(collection.Sortfield);
				if(myField != null)
				{
					switch (myField.DatatypeFromDef)
					{
						case SWBaseConstants.SMALLINT:
						case SWBaseConstants.INTEGER:
						case SWBaseConstants.BOOLEAN:
						case SWBaseConstants.TINYINT:
						case SWBaseConstants.BIGINT:
						{
							// The result is the raw difference, not -1, 0 or 1. Example: values 7
							// and 3 give 4, and a descending sort turns that into -4.
							iResult = myField.AsInteger - p.getFieldByName(collection.Sortfield).AsInteger;
							break;
						}
						case SWBaseConstants.FLOAT:
						case SWBaseConstants.DOUBLE:
						case SWBaseConstants.NUMERIC:
						{
							iResult = myField.AsDouble.CompareTo(p.getFieldByName(collection.Sortfield).AsDouble);
							break;
						}
						case SWBaseConstants.DATE:
						case SWBaseConstants.TIME:
						case SWBaseConstants.TIMESTAMP:
						{
							iResult = myField.AsDate.CompareTo(p.getFieldByName(collection.Sortfield).AsDate);
							break;
						}
						case SWBaseConstants.CHAR:
						case SWBaseConstants.VARCHAR:
						case SWBaseConstants.LONGVARCHAR:
						{
							iResult = myField.AsString.CompareTo(p.getFieldByName(collection.Sortfield).AsString);
							break;
						}
						default:
						{
							throw new SWBaseException("compareTo: Datatype of field  " +
								myField.FieldnameFromDef + " is not supported yet.");
						}
					}	// Ende switch
				}
			}
			if(!collection.SortAscending)
				iResult *= -1;
			log.Debug("compareTo returns " + iResult);
			return iResult;
		}
	}// end class SWBaseObject
}
