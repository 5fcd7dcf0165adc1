/*
 * Calls operations of LpWs.asmx on the running web application over SOAP 1.1. `Call` wraps a named
 * operation and its parameters in an envelope and posts it with `WebClient`. It returns the single
 * `<method>Result` element. `Element` builds complex parameters, and `Get`/`Int` read children of
 * returned elements. Every element is put in the service namespace `Ns`.
 */
using System;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml.Linq;

namespace DraleLia.Tests
{
    /// <summary>Calls the web service LpWs.asmx of the started web application over SOAP.</summary>
    public static class Soap
    {
        /// <summary>
        /// The environment variable, if set, replaces the default local address. The value must end
        /// with "/" because "LpWs.asmx" is appended directly.
        /// </summary>
        public static readonly string BaseUrl = Environment.GetEnvironmentVariable("DRALELIA_WEB") ?? "http://127.0.0.1:8080/";
        private static readonly XNamespace Ns = "http://www.lp-service.example/";

        /// <summary>The method's result element; parameters as name/value pairs or nested XElements.</summary>
        public static XElement Call(string method, params object[] parameters)
        {
            var body = new XElement(Ns + method);
            for (int i = 0; i < parameters.Length; i++)
            {
                if (parameters[i] is XElement x) { body.Add(x); continue; }
                // Pairs consume two entries: `++i` skips over the value. For example ("ticket",
                // "t", "ackID", 5) gives `<ticket>t</ticket><ackID>5</ackID>`. An odd count or a
                // non-string name throws.
                body.Add(new XElement(Ns + (string)parameters[i], parameters[++i]));
            }
            XNamespace soap = "http://schemas.xmlsoap.org/soap/envelope/";
            string envelope = new XElement(soap + "Envelope", new XElement(soap + "Body", body)).ToString();
            using (var wc = new WebClient())
            {
                wc.Encoding = Encoding.UTF8;
                wc.Headers[HttpRequestHeader.ContentType] = "text/xml; charset=utf-8";
                wc.Headers["SOAPAction"] = "\"" + Ns.NamespaceName + method + "\"";
                // An HTTP error status, such as a SOAP fault returned with 500, throws
                // `WebException` here.
                string answer = wc.UploadString(BaseUrl + "LpWs.asmx", envelope);
                // `Single` throws if the answer holds no result element or more than one.
                return XDocument.Parse(answer).Descendants(Ns + method + "Result").Single();
            }
        }

        public static XElement Element(string name, params object[] children)
        {
            var e = new XElement(Ns + name);
            // Children alternate name and value. Nested `XElement` values are added as content.
            for (int i = 0; i < children.Length; i += 2)
                e.Add(new XElement(Ns + (string)children[i], children[i + 1]));
            return e;
        }

        /// <summary>
        /// `Get` returns null for a missing child. `Int` throws for a missing child and for text
        /// that is not an integer.
        /// </summary>
        public static string Get(this XElement e, string name) => (string)e.Element(Ns + name);
        public static int Int(this XElement e, string name) => (int)e.Element(Ns + name);
    }
}
