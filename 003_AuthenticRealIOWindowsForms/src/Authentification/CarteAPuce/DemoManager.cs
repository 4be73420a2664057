/*
 * Implements ISignatureManager without a card: two-second sleeps take the place of card work and
 * file copies take the place of signing. InitSignature still sets UserDn and Etat, and Etat
 * follows the same bynotaire rule as the OpenTrust manager. Code that requires an initialised
 * session therefore behaves the same here.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using Authentic.Utile;
using Common.Logging;

namespace Authentic.Real.IO.Windows.Forms.Authentification.CarteAPuce
{
    public class DemoManager : ISignatureManager
    {
        private static ILog log = LogManager.GetLogger(typeof(DemoManager));

        private const string DemoDn = "CN=NOTAIRE_DEMO Pelvimex (3990050001),GIVENNAME=Pelvimex,SURNAME=NOTAIRE_DEMO,OU=REAL,OU=AC Déléguée,OU=Notaires,O=Professions Réglementées,C=FR";
        
        private string _UserDn = null;
        public string UserDn
        {
            get
            {
                // Reading UserDn before InitSignature has run throws, as in OpenTrustManager.
                if (_UserDn == null) throw new Exception("SignatureManager non initialisé pour récupérer le Dm de l'utilsiateur");

                return _UserDn;
            }
        }

        private E_EtatSessionSignature _Etat = E_EtatSessionSignature.NonInitialise;
        public E_EtatSessionSignature Etat
        {
            get
            {
                return _Etat;
            }
        }
        public DemoManager()
        {
        }

        public void SetLieuSignature(string aPays = "", string aVille = "", string aCP = "")
        {
            //rien
        }

        /// <summary>
        /// Ignores Policie and the place arguments and leaves IsCarteNotaire unchanged. A bynotaire
        /// of 1 gives InitialiseNotaire and any other value gives InitialiseCcollaborateur; the
        /// result is always 0.
        /// </summary>
        public int InitSignature(int bynotaire, ref IntPtr lpBufDn, int Policie, ref int IsCarteNotaire, string lieuPays = "", string lieuVille = "", string lieuCP = "")
        {
            System.Threading.Thread.Sleep(2000);
            // The caller receives an ANSI copy of the DN in CoTaskMem memory and must release it
            // with Marshal.FreeCoTaskMem.
            lpBufDn = Marshal.StringToCoTaskMemAnsi(DemoDn);
            _UserDn = DemoDn;
            if (bynotaire == 1)
                _Etat = E_EtatSessionSignature.InitialiseNotaire;
            else
                _Etat = E_EtatSessionSignature.InitialiseCcollaborateur;
            return 0;
        }

        public int SignerFluxDepot(string aSrcFile, string aDestFile)
        {
            // Overwrites aDestFile with an unchanged copy of the source.
            File.Copy(aSrcFile, aDestFile, true);
            System.Threading.Thread.Sleep(2000);
            return 0;
        }

        public int SignerNoeud(int ByNotaire, string aIdSign, string aSrcFile, string aDestFile)
        {
            File.Copy(aSrcFile, aDestFile, true);
            System.Threading.Thread.Sleep(2000);
            return 0;
        }

        public void Signer(string pFichier, string pNoeud)
        {
            System.Threading.Thread.Sleep(2000);
        }

        public string Signer(string role, string profile, string flux, string noeud, string idNoeud)
        {
            System.Threading.Thread.Sleep(2000);
            // The flux is returned unchanged.
            return flux;
        }

        public byte[] GetSceau()
        {
            // Both image getters return the default-encoding bytes of two spaces rather than image
            // data.
            byte[] tSceau = Encoding.Default.GetBytes("  ");
            return tSceau;
        }

        public byte[] GetSignature()
        {
            byte[] tSceau = Encoding.Default.GetBytes("  ");
            return tSceau;
        }
       
        public string ExtractDN(FileInfo fichier)
        {
            return DemoDn;
        }
    }
}
