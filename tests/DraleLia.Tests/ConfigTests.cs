/*
 * Tests the XML configuration readers: the project list with defaults, bad-number fallbacks and
 * extra files from a pconfig folder, the generator's module list and key file, and one real
 * generator run. Each test writes its XML into a private temporary folder and checks the parsed
 * values and numeric result codes.
 */
using System;
using System.Collections;
using System.IO;
using DraleLia;
using Xunit;

namespace DraleLia.Tests
{
    /// <summary>Reading the project configuration, the generator's modules and its key file.</summary>
    public class ConfigTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so every test gets its own uniquely named
        /// folder, created in the constructor and deleted with its contents in Dispose.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "dlcfg" + Guid.NewGuid().ToString("N"));

        public ConfigTests() { Directory.CreateDirectory(dir); }
        public void Dispose() { Directory.Delete(dir, true); }

        /// <summary>
        /// Creates any subfolder in name, such as pconfig or gen, before writing, and returns the
        /// full path for the reader under test.
        /// </summary>
        private string write(string name, string xml)
        {
            string p = Path.Combine(dir, name);
            Directory.CreateDirectory(Path.GetDirectoryName(p));
            File.WriteAllText(p, xml);
            return p;
        }

        [Fact]
        public void ProjectsDefaultsBadNumbersPconfigAndDuplicates()
        {
            // P1 has a non-numeric NoOfAllowedKeyOccur and InstCodeType1, 2 and 4 but no 3; P2
            // sets the flags and a ticket time.
            string main = write("projects.config", "<Config>"
                + "<Project><ProjectID>P1</ProjectID><NoOfAllowedKeyOccur>abc</NoOfAllowedKeyOccur>"
                + "<InstCodeType1>2</InstCodeType1><InstCodeType2>x</InstCodeType2><InstCodeType4>4</InstCodeType4></Project>"
                + "<Project><ProjectID>P2</ProjectID><CheckEntries>yes</CheckEntries><EntryRequired>yes</EntryRequired>"
                + "<NewWebActivationForModule>required</NewWebActivationForModule><TicketValidMinutes>60</TicketValidMinutes></Project>"
                + "</Config>");
            // A second file in a pconfig folder beside the main file adds P3 and repeats P1; the
            // count of 3 shows the repeat adds no project.
            write("pconfig/more.xml", "<Config><Project><ProjectID>P3</ProjectID></Project>"
                + "<Project><ProjectID>P1</ProjectID><CheckEntries>yes</CheckEntries></Project></Config>");

            WebProjects wps = new WebProjects();
            Assert.Equal(0, wps.readFromXML(main));
            Assert.Equal(3, wps.Count);

            WebProject p1 = wps.findProject("P1");
            Assert.Equal(1, p1.NoOfAllowedKeyOccur);           // bad number: default
            Assert.False(p1.CheckEntries);                     // the duplicate in pconfig is not read
            Assert.True(p1.CheckActivationKeys);
            Assert.Equal(2, p1.MinIdenticalInstcodes);
            Assert.Equal(1440, p1.TicketValidMinutes);
            // InstCodeType2 is not a number and becomes -1; InstCodeType3 is absent, so reading
            // stops there and InstCodeType4 is never used.
            Assert.Equal(new ArrayList { 2, -1 }, p1.InstCodeTypes); // stops at the gap
            Assert.Equal("AutoLicGenerator.exe", p1.GeneratorApp);

            WebProject p2 = wps.findProject("P2");
            Assert.True(p2.CheckEntries && p2.EntryRequired);
            Assert.Equal(1, p2.NewWebActivationForModule);
            Assert.Equal(60, p2.TicketValidMinutes);
            Assert.NotNull(wps.findProject("P3"));
            Assert.Null(wps.findProject("p3"));
            // findProject matches the ID exactly, while getProject ignores case and returns the
            // same object.
            Assert.Same(wps.findProject("P3"), wps.getProject("p3"));
        }

        [Fact]
        public void ProjectErrors()
        {
            WebProjects wps = new WebProjects();
            // Unparseable XML gives 3002, as does a NewWebActivationForModule of 7 below; a file
            // with no Project gives 3005.
            Assert.Equal(3002, wps.readFromXML(write("bad.config", "<Config><Project>")));
            Assert.Equal(3005, wps.readFromXML(write("none.config", "<Config/>")));
            Assert.Equal(3002, wps.readFromXML(write("state.config",
                "<Config><Project><ProjectID>P</ProjectID><NewWebActivationForModule>7</NewWebActivationForModule></Project></Config>")));
            // The third file's project is not kept after its failed read.
            Assert.Empty(wps);
        }

        [Fact]
        public void GeneratorModules()
        {
            clModules mods = new clModules();
            mods.Path = write("gen/config-autogenerator.xml", "<Config><Product><ProductID>PROD</ProductID><ProductName>Prod</ProductName></Product>"
                + "<Module><ModuleID>M1</ModuleID><Days>30</Days><Demoversion>yes</Demoversion></Module>"
                + "<Module><ModuleNumber>M2</ModuleNumber><Days>abc</Days></Module></Config>");
            Assert.Equal(0, mods.ReadModules());
            Assert.Equal(3, mods.Count);
            // The Product entry comes last as a module of its own; M2 uses ModuleNumber instead of
            // ModuleID, has no ModuleName yet reports Prod, and its Days of abc becomes 0.
            clModule m1 = (clModule)mods[0], m2 = (clModule)mods[1], prod = (clModule)mods[2];
            Assert.Equal("M1", m1.ModuleNumber);
            Assert.Equal(30, m1.Days);
            Assert.True(m1.Demoversion);
            Assert.Equal("Prod", m2.ModuleName);
            Assert.Equal(0, m2.Days);
            Assert.Equal("PROD", prod.ModuleNumber);

            // a project reads the modules of its generator configuration
            WebProjects wps = new WebProjects();
            // GeneratorPath names a folder; the project finds the config-autogenerator.xml written
            // there above and gets its three modules.
            wps.readFromXML(write("p.config", "<Config><Project><ProjectID>P</ProjectID><GeneratorPath>" + Path.Combine(dir, "gen")
                + "</GeneratorPath></Project></Config>"));
            Assert.Equal(3, wps.findProject("P").Modules.Count);

            clModules none = new clModules();
            none.Path = Path.Combine(dir, "missing.xml");
            // A missing file gives 3002, and a file without a Product gives 3003.
            Assert.Equal(3002, none.ReadModules());
            clModules noProduct = new clModules();
            noProduct.Path = write("np.xml", "<Config><Module><ModuleID>M</ModuleID></Module></Config>");
            Assert.Equal(3003, noProduct.ReadModules());
        }

        [Fact]
        public void GeneratorKeyFile()
        {
            ALGkeys keys = new ALGkeys();
            Assert.Equal(0, keys.readFromXML(write("out.xml", "<Keys>"
                + "<ActKey><ModuleID>M1</ModuleID><Modulename>One</Modulename><TheKey>K1</TheKey><KeyType>2</KeyType></ActKey>"
                + "<ActKey><ModuleID>M2</ModuleID><TheKey>K2</TheKey><KeyType>x</KeyType></ActKey></Keys>")));
            Assert.Equal(2, keys.Count);
            ALGkey k1 = (ALGkey)keys[0], k2 = (ALGkey)keys[1];
            Assert.Equal("K1", k1.TheKey);
            Assert.Equal(2, k1.KeyType);
            // A missing Modulename reads as an empty string and a KeyType of x as 0.
            Assert.Equal("", k2.Modulename);
            Assert.Equal(0, k2.KeyType);

            // A Keys element with no ActKey gives 3017 and empties the collection that still held
            // two keys.
            Assert.Equal(3017, keys.readFromXML(write("empty.xml", "<Keys/>")));
            Assert.Empty(keys);
            Assert.Equal(3002, keys.readFromXML(Path.Combine(dir, "nothing.xml")));

            // the generator run from a folder whose path holds a space
            string gen = Path.Combine(dir, "gen dir"), built = Path.Combine(AppDomain.CurrentDomain.BaseDirectory,
                "..", "..", "..", "..", "..", "DraleLia", "src", "App_Data", "gen");
            Directory.CreateDirectory(gen);
            foreach (string f in new[] { "AutoLicGenerator.exe", "config-autogenerator.xml" })
                File.Copy(Path.Combine(built, f), Path.Combine(gen, f));
            string error = "";
            // execALG runs the copied executable from that folder with its config file and
            // arguments, and fills keys by reference with the two keys produced.
            Assert.Equal(0, new ALGWorker().execALG(gen, "AutoLicGenerator.exe", "config-autogenerator.xml", "DEMO", "Kunde", "CODE", -1, ref keys, ref error));
            Assert.Equal(2, keys.Count);
        }
    }
}
