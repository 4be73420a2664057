// Stand-in for the WSOID web service (SOAP 1.1, namespace http://wsoid.real.fr/) that checks a card
// certificate: CheckSignatureCertificate reads the DER certificate it is sent and answers with the
// holder's CRPCEN (between parentheses in the CN), name (the CN before them), profile (NOTAIRE when
// an OU is "Notaires", else COLLABORATEUR) and validity (codeRetour KO when out of its dates).
using System;
using System.Linq;
using System.Net;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Xml.Linq;

namespace Server
{
    public class Wsoid : Service
    {
        static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";
        static readonly XNamespace Ws = "http://wsoid.real.fr/";

        public override string Prefix => "/wsoid/";

        public override void Handle(HttpListenerContext context)
        {
            XElement body = XDocument.Parse(ReadBody(context.Request, Encoding.UTF8)).Root.Element(Soap + "Body");
            XElement der = body.Descendants().FirstOrDefault(e => e.Name.LocalName == "DerCertificate");
            if (der == null)
            {
                Reply(context, 500, Envelope(new XElement(Soap + "Fault", new XElement("faultcode", "soap:Client"),
                    new XElement("faultstring", "opération inconnue : " + body.Elements().First().Name.LocalName))), "text/xml; charset=utf-8");
                return;
            }
            Reply(context, 200, Envelope(new XElement(Ws + "CheckSignatureCertificateResponse",
                new XElement("CheckSignatureCertificateResult", Check(der.Value)))), "text/xml; charset=utf-8");
        }

        static object[] Check(string base64)
        {
            X509Certificate2 cert;
            try { cert = new X509Certificate2(Convert.FromBase64String(base64)); }
            catch (Exception ex) { return Result("KO", "certificat illisible : " + ex.Message, null); }

            string cn = cert.GetNameInfo(X509NameType.SimpleName, false) ?? "";
            int open = cn.LastIndexOf('('), close = cn.LastIndexOf(')');
            if (open < 0 || close < open) return Result("KO", "pas de CRPCEN dans le certificat : " + cert.Subject, null);
            string crpcen = cn.Substring(open + 1, close - open - 1);
            bool notaire = cert.Subject.Split(',').Select(p => p.Trim()).Contains("OU=Notaires");
            DateTime now = DateTime.Now;
            string result = now < cert.NotBefore ? "NON_ENCORE_VALIDE" : now > cert.NotAfter ? "EXPIRE" : "VALIDE";
            var info = new XElement("info",
                new XElement("crpcen", crpcen),
                new XElement("name", cn.Substring(0, open).Trim()),
                new XElement("profile", notaire ? "NOTAIRE" : "COLLABORATEUR"),
                new XElement("result", result));
            return result == "VALIDE"
                ? Result("OK", "certificat valide", info)
                : Result("KO", "certificat valide du " + cert.NotBefore.ToString("dd/MM/yyyy") + " au " + cert.NotAfter.ToString("dd/MM/yyyy"), info);
        }

        static object[] Result(string codeRetour, string message, XElement info)
        {
            return new object[] { new XElement("codeRetour", codeRetour), info, new XElement("message", message) };
        }

        static string Envelope(XElement content)
        {
            return new XDocument(new XElement(Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", Soap),
                new XElement(Soap + "Body", content))).ToString(SaveOptions.DisableFormatting);
        }
    }
}
