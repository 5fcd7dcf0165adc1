/*
 * Exposes the service's SOAP web methods. Each method logs the caller's address, calls the
 * WSWorker kept in application state under "wsworker", logs the result and returns it. That worker
 * must already be in Application before any call, or the call throws. Only ActivateModule and
 * SendCustomerinfo turn exceptions into lpwUnknownError; the other methods let them escape.
 * Refresh reloads data only when given a ticket that is valid for one day.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Web;
using System.Web.SessionState;
using System.Web.Services;
using de.renvonex.common.swbase;


namespace DraleLia
{
	[WebService(Namespace="http://www.lp-service.example/", Description="LicenceProtector WebService", Name="LicenceProtector-ASP.Net-WebService")]
	public class LpWs : System.Web.Services.WebService
	{
		/// <summary>
		/// Logs the executing assembly's version each time the service class is constructed.
		/// </summary>
		public LpWs()
		{
			log.Debug("-------------------------------------- LP WAS "
				+ System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
				+ " started...");
		}

		#region WebServices

		#region ActivateModule
		[WebMethod]
		public LPResult ActivateModule(LPRequest request)
		{
			LPResult retval=null;
			try {
				log.Debug("ActivateModule called from "
					+ Context.Request.UserHostAddress.ToString() + "...");
				// The one worker instance is shared through application state by all requests.
				retval = ((WSWorker)Application["wsworker"]).
					ActivateModule(
					request,
					Context.Request.UserHostAddress.ToString());
			}
			catch( Exception ex)
			{
				log.Error("ActivateModule fails.",ex);
				// On failure the caller gets a fresh LPResult with only Returncode set, so retval
				// is never null at the log line below.
				retval=new LPResult();
				retval.Returncode = DraleLiaConstants.lpwUnknownError;
			}

			log.Debug("ActivateModule returns with code "
				+ System.Convert.ToString(retval.Returncode));
			
			return retval;
		}
		#endregion

		#region Acknowledge
		[WebMethod]
		public int Acknowledge(
			string ticket,
			int ackID,
			bool ok)
		{
			int iRetval = DraleLiaConstants.lpwUnknownError;

			// The ticket is masked as *** so it does not appear in the log.
			log.Debug("Acknowledge(***, " + ackID + ", "
				+ System.Convert.ToString(ok) + ") called from "
				+ Context.Request.UserHostAddress.ToString() + "...");

			// This call has no try block, so an exception from the worker escapes instead of
			// returning lpwUnknownError.
			iRetval = ((WSWorker)Application["wsworker"]).Acknowledge(
				Context.Request.UserHostAddress.ToString(),
				ticket,
				ackID,
				ok);
			
			log.Debug("Acknowledge returns with code "
				+ System.Convert.ToString(iRetval));
			return iRetval;
		}
		#endregion

		#region RefreshData
		[WebMethod]
		public int Refresh(string ticket)
		{
			int iRetval = DraleLiaConstants.lpwUnknownError;

			// The ticket check below uses the same three-part key as LPRequest.checkRequest and a
			// fixed window of 24 * 60 = 1440 minutes. A failed check returns lpwSecurityError
			// without calling the worker.
			log.Debug("Refresh called from "
				+ Context.Request.UserHostAddress.ToString() + "...");
			// only a caller with a valid request ticket may reload the configuration
			if (SWUtil.isTicketValid(ticket, WSWorker.sTicketKey1 + DraleLiaConstants.sTicketKey2 + WSWorker.sTicketKey3, 24 * 60))
				iRetval = ((WSWorker)Application["wsworker"]).Refresh();
			else
				iRetval = DraleLiaConstants.lpwSecurityError;
			
			log.Debug("Refresh returns with code "
				+ System.Convert.ToString(iRetval));
			return iRetval;
		}
		#endregion

		#region Test-Configuration
		[WebMethod]
		public string TestConfiguration(
			string project,
			string moduleID)
		{
			string retval="No result";

			log.Debug("TestConfiguration(" + project
				+ ", " + moduleID + ") called from "
				+ Context.Request.UserHostAddress.ToString() + "...");
			// Unlike Refresh, this method checks no ticket and catches no exceptions.
			retval = ((WSWorker)Application["wsworker"]).
				TestConfiguration(project, moduleID);
			
			log.Debug("TestConfiguration returns with '" + retval + "'");
			return retval;
		}
		#endregion

		#region Version / Versioninfo
		[WebMethod]
		public string Version(bool fullInfo)
		{
			string retval="unknown";

			log.Debug("Version called from "
				+ Context.Request.UserHostAddress.ToString() + "...");

			// The fullInfo flag is passed through to the worker unchanged.
			retval = ((WSWorker)Application["wsworker"]).Version(fullInfo);
			
			log.Debug("Version returns with " + retval);
			return retval;
		}
		#endregion

		#region SendCustomerinfo
		[WebMethod]
		public int SendCustomerinfo(LPCustomerinfo cust)
		{
			int iRetval=DraleLiaConstants.lpwUnknownError;
			try {
				log.Debug("SendCustomerinfo called from "
					+ Context.Request.UserHostAddress.ToString() + "...");
				iRetval = ((WSWorker)Application["wsworker"]).
					SendCustomerinfo(cust);
			}
			catch(Exception ex)
			{
				log.Error("SendCustomerinfo fails.",ex);
				// Any worker exception maps to lpwUnknownError, the same code the variable started
				// with.
				iRetval=DraleLiaConstants.lpwUnknownError;
			}

			log.Debug("SendCustomerinfo returns with code "
				+ System.Convert.ToString(iRetval));
			
			return iRetval;
		}
		#endregion

		#endregion

		#region Data-Members
		/// <summary>
		/// Static logger named after the declaring type, shared by all instances.
		/// </summary>
		private static log4net.ILog log = log4net.LogManager.GetLogger(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType);
	
		#endregion

	}
}
