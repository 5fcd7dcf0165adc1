using System;
using System.Data.SqlClient;
using de.renvonex.common.swbase;
using DraleLia;
using Xunit;

namespace DraleLia.Tests
{
    /// <summary>The project's data layer against the SQL Server stand-in that test.sh starts.</summary>
    public class DataLayerTests
    {
        public static readonly string ConnectionString =
            Environment.GetEnvironmentVariable("DRALELIA_DB") ?? "Data Source=127.0.0.1,14330;Initial Catalog=DraleLia;Encrypt=false";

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
            Assert.Equal(-5, dbp.getInt("select nothing from nowhere", "x", -5));
            Assert.Throws<SqlException>(() => dbp.execQuery("insert into nowhere values (1)"));
        }

        [Fact]
        public void CollectionsStoreAndReadBack()
        {
            SJDBProperty dbp = Open();
            string project = "P'" + Guid.NewGuid().ToString("N").Substring(0, 8);
            DateTime when = new DateTime(2026, 3, 4, 5, 6, 7);

            WASRequests reqs = new WASRequests();
            WASRequest r = new WASRequest();
            r.initObject(reqs);
            reqs.Add(r);
            r.getFieldByName("Projectname").AsString = project;
            r.getFieldByName("RunNo").AsInteger = 42;
            r.getFieldByName("RequestTime").AsDate = when;
            Assert.True(reqs.storeCollInDB(dbp));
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
            Assert.Equal(1, reqs.LastUpd);

            string where = " where Projectname = '" + project.Replace("'", "''") + "'";
            WASRequests back = new WASRequests();
            Assert.True(back.readCollFromDB(dbp, "select * from tblWASRequest" + where));
            Assert.Single(back);
            SWBaseObject b = (SWBaseObject)back[0];
            Assert.Equal(id, b.getFieldByName("idWASRequest").AsInteger);
            Assert.Equal(project, b.getFieldByName("projectname").AsString);
            Assert.Equal(43, b.getFieldByName("RunNo").AsInteger);
            Assert.Equal(when, b.getFieldByName("RequestTime").AsDate);
            Assert.Equal("tests", b.getFieldByName("CreatedBy").AsString);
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

        private static void storeBlacklist(SJDBProperty dbp, string name)
        {
            Blacklists bls = new Blacklists();
            Blacklist bl = new Blacklist();
            bl.initObject(bls);
            bls.Add(bl);
            bl.getFieldByName("Projectname").AsString = name;
            Assert.True(bls.storeCollInDB(dbp));
        }

        [Fact]
        public void TransactionsRollBackAndCommit()
        {
            // as DataWorker.storeAll stores its collections
            SJDBProperty dbp = Open();
            string name = "t" + Guid.NewGuid().ToString("N").Substring(0, 8);
            Assert.True(dbp.startTransaction());
            storeBlacklist(dbp, name + "-a");
            Assert.True(dbp.rollback());
            Assert.True(dbp.startTransaction());
            storeBlacklist(dbp, name + "-b");
            Assert.True(dbp.commit());
            Assert.False(dbp.existsRecord("select * from tblBlacklist where Projectname = '" + name + "-a'"));
            Assert.True(dbp.existsRecord("select * from tblBlacklist where Projectname = '" + name + "-b'"));
        }

        [Fact]
        public void ParameterizedCommandFindsItsRow()
        {
            SJDBProperty dbp = Open();
            int nr = new Random().Next(1000, 1000000);
            dbp.execQuery("insert into optionen (optionnr, Inhalt) values (" + nr + ", 'Wert " + nr + "')");
            using (SqlConnection c = new SqlConnection(dbp.ConnectionString))
            {
                c.Open();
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
