/*
 * Loads license-project settings from XML into WebProject objects and keeps them in the
 * WebProjects list. The same file holds the web application's startup hook and two plain records,
 * one for submitted customer details and one for call results. WebProjects.readFromXML reads a
 * main file and then every file in a "pconfig" directory. For each Project element, appendFromXML
 * checks the ProjectID against projects already loaded and then hands the element to
 * WebProject.readFromNodeList. That method gives every setting a default when its node is missing
 * or cannot be parsed, validates the result through checkData, and may load modules from a
 * generator config. Errors travel as integer codes, where 0 means success, and LPCustomerinfo
 * later looks up the loaded projects to check a ticket before it stores customer data.
 */
using System;
using System.Collections;
using System.Xml;
using System.Reflection;
using System.IO;
using System.Security.Cryptography;
using log4net;
using log4net.Config;
using log4net.Repository;
using de.renvonex.common.swbase;
using System.Diagnostics;

using System.Web;
using System.Web.Security;
using System.Web.SessionState;

namespace DraleLia
{
    /// <summary>
    /// reads webproject configurations from xml
    /// </summary>

    //################################################################
    public class WebProject
    {
        /// <summary>
        /// One logger shared by all WebProject instances, named after the declaring type.
        /// </summary>
        private static ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// An empty ID makes checkData fail with lpwUnsufficientProjectData, and appendFromXML
        /// never hands an element with an empty ProjectID to readFromNodeList.
        /// </summary>
        private String sProjectID = "";
        private bool bCheckActivationKeys = true;
        /// <summary>
        /// Defaults to 1 and is reset to 1 when the node is missing or unparsable;
        /// testConfiguration warns when it is 0.
        /// </summary>
        private int iNoOfAllowedKeyOccur = 1;
        private bool bCheckEntries = false;
        private bool bEntryRequired = false;
        private bool bActivationKeyRequired = false;
        private bool bAllowReactivation = false;
        /// <summary>
        /// Defaults to 2, and readFromNodeList falls back to 2 on a missing or non-numeric node.
        /// </summary>
        private int iMinIdenticalInstcodes = 2;
        /// <summary>
        /// Parsed values of the CheckInstCodeType1, CheckInstCodeType2, ... nodes as boxed ints,
        /// with -1 in the slot of any entry that would not parse.
        /// </summary>
        ArrayList alCheckInstCodeTypes = new ArrayList();
        private bool bIgnoreLocalInstCodes = true;
        private int iNoOfAllowedEntryOccur = 1;
        /// <summary>
        /// Parsed values of the InstCodeType1, InstCodeType2, ... nodes as boxed ints, with -1 for
        /// entries that would not parse; testConfiguration only counts entries of 0 or more.
        /// </summary>
        ArrayList alInstCodeTypes = new ArrayList();
        /// <summary>
        /// Defaults to 10, and a missing or non-numeric node resets it to 10.
        /// </summary>
        private int iCheckLicenceDays = 10;
        /// <summary>
        /// 1440 minutes is 24 * 60, one day, the same value readFromNodeList writes as its
        /// fallback. testConfiguration warns when the value is above this or below 3.
        /// </summary>
        private int iTicketValidMinutes = 1440;
        /// <summary>
        /// Stays empty unless configured, and while it is empty readFromNodeList skips reading
        /// modules.
        /// </summary>
        private String sGeneratorPath = "";
        private String sGeneratorApp = "AutoLicGenerator.exe";
        private String sGeneratorConfig = "config-autogenerator.xml";
        /// <summary>
        /// Must fall between WEBACTIVATION_NONE and WEBACTIVATION_ERRONEOUS or checkData rejects
        /// the project.
        /// </summary>
        private int iNewWebActivationForModule = DraleLiaConstants.WEBACTIVATION_ACTIVATED;
        /// <summary>
        /// Filled by modules.ReadModules only when both GeneratorPath and GeneratorConfig are
        /// non-empty; otherwise it stays the instance created here.
        /// </summary>
        private clModules modules = new clModules();
        /// <summary>
        /// Raw InnerText strings of the InstCodeType nodes, not parsed numbers. readFromNodeList
        /// appends to this list without clearing it first, unlike the two type lists.
        /// </summary>
        private ArrayList alInstCodes = new ArrayList();

        public WebProject()
        {
        }

        /// <summary>
        /// The setter replaces the whole list, so the caller's list object is used from then on.
        /// </summary>
        public ArrayList InstCodes
        {
            get { return alInstCodes; }
            set { alInstCodes = value; }
        }

        /// <summary>
        /// Its Path is set by readFromNodeList from GeneratorPath and GeneratorConfig before
        /// ReadModules runs.
        /// </summary>
        public clModules Modules
        {
            get { return modules; }
            set { modules = value; }
        }

        /// <summary>
        /// True unless the config holds a value that SWUtil.isStrNo accepts.
        /// </summary>
        public bool CheckActivationKeys
        {
            get { return bCheckActivationKeys; }
            set { bCheckActivationKeys = value; }
        }

        /// <summary>
        /// Off when the node is missing, but the node's presence with any text that SWUtil.isStrNo
        /// does not accept switches it on.
        /// </summary>
        public bool CheckEntries
        {
            get { return bCheckEntries; }
            set { bCheckEntries = value; }
        }
        public ArrayList InstCodeTypes
        {
            get { return alInstCodeTypes; }
            set { alInstCodeTypes = value; }
        }
        public ArrayList CheckInstCodeTypes
        {
            get { return alCheckInstCodeTypes; }
            set { alCheckInstCodeTypes = value; }
        }
        public int NoOfAllowedEntryOccur
        {
            get { return iNoOfAllowedEntryOccur; }
            set { iNoOfAllowedEntryOccur = value; }
        }
        public int NoOfAllowedKeyOccur
        {
            get { return iNoOfAllowedKeyOccur; }
            set { iNoOfAllowedKeyOccur = value; }
        }
        public String ProjectID
        {
            get { return sProjectID; }
            set { sProjectID = value; }
        }
        public String GeneratorApp
        {
            get { return sGeneratorApp; }
            set { sGeneratorApp = value; }
        }
        public String GeneratorConfig
        {
            get { return sGeneratorConfig; }
            set { sGeneratorConfig = value; }
        }
        public String GeneratorPath
        {
            get { return sGeneratorPath; }
            set { sGeneratorPath = value; }
        }
        public int NewWebActivationForModule
        {
            get { return iNewWebActivationForModule; }
            set { iNewWebActivationForModule = value; }
        }
        /// <summary>
        /// Needs a value that SWUtil.isStrYes accepts, and a missing node means false.
        /// </summary>
        public bool EntryRequired
        {
            get { return bEntryRequired; }
            set { bEntryRequired = value; }
        }
        public bool ActivationKeyRequired
        {
            get { return bActivationKeyRequired; }
            set { bActivationKeyRequired = value; }
        }
        public bool AllowReactivation
        {
            get { return bAllowReactivation; }
            set { bAllowReactivation = value; }
        }
        public int MinIdenticalInstcodes
        {
            get { return iMinIdenticalInstcodes; }
            set { iMinIdenticalInstcodes = value; }
        }
        public bool IgnoreLocalInstCodes
        {
            get { return bIgnoreLocalInstCodes; }
            set { bIgnoreLocalInstCodes = value; }
        }
        /// <summary>
        /// Read with Convert.ToInt32, so values above the Int16 range are accepted here, unlike the
        /// other numeric settings.
        /// </summary>
        public int TicketValidMinutes
        {
            get { return iTicketValidMinutes; }
            set { iTicketValidMinutes = value; }
        }
        public int CheckLicenceDays
        {
            get { return iCheckLicenceDays; }
            set { iCheckLicenceDays = value; }
        }

        /// <summary>
        /// Fills every setting from the child node of item with the same name, reassigning each one
        /// even when its node is missing, so a second call resets unset values to their defaults.
        /// Bad numbers only log a warning and fall back to a default. The result is the first of:
        /// the checkData code, the module-reading code, or lpwLoadConfigFailed when any exception
        /// escapes.
        /// </summary>
        public int readFromNodeList(XmlNode item)
        {
            // None of the parsing steps below change ret, so it is still 0 when checkData runs.
            int ret = 0;
            try
            {
                XmlNode proj;
                // A bare name in SelectSingleNode matches direct children of item only, so
                // settings nested deeper are not seen. The text is taken without trimming.
                proj = item.SelectSingleNode("ProjectID");
                if (proj != null)
                    ProjectID = proj.InnerText;
                else
                    ProjectID = "";
                proj = item.SelectSingleNode("CheckActivationKeys");
                if (proj != null)
                    CheckActivationKeys = !SWUtil.isStrNo(proj.InnerText);
                else
                    CheckActivationKeys = true;
                proj = item.SelectSingleNode("NoOfAllowedKeyOccur");
                if (proj != null)
                    try
                    {
                        // Convert.ToInt16 throws FormatException for text such as "abc" or an
                        // empty string, and OverflowException for "40000", which is outside
                        // -32768..32767. Both cases end in the catch below and set the fallback
                        // value.
                        NoOfAllowedKeyOccur = Convert.ToInt16(proj.InnerText);
                    }
                    catch
                    {
                        NoOfAllowedKeyOccur = 1;
                        log.Warn("NoOfAllowedKeyOccur is no number. Ignoring...");
                    }
                else
                    NoOfAllowedKeyOccur = 1;
                // Unlike EntryRequired, this flag uses !isStrNo, so a missing node gives false
                // while a present node defaults to true.
                proj = item.SelectSingleNode("CheckEntries");
                if (proj != null)
                    CheckEntries = !SWUtil.isStrNo(proj.InnerText);
                else
                    CheckEntries = false;
                proj = item.SelectSingleNode("EntryRequired");
                if (proj != null)
                    EntryRequired = SWUtil.isStrYes(proj.InnerText);
                else
                    EntryRequired = false;
                proj = item.SelectSingleNode("ActivationKeyRequired");
                if (proj != null)
                    ActivationKeyRequired = SWUtil.isStrYes(proj.InnerText);
                else
                    ActivationKeyRequired = false;
                proj = item.SelectSingleNode("AllowReactivation");
                if (proj != null)
                    AllowReactivation = SWUtil.isStrYes(proj.InnerText);
                else
                    AllowReactivation = false;
                // Same rule as CheckActivationKeys: on unless the value is one that SWUtil.isStrNo
                // accepts.
                proj = item.SelectSingleNode("IgnoreLocalInstCodes");
                if (proj != null)
                    IgnoreLocalInstCodes = !SWUtil.isStrNo(proj.InnerText);
                else
                    IgnoreLocalInstCodes = true;
                proj = item.SelectSingleNode("MinIdenticalInstcodes");
                if (proj != null)
                    try
                    {
                        MinIdenticalInstcodes = Convert.ToInt16(proj.InnerText);
                    }
                    catch
                    {
                        MinIdenticalInstcodes = 2;
                        log.Warn("MinIdenticalInstcodes is no number. Ignoring and using 2 ...");
                    }
                else
                    MinIdenticalInstcodes = 2;

                // Same fallback of 1 as NoOfAllowedKeyOccur.
                proj = item.SelectSingleNode("NoOfAllowedEntryOccur");
                if (proj != null)
                    try
                    {
                        NoOfAllowedEntryOccur = Convert.ToInt16(proj.InnerText);
                    }
                    catch
                    {
                        NoOfAllowedEntryOccur = 1;
                        log.Warn("NoOfAllowedEntryOccur is no number. Ignoring...");
                    }
                else
                    NoOfAllowedEntryOccur = 1;

                proj = item.SelectSingleNode("CheckLicenceDays");
                if (proj != null)
                    try
                    {
                        CheckLicenceDays = Convert.ToInt16(proj.InnerText);
                    }
                    catch
                    {
                        CheckLicenceDays = 10;
                        log.Warn("CheckLicenceDays is no number. Ignoring and set to 10...");
                    }
                else
                    CheckLicenceDays = 10;

                //---------------
                int i = 1;
                // Cleared first so that re-reading into the same object does not stack entries
                // from the earlier read.
                alInstCodeTypes.Clear();
                // Indices start at 1 and stop at the first gap. With InstCodeType1, InstCodeType2
                // and InstCodeType4 present, only the first two are read.
                while (true)
                {
                    proj = item.SelectSingleNode("InstCodeType" + i);
                    if (proj != null)
                    {
                        // -1 keeps a slot for an unparsable entry, so list position i-1 still
                        // matches node InstCodeType{i}.
                        int instType = -1;
                        try
                        {
                            instType = Convert.ToInt16(proj.InnerText);
                        }
                        catch
                        {
                            log.Warn("InstCodeType" + i + " is no number. Ignoring...");
                        }
                        alInstCodeTypes.Add(instType);
                        i++;
                    }
                    else
                    {
                        break;
                    }
                }
                //---------------
                i = 1;
                // The same numbering and gap rule as the InstCodeType loop, applied to
                // CheckInstCodeType nodes.
                alCheckInstCodeTypes.Clear();
                while (true)
                {
                    proj = item.SelectSingleNode("CheckInstCodeType" + i);
                    if (proj != null)
                    {
                        int instType = -1;
                        try
                        {
                            instType = Convert.ToInt16(proj.InnerText);
                        }
                        catch
                        {
                            log.Warn("CheckInstCodeType" + i + " is no number. Ignoring...");
                        }
                        alCheckInstCodeTypes.Add(instType);
                        i++;
                    }
                    else
                    {
                        break;
                    }
                }
                //---------------
                proj = item.SelectSingleNode("GeneratorPath");
                // An empty value here is what later disables module loading.
                if (proj != null)
                    GeneratorPath = proj.InnerText;
                else
                    GeneratorPath = "";
                //---------------
                proj = item.SelectSingleNode("GeneratorApp");
                if (proj != null)
                    GeneratorApp = proj.InnerText;
                else
                    GeneratorApp = "AutoLicGenerator.exe";
                //---------------
                proj = item.SelectSingleNode("GeneratorConfig");
                if (proj != null)
                    GeneratorConfig = proj.InnerText;
                else
                    GeneratorConfig = "config-autogenerator.xml";
                //----------------
                proj = item.SelectSingleNode("TicketValidMinutes");
                if (proj != null)
                    try
                    {
                        // Example: "43200" (thirty days) parses here, whereas Convert.ToInt16
                        // would overflow on it.
                        TicketValidMinutes = Convert.ToInt32(proj.InnerText);
                    }
                    catch
                    {
                        TicketValidMinutes = 24 * 60;
                        log.Warn("TicketValidMinutes is no number. Using 1 day...");
                    }
                else
                    TicketValidMinutes = 24 * 60;
                //----------------
                proj = item.SelectSingleNode("NewWebActivationForModule");
                if (proj != null)
                    try
                    {
                        // A numeric value is taken as it is and range-checked later by checkData.
                        // Only text that fails to parse as a number reaches the name matching
                        // below.
                        NewWebActivationForModule = Convert.ToInt16(proj.InnerText);
                    }
                    catch
                    {
                        // Starting from ACTIVATED means an unknown word such as "pending" keeps
                        // the default. The comparisons ignore case, so "Required" selects
                        // WEBACTIVATION_REQUIRED.
                        NewWebActivationForModule = DraleLiaConstants.WEBACTIVATION_ACTIVATED;
                        if (proj.InnerText.ToLower().Equals("none"))
                            NewWebActivationForModule = DraleLiaConstants.WEBACTIVATION_NONE;
                        if (proj.InnerText.ToLower().Equals("required"))
                            NewWebActivationForModule = DraleLiaConstants.WEBACTIVATION_REQUIRED;
                        if (proj.InnerText.ToLower().Equals("activated"))
                            NewWebActivationForModule = DraleLiaConstants.WEBACTIVATION_ACTIVATED;
                        if (proj.InnerText.ToLower().Equals("erroneous"))
                            NewWebActivationForModule = DraleLiaConstants.WEBACTIVATION_ERRONEOUS;
                    }
                else
                    NewWebActivationForModule = DraleLiaConstants.WEBACTIVATION_ACTIVATED;

                // checkData supplies the only error code that parsing can produce.
                if (ret == 0)
                    ret = checkData();
                // Runs only when the checks passed and both values are non-empty, so that a check's
                // error stays the result and the Substring below always has at
                // least one character. GeneratorConfig keeps its default unless set to empty, so
                // in practice GeneratorPath decides whether modules are read.
                if (ret == 0 && GeneratorPath != "" && GeneratorConfig != "")
                {
                    // The separator test looks only at the last character. "C:\gen\" plus
                    // "config-autogenerator.xml" is joined directly, while "C:\gen" becomes
                    // "C:\gen/config-autogenerator.xml". Windows file APIs accept a forward slash
                    // as a separator.
                    if (GeneratorPath.Substring(GeneratorPath.Length - 1, 1) == "/" ||
                      GeneratorPath.Substring(GeneratorPath.Length - 1, 1) == "\\")
                        modules.Path = GeneratorPath + GeneratorConfig;
                    else
                        modules.Path = GeneratorPath + "/" + GeneratorConfig;
                    // A module-read error replaces ret, so appendFromXML will not add this
                    // project.
                    ret = modules.ReadModules();
                }

                // read installation codes if specified...
                int j = 1;
                // j++ inside the condition looks up InstCodeType1, then InstCodeType2, and so on,
                // stopping at the first gap. Non-numeric entries are kept here as text, where the
                // earlier loop stored -1.
                while ((proj = item.SelectSingleNode("InstCodeType" + j++)) != null)
                    alInstCodes.Add(proj.InnerText);

            }
            catch (Exception e)
            {
                // Any escaping exception, such as one from a null item, replaces whatever code ret
                // held with lpwLoadConfigFailed.
                log.Error("readFromNodeList in config failed", e);
                ret = DraleLiaConstants.lpwLoadConfigFailed;
            }
            return ret;
        }
        //==========================================================
        // Check consistencies in license projects
        // return: 0 on ok; errorcode on error
        private int checkData()
        {
            // Returns at most one code. The activation-state range is only checked once a
            // ProjectID is present.
            int ret = 0;
            if (ProjectID == "")
                ret = DraleLiaConstants.lpwUnsufficientProjectData;

            if (ret == 0)
                if (NewWebActivationForModule < DraleLiaConstants.WEBACTIVATION_NONE ||
                  NewWebActivationForModule > DraleLiaConstants.WEBACTIVATION_ERRONEOUS)
                {
                    ret = DraleLiaConstants.lpwLoadConfigFailed;
                    // The logged value shows which number was out of range, for example one given
                    // numerically in the config.
                    log.Error("NewWebActivationForModule has wrong state " + NewWebActivationForModule + ".");
                }
            return ret;
        }
        //==========================================================
        public void logMe(int idx)
        {
            // Writes every setting at debug level, with idx labelling the project. List entries
            // are numbered from 0 here, so "CheckInstCodeType0" in the log corresponds to the node
            // CheckInstCodeType1.
            log.Debug("cpcpcpcpcp  content of Project " + Convert.ToString(idx) + ":");
            log.Debug("  ProjectID                 = " + ProjectID);
            log.Debug("  CheckActivationKeys       = " + Convert.ToString(CheckActivationKeys));
            log.Debug("  NoOfAllowedKeyOccur       = " + Convert.ToString(iNoOfAllowedKeyOccur));
            log.Debug("  CheckEntries              = " + Convert.ToString(CheckEntries));
            log.Debug("  NoOfAllowedEntryOccur     = " + Convert.ToString(iNoOfAllowedEntryOccur));
            log.Debug("  EntryRequired             = " + Convert.ToString(EntryRequired));
            log.Debug("  ActivationKeyRequired     = " + Convert.ToString(ActivationKeyRequired));
            log.Debug("  AllowReactivation         = " + Convert.ToString(AllowReactivation));
            log.Debug("  MinIdenticalInstcodes     = " + Convert.ToString(MinIdenticalInstcodes));
            log.Debug("  IgnoreLocalInstCodes      = " + Convert.ToString(IgnoreLocalInstCodes));
            for (int i = 0; i < alCheckInstCodeTypes.Count; i++)
                log.Debug("  CheckInstCodeType" + Convert.ToString(i) + " = " + Convert.ToString(alCheckInstCodeTypes[i]));
            log.Debug("  NewWebActivationForModule = " + Convert.ToString(iNewWebActivationForModule));
            for (int i = 0; i < alInstCodeTypes.Count; i++)
                log.Debug("  InstCodeType" + Convert.ToString(i) + " = " + Convert.ToString(alInstCodeTypes[i]));
            log.Debug("  -------------------------------------------");
            log.Debug("  GeneratorPath             = " + GeneratorPath);
            log.Debug("  GeneratorApp\t           = " + GeneratorApp);
            log.Debug("  GeneratorConfig           = " + GeneratorConfig);
            log.Debug("  TicketValidMinutes        = " + Convert.ToString(TicketValidMinutes));
            log.Debug("  CheckLicenceDays          = " + Convert.ToString(CheckLicenceDays));
        }


        //==========================================================
        // return textual string for testing sub-admin page...
        public string testConfiguration(ref bool ok, ref bool warn)
        {
            // Builds a readable report for an admin page. warn becomes true for each suspicious
            // setting, while ok becomes false only when no usable InstCodeType exists. The
            // warnings follow the heading one after another, with no separator between them.
            string s = "Testing project '" + ProjectID + "':\n";
            ok = true;
            warn = false;

            if (!CheckActivationKeys)
            {
                s += "  Warning: CheckActivationKeys is off.";
                warn = true;
            }
            if (!CheckEntries)
            {
                s += "  Warning: CheckEntries is off.";
                warn = true;
            }
            if (NoOfAllowedKeyOccur == 0)
            {
                s += "  Warning: NoOfAllowedKeyOccur is 0.";
                warn = true;
            }
            if (NoOfAllowedEntryOccur == 0)
            {
                s += "  Warning: NoOfAllowedEntryOccur is 0.";
                warn = true;
            }
            if (NewWebActivationForModule != DraleLiaConstants.WEBACTIVATION_ACTIVATED)
            {
                s += "  Warning: NewWebActivationForModule is not set to default 'activated/done'.";
                warn = true;
            }
            // More than 1440 minutes, which is over one day.
            if (TicketValidMinutes > (60 * 24))
            {
                s += "  Warning: TicketValidMinutes is set to a large value (" + Convert.ToString(TicketValidMinutes) +
                    " minutes).";
                warn = true;
            }
            // Example: a value of 2 triggers this warning, while 3 does not.
            if (TicketValidMinutes < 3)
            {
                s += "  Warning: TicketValidMinutes is set to a small value (" + Convert.ToString(TicketValidMinutes) +
                    " minutes). This may be problematic in environments covering several timezones.";
                warn = true;
            }
            // Only entries of 0 or more count. A list of [-1, -1] from two unparsable nodes still
            // gives ok = false.
            int iTypes = 0;
            for (int i = 0; i < alInstCodeTypes.Count; i++)
                if ((int)alInstCodeTypes[i] >= 0)
                    iTypes++;
            if (iTypes == 0)
            {
                s += ">>> No InstCodeTypes set. Set at least one type!";
                ok = false;
            }

            return s;
        }



    }
    //################################################################
    public class WebProjects : ArrayList
    {
        /// <summary>
        /// One logger shared by all WebProjects instances, named after the declaring type.
        /// </summary>
        private static ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Clears the list, then reads filename if it is an existing file and afterwards every file
        /// in a "pconfig" directory beside it. If filename is not a file, it is treated as that
        /// directory itself. Reading continues past failures and returns the first non-zero code
        /// seen. For example, if the main file succeeds and two pconfig files fail with codes A
        /// then B, the result is A.
        /// </summary>
        public int readFromXML(string filename)
        {
            int ret = 0;
            try
            {
                this.Clear();
                string projDir = "";
                //----- hack for supporting multiple project xml reading
                FileInfo f = new FileInfo(filename);
                if (f.Exists)
                {
                    // The main file is read before the directory, so its projects win any
                    // duplicate-ID clash with pconfig files.
                    projDir = SWUtil.fitPath(f.Directory.FullName) + "pconfig";
                    int r = appendFromXML(filename);

                    if (r != 0)
                    {
                        if (ret == 0) ret = r;
                        log.Warn("Read of LicProtectorWS config failed with errorcode " + r);
                    }
                }
                else
                    projDir = filename;
                //
                // read multiple project definition files from specified pconfig directory...
                DirectoryInfo d = new DirectoryInfo(projDir);
                if (d.Exists)
                {
                    // GetFiles without a pattern takes every file regardless of extension. A file
                    // that is not XML fails to load and contributes lpwLoadConfigFailed through
                    // appendFromXML.
                    FileInfo[] fs = d.GetFiles();
                    foreach (FileInfo fn in fs)
                    {
                        int r = appendFromXML(fn.FullName);
                        if (r == 0)
                            log.Debug(" Configfile " + fn.FullName + " successfully read.");
                        else
                        {
                            if (ret == 0) ret = r;
                            log.Warn(" Read of Configfile " + fn.FullName + " failed with errorcode " + r);
                        }
                    }
                }
            }
            catch (Exception e)
            {
                log.Error("Error in readFromXML", e);
                ret = DraleLiaConstants.lpwLoadConfigFailed;
            }
            return ret;
        }

        /// <summary>
        /// Parses one file and adds each valid Project whose ID is not loaded yet. If several
        /// projects fail, the code of the last failing one is returned. Failing projects are left
        /// out while the others are still added.
        /// </summary>
        public int appendFromXML(string filename)
        {
            int ret = 0;
            try
            {

                XmlDocument d1 = new XmlDocument();
                // A null XmlResolver stops the loader from fetching external DTDs or entities
                // referenced by the file.
                d1.XmlResolver = null;
                d1.Load(filename);
                log.Debug("Config file " + filename + " successfully opened...");
                // GetElementsByTagName finds Project elements at any depth, not only under the
                // root.
                XmlNodeList n = d1.GetElementsByTagName("Project");
                if (n.Count != 0)
                {
                    log.Debug("Reading " + Convert.ToString(n.Count) + " projects...");
                    for (int i = 0; i < n.Count; i++)
                    {
                        // The ProjectID is read here first so duplicates are caught before the
                        // full parse.
                        XmlNode proj = n.Item(i).SelectSingleNode("ProjectID");
                        // Projects with a missing or empty ProjectID are skipped without a log entry.
                        if (proj != null && proj.InnerText.Length > 0)
                            if (!existsProject(proj.InnerText))
                            {
                                WebProject p = new WebProject();
                                int res = p.readFromNodeList(n.Item(i));
                                if (res != 0) ret = res;
                                else
                                {
                                    log.Debug("Project " + proj.InnerText + " successfully read...");
                                    this.Add(p);
                                }
                            }
                            else
                                log.Warn("Project " + proj.InnerText + " already read!");
                    }
                    // this.Count covers projects from every file read so far. A file whose
                    // projects are all duplicates therefore still returns 0 when earlier files
                    // added projects.
                    if (ret == 0 && this.Count == 0)
                        ret = DraleLiaConstants.lpwNoProjects;
                }
                else
                    ret = DraleLiaConstants.lpwNoProjects;
            }
            catch (Exception e)
            {
                log.Error("Error in appendFromXML", e);
                ret = DraleLiaConstants.lpwLoadConfigFailed;
            }
            return ret;
        }
        //==========================================================
        public bool existsProject(string projectID)
        {
            // Exact, case-sensitive match, so "ABC" and "abc" count as different projects when
            // loading.
            bool ret = false;
            try
            {
                // The foreach casts each item to WebProject. A foreign object in the list throws
                // InvalidCastException, which is logged, and the method returns false.
                foreach (WebProject wp in this)
                    if (wp.ProjectID.Equals(projectID))
                    {
                        ret = true;
                        break;
                    }
            }
            catch (Exception e)
            {
                log.Error("existsProject fails.", e);
            }
            return ret;
        }
        //==========================================================
        public WebProject getProject(string projectID)
        {
            // Case-insensitive match through ToUpper, unlike existsProject and findProject. A null
            // projectID throws inside the try, which is logged, and the method returns null.
            WebProject ret = null;
            try
            {
                foreach (WebProject wp in this)
                    if (wp.ProjectID.ToUpper().Equals(projectID.ToUpper()))
                    {
                        ret = wp;
                        break;
                    }
            }
            catch (Exception e)
            {
                log.Error("getProject fails.", e);
            }
            return ret;
        }
        //==========================================================
        public void logAll()
        {
            // Projects are numbered from 0 in load order.
            log.Debug("CCCCCCC All " + Convert.ToString(this.Count) + " Projects:");
            int i = 0;
            foreach (WebProject p in this)
                p.logMe(i++);
        }
        //==========================================================
        public WebProject findProject(String pname)
        {
            // Case-sensitive, returning the first match or null. Unlike getProject it has no
            // catch, so exceptions reach the caller.
            foreach (WebProject p in this)
                if (p.ProjectID.Equals(pname))
                    return p;
            return null;
        }

    }
    //################################################################
    public class GlobalClass : System.Web.HttpApplication
    {
        /// <summary>
        /// One logger shared by all GlobalClass instances, named after the declaring type.
        /// </summary>
        private static ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Application_Start runs on only one HttpApplication instance, so this field is set there
        /// alone. Application["wsworker"] is the reference shared with the rest of the application.
        /// </summary>
        public WSWorker wsworker = null;

        protected void Application_Start(Object Sender, EventArgs e)
        {
            // read log file
            string sOutpath = SWUtil.getAppConfig("logconfig", "log.config");
            FileInfo fil = new FileInfo(sOutpath);
            // log4net is configured before the first log call and before WSWorker is created, so
            // anything logged during construction goes to the configured appenders.
            XmlConfigurator.Configure(fil);
            log.Debug("---------------------------------------");
            log.Debug("LicenceProtector WebService started...");
            // read application configuration
            log.Debug("creating WSWorker...");
            wsworker = new WSWorker();
            // Storing the worker in application state shares one WSWorker across all requests.
            Application["wsworker"] = wsworker;
        }

        protected void Session_Start(Object Sender, EventArgs e)
        {
            log.Debug("Session in LicenceProtector WebService started...");
        }

        protected void Application_End(Object Sender, EventArgs e)
        {
        }
    }
    //################################################################
    public class LPCustomerinfo
    {
        /// <summary>
        /// One logger shared by all LPCustomerinfo instances, named after the declaring type.
        /// </summary>
        private static ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        /// <summary>
        /// Every string field starts as empty rather than null, so unset values are stored as empty
        /// strings by saveCustomerInfo.
        /// </summary>
        private String sProjectname = "";
        private String sEntryKey = "";
        private String sTicket = "";
        private String sCompanyName = "";
        private String sFirstName = "";
        private String sLastName = "";
        private String sSalutation = "";
        private String sAcademicTitle = "";
        private String sJobTitle = "";
        private String sStreetAddress1 = "";
        private String sStreetAddress2 = "";
        private String sZIP = "";
        private String sCity = "";
        private String sState = "";
        private String sCountry = "";
        private String sPhone1 = "";
        private String sPhone2 = "";
        private String sEMail = "";
        private String sLanguage = "";
        private String sWebAddress = "";
        private bool bNewsletter1 = false;
        private bool bNewsletter2 = false;
        private bool bNewsletter3 = false;
        private bool bNewsletter4 = false;
        private String sCustomer1 = "";
        private String sCustomer2 = "";

        public LPCustomerinfo()
        {
        }

        public string Ticket
        {
            get { return sTicket; }
            set { sTicket = value; }
        }
        public string CompanyName
        {
            get { return sCompanyName; }
            set { sCompanyName = value; }
        }
        public string FirstName
        {
            get { return sFirstName; }
            set { sFirstName = value; }
        }
        public string LastName
        {
            get { return sLastName; }
            set { sLastName = value; }
        }
        public string Salutation
        {
            get { return sSalutation; }
            set { sSalutation = value; }
        }
        public string AcademicTitle
        {
            get { return sAcademicTitle; }
            set { sAcademicTitle = value; }
        }
        public string JobTitle
        {
            get { return sJobTitle; }
            set { sJobTitle = value; }
        }
        public string StreetAddress1
        {
            get { return sStreetAddress1; }
            set { sStreetAddress1 = value; }
        }
        public string StreetAddress2
        {
            get { return sStreetAddress2; }
            set { sStreetAddress2 = value; }
        }
        public string ZIP
        {
            get { return sZIP; }
            set { sZIP = value; }
        }
        public string City
        {
            get { return sCity; }
            set { sCity = value; }
        }
        public string State
        {
            get { return sState; }
            set { sState = value; }
        }
        public string Country
        {
            get { return sCountry; }
            set { sCountry = value; }
        }
        public string Phone1
        {
            get { return sPhone1; }
            set { sPhone1 = value; }
        }
        public string Phone2
        {
            get { return sPhone2; }
            set { sPhone2 = value; }
        }
        public string EMail
        {
            get { return sEMail; }
            set { sEMail = value; }
        }
        public string Language
        {
            get { return sLanguage; }
            set { sLanguage = value; }
        }
        public string WebAddress
        {
            get { return sWebAddress; }
            set { sWebAddress = value; }
        }
        public bool Newsletter1
        {
            get { return bNewsletter1; }
            set { bNewsletter1 = value; }
        }
        public bool Newsletter2
        {
            get { return bNewsletter2; }
            set { bNewsletter2 = value; }
        }
        public bool Newsletter3
        {
            get { return bNewsletter3; }
            set { bNewsletter3 = value; }
        }
        public bool Newsletter4
        {
            get { return bNewsletter4; }
            set { bNewsletter4 = value; }
        }
        public string Customer1
        {
            get { return sCustomer1; }
            set { sCustomer1 = value; }
        }
        public string Customer2
        {
            get { return sCustomer2; }
            set { sCustomer2 = value; }
        }
        public string EntryKey
        {
            get { return sEntryKey; }
            set { sEntryKey = value; }
        }
        public string Projectname
        {
            get { return sProjectname; }
            set { sProjectname = value; }
        }


        /// <summary>
        /// Returns 0 when the record may be stored. Otherwise it returns 3006 for an empty
        /// Projectname, 3011 when findProject finds no project with that exact name, or 3014 for a
        /// ticket that fails the check. It stops at the first failure.
        /// </summary>
        public int checkCustomerinfo(WebProjects webprojs)
        {
            int ret = 0;
            log.Debug("called checkCustomerinfo...");
            if (ret == 0)
            {
                if (Projectname.Equals(""))
                {
                    log.Info("Projectname is empty");
                    ret = 3006;
                }
            }
            //
            if (ret == 0)
            {
                // The name match is case-sensitive, so "demo" does not find a project configured
                // as "Demo".
                WebProject wp = webprojs.findProject(Projectname);
                if (wp == null)
                {
                    log.Warn("Projectname '" + Projectname + "' could not be found in config");
                    ret = 3011;
                }
                else if (!SWUtil.isTicketValid(Ticket, "YOUR_WS_PASSPHRASE", wp.TicketValidMinutes))
                {
                    log.Warn("Ticket in SendCustomerinfo is invalid");
                    ret = 3014;
                }
            }
            return ret;

        }
        //================================================
        // update or insert Customerinfo with information in this object into DB
        public int saveCustomerInfo(SJDBProperty dbp, CustomerInfos cis)
        {
            // Begins as lpwUnknownError and becomes 0 only after a successful store.
            int ret = DraleLiaConstants.lpwUnknownError;
            log.Debug("called saveCustomerInfo()...");
            try
            {
                CustomerInfo ci;
                // Updates the first record in cis if there is one. Otherwise it creates a record,
                // initialises it against the collection and adds it, so the collection always
                // holds the record before storing.
                if (cis.Count > 0)
                    ci = (CustomerInfo)cis[0];
                else
                {
                    ci = new CustomerInfo();
                    ci.initObject(cis);
                    cis.Add(ci);
                }
                ci.getFieldByName("CompanyName").AsString = CompanyName;
                ci.getFieldByName("FirstName").AsString = FirstName;
                ci.getFieldByName("LastName").AsString = LastName;
                ci.getFieldByName("Salutation").AsString = Salutation;
                ci.getFieldByName("AcademicTitle").AsString = AcademicTitle;
                ci.getFieldByName("JobTitle").AsString = JobTitle;
                ci.getFieldByName("StreetAddress1").AsString = StreetAddress1;
                ci.getFieldByName("StreetAddress2").AsString = StreetAddress2;
                ci.getFieldByName("ZIP").AsString = ZIP;
                ci.getFieldByName("City").AsString = City;
                ci.getFieldByName("State").AsString = State;
                ci.getFieldByName("Country").AsString = Country;
                ci.getFieldByName("Phone1").AsString = Phone1;
                ci.getFieldByName("Phone2").AsString = Phone2;
                ci.getFieldByName("EMail").AsString = EMail;
                ci.getFieldByName("Language").AsString = Language;
                ci.getFieldByName("WebAddress").AsString = WebAddress;
                ci.getFieldByName("Newsletter1").AsBoolean = Newsletter1;
                ci.getFieldByName("Newsletter2").AsBoolean = Newsletter2;
                ci.getFieldByName("Newsletter3").AsBoolean = Newsletter3;
                ci.getFieldByName("Newsletter4").AsBoolean = Newsletter4;
                ci.getFieldByName("Customer1").AsString = Customer1;
                ci.getFieldByName("Customer2").AsString = Customer2;
                ci.getFieldByName("EntryKey").AsString = EntryKey;
                ci.getFieldByName("Projectname").AsString = Projectname;
                // Overwritten on every save, updates included, so it holds the time of the last
                // save rather than the first.
                ci.getFieldByName("Created").AsDate = DateTime.Now;
                // storeCollInDB is called on the whole collection, not just the edited record.
                if (!cis.storeCollInDB(dbp))
                {
                    log.Error("Customerinfo could not be stored.");
                    ret = DraleLiaConstants.lpwStoreError;
                }
                else
                    ret = 0;
            }
            catch (Exception e)
            {
                log.Error("saveCustomerinfo failed", e);
                // Any exception, including one from getFieldByName, is reported as
                // lpwUnknownError.
                ret = DraleLiaConstants.lpwUnknownError;
            }
            return ret;
        }


    }
    //################################################################
    public class LPResult
    {
        /// <summary>
        /// One logger shared by all LPResult instances, named after the declaring type.
        /// </summary>
        private static ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// A value holder for a call result, with a Returncode of 0 meaning success, the same
        /// convention the loader methods use.
        /// </summary>
        private int iReturncode = 0;
        private String sErrormessage = "";
        private String sKeys = "";
        /// <summary>
        /// Defaults to the same ACTIVATED state that WebProject uses for new module activations.
        /// </summary>
        private int iNewWebActivationState = DraleLiaConstants.WEBACTIVATION_ACTIVATED;
        /// <summary>
        /// Starts at -1 until a caller sets it.
        /// </summary>
        private int iAck = -1;
        private String sTicket = "";

        public LPResult()
        {
        }

        public string Ticket
        {
            get { return sTicket; }
            set { sTicket = value; }
        }
        public int Ack
        {
            get { return iAck; }
            set { iAck = value; }
        }
        public string Keys
        {
            get { return sKeys; }
            set { sKeys = value; }
        }
        public string Errormessage
        {
            get { return sErrormessage; }
            set { sErrormessage = value; }
        }
        public int Returncode
        {
            get { return iReturncode; }
            set { iReturncode = value; }
        }
        public int NewWebActivationState
        {
            get { return iNewWebActivationState; }
            set { iNewWebActivationState = value; }
        }

    }

}
