using System;
using System.IO;
using System.Data;
using System.Diagnostics;
using System.Reflection;
using log4net;
using de.renvonex.common.swbase;

namespace DraleLia
{
	/// <summary>
	/// Runs the external key generator for one order: writes the order file, starts the generator
	/// and loads the keys it produced. Returns 0 on success, 3012 if the output is missing or
	/// unreadable, and 3013 if the generator fails or anything throws.
	/// </summary>
	public class ALGWorker
	{
		private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		public ALGWorker()
		{
		}

		/// <summary>
		/// executes the ALG, reads the key and returns it
		/// </summary>
		/// <param name="algpath">directory where ALG resides</param>
		/// <param name="algapp">name of ALG application</param>
		/// <param name="algconfig">name of ALG configuration file</param>
		/// <param name="module">module that has to be licenced</param>
		/// <param name="regname">registration name of cutomer</param>
		/// <param name="instcode">installationcode by user</param>
		/// <param name="copyProtection">kind of copy protection (not written if negative)</param>
		/// <param name="algkeys">upon success: the keys read from the ALG output</param>
		/// <param name="error">upon failure the error message is returned</param>
		/// <returns>0 - upon success</returns>
		public int execALG(
			string algpath
			, string algapp
			, string algconfig
			, string module
			, string regname
			, string instcode
			, int copyProtection
			, ref ALGkeys algkeys
			, ref string error
			)
		{
			int rc = 0;
            if (log.IsDebugEnabled) log.Debug("called execALG(path="+algpath+", app="+algapp+", config="+algconfig + ", module="+module+", regname="+regname
				+ ", instcode="+instcode+", copyProtection="+Convert.ToString(copyProtection)+")...");
			try
			{
				// Reset first, so a failure before the output is read leaves the caller with null
				// rather than keys from an earlier call.
				algkeys = null;

				/*
				 * first delete key file (so we can be sure that it is a new key
				 */
				string algoutput = SWUtil.fitPath(algpath) + DraleLiaConstants.ALGOUTPUTFILE;
                if (log.IsDebugEnabled) log.Debug("Deleting file '" + algoutput + "'...");
				// File.Delete does nothing when the file is absent, so the first run needs no
				// special case.
				File.Delete(algoutput);

				/*
				 * Create Order-file...
				 */
				DataSet ds = new DataSet("LP-Order");
				DataTable dt;
				dt = ds.Tables.Add("OrderInformation");
				dt.Columns.Add("OrderID");
				dt.Columns.Add("PurchaseDate");

				dt = ds.Tables.Add("Product");
				dt.Columns.Add("ProductID");
				dt.Columns.Add("Quantity");

				dt = ds.Tables.Add("Registration");
				dt.Columns.Add("RegistrationName");
				dt.Columns.Add("InstallationCode");
				// For a negative value the column is never created, so the element is left out of
				// the order file rather than written empty.
				if (copyProtection >= 0) dt.Columns.Add("CopyProtection");

				dt = ds.Tables["OrderInformation"];
				dt.Rows.Add(dt.NewRow());

				dt = ds.Tables["Product"];
				dt.Rows.Add(dt.NewRow());
				ds.Tables["Product"].Rows[0]["ProductID"] = module;
				// Every order asks for exactly one licence of the module.
				ds.Tables["Product"].Rows[0]["Quantity"] = 1;

				dt = ds.Tables["Registration"];
				dt.Rows.Add(dt.NewRow());
				ds.Tables["Registration"].Rows[0]["RegistrationName"] = regname;
				ds.Tables["Registration"].Rows[0]["InstallationCode"] = instcode;
				if (copyProtection >= 0) ds.Tables["Registration"].Rows[0]["CopyProtection"] = Convert.ToString(copyProtection);

				string orderfile = SWUtil.fitPath(algpath) + DraleLiaConstants.ALGORDERFILE;
                if (log.IsDebugEnabled) log.Debug("Writing orderfile...");
				// Both file names are fixed inside algpath, so each run overwrites the order and
				// output files of the previous run.
				ds.WriteXml(orderfile);

				/*
				 * Starting ALG
				 */
				string processname = SWUtil.fitPath(algpath) + algapp;
				string config = SWUtil.fitPath(algpath) + algconfig;
				// The -xk target is the file deleted above, so the existence check below only
				// passes for output written by this run. The paths are quoted, as they may hold spaces.
				string parm = "-o \"" + orderfile + "\" -c \"" + config + "\" -xml yes -xk \""
					+ algoutput + "\""
					+ " -tck " + SWUtil.scrambleTimestamp(DateTime.Now, "<TIMESTAMP_SCRAMBLE_KEY>", 5);
                if (log.IsDebugEnabled) log.Debug("starting process '" + processname + " " + parm + "'...");
				ProcessStartInfo psi = new ProcessStartInfo(processname, parm);
				psi.WindowStyle = ProcessWindowStyle.Hidden;
				// Output redirection is only allowed when the shell is not used to start the
				// process.
				psi.UseShellExecute = false;
				psi.WorkingDirectory = algpath;
				psi.RedirectStandardOutput = true;
				Process p = new Process();
				p.StartInfo = psi;
				p.Start();
                // Stdout is read to the end before waiting. Waiting first could deadlock once the
                // generator fills the pipe buffer.
                string output = p.StandardOutput.ReadToEnd();
				p.WaitForExit();
				int errorcode = p.ExitCode;

				if (errorcode == 0)
				{
                    if (log.IsDebugEnabled) log.Debug("ALG successful. Now reading key output...");
					if (File.Exists(algoutput))
					{
                        if (log.IsDebugEnabled) log.Debug("Reading ALG result...");
						algkeys = new ALGkeys();

						int nrc = algkeys.readFromXML(algoutput);
						if (nrc == 0)
						{
                            if (log.IsDebugEnabled) log.Debug("ALG result successfully read.");
						}
						else
						{
							log.Error("Can not read ALG results from file '"+algoutput+"'.");
							rc = DraleLiaConstants.lpwBadALGOutput;
						}
					}
					else
					{
						log.Warn("No outputfile '"+algoutput+"' found!");
						// This path and the unreadable-output path set rc but leave error
						// unchanged. Only a nonzero exit code fills in error.
						rc = DraleLiaConstants.lpwBadALGOutput;
					}
				}
				else
				{
					rc = DraleLiaConstants.lpwALGfailed;
					log.Error("ALG failed with errorcode "+errorcode);
					error = "AutoLicGenerator failed with code " + errorcode + ":\r\n   ";
					// Codes outside 1 to 13 get only the prefix, with no description.
					switch (errorcode)
					{
						case 1:
							error += "no product in product configuration";
							break;
						case 2:
							error += "product configuration could not be read. Check for a XML error";
							break;
						case 3:
							error += "no Modules for an project found";
							break;
						case 4:
							error += "loading of module failed";
							break;
						case 5:
							error += "inconsistent  product data";
							break;
						case 6:
							error += "inconsistent module data";
							break;
						case 7:
							error += "order file could not be read. Check for a XML error";
							break;
						case 8:
							error += "inconsistent order file";
							break;
						case 9:
							error += "order process failed";
							break;
						case 10:
							error += "writing of files failed";
							break;
						case 11:
							error += "licence expired. Perhaps no of projects exhausted";
							break;
						case 12:
							/* this stands for a failure in starting up */
							error += "wrong count of arguments";
							break;
						case 13:
							error += "Licence too old";
							break;
					}
					if (output != "")	error += "\r\n\r\nALG Output:\r\n" + output;
					log.Error(error);
				}

				if (!p.HasExited)
				{
					if (! p.CloseMainWindow() )
						p.Kill();
				}
			}
			catch (Exception e)
			{
				log.Error("execALG failed.", e);
				// Any exception also maps to 3013, including failure to write the order file or
				// start the process. Error is not set here.
				rc = DraleLiaConstants.lpwALGfailed;
			}
			return rc;
		}

	} // ALGWorker

}
