using System;
using System.Configuration;
using System.Globalization;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace de.renvonex.common.swbase
{
	/// <summary>
	/// Helpers for configuration, paths, strings, SQL date literals and tickets.
	/// </summary>
	public class SWUtil
	{
		private const string TICKET_STAMP = "yyyyMMddHHmmss";

		/// <summary>The appSetting of that key, or the default where it is missing.</summary>
		public static string getAppConfig(string key, string defaultValue)
		{
			string value = ConfigurationManager.AppSettings[key];
			return value == null ? defaultValue : value;
		}

		/// <summary>
		/// The full path with exactly one trailing separator ("" stays ""), so that it stays valid for
		/// a program started in another working folder.
		/// </summary>
		public static string fitPath(string path)
		{
			if (string.IsNullOrEmpty(path))
				return path;
			path = Path.GetFullPath(path);
			if (path.EndsWith("/") || path.EndsWith("\\"))
				return path;
			return path + Path.DirectorySeparatorChar;
		}

		public static bool isStrYes(string s)
		{
			switch ((s ?? "").Trim().ToLower())
			{
				case "yes": case "y": case "true": case "1": case "ja": case "j": case "on": return true;
				default: return false;
			}
		}

		public static bool isStrNo(string s)
		{
			switch ((s ?? "").Trim().ToLower())
			{
				case "no": case "n": case "false": case "0": case "nein": case "off": return true;
				default: return false;
			}
		}

		/// <summary>The value of key in a "key=value;..." string, key ignoring case; "" if absent.</summary>
		public static string extractParamValue(string paramString, string key)
		{
			foreach (string part in (paramString ?? "").Split(';'))
			{
				int eq = part.IndexOf('=');
				if (eq > 0 && part.Substring(0, eq).Trim().Equals(key.Trim(), StringComparison.OrdinalIgnoreCase))
					return part.Substring(eq + 1).Trim();
			}
			return "";
		}

		/// <summary>The n-th (from 1) part of s between delimiters; "" if there is none.</summary>
		public static string getNthSubstrDelimitedBy(string s, string delimiter, int n)
		{
			string[] parts = (s ?? "").Split(new string[] { delimiter }, StringSplitOptions.None);
			return (n >= 1 && n <= parts.Length) ? parts[n - 1] : "";
		}

		/// <summary>Date and time as SQL Server reads it whatever its language (ISO 8601).</summary>
		public static string getDateTimeToMSSQLStr(DateTime dt)
		{
			return dt.ToString("yyyy-MM-dd'T'HH:mm:ss.fff", CultureInfo.InvariantCulture);
		}

		public static string getDateToMSSQLStr(DateTime dt)
		{
			return dt.ToString("yyyyMMdd", CultureInfo.InvariantCulture);
		}

		public static string getDateTimeToISOStr(DateTime dt)
		{
			return dt.ToString("yyyy-MM-dd'T'HH:mm:ss", CultureInfo.InvariantCulture);
		}

		private static string sign(string key, string text)
		{
			using (HMACSHA256 hmac = new HMACSHA256(Encoding.UTF8.GetBytes(key ?? "")))
				return BitConverter.ToString(hmac.ComputeHash(Encoding.UTF8.GetBytes(text))).Replace("-", "").Substring(0, 32);
		}

		/// <summary>A ticket: the UTC time it was made and a signature of that time with the key.</summary>
		public static string getTicket(string key)
		{
			string stamp = DateTime.UtcNow.ToString(TICKET_STAMP, CultureInfo.InvariantCulture);
			return stamp + sign(key, stamp);
		}

		/// <summary>
		/// True for a ticket made with this key that is not older than the minutes (nor as much
		/// ahead of this clock).
		/// </summary>
		public static bool isTicketValid(string ticket, string key, int minutes)
		{
			if (ticket == null || ticket.Length != TICKET_STAMP.Length + 32)
				return false;
			string stamp = ticket.Substring(0, TICKET_STAMP.Length);
			DateTime made;
			if (!DateTime.TryParseExact(stamp, TICKET_STAMP, CultureInfo.InvariantCulture,
				DateTimeStyles.AssumeUniversal | DateTimeStyles.AdjustToUniversal, out made))
				return false;
			if (!string.Equals(sign(key, stamp), ticket.Substring(TICKET_STAMP.Length), StringComparison.OrdinalIgnoreCase))
				return false;
			return Math.Abs((DateTime.UtcNow - made).TotalMinutes) <= minutes;
		}

		/// <summary>The time stamp with a signature of the key, signed n times over.</summary>
		public static string scrambleTimestamp(DateTime dt, string key, int n)
		{
			string stamp = dt.ToUniversalTime().ToString(TICKET_STAMP, CultureInfo.InvariantCulture);
			string s = stamp;
			for (int i = 0; i < n; i++)
				s = sign(key, s);
			return stamp + s;
		}
	}
}
