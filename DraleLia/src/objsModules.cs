/*
 * Loads module settings from an XML file into a list. clModules.ReadModules needs Path set first.
 * It turns each Module element into a clModule through readFromNodeList and copies the first
 * Product element's ProductName into every module in the list at that point. It then appends one
 * more module for the ProductID when no module already has that number. Both methods return 0 or a
 * DraleLiaConstants code.
 */
using System;
using System.Reflection;
using System.IO;
using System.Collections;
using System.Xml;
using log4net;

using de.renvonex.common.swbase;
namespace DraleLia
{
	/// <summary>
	/// Summary description for clModule.
	/// </summary>
	public class clModule
	{
		private static ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		/// <summary>
		/// The fields back the public properties one to one; a module created only from a ProductID
		/// keeps these constructor defaults for everything except its number.
		/// </summary>
		private int		iDays,
						iWebActivation;
		private bool	bDemoversion,
						bFixedValue,
						bAbsoluteLics,
						bAbsoluteDays,
						bForceOnlineCheck;
		private string	sModuleNumber,
						sValue,
						sValidUntilDay,
						sModuleName;
 
		public clModule() 
		{
			iDays = 0;
			iWebActivation = 0;
			bDemoversion = false;
			bFixedValue = false;
			bAbsoluteLics = false;
			bAbsoluteDays = false;
			bForceOnlineCheck = false;
			sModuleNumber = ""; 
			sValue = ""; 
			sValidUntilDay = ""; 
			sModuleName = "";
		}   

		public int Days
		{
			get { return iDays;}
			set { iDays = value; }
		}

		public int WebActivation
		{
			get { return iWebActivation;}
			set { iWebActivation = value; }
		}

		public bool Demoversion
		{
			get { return bDemoversion;}
			set { bDemoversion = value; }
		}

		public bool FixedValue
		{
			get { return bFixedValue;}
			set { bFixedValue = value; }
		}

		public bool AbsoluteLics
		{
			get { return bAbsoluteLics;}
			set { bAbsoluteLics = value; }
		}

		public bool AbsoluteDays
		{
			get { return bAbsoluteDays;}
			set { bAbsoluteDays = value; }
		}

		public bool ForceOnlineCheck
		{
			get { return bForceOnlineCheck;}
			set { bForceOnlineCheck = value; }
		}

		public string ModuleNumber
		{
			get { return sModuleNumber;}
			set { sModuleNumber = value; }
		}

		public string Value
		{
			get { return sValue;}
			set { sValue = value; }
		}

		public string ValidUntilDay
		{
			get { return sValidUntilDay;}
			set { sValidUntilDay = value; }
		}

		public string ModuleName
		{
			get { return sModuleName;}
			set { sModuleName = value; }
		}
         
		/// <summary>
		/// Sets each property from the child element of the same name and resets it to its default
		/// when the element is absent, except WebActivation, which then keeps its current value.
		/// Returns 0, or lpwLoadConfigFailed if an unexpected exception occurs; properties set
		/// before that point keep their new values.
		/// </summary>
		public int readFromNodeList(XmlNode item)
		{
			int iResult = 0;   

			try
			{
				/***********************************************************************************************/
				if(item.SelectSingleNode("ModuleNumber") != null)
					ModuleNumber = item.SelectSingleNode("ModuleNumber").InnerText;
				else if (item.SelectSingleNode("ModuleID") != null)
					ModuleNumber = item.SelectSingleNode("ModuleID").InnerText;
				else
					ModuleNumber = "";

				if( item.SelectSingleNode("Demoversion") != null)
					Demoversion = SWUtil.isStrYes(item.SelectSingleNode("Demoversion").InnerText);
				else
					Demoversion = false;

				if( item.SelectSingleNode("Value") != null)
					Value = item.SelectSingleNode("Value").InnerText;
				else
					Value = "";

				if( item.SelectSingleNode("FixedValue") != null)
					FixedValue = SWUtil.isStrYes(item.SelectSingleNode("FixedValue").InnerText);
				else
					FixedValue = false;

				if( item.SelectSingleNode("AbsoluteLics") != null)
					AbsoluteLics = SWUtil.isStrYes(item.SelectSingleNode("AbsoluteLics").InnerText);
				else 
					AbsoluteLics = false; 

				// Parsed as base 10: "30" gives 30, while empty text or text such as "abc" gives
				// 0, the latter with a warning.
				if(item.SelectSingleNode("Days") != null)
				{
					if(item.SelectSingleNode("Days").InnerText != "")
					{
						try
						{
							Days = Convert.ToInt32(item.SelectSingleNode("Days").InnerText, 10);	// User integers pls!
						}
						catch(Exception)
						{
							// Catch, else freq. Exception "Eingabe-Zeichenfolge hat falsches Format"
							log.Warn("Days is no number. Using 0...");
							Days = 0;
						}
					}
					else
						Days = 0;
				}
				else
				{
					Days = 0;
				}

				if( item.SelectSingleNode("AbsoluteDays") != null)
					AbsoluteDays = SWUtil.isStrYes(item.SelectSingleNode("AbsoluteDays").InnerText);
				else 
					AbsoluteDays = false; 
				if( item.SelectSingleNode("ValidUntilDay") != null)
					ValidUntilDay = item.SelectSingleNode("ValidUntilDay").InnerText;
				else
					ValidUntilDay = "";

				// Text that fails to convert gives 0 and only a debug message.
				if(item.SelectSingleNode("WebActivation") != null)
				{
					try
					{
						WebActivation= Convert.ToInt32(item.SelectSingleNode("WebActivation").InnerText, 10);	// User integers pls!
					}
					catch(Exception)
					{ 
						// Catch, else freq. Exception "Eingabe-Zeichenfolge hat falsches Format"
						WebActivation = 0;
						log.Debug("(unused) WebActivation info ignored...");
					}
				}
	
				if( item.SelectSingleNode("ForceOnlineCheck") != null)
					ForceOnlineCheck = SWUtil.isStrYes(item.SelectSingleNode("ForceOnlineCheck").InnerText);
				else
					ForceOnlineCheck = false;
				/***********************************************************************************************/         
			}
			catch (Exception ex)
			{
				log.Error("clModule.readFromNodeList in config failed", ex);
				iResult = DraleLiaConstants.lpwLoadConfigFailed;
			}
			return iResult;
		}   
	}


	/// <summary>
	/// Summary description for clModules.
	/// </summary>
	public class clModules: System.Collections.ArrayList
	{
		private static ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		private string	sPath;
		public clModules()
		{
			sPath = "";
		}    
	 
		public int ReadModules()
		{
			int iResult = 0;
			XmlDocument	xmldoc		= new XmlDocument();  
			// With no resolver, Load does not fetch external resources such as DTDs referenced by
			// the file.
			xmldoc.XmlResolver = null;
			// A missing file, including the default empty Path, gives lpwLoadConfigFailed and
			// leaves the list unchanged. Modules are appended and never cleared, so a second call
			// adds the Module entries again.
			if(File.Exists(sPath))
			{
				xmldoc.Load(sPath); 

				XmlNodeList		xmlnl		= xmldoc.GetElementsByTagName("Module");

				clModule mod;
				for (int i = 0; i < xmlnl.Count; i++)
				{
					mod = new clModule();
					// iResult keeps only the last module's code, and a module is added even when
					// its parsing failed; the Product checks below may overwrite the code again.
					iResult = mod.readFromNodeList(xmlnl.Item(i));
					this.Add(mod);
				}
				XmlNodeList		xmlnlPN		= xmldoc.GetElementsByTagName("Product");

				// Only the first Product element counts. Its name goes to the modules already in
				// the list, while the ProductID module added below keeps an empty name.
				if(xmlnlPN.Count > 0 && xmlnlPN.Item(0).SelectSingleNode("ProductName") != null)
				{
					for (int i = 0; i < this.Count; i++)
						((clModule)this[i]).ModuleName = xmlnlPN.Item(0).SelectSingleNode("ProductName").InnerText; // Only one!
				}
				// Without a Product element or a ProductID, the result is
				// lpwUnsufficientProjectData, but the modules already read stay in the list. A
				// ProductID equal to an existing ModuleNumber adds nothing.
				if(xmlnlPN.Count > 0 && xmlnlPN.Item(0).SelectSingleNode("ProductID") != null)
				{
					if(!ModulenumberAlreadyExists(xmlnlPN.Item(0).SelectSingleNode("ProductID").InnerText))
					{
						mod = new clModule();
						mod.ModuleNumber = xmlnlPN.Item(0).SelectSingleNode("ProductID").InnerText;
						this.Add(mod);
					}
				}
				else
				{
					iResult = DraleLiaConstants.lpwUnsufficientProjectData;
					log.Error("clModules.ReadModules failed: unsufficient project data!");
				}
			}
			else
			{
				iResult = DraleLiaConstants.lpwLoadConfigFailed;
				log.Error("clModules.ReadModules failed: file '" + sPath + "' doesn't exist!");
			}
			return iResult;
		}
		/// <summary>
		/// Uses an exact string comparison against every module's ModuleNumber.
		/// </summary>
		private bool ModulenumberAlreadyExists(string number)
		{
			for (int i = 0; i < this.Count; i++)
				if ((this[i] as clModule).ModuleNumber == number )
					return true;
			return false;		 
		}


		/// <summary>
		/// The file ReadModules loads; it must be set before that call.
		/// </summary>
		public string Path
		{
			get	{ return sPath; }
			set	{ sPath = value; }
		} 
	}
}
