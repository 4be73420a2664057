// CDC stand-in (see CdcService.cs): closing an affair and its closing state.
using System.Linq;
using System.Xml.Linq;

namespace Server
{
    partial class Cdc
    {
        /// <summary>ClotureAffaire: records the closing of the affair account REFCLOT/NUMCPT; no transfer leaves it afterwards.</summary>
        XElement ClotureAffaire(XElement entete, XElement input)
        {
            var cloture = Member(input);
            string compte = Value(cloture, "REFCLOT/NUMCPT");
            if (string.IsNullOrEmpty(compte)) throw new CdcFault("CLOTURE sans NUMCPT");
            if (Cloture(compte) != null) throw new CdcFault("Affaire déjà clôturée : " + compte);
            return Record(entete, cloture, "REFCLOT", "CLOTURE", "Affaire clôturée");
        }

        /// <summary>EtatClotAffaire: the closing recorded for the affair NUMCPT, or the affair still open.</summary>
        XElement EtatClotAffaire(XElement dem)
        {
            string compte = Value(dem, "NUMCPT");
            if (string.IsNullOrEmpty(compte)) throw new CdcFault("DEM sans NUMCPT");
            XElement cloture = Cloture(compte);
            if (cloture != null) return Body("AVOPERE", cloture, new XElement(T + "MSG", Msg("0", "Affaire clôturée", "REFEDI", Code(cloture, "REFEDI"))));
            return Body("AVOPERE", new XElement(T + "CLOTURE", new XElement(T + "REFCLOT", new XElement(T + "NUMCPT", compte), new XElement(T + "ETAT", "OUVERT"))),
                new XElement(T + "MSG", Msg("1", "Affaire non clôturée")));
        }

        XElement Cloture(string compte) => Recorded("CLOTURE").FirstOrDefault(c => Value(c, "REFCLOT/NUMCPT") == compte);
    }
}
