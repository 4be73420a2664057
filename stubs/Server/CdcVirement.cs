// CDC stand-in (see CdcService.cs): transfers validated, their operation notice and the account extract.
using System;
using System.Linq;
using System.Xml;
using System.Xml.Linq;

namespace Server
{
    partial class Cdc
    {
        /// <summary>ValidationVirement(Multi): checks the transfer and records it as validated; the single binding takes one DEST only.</summary>
        XElement ValidationVirement(XElement entete, XElement input, bool multi)
        {
            var virement = Member(input);
            var dests = virement.Element(T + "LIDEST")?.Elements(T + "DEST").ToList();
            if (dests == null || dests.Count == 0) throw new CdcFault("Virement sans destinataire");
            if (!multi && dests.Count > 1) throw new CdcFault("Virement à plusieurs destinataires : service ValidationVirementMulti");
            decimal total = dests.Sum(d => Amount(d, "MNTDEST"));
            if (total != Amount(virement, "ORIGINE/MNTO"))
                throw new CdcFault("Montant d'origine " + Amount(virement, "ORIGINE/MNTO") + " différent du total des destinataires " + total);
            string compte = Value(virement, "ORIGINE/CPTO/CPT");
            if (string.IsNullOrEmpty(compte)) throw new CdcFault("Compte d'origine absent");
            if (Cloture(compte) != null) throw new CdcFault("Affaire clôturée : " + compte);
            return Record(entete, virement, "REFVIRT", "VALIDE", "Virement validé");
        }

        /// <summary>AvisOpere: the notice of the operation named by the DEM's key REFEDI (bank reference) or REFCLT (client reference).</summary>
        XElement AvisOpere(XElement dem)
        {
            string refedi = Cle(dem, "REFEDI"), refclt = Cle(dem, "REFCLT");
            if (refedi == null && refclt == null) throw new CdcFault("DEM sans clé REFEDI ni REFCLT");
            XElement operation = Recorded("VIREMENT").Concat(Recorded("CLOTURE")).LastOrDefault(o =>
                refedi != null ? Code(o, "REFEDI") == refedi : Code(o, "REFCLT") == refclt);
            if (operation == null) return Body("AVOPERE", new XElement(T + "MSG", Msg("1", "Opération inconnue")));
            return Body("AVOPERE", operation, new XElement(T + "MSG", Msg("0", "Opération " + Code(operation, "REFEDI"), "REFEDI", Code(operation, "REFEDI"))));
        }

        /// <summary>ExtraitCompte: every validated transfer from (D) or to (C) the account NUMCPT, by date, and the balance.</summary>
        XElement ExtraitCompte(XElement dem)
        {
            string compte = Value(dem, "NUMCPT");
            if (string.IsNullOrEmpty(compte)) throw new CdcFault("DEM sans NUMCPT");
            var lignes = new System.Collections.Generic.List<Tuple<DateTime, XElement>>();
            string devise = null;
            foreach (XElement v in Recorded("VIREMENT"))
            {
                DateTime date = XmlConvert.ToDateTime(Value(v, "DTEFFET") ?? "0001-01-01", XmlDateTimeSerializationMode.RoundtripKind);
                if (date.Year <= 1) date = XmlConvert.ToDateTime(Code(v, "DTEDI"), XmlDateTimeSerializationMode.RoundtripKind);
                Action<string, decimal> ligne = (sens, montant) =>
                {
                    devise = devise ?? Value(v, "DEVISE");
                    lignes.Add(Tuple.Create(date, new XElement(T + "LIGNE",
                        new XElement(T + "DTOPE", XmlConvert.ToString(date, XmlDateTimeSerializationMode.RoundtripKind)),
                        new XElement(T + "REFCLT", Code(v, "REFCLT")), new XElement(T + "REFEDI", Code(v, "REFEDI")),
                        new XElement(T + "LIBOPE", Value(v, "LIBS/LIB/TXTLIB") ?? "VIREMENT"),
                        new XElement(T + "SENS", sens), new XElement(T + "MNT", XmlConvert.ToString(montant)))));
                };
                if (Value(v, "ORIGINE/CPTO/CPT") == compte) ligne("D", Amount(v, "ORIGINE/MNTO"));
                foreach (XElement dest in v.Element(T + "LIDEST").Elements(T + "DEST").Where(d => Value(d, "CPTDEST/CPT") == compte))
                    ligne("C", Amount(dest, "MNTDEST"));
            }
            decimal solde = lignes.Sum(l => (Value(l.Item2, "SENS") == "C" ? 1 : -1) * Amount(l.Item2, "MNT"));
            return Body("EXTRAIT", new XElement(T + "NUMCPT", compte), new XElement(T + "DEVISE", devise ?? "EUR"),
                new XElement(T + "SOLDE", XmlConvert.ToString(solde)), new XElement(T + "LIGNES", lignes.OrderBy(l => l.Item1).Select(l => l.Item2)));
        }

        static string Code(XElement operation, string name) =>
            Value(operation, (operation.Name.LocalName == "VIREMENT" ? "REFVIRT" : "REFCLOT") + "/CODE/" + name);

        static string Cle(XElement dem, string name) =>
            dem.Elements(T + "CLEDEM").Where(c => Value(c, "NOMCLEDEM") == name).Select(c => Value(c, "VCLEDEM")).FirstOrDefault();
    }
}
