/*
 * Holds the column values of one row object and turns them into T-SQL text. SWDataFieldDefs lists
 * a table's columns, and createAll makes one SWDataField for each definition. readFromRecord fills
 * the fields from a data record and records those values as the originals, so hasChanged and
 * hasChanges report only later edits. buildInsertStmt, buildUpdateStmt and getPKString render the
 * fields through toSQL. The Fieldtype bit flags decide which fields are keys, which one is the
 * identity key and which are written.
 */
using System;
using System.Collections;
using System.Globalization;
using System.Reflection;
using System.Text;
using log4net;

namespace de.renvonex.common.swbase
{
	/// <summary>
	/// Definition of one column: name, datatype and fieldtype (SWBaseConstants), null allowed, length.
	/// </summary>
	public class SWDataFieldDef
	{
		public string Fieldname;
		public int Datatype;
		/// <summary>
		/// A bit set, tested against the SWBaseConstants FT_* flags by the helpers in SWDataFields.
		/// </summary>
		public int Fieldtype;
		public bool NullOk;
		/// <summary>
		/// Stays 0 when the column is added through the four-argument add.
		/// </summary>
		public int Length;

		public SWDataFieldDef(string fieldname, int datatype, int fieldtype, bool nullok, int length)
		{
			Fieldname = fieldname;
			Datatype = datatype;
			Fieldtype = fieldtype;
			NullOk = nullok;
			Length = length;
		}
	}

	/// <summary>
	/// The structure of a table as a collection of SWBaseObjects uses it.
	/// </summary>
	public class SWDataFieldDefs : ArrayList
	{
		private string sTablename = "";

		public virtual string Tablename
		{
			get { return sTablename; }
			set { sTablename = value; }
		}

		public virtual void add(string fieldname, int datatype, int fieldtype, bool nullok)
		{
			add(fieldname, datatype, fieldtype, nullok, 0);
		}

		public virtual void add(string fieldname, int datatype, int fieldtype, bool nullok, int length)
		{
			this.Add(new SWDataFieldDef(fieldname, datatype, fieldtype, nullok, length));
		}
	}

	/// <summary>
	/// The value of one column of one object, with the value read from the database (org).
	/// </summary>
	[Serializable]
	public class SWDataField
	{
		private SWDataFieldDef def;
		/// <summary>
		/// fValue is the current value. fOrgValue is the snapshot taken by setOrgData, and
		/// resetData goes back to it.
		/// </summary>
		private object fValue;
		private object fOrgValue;

		public SWDataField(SWDataFieldDef def)
		{
			this.def = def;
		}

		public virtual string FieldnameFromDef { get { return def.Fieldname; } }
		public virtual int DatatypeFromDef { get { return def.Datatype; } }
		public virtual int FieldtypeFromDef { get { return def.Fieldtype; } }

		/// <summary>True while the field holds no value (NULL in the database).</summary>
		public virtual bool Null
		{
			get { return fValue == null; }
			// Setting Null to false does nothing; only true clears the value.
			set { if (value) fValue = null; }
		}

		public virtual object Value
		{
			get { return fValue; }
			// DBNull is stored as null, so Null, the As* getters and toSQL all treat it as a
			// missing value.
			set { fValue = (value is DBNull) ? null : value; }
		}

		public virtual int AsInteger
		{
			// A null value reads as 0, so use Null to tell a missing value from a stored 0. The
			// typed setters store the value as given, with no conversion to the field's datatype;
			// toSQL converts by datatype later.
			get { return fValue == null ? 0 : Convert.ToInt32(fValue, CultureInfo.InvariantCulture); }
			set { fValue = value; }
		}

		public virtual double AsDouble
		{
			get { return fValue == null ? 0 : Convert.ToDouble(fValue, CultureInfo.InvariantCulture); }
			set { fValue = value; }
		}

		public virtual bool AsBoolean
		{
			get { return fValue != null && Convert.ToBoolean(fValue, CultureInfo.InvariantCulture); }
			set { fValue = value; }
		}

		public virtual DateTime AsDate
		{
			get { return fValue == null ? DateTime.MinValue : Convert.ToDateTime(fValue, CultureInfo.InvariantCulture); }
			set { fValue = value; }
		}

		public virtual string AsString
		{
			get
			{
				if (fValue == null) return "";
				// A DateTime is written as ISO text without fractions of a second, e.g.
				// 2020-01-02T03:04:05.
				if (fValue is DateTime) return SWUtil.getDateTimeToISOStr((DateTime)fValue);
				return Convert.ToString(fValue, CultureInfo.InvariantCulture);
			}
			set { fValue = value; }
		}

		/// <summary>Sets the value from its text, converted to the field's datatype.</summary>
		public virtual void putAsString(string s)
		{
			if (s == null) { fValue = null; return; }
			// A text that does not fit the datatype makes Convert throw, and the field keeps its
			// old value. For a boolean field, any text that isSStrYes rejects gives false.
			switch (SWDataFields.kindOf(def.Datatype))
			{
				case 'i': fValue = Convert.ToInt32(s, CultureInfo.InvariantCulture); break;
				case 'd': fValue = Convert.ToDouble(s, CultureInfo.InvariantCulture); break;
				case 'b': fValue = SWUtil.isStrYes(s); break;
				case 't': fValue = Convert.ToDateTime(s, CultureInfo.InvariantCulture); break;
				default: fValue = s; break;
			}
		}

		public virtual bool hasChanged()
		{
			// This uses object.Equals on boxed values, so values of different types count as
			// changed even when their numbers match. For example, a long 1 read from a bigint
			// column and then set to 1 through AsInteger (an int) is reported as changed.
			return !Equals(fValue, fOrgValue);
		}

		public virtual void setOrgData() { fOrgValue = fValue; }
		public virtual void resetData() { fValue = fOrgValue; }

		/// <summary>The value as a T-SQL literal.</summary>
		public virtual string toSQL(SJDBProperty dbp)
		{
			// A null value gives NULL whatever the datatype is.
			if (fValue == null) return "NULL";
			switch (SWDataFields.kindOf(def.Datatype))
			{
				case 'i': return Convert.ToString(AsInteger, CultureInfo.InvariantCulture);
				case 'd': return Convert.ToString(AsDouble, CultureInfo.InvariantCulture);
				case 'b': return dbp.getSQLBoolean(AsBoolean);
				case 't': return "'" + dbp.getSQLTimestamp(AsDate) + "'";
				// Single quotes are doubled, so it's becomes 'it''s'.
				default: return "'" + AsString.Replace("'", "''") + "'";
			}
		}
	}

	/// <summary>
	/// The fields of one SWBaseObject, built from the definitions of its collection.
	/// Lookup by name ignores case, as SQL Server's column names do.
	/// </summary>
	[Serializable]
	public class SWDataFields : ArrayList
	{
		private static log4net.ILog log = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
		private SWDataFieldDefs defs;
		private SWBaseObject fObject;

		public SWDataFields(SWDataFieldDefs defs)
		{
			this.defs = defs;
		}

		public virtual SWBaseObject Object
		{
			get { return fObject; }
			set { fObject = value; }
		}

		/// <summary>i integer, d floating point, b boolean, t date/time, s text.</summary>
		internal static char kindOf(int datatype)
		{
			// A datatype not listed here is handled as text, both in putAsString and in toSQL.
			switch (datatype)
			{
				case SWBaseConstants.BIGINT: case SWBaseConstants.INTEGER:
				case SWBaseConstants.SMALLINT: case SWBaseConstants.TINYINT: return 'i';
				case SWBaseConstants.FLOAT: case SWBaseConstants.DOUBLE: case SWBaseConstants.NUMERIC: return 'd';
				case SWBaseConstants.BOOLEAN: return 'b';
				case SWBaseConstants.DATE: case SWBaseConstants.TIME: case SWBaseConstants.TIMESTAMP: return 't';
				default: return 's';
			}
		}

		/// <summary>
		/// FT_DBKEYID marks the identity key, whose value the database assigns. isKey accepts
		/// either key flag. isStored takes database and key columns but leaves out the identity
		/// key, so INSERT and UPDATE never write it.
		/// </summary>
		private static bool isKeyID(SWDataField f) { return (f.FieldtypeFromDef & SWBaseConstants.FT_DBKEYID) != 0; }
		private static bool isKey(SWDataField f) { return (f.FieldtypeFromDef & (SWBaseConstants.FT_DBKEY | SWBaseConstants.FT_DBKEYID)) != 0; }
		private static bool isStored(SWDataField f)
		{
			return (f.FieldtypeFromDef & (SWBaseConstants.FT_DATABASE | SWBaseConstants.FT_DBKEY)) != 0 && !isKeyID(f);
		}

		public virtual void createAll()
		{
			// Drops any existing fields and their values; the new fields start as null, and their
			// originals are null too.
			Clear();
			foreach (SWDataFieldDef d in defs)
				Add(new SWDataField(d));
		}

		public virtual SWDataField getItemByName(string name)
		{
			// The first name match wins. An unknown name gives null, so setStringField and
			// setDateField then throw NullReferenceException.
			foreach (SWDataField f in this)
				if (string.Equals(f.FieldnameFromDef, name, StringComparison.OrdinalIgnoreCase))
					return f;
			return null;
		}

		/// <summary>The primary key's value as text.</summary>
		public virtual string ID
		{
			get
			{
				// Only the first key field counts, so with a composite key this shows just one
				// part of it.
				foreach (SWDataField f in this)
					if (isKey(f)) return f.AsString;
				return "";
			}
		}

		public virtual void readFromRecord(System.Data.IDataRecord rec)
		{
			foreach (SWDataField f in this)
			{
				int idx = -1;
				for (int i = 0; i < rec.FieldCount; i++)
					if (string.Equals(rec.GetName(i), f.FieldnameFromDef, StringComparison.OrdinalIgnoreCase)) { idx = i; break; }
				// A column that the query does not select keeps the field's value.
				if (idx >= 0)
					f.Value = rec.IsDBNull(idx) ? null : rec.GetValue(idx);
			}
			// Once the read is done, the read values become the originals, and hasChanges is false
			// until the next edit.
			setOrgData();
		}

		/// <summary>
		/// Builds the INSERT of the stored fields. Returns 1 when the table has an identity key (the
		/// statement then also selects the new id), 0 without one, -1 when there is nothing to insert.
		/// </summary>
		public virtual int buildInsertStmt(SJDBProperty dbp, string table, ref string statement)
		{
			StringBuilder cols = new StringBuilder(), vals = new StringBuilder();
			bool withID = false;
			// Example: an identity field id and a stored field name holding a give INSERT INTO t
			// (name) VALUES ('a'), followed by the dbp id phrase, and the method returns 1.
			foreach (SWDataField f in this)
			{
				if (isKeyID(f)) withID = true;
				if (!isStored(f)) continue;
				if (cols.Length > 0) { cols.Append(", "); vals.Append(", "); }
				cols.Append(f.FieldnameFromDef);
				vals.Append(f.toSQL(dbp));
			}
			// Gives -1 even when the table has an identity key, as long as no field is stored.
			if (cols.Length == 0) return -1;
			statement = "INSERT INTO " + table + " (" + cols + ") VALUES (" + vals + ")";
			if (withID) statement += dbp.addInsertStmtIDphrase();
			return withID ? 1 : 0;
		}

		public virtual string buildUpdateStmt(SJDBProperty dbp, string table)
		{
			StringBuilder sets = new StringBuilder();
			foreach (SWDataField f in this)
			{
				// Only stored fields that differ from their originals are written. A field that
				// was cleared is written as NULL.
				if (!isStored(f) || !f.hasChanged()) continue;
				if (sets.Length > 0) sets.Append(", ");
				sets.Append(f.FieldnameFromDef).Append(" = ").Append(f.toSQL(dbp));
			}
			// With no changes the result is "", and the caller must not run it. This happens
			// exactly when hasChanges is false.
			if (sets.Length == 0) return "";
			return "UPDATE " + table + " SET " + sets + " WHERE " + getPKString(dbp);
		}

		public virtual string getPKString(SJDBProperty dbp)
		{
			StringBuilder pk = new StringBuilder();
			foreach (SWDataField f in this)
			{
				if (!isKey(f)) continue;
				if (pk.Length > 0) pk.Append(" AND ");
				// The current key values are used, so a key field edited before the update points
				// the WHERE at the row with the new key.
				pk.Append(f.FieldnameFromDef).Append(" = ").Append(f.toSQL(dbp));
			}
			return pk.ToString();
		}

		public virtual void valueToIDField(int id)
		{
			foreach (SWDataField f in this)
				if (isKeyID(f)) { f.AsInteger = id; return; }
		}

		public virtual bool hasChanges()
		{
			foreach (SWDataField f in this)
				if (isStored(f) && f.hasChanged()) return true;
			return false;
		}

		public virtual void setOrgData() { foreach (SWDataField f in this) f.setOrgData(); }
		public virtual void resetData() { foreach (SWDataField f in this) f.resetData(); }

		public virtual void setStringField(string name, string value) { getItemByName(name).AsString = value; }
		public virtual void setDateField(string name, DateTime value) { getItemByName(name).AsDate = value; }

		public virtual string fieldValString(string name, string def)
		{
			SWDataField f = getItemByName(name);
			// The default is returned both for an unknown name and for a null value.
			return (f == null || f.Null) ? def : f.AsString;
		}
		public virtual double fieldValDouble(string name, double def)
		{
			SWDataField f = getItemByName(name);
			return (f == null || f.Null) ? def : f.AsDouble;
		}
		public virtual bool fieldValBoolean(string name, bool def)
		{
			SWDataField f = getItemByName(name);
			return (f == null || f.Null) ? def : f.AsBoolean;
		}
		public virtual int fieldValInteger(string name, int def)
		{
			SWDataField f = getItemByName(name);
			return (f == null || f.Null) ? def : f.AsInteger;
		}

		public virtual string getValuesToLog(bool showOrg)
		{
			StringBuilder sb = new StringBuilder();
			foreach (SWDataField f in this)
			{
				sb.Append("  ").Append(f.FieldnameFromDef).Append(" = ").Append(f.Null ? "NULL" : f.AsString);
				// Marks fields that differ from their originals, including fields that are not
				// stored.
				if (showOrg && f.hasChanged()) sb.Append(" (changed)");
				sb.Append("\n");
			}
			return sb.ToString();
		}
	}
}
