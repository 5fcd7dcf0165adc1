using System;

namespace de.renvonex.common.swbase
{
	/// <summary>
	/// Creating a collection for a row class and reading its rows from the database.
	/// </summary>
	public partial class SWBaseObjects
	{
		private System.Type fObjectType;

		/// <param name="objectClass">full name of the row class, e.g. "DraleLia.WASRequest"</param>
		public SWBaseObjects(string objectClass)
		{
			InitBlock();
			sObjectname = objectClass;
			fObjectType = System.Type.GetType(objectClass);
			if (fObjectType == null)
				foreach (System.Reflection.Assembly a in AppDomain.CurrentDomain.GetAssemblies())
					if ((fObjectType = a.GetType(objectClass)) != null) break;
			fFieldDefs = new SWDataFieldDefs();
			listsize = -1;
			totalAtParts = -1;
			sSortfield = "";
			bSortAscending = true;
		}

		/// <summary>Replaces the collection by the rows of the query.</summary>
		public virtual bool readCollFromDB(SJDBProperty dbp, string sql)
		{
			if (log.IsDebugEnabled)
				log.Debug("called SWBaseObjects.readCollFromDB('" + sql + "')...");
			fSQL = sql;
			return readRows(dbp, sql, 0, -1);
		}

		/// <summary>Replaces the collection by len rows of the part query, from position pos on.</summary>
		public virtual bool readPartFromDB(SJDBProperty dbp, int pos, int len)
		{
			if (log.IsDebugEnabled)
				log.Debug("called SWBaseObjects.readPartFromDB(" + pos + ", " + len + ")...");
			listpos = pos;
			return readRows(dbp, partQuery, pos, len);
		}

		private bool readRows(SJDBProperty dbp, string sql, int pos, int len)
		{
			bool res = true;
			Clear();
			SJQuery qry = dbp.SJQuery;
			try
			{
				qry.SQL = sql;
				qry.open();
				int row = 0;
				while (qry.ResultSet.Read() && (len < 0 || row < pos + len))
				{
					if (row++ < pos) continue;
					SWBaseObject obj = (SWBaseObject)CreateNewInstance(fObjectType);
					obj.initObject(this, Count);
					res = obj.readFromRecord(dbp, qry.ResultSet) && res;
					Add(obj);
				}
				fTSread = DateTime.Now;
				qry.close();
			}
			catch (Exception e)
			{
				log.Error("SWBaseObjects.readRows(" + sql + ") failed.", e);
				res = false;
			}
			finally
			{
				qry.setFree();
			}
			return res;
		}
	}
}
