// Stand-in for the bank's (CDC) SOAP services to notaries, called by the 007 ServiceReal proxies:
// one endpoint per binding under /cdc/ (AvisReception, ExtraitCompte, ClotureAffaire, Habilitation,
// ValidationVirement, ValidationVirementMulti, AvisOpere, EtatClotAffaire), document/literal, with the
// ENTETE header in and out. The bank's book is the folder .run/server/cdc:
//   operations/<REFEDI>.xml   each transfer validated and each affair closed (VIREMENT or CLOTURE element)
//   receptions/*.xml          each acknowledgement (AvisReception) received, with the sender's DN
//   habilitations.txt         one line per habilitated DN: "DN|RIGHT,RIGHT..."
// The handlers are in CdcVirement.cs, CdcAffaire.cs and CdcHabilitation.cs.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Xml;
using System.Xml.Linq;

namespace Server
{
    /// <summary>A refusal of the bank, sent back as a SOAP fault.</summary>
    class CdcFault : Exception
    {
        public CdcFault(string message) : base(message) { }
    }

    partial class Cdc : Service
    {
        static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";
        /// <summary>Namespace of the top elements (ENTETE, and the body's VIREMENT, DEM, MSG, ...).</summary>
        static readonly XNamespace E = "elements.schema.notaire.edi.icdc.fr";
        /// <summary>Namespace of every element inside them.</summary>
        static readonly XNamespace T = "types.schema.notaire.edi.icdc.fr";
        static readonly object Book = new object();

        public override string Prefix => "/cdc/";

        public override void Handle(HttpListenerContext context)
        {
            string binding = context.Request.Url.AbsolutePath.Substring(Prefix.Length).Trim('/');
            XElement entete = null, body;
            try
            {
                XDocument request = XDocument.Parse(ReadBody(context.Request));
                entete = request.Root.Element(Soap + "Header")?.Element(E + "ENTETE");
                XElement input = request.Root.Element(Soap + "Body")?.Elements().FirstOrDefault();
                if (entete == null || string.IsNullOrEmpty((string)entete.Element(T + "DN")))
                {
                    Fault(context, "soap:Client", "ENTETE absente ou sans DN", false);
                    return;
                }
                if (input == null) throw new CdcFault("Corps de message vide");
                lock (Book)
                {
                    switch (binding)
                    {
                        case "AvisReception": AvisReception(entete, input); Reply(context, 202, ""); return;
                        case "ExtraitCompte": body = ExtraitCompte(input); break;
                        case "ClotureAffaire": body = ClotureAffaire(entete, input); break;
                        case "Habilitation": body = Habilitation(entete); break;
                        case "ValidationVirement": body = ValidationVirement(entete, input, false); break;
                        case "ValidationVirementMulti": body = ValidationVirement(entete, input, true); break;
                        case "AvisOpere": body = AvisOpere(input); break;
                        case "EtatClotAffaire": body = EtatClotAffaire(input); break;
                        default: throw new CdcFault("Service inconnu : " + binding);
                    }
                }
            }
            catch (Exception ex) when (ex is CdcFault || ex is XmlException || ex is FormatException)
            {
                Fault(context, "soap:Client", ex.Message, true);
                return;
            }
            Set(entete, "TimeStampCDC", XmlConvert.ToString(DateTime.Now, XmlDateTimeSerializationMode.Local));
            Envelope(context, 200, new XElement(Soap + "Header", entete), body);
        }

        static void Envelope(HttpListenerContext context, int status, params object[] content)
        {
            var envelope = new XElement(Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", Soap), content);
            Reply(context, status, "<?xml version=\"1.0\" encoding=\"utf-8\"?>" + envelope.ToString(SaveOptions.DisableFormatting), "text/xml; charset=utf-8");
        }

        /// <summary>A fault about the header carries no detail element, one about the body does.</summary>
        static void Fault(HttpListenerContext context, string code, string message, bool detail)
        {
            Envelope(context, 500, new XElement(Soap + "Body", new XElement(Soap + "Fault",
                new XElement("faultcode", code), new XElement("faultstring", message), detail ? new XElement("detail") : null)));
        }

        static XElement Body(string name, params object[] content) => new XElement(Soap + "Body", new XElement(E + name, content));

        /// <summary>The content of a MSG: a code ("0" done, "1" refused or not found), a text, and NAME, VALUE pairs of keys.</summary>
        static List<XElement> Msg(string code, string text, params string[] keys)
        {
            var msg = new List<XElement> { new XElement(T + "CODMSG", code), new XElement(T + "LIBMSG", text) };
            for (int i = 0; i + 1 < keys.Length; i += 2)
                msg.Add(new XElement(T + "CLEMSG", new XElement(T + "NOMCLEMSG", keys[i]), new XElement(T + "VCLEMSG", keys[i + 1])));
            return msg;
        }

        /// <summary>Sets the child element (path of names in the types namespace), creating the missing ones.</summary>
        static XElement Set(XElement parent, string path, object value = null)
        {
            foreach (string name in path.Split('/'))
            {
                XElement child = parent.Element(T + name);
                if (child == null) parent.Add(child = new XElement(T + name));
                parent = child;
            }
            if (value != null) parent.Value = value.ToString();
            return parent;
        }

        /// <summary>The body's top element (namespace E) as a member of AVOPERE (namespace T).</summary>
        static XElement Member(XElement input) =>
            new XElement(T + input.Name.LocalName, input.Attributes().Where(a => !a.IsNamespaceDeclaration), input.Nodes());

        static string Value(XElement element, string path)
        {
            foreach (string name in path.Split('/'))
                element = element?.Element(T + name);
            return element?.Value;
        }

        static decimal Amount(XElement element, string path) => XmlConvert.ToDecimal(Value(element, path) ?? "0");

        string Operations => Path.Combine(Folder, "operations");

        /// <summary>Records an operation in the state given, under a new bank reference (REFEDI, also the header's
        /// IdOpGeode); returns its notice.</summary>
        XElement Record(XElement entete, XElement operation, string refPath, string etat, string text)
        {
            Directory.CreateDirectory(Operations);
            string refedi = "OP" + (Directory.GetFiles(Operations, "*.xml").Length + 1).ToString("D6");
            Set(operation, refPath + "/ETAT", etat);
            Set(operation, refPath + "/CODE/REFEDI", refedi);
            Set(operation, refPath + "/CODE/DTEDI", XmlConvert.ToString(DateTime.Now, XmlDateTimeSerializationMode.Local));
            operation.Save(Path.Combine(Operations, refedi + ".xml"));
            Set(entete, "IdOpGeode", refedi);
            return Body("AVOPERE", operation, new XElement(T + "MSG", Msg("0", text, "REFEDI", refedi)));
        }

        /// <summary>Every operation recorded (VIREMENT or CLOTURE elements, in the types namespace), oldest first.</summary>
        IEnumerable<XElement> Recorded(string name)
        {
            if (!Directory.Exists(Operations)) return Enumerable.Empty<XElement>();
            return Directory.GetFiles(Operations, "*.xml").OrderBy(f => f, StringComparer.Ordinal)
                .Select(XElement.Load).Where(o => o.Name == T + name).ToList();
        }
    }
}
