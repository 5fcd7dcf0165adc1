/*
 * Runs the data layer against a live SQL Server endpoint: raw queries and value getters, storing,
 * updating, reading back and deleting object collections, paged reads, sorting, transactions and a
 * parameterized command. Each test opens its own connection through Open and tags its rows with a
 * random name, so checks find only their own data in a shared database.
 */
using System;
using System.Linq;
using System.Data.SqlClient;
using de.renvonex.common.swbase;
using DraleLia;
using Xunit;

namespace DraleLia.Tests
{
    /// <summary>The project's data layer against the SQL Server stand-in that test.sh starts.</summary>
    public class DataLayerTests
    {
        /// <summary>
        /// The DRALELIA_DB environment variable, when set, replaces the default connection string.
        /// </summary>
        public static readonly string ConnectionString =
            Environment.GetEnvironmentVariable("DRALELIA_DB") ?? "Data Source=127.0.0.1,14330;Initial Catalog=DraleLia;Encrypt=false";

        /// <summary>
        /// CurrentUser is set before opening because stored rows record it;
        /// CollectionsStoreAndReadBack expects CreatedBy to read back as tests.
        /// </summary>
        public static SJDBProperty Open()
        {
            SJDBProperty dbp = new SJDBProperty("DraleLiaDB", ConnectionString);
            dbp.CurrentUser = "tests";
            Assert.True(dbp.open("lp", "lp", true));
            return dbp;
        }

        [Fact]
        public void QueriesAndValues()
        {
            SJDBProperty dbp = Open();
            string name = "q" + Guid.NewGuid().ToString("N").Substring(0, 8);
            Assert.True(dbp.execQuery("insert into tblBlacklist (Projectname, Condition) values ('" + name + "', 'c')"));
            Assert.True(dbp.existsRecord("select * from tblBlacklist where Projectname = '" + name + "'"));
            Assert.False(dbp.existsRecord("select * from tblBlacklist where Projectname = 'none-" + name + "'"));
            Assert.Equal("c", dbp.getStr("select Condition from tblBlacklist where Projectname = '" + name + "'", "Condition"));
            Assert.True(dbp.getInt("select count(*) as anz from tblBlacklist where Projectname = '" + name + "'", "anz") == 1);
            // getInt with a default returns -5 when its query fails, while execQuery on the next
            // line lets the SqlException through.
            Assert.Equal(-5, dbp.getInt("select nothing from nowhere", "x", -5));
            Assert.Throws<SqlException>(() => dbp.execQuery("insert into nowhere values (1)"));

            // a password with the separator in it stays one value
            SJDBProperty other = new SJDBProperty("DraleLiaDB", ConnectionString);
            // The password holds a semicolon and a double quote; parsing the resulting connection
            // string must give it back unchanged, so open has to quote it rather than paste it in
            // as it is.
            Assert.True(other.open("lp", "a;b\"c"));
            Assert.Equal("a;b\"c", new SqlConnectionStringBuilder(other.ConnectionString).Password);
        }

        [Fact]
        public void CollectionsStoreAndReadBack()
        {
            SJDBProperty dbp = Open();
            // The apostrophe in the project name checks that storing quotes values; the
            // hand-written WHERE below doubles it itself.
            string project = "P'" + Guid.NewGuid().ToString("N").Substring(0, 8);
            DateTime when = new DateTime(2026, 3, 4, 5, 6, 7);

            WASRequests reqs = new WASRequests();
            WASRequest r = new WASRequest();
            // Each object is bound to its collection with initObject and then added, before its
            // fields are set.
            r.initObject(reqs);
            reqs.Add(r);
            r.getFieldByName("Projectname").AsString = project;
            r.getFieldByName("RunNo").AsInteger = 42;
            r.getFieldByName("RequestTime").AsDate = when;
            Assert.True(reqs.storeCollInDB(dbp));
            // After the first store, the key field holds the new row's generated id.
            int id = r.getFieldByName("idWASRequest").AsInteger;
            Assert.True(id > 0);

            WASActivations acts = new WASActivations();
            WASActivation a = new WASActivation();
            a.initObject(acts);
            acts.Add(a);
            a.getFieldByName("Projectname").AsString = project;
            a.getFieldByName("IsLocked").AsBoolean = true;
            Assert.True(acts.storeCollInDB(dbp));

            // update
            r.getFieldByName("RunNo").AsInteger = 43;
            Assert.True(reqs.storeCollInDB(dbp));
            // The second store of the same object updates its existing row, and LastUpd counts
            // that one row.
            Assert.Equal(1, reqs.LastUpd);

            string where = " where Projectname = '" + project.Replace("'", "''") + "'";
            WASRequests back = new WASRequests();
            Assert.True(back.readCollFromDB(dbp, "select * from tblWASRequest" + where));
            Assert.Single(back);
            SWBaseObject b = (SWBaseObject)back[0];
            Assert.Equal(id, b.getFieldByName("idWASRequest").AsInteger);
            // A lower-case field name still finds Projectname.
            Assert.Equal(project, b.getFieldByName("projectname").AsString);
            Assert.Equal(43, b.getFieldByName("RunNo").AsInteger);
            Assert.Equal(when, b.getFieldByName("RequestTime").AsDate);
            Assert.Equal("tests", b.getFieldByName("CreatedBy").AsString);
            // FileDate was never set, so it reads back as Null.
            Assert.True(b.getFieldByName("FileDate").Null);

            WASActivations actsBack = new WASActivations();
            Assert.True(actsBack.readCollFromDB(dbp, "select * from tblWASActivation" + where));
            Assert.True(((SWBaseObject)actsBack[0]).getFieldByName("IsLocked").AsBoolean);

            // delete
            b.deleteMe();
            Assert.True(back.storeCollInDB(dbp));
            Assert.Empty(back);
            Assert.False(dbp.existsRecord("select * from tblWASRequest" + where));
        }

        private static Blacklist addBlacklist(Blacklists bls, string name)
        {
            Blacklist bl = new Blacklist();
            bl.initObject(bls);
            bls.Add(bl);
            bl.getFieldByName("Projectname").AsString = name;
            return bl;
        }

        [Fact]
        public void DeleteObjectRemovesOnlyThatObject()
        {
            SJDBProperty dbp = Open();
            string name = "d" + Guid.NewGuid().ToString("N").Substring(0, 8);
            Blacklists stored = new Blacklists();
            // Both rows share one Projectname, so the single row left after deleting first shows
            // that the delete targets that object's row, not every row with the name.
            Blacklist first = addBlacklist(stored, name), second = addBlacklist(stored, name);
            Assert.True(stored.storeCollInDB(dbp));
            Assert.True(stored.isInCollAndNotDeleted(first));
            Assert.True(stored.deleteObject(dbp, first));
            Assert.False(stored.isInCollAndNotDeleted(first));
            Assert.Same(second, Assert.Single(stored));
            Assert.Equal(1, dbp.getInt("select count(*) as anz from tblBlacklist where Projectname = '" + name + "'", "anz"));

            // new objects, the last one after an earlier removal
            Blacklists fresh = new Blacklists();
            // None of these is stored; deleteObject still succeeds for them, including c after a
            // has been removed.
            Blacklist a = addBlacklist(fresh, name), b = addBlacklist(fresh, name), c = addBlacklist(fresh, name);
            Assert.True(fresh.deleteObject(dbp, a));
            Assert.True(fresh.deleteObject(dbp, c));
            Assert.Same(b, Assert.Single(fresh));
        }

        [Fact]
        public void FamilyPagesAndSorting()
        {
            Histories hists = new Histories();
            for (int i = 0; i < 2; i++)
            {
                History h = new History();
                h.initObject(hists);
                hists.Add(h);
                h.getFieldByName("Try").AsInteger = 1;
                h.getFieldByName("Result").AsInteger = i;
            }
            // Both objects have Try 1, and afterwards both have Result 1.
            hists.integrateToFamily("Try", "1", "Result", "1");
            foreach (History h in hists)
                Assert.Equal(1, h.getFieldByName("Result").AsInteger);

            SJDBProperty dbp = Open();
            string name = "p" + Guid.NewGuid().ToString("N").Substring(0, 8);
            Blacklists bls = new Blacklists();
            for (int i = 0; i < 5; i++)
                addBlacklist(bls, name + i);
            Assert.True(bls.storeCollInDB(dbp));
            string where = " from tblBlacklist where Projectname like '" + name + "%'";
            Blacklists page = new Blacklists();
            page.Listlen = 2;
            // With Listlen 2, the first part holds name0 and name1; loadNextParts moves on to the
            // next two, so page[0] is name2.
            Assert.True(page.readCollFromDBasPart(dbp, "select *" + where + " order by Projectname", "select count(*) as anz" + where));
            Assert.True(page.loadNextParts(dbp));
            Assert.Equal(name + "2", ((Blacklist)page[0]).getFieldByName("Projectname").AsString);

            // A plain object collection with one database-typed double field v, built by type
            // name.
            SWBaseObjects values = new SWBaseObjects("de.renvonex.common.swbase.SWBaseObject");
            values.FieldDefs.add("v", SWBaseConstants.DOUBLE, SWBaseConstants.FT_DATABASE, true);
            foreach (double v in new[] { 0.0005, 0.0, 3e12, -3e12 })
            {
                SWBaseObject o = new SWBaseObject();
                o.initObject(values);
                values.Add(o);
                o.getFieldByName("v").AsDouble = v;
            }
            values.Sortfield = "v";
            values.Sort();
            // The expected order is numeric across sign and magnitude, from -3e12 up through 0 and
            // 0.0005 to 3e12.
            Assert.Equal(new[] { -3e12, 0.0, 0.0005, 3e12 }, values.ToArray().Select(o => ((SWBaseObject)o).getFieldByName("v").AsDouble));
        }

        private static void storeBlacklist(SJDBProperty dbp, string name)
        {
            Blacklists bls = new Blacklists();
            addBlacklist(bls, name);
            Assert.True(bls.storeCollInDB(dbp));
        }

        [Fact]
        public void TransactionsRollBackAndCommit()
        {
            // as DataWorker.storeAll stores its collections
            SJDBProperty dbp = Open();
            string name = "t" + Guid.NewGuid().ToString("N").Substring(0, 8);
            // The first batch is rolled back and the second committed, so afterwards only the -b
            // row exists.
            Assert.True(dbp.startTransaction());
            storeBlacklist(dbp, name + "-a");
            Assert.True(dbp.rollback());
            Assert.True(dbp.startTransaction());
            storeBlacklist(dbp, name + "-b");
            Assert.True(dbp.commit());
            Assert.False(dbp.existsRecord("select * from tblBlacklist where Projectname = '" + name + "-a'"));
            Assert.True(dbp.existsRecord("select * from tblBlacklist where Projectname = '" + name + "-b'"));

            // a query inside the transaction leaves it open
            Assert.True(dbp.startTransaction());
            storeBlacklist(dbp, name + "-c");
            // existsRecord inside the open transaction sees the uncommitted -c row, and the commit
            // after it still succeeds, so the query did not end the transaction.
            Assert.True(dbp.existsRecord("select * from tblBlacklist where Projectname = '" + name + "-c'"));
            Assert.True(dbp.commit());
            Assert.True(dbp.existsRecord("select * from tblBlacklist where Projectname = '" + name + "-c'"));

            // no transaction without a connection
            dbp.ConnectionString = "Data Source=127.0.0.1,1;Initial Catalog=DraleLia;Connect Timeout=2;Encrypt=false";
            Assert.ThrowsAny<Exception>(() => dbp.startTransaction());
            Assert.False(dbp.inTransactionMode);
        }

        [Fact]
        public void ParameterizedCommandFindsItsRow()
        {
            SJDBProperty dbp = Open();
            // A random optionnr from 1000 to 999999 lowers the chance of matching a row from an
            // earlier run.
            int nr = new Random().Next(1000, 1000000);
            dbp.execQuery("insert into optionen (optionnr, Inhalt) values (" + nr + ", 'Wert " + nr + "')");
            using (SqlConnection c = new SqlConnection(dbp.ConnectionString))
            {
                c.Open();
                // The value is passed as the @onr parameter instead of in the text; exactly one
                // row must come back, holding the Inhalt inserted above.
                SqlCommand cmd = new SqlCommand("Select * from optionen where optionnr=@onr", c);
                cmd.Parameters.AddWithValue("@onr", nr);
                using (SqlDataReader rd = cmd.ExecuteReader())
                {
                    Assert.True(rd.Read());
                    Assert.Equal("Wert " + nr, rd["Inhalt"]);
                    Assert.False(rd.Read());
                }
            }
        }
    }
}
