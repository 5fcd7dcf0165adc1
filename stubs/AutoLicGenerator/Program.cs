// Stand-in for the key generator (AutoLicGenerator.exe), which can't be had. ALGWorker.execALG
// starts it as  -o <order file> -c <product configuration> -xml yes -xk <key file> -tck <stamp>.
// It reads the order (product, registration name, installation code, copy protection), looks the
// product up in the product configuration and writes one ActKey per key (ModuleID, Modulename,
// TheKey, KeyType), each key computed from the order's values. Exit codes as execALG lists them.
using System;
using System.Collections.Generic;
using System.Security.Cryptography;
using System.Text;
using System.Xml;

public static class AutoLicGenerator
{
    public static int Main(string[] args)
    {
        var opts = new Dictionary<string, string>();
        for (int i = 0; i + 1 < args.Length; i += 2) opts[args[i]] = args[i + 1];
        if (!opts.ContainsKey("-o") || !opts.ContainsKey("-c") || !opts.ContainsKey("-xk"))
            return Fail(12, "usage: -o order -c config -xml yes -xk keyfile -tck stamp");

        XmlDocument config = new XmlDocument(), order = new XmlDocument();
        try { config.Load(opts["-c"]); } catch (Exception e) { return Fail(2, e.Message); }
        try { order.Load(opts["-o"]); } catch (Exception e) { return Fail(7, e.Message); }

        string product = Text(order, "//Product/ProductID");
        string regname = Text(order, "//Registration/RegistrationName");
        string instcode = Text(order, "//Registration/InstallationCode");
        string copyProtection = Text(order, "//Registration/CopyProtection");
        if (product == "") return Fail(8, "the order names no product");

        // the product itself: a key for each of its modules; a module: a key for it alone
        var keys = new List<XmlNode>();
        XmlNode prod = config.SelectSingleNode("//Product[ProductID='" + product.Replace("'", "") + "']");
        foreach (XmlNode m in config.GetElementsByTagName("Module"))
            if (prod != null || ModuleID(m) == product) keys.Add(m);
        if (prod == null && keys.Count == 0) return Fail(1, "product '" + product + "' is not in the product configuration");
        string productName = Text(config, "//Product/ProductName");

        var output = new XmlDocument();
        XmlElement root = output.CreateElement("ALGOutput");
        output.AppendChild(root);
        foreach (XmlNode m in keys)
        {
            string id = ModuleID(m);
            bool demo = Text(m, "Demoversion").Trim().ToLower() == "yes";
            XmlElement k = output.CreateElement("ActKey");
            Add(k, "ModuleID", id);
            Add(k, "Modulename", productName);
            Add(k, "TheKey", Key(product, id, regname, instcode, copyProtection));
            Add(k, "KeyType", demo ? "1" : "0");
            root.AppendChild(k);
        }
        try { output.Save(opts["-xk"]); } catch (Exception e) { return Fail(10, e.Message); }
        Console.WriteLine(keys.Count + " key(s) for " + product + " written to " + opts["-xk"]);
        return 0;
    }

    private static string ModuleID(XmlNode m)
    {
        string id = Text(m, "ModuleID");
        return id != "" ? id : Text(m, "ModuleNumber");
    }

    /// <summary>Five groups of five characters from a hash of the order's values.</summary>
    private static string Key(params string[] values)
    {
        byte[] hash;
        using (SHA256 sha = SHA256.Create())
            hash = sha.ComputeHash(Encoding.UTF8.GetBytes(string.Join("\n", values)));
        const string alphabet = "ABCDEFGHJKLMNPQRSTUVWXYZ23456789";
        var sb = new StringBuilder();
        for (int i = 0; i < 25; i++)
        {
            if (i > 0 && i % 5 == 0) sb.Append('-');
            sb.Append(alphabet[hash[i] % alphabet.Length]);
        }
        return sb.ToString();
    }

    private static string Text(XmlNode n, string xpath)
    {
        XmlNode x = n.SelectSingleNode(xpath);
        return x == null ? "" : x.InnerText;
    }

    private static void Add(XmlElement parent, string name, string value)
    {
        XmlElement e = parent.OwnerDocument.CreateElement(name);
        e.InnerText = value;
        parent.AppendChild(e);
    }

    private static int Fail(int code, string message)
    {
        Console.WriteLine(message);
        return code;
    }
}
