// CDC stand-in (see CdcService.cs): the habilitation of the DN in the header, and the acknowledgements received.
using System;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.Linq;

namespace Server
{
    partial class Cdc
    {
        /// <summary>Habilitation: the rights that habilitations.txt ("DN|RIGHT,RIGHT") gives the header's DN, with the office number (CRPCEN) the DN carries in brackets.</summary>
        XElement Habilitation(XElement entete)
        {
            string dn = Value(entete, "DN");
            string file = Path.Combine(Folder, "habilitations.txt");
            string[] line = (File.Exists(file) ? File.ReadAllLines(file) : new string[0])
                .Select(l => l.Split('|')).FirstOrDefault(l => l[0].Trim() == dn);
            if (line == null) return Body("MSG", Msg("1", "DN non habilité : " + dn));
            var keys = new[] { "CRPCEN", Regex.Match(dn, @"\((\d+)\)").Groups[1].Value }
                .Concat((line.Length > 1 ? line[1] : "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries).SelectMany(d => new[] { "DROIT", d.Trim() }));
            return Body("MSG", Msg("0", "DN habilité", keys.ToArray()));
        }

        /// <summary>AvisReception (one-way): keeps the acknowledgement with the sender's DN in receptions/.</summary>
        void AvisReception(XElement entete, XElement msg)
        {
            string folder = Path.Combine(Folder, "receptions");
            Directory.CreateDirectory(folder);
            new XElement("RECEPTION", new XAttribute("DN", Value(entete, "DN")),
                new XAttribute("RECU", XmlConvert.ToString(DateTime.Now, XmlDateTimeSerializationMode.Local)), msg)
                .Save(Path.Combine(folder, DateTime.Now.ToString("yyyyMMddHHmmssfff") + "_" + Guid.NewGuid().ToString("N") + ".xml"));
        }
    }
}
