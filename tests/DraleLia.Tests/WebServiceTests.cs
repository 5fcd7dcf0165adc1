/*
 * End-to-end tests that drive each LpWs.asmx operation through `Soap` against the running web
 * application. After each call they check the stored rows with direct SQL over the connection from
 * `DataLayerTests.Open`. Most tests use a fresh random entry key, so tries, history and
 * acknowledges start from nothing on every run. `Activate` builds the request element with a valid
 * ticket unless one is passed. The outcomes depend on the server knowing the projects
 * "DemoProject" and "DemoStrict" and the products named here.
 */
using System;
using System.Xml.Linq;
using de.renvonex.common.swbase;
using DraleLia;
using Xunit;

namespace DraleLia.Tests
{
    /// <summary>Each job of LpWs.asmx over HTTP against the web application that test.sh starts.</summary>
    public class WebServiceTests
    {
        /// <summary>
        /// Requests for this project accept new entry keys, unlike "DemoStrict" below.
        /// </summary>
        private const string Project = "DemoProject";
        /// <summary>
        /// The request-ticket key is joined from three parts spread over two classes. A ticket made
        /// from any other key is refused with `lpwSecurityError`.
        /// </summary>
        private static readonly string RequestKey = WSWorker.sTicketKey1 + DraleLiaConstants.sTicketKey2 + WSWorker.sTicketKey3;
        /// <summary>
        /// xUnit creates a new instance for each test, so each test opens its own connection.
        /// </summary>
        private readonly SJDBProperty dbp = DataLayerTests.Open();

        /// <summary>
        /// Gives "KEY-" plus the first 10 hex digits of a new GUID, e.g. "KEY-3f2a9c0b1d".
        /// </summary>
        private static string NewKey() => "KEY-" + Guid.NewGuid().ToString("N").Substring(0, 10);

        /// <summary>
        /// The default install codes give four fields. `OEMName` joins an OEM name and host with
        /// `DELIM_WS`, and the host part is stored as `Hostname`. The apostrophe in the customer
        /// name checks that quoting in storage keeps it intact.
        /// </summary>
        private static XElement Activate(int type, string project, string key, string module, string ticket = null,
            string instcodes = "LB;MAC-1;DISK-1;HOST")
        {
            return Soap.Call("ActivateModule", Soap.Element("request",
                "LPVersion", "2.3", "LicFileID", "1", "LicFileVersion", 2300, "Requesttype", type, "RunNo", 1,
                "Customername", "Kunde O'Neil", "EMailAdr", "k@example.org", "EntryKey", key, "InstCodes", instcodes,
                "Modulename", module, "OEMName", "OEM" + DraleLiaConstants.DELIM_WS + "host1", "Projectname", project,
                "Ticket", ticket ?? SWUtil.getTicket(RequestKey), "LicFileDate", "2026-01-02T00:00:00"));
        }

        /// <summary>
        /// Reads column "v", which is why every query aliases its value "as v". If there is no row
        /// the result is -99, which no count or id here can equal.
        /// </summary>
        private int Int(string sql) => dbp.getInt(sql, "v", -99);

        [Fact]
        public void ActivateModuleGivesKeysUntilTheTriesAreUsedUp()
        {
            string key = NewKey();
            XElement r = Activate(DraleLiaConstants.REQ_ACTIVATEMODULE, Project, key, "DEMO");
            Assert.Equal(0, r.Int("Returncode"));
            // `Keys` alternates key and module, so 4 fields mean two modules, and DEMO also yields
            // "DEMO-REPORTS".
            string[] keys = r.Get("Keys").Split(';');
            Assert.Equal(4, keys.Length);                          // two modules: key;module each
            Assert.Contains("DEMO-REPORTS", keys);
            // A positive `Ack` is the id of the pending acknowledge row checked below.
            int ack = r.Int("Ack");
            Assert.True(ack > 0);
            // The returned ticket is made with a different key from the request ticket.
            Assert.True(SWUtil.isTicketValid(r.Get("Ticket"), DraleLiaConstants.sCallTicketKey1 + WSWorker.sCallTicketKey2 + DraleLiaConstants.sCallTicketKey3, 5));

            int req = Int("select idWASRequest as v from tblWASRequest where TheKey = '" + key + "'");
            Assert.Equal(0, Int("select Result as v from tblWASRequest where idWASRequest = " + req));
            Assert.Equal("Kunde O'Neil", dbp.getStr("select Customername from tblWASRequest where idWASRequest = " + req, "Customername"));
            Assert.Equal("host1", dbp.getStr("select Hostname from tblWASRequest where idWASRequest = " + req, "Hostname"));
            // One row is stored per field of the four default install codes.
            Assert.Equal(4, Int("select count(*) as v from tblInstcode where idxWASRequest = " + req));
            // The first activation counts one try and writes one history row.
            Assert.Equal(1, Int("select Tries as v from tblWASActivation where Entrykey = '" + key + "'"));
            Assert.Equal(1, Int("select count(*) as v from tblHistory h, tblWASActivation a where h.idxWASActivation = a.idWASActivation and a.Entrykey = '" + key + "'"));
            // One answer row is stored per module key returned.
            Assert.Equal(2, Int("select count(*) as v from tblAnswer where idxWASRequest = " + req));
            Assert.Equal(req, Int("select idxWASRequest as v from tblToAcknowledge where idToAcknowledge = " + ack));

            // The second activation still succeeds and raises `Tries` to 2.
            Assert.Equal(0, Activate(DraleLiaConstants.REQ_ACTIVATEMODULE, Project, key, "DEMO").Int("Returncode"));
            Assert.Equal(2, Int("select Tries as v from tblWASActivation where Entrykey = '" + key + "'"));
            XElement refused = Activate(DraleLiaConstants.REQ_ACTIVATEMODULE, Project, key, "DEMO");
            // The third is refused, and `Ack` -1 shows no acknowledge was left pending.
            Assert.Equal(DraleLiaConstants.lpwKeyAlreadyUsed, refused.Int("Returncode"));
            Assert.Equal(-1, refused.Int("Ack"));
        }

        [Fact]
        public void AcknowledgeKeepsOrRollsBack()
        {
            string key = NewKey();
            int first = Activate(DraleLiaConstants.REQ_ACTIVATEMODULE, Project, key, "DEMO-BASE").Int("Ack");
            // `ok` true keeps the activation: the pending row is deleted and `Tries` stays.
            Assert.Equal("0", Soap.Call("Acknowledge", "ticket", "t", "ackID", first, "ok", true).Value);
            Assert.Equal(0, Int("select count(*) as v from tblToAcknowledge where idToAcknowledge = " + first));

            int second = Activate(DraleLiaConstants.REQ_ACTIVATEMODULE, Project, key, "DEMO-BASE").Int("Ack");
            Assert.Equal(2, Int("select Tries as v from tblWASActivation where Entrykey = '" + key + "'"));
            // The history id is read first because acknowledging deletes this row.
            int hist = Int("select idxHistory as v from tblToAcknowledge where idToAcknowledge = " + second);
            // `ok` false rolls back: `Tries` drops from 2 to 1, the pending row goes, and the
            // history row is marked `ROLLED_BACK`.
            Assert.Equal("0", Soap.Call("Acknowledge", "ticket", "t", "ackID", second, "ok", false).Value);
            Assert.Equal(1, Int("select Tries as v from tblWASActivation where Entrykey = '" + key + "'"));
            Assert.Equal(0, Int("select count(*) as v from tblToAcknowledge where idToAcknowledge = " + second));
            Assert.Equal(Historyresult.ROLLED_BACK.Active, Int("select Active as v from tblHistory where idHistory = " + hist));
            Assert.Equal(Historyresult.ROLLED_BACK.Value, Int("select Result as v from tblHistory where idHistory = " + hist));

            // a pending acknowledge asked for from another address, and one that is gone
            int third = Activate(DraleLiaConstants.REQ_ACTIVATEMODULE, Project, key, "DEMO-BASE").Int("Ack");
            // This changes the address stored for the request, so the acknowledge arrives from a
            // different address than the one recorded.
            dbp.execQuery("update tblWASRequest set IPAddress = '192.0.2.7' where idWASRequest = (select idxWASRequest from tblToAcknowledge where idToAcknowledge = " + third + ")");
            Assert.Equal(DraleLiaConstants.lpwSecurityError.ToString(), Soap.Call("Acknowledge", "ticket", "t", "ackID", third, "ok", true).Value);
            // The second acknowledge row was already removed, so it is answered the same way.
            Assert.Equal(DraleLiaConstants.lpwSecurityError.ToString(), Soap.Call("Acknowledge", "ticket", "t", "ackID", second, "ok", true).Value);

            // cleaning the acknowledges of another request keeps this one
            Assert.True(new WSWorker().cleanToAcknowledge(dbp, int.MaxValue));
            // The third row is still pending after the clean.
            Assert.Equal(1, Int("select count(*) as v from tblToAcknowledge where idToAcknowledge = " + third));
        }

        [Fact]
        public void CheckKeyTakesNewKeysAndRefusesSentOnes()
        {
            string key = NewKey();
            // An unknown key is accepted by a key check and stored with the check-key type.
            Assert.Equal(0, Activate(DraleLiaConstants.REQ_CHECKKEY, Project, key, "").Int("Returncode"));
            Assert.Equal(DraleLiaConstants.KEYTYPE_CHECKKEY, Int("select Keytype as v from tblWASActivation where Entrykey = '" + key + "'"));

            // The first field of `Keys` is a key the service generated. Sending it back as an
            // entry key is refused.
            string sent = Activate(DraleLiaConstants.REQ_ACTIVATEMODULE, Project, NewKey(), "DEMO-BASE").Get("Keys").Split(';')[0];
            Assert.Equal(DraleLiaConstants.lpwKeyAlreadyUsed, Activate(DraleLiaConstants.REQ_CHECKKEY, Project, sent, "").Int("Returncode"));
        }

        [Fact]
        public void CheckLicenceThenDeactivate()
        {
            string key = NewKey();
            XElement r = Activate(DraleLiaConstants.REQ_CHECKLICENCE, Project, key, "DEMO-BASE");
            Assert.Equal(0, r.Int("Returncode"));
            string[] parts = r.Get("Keys").Split(';');
            // The answer is the next check date, then the key, then the module.
            Assert.Equal(3, parts.Length);                               // next check date;key;module
            DateTime next = DateTime.Parse(parts[0]);
            // The next check is about 30 days ahead, within a 0.1-day margin either way.
            Assert.InRange((next - DateTime.Now).TotalDays, 29.9, 30.1);
            Assert.Equal("DEMO-BASE", parts[2]);
            // The licence check counts its try on a row whose `ModuleID` is 'Licence'.
            Assert.Equal(1, Int("select Tries as v from tblWASActivation where Entrykey = '" + key + "' and ModuleID = 'Licence'"));

            // without a product: the date alone
            Assert.Single(Activate(DraleLiaConstants.REQ_CHECKLICENCE, Project, key, "").Get("Keys").Split(';'));

            // Deactivating releases the try and sets `Tries` back to 0.
            Assert.Equal(0, Activate(DraleLiaConstants.REQ_DEACTIVATELICENCE, Project, key, "").Int("Returncode"));
            Assert.Equal(0, Int("select Tries as v from tblWASActivation where Entrykey = '" + key + "'"));
            // nothing left to release on that machine
            Assert.Equal(DraleLiaConstants.lpwDeactivationNotPossible, Activate(DraleLiaConstants.REQ_DEACTIVATELICENCE, Project, key, "").Int("Returncode"));
            // A key the service never saw gives a different code from one with nothing left to
            // release.
            Assert.Equal(DraleLiaConstants.lpwKeyDoesNotExist, Activate(DraleLiaConstants.REQ_DEACTIVATELICENCE, Project, NewKey(), "").Int("Returncode"));
        }

        [Fact]
        public void RequestsAreRefused()
        {
            // An empty project name counts as bad input, while an unknown name has its own code.
            Assert.Equal(DraleLiaConstants.lpwBadInput, Activate(DraleLiaConstants.REQ_ACTIVATEMODULE, "", NewKey(), "DEMO").Int("Returncode"));
            Assert.Equal(DraleLiaConstants.lpwUnknownProject, Activate(DraleLiaConstants.REQ_ACTIVATEMODULE, "NoSuchProject", NewKey(), "DEMO").Int("Returncode"));
            Assert.Equal(DraleLiaConstants.lpwSecurityError, Activate(DraleLiaConstants.REQ_ACTIVATEMODULE, Project, NewKey(), "DEMO", SWUtil.getTicket("another key")).Int("Returncode"));
            // "DemoStrict" refuses unknown entry keys both for activation and for key checks.
            Assert.Equal(DraleLiaConstants.lpwKeyDoesNotExist, Activate(DraleLiaConstants.REQ_ACTIVATEMODULE, "DemoStrict", NewKey(), "DEMO").Int("Returncode"));
            Assert.Equal(DraleLiaConstants.lpwKeyDoesNotExist, Activate(DraleLiaConstants.REQ_CHECKKEY, "DemoStrict", NewKey(), "").Int("Returncode"));
            string odd = NewKey();
            Assert.Equal(DraleLiaConstants.lpwUnknownRequesttype, Activate(9, Project, odd, "").Int("Returncode"));
            // Even an unknown request type leaves a request row with its result stored.
            Assert.Equal(DraleLiaConstants.lpwUnknownRequesttype, Int("select Result as v from tblWASRequest where TheKey = '" + odd + "'"));
            // the generator does not know the product
            XElement r = Activate(DraleLiaConstants.REQ_ACTIVATEMODULE, Project, NewKey(), "NO-SUCH-MODULE");
            // The generator's error text is passed back in `Errormessage`.
            Assert.Equal(DraleLiaConstants.lpwALGfailed, r.Int("Returncode"));
            Assert.Contains("no product in product configuration", r.Get("Errormessage"));
        }

        [Fact]
        public void RefreshTestConfigurationAndVersion()
        {
            // `Refresh` accepts a valid request ticket and refuses "t".
            Assert.Equal("0", Soap.Call("Refresh", "ticket", SWUtil.getTicket(RequestKey)).Value);
            Assert.Equal(DraleLiaConstants.lpwSecurityError.ToString(), Soap.Call("Refresh", "ticket", "t").Value);
            // Empty project and module test every configured project in one report.
            string all = Soap.Call("TestConfiguration", "project", "", "moduleID", "").Value;
            Assert.Contains("Testing project 'DemoProject'", all);
            Assert.Contains("Testing project 'DemoStrict'", all);
            Assert.Contains("Version(20500)...ok", all);
            // Naming a project and module limits the report to them and generates a key.
            string one = Soap.Call("TestConfiguration", "project", Project, "moduleID", "DEMO-BASE").Value;
            Assert.DoesNotContain("DemoStrict", one);
            Assert.Contains("successful: Set WebActivation to 2. Created 1 keys", one);
            Assert.Contains("No problem recognized", one);
            Assert.Contains(">>> project 'Nope' could not be found", Soap.Call("TestConfiguration", "project", "Nope", "moduleID", "").Value);
            // The short version is four dot-separated numbers.
            Assert.Matches(@"^\d+\.\d+\.\d+\.\d+$", Soap.Call("Version", "fullInfo", false).Value);
        }

        /// <summary>
        /// `Newsletter1` is sent as a boolean and stored as 1.
        /// </summary>
        private static XElement Customer(string key, string ticket, string city) => Soap.Element("cust",
            "Projectname", Project, "EntryKey", key, "Ticket", ticket, "CompanyName", "Firma", "City", city, "EMail", "c@example.org",
            "Newsletter1", true);

        [Fact]
        public void SendCustomerinfoInsertsThenUpdates()
        {
            string key = NewKey();
            // Customer info tickets use their own passphrase, not `RequestKey`. A ticket from
            // another passphrase gives `lpwBadInput`, not `lpwSecurityError`.
            string ticket = SWUtil.getTicket("YOUR_WS_PASSPHRASE");
            Assert.Equal("0", Soap.Call("SendCustomerinfo", Customer(key, ticket, "Köln")).Value);
            // A second send with the same key updates the one stored row rather than adding
            // another.
            Assert.Equal("0", Soap.Call("SendCustomerinfo", Customer(key, ticket, "Bonn")).Value);
            Assert.Equal(1, Int("select count(*) as v from tblCustomerInfo where EntryKey = '" + key + "'"));
            Assert.Equal("Bonn", dbp.getStr("select City from tblCustomerInfo where EntryKey = '" + key + "'", "City"));
            Assert.Equal(1, Int("select Newsletter1 as v from tblCustomerInfo where EntryKey = '" + key + "'"));
            Assert.Equal(DraleLiaConstants.lpwBadInput.ToString(), Soap.Call("SendCustomerinfo", Customer(key, SWUtil.getTicket("other"), "X")).Value);
        }
    }
}
