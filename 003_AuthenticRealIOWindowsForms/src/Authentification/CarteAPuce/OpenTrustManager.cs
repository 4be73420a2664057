using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using Authentic.Utile;
using ServiceRealOT;
using Authentic.Utile.IO;
using Common.Logging;

namespace Authentic.Real.IO.Windows.Forms.Authentification.CarteAPuce
{
    /// <summary>
    /// Signs files and XML fluxes through ModOpenTrust. InitSignature must run first: it fills
    /// UserDn and Etat and records the signing place passed to the later signing calls.
    /// </summary>
    public class OpenTrustManager : ISignatureManager
    {
        private static ILog log = LogManager.GetLogger(typeof(OpenTrustManager));

        /// <summary>
        /// These images are deleted and rewritten on every GetSceau or GetSignature call.
        /// </summary>
        private AutoRefreshFileInfo FichierImageDuSceau { get; } = new AutoRefreshFileInfo(@"C:\Pelvimex\Authentic\Fichiers\ImageDuSceau.gif"); 
        private AutoRefreshFileInfo FichierImageSignature { get; } = new AutoRefreshFileInfo(@"C:\Pelvimex\Authentic\Fichiers\ImageSignature.gif"); 

        private string _UserDn = null;
        public string UserDn
        {
            get
            {
                if (_UserDn == null) throw new Exception("SignatureManager non initialisé pour récupérer le DN de l'utilsateur");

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


        private string LieuSignaturePays= "";
        private string LieuSignatureVille = "";
        private string LieuSignatureCP = "";


        public OpenTrustManager()
        {

        }
        public void SetLieuSignature(string aPays = "", string aVille = "", string aCP = "")
        {
            LieuSignaturePays = aPays;
            LieuSignatureVille = aVille;
            LieuSignatureCP = aCP;
        }

        public int InitSignature(int bynotaire, ref IntPtr lpBufDn, int Policie, ref int IsCarteNotaire, string aPays = "", string aVille = "", string aCP = "")
        {
            // The middleware code k is returned to the caller unchanged. The place, the DN and the
            // state are set whatever its value.
            int k = ModOpenTrust.VBInitSignActeOT(bynotaire, ref lpBufDn, Policie, ref IsCarteNotaire);
            LieuSignaturePays = aPays;
            LieuSignatureVille = aVille;
            LieuSignatureCP = aCP;
            _UserDn = Marshal.PtrToStringAnsi(lpBufDn) ?? "";
            // The DN bytes are UTF-8 but are read as ANSI. Turning them back into ANSI bytes and
            // decoding them as UTF-8 restores the accents. For example, "é" is C3 A9, which reads
            // as "Ã©" in Windows-1252 and round-trips back to "é".
            _UserDn = new UTF8Encoding().GetString(Encoding.Default.GetBytes(_UserDn));
            if (bynotaire == 1)
                _Etat = E_EtatSessionSignature.InitialiseNotaire;
            else
                _Etat = E_EtatSessionSignature.InitialiseCcollaborateur;
            return k;
        }
        /// <summary>
        /// Signs the whole file under the id "sigFlux" and writes the signed bytes to aDestFile.
        /// Returns 0 once the file is written and -1 if any step throws. The value returned by
        /// OT_SignDepotRequis does not change the result.
        /// </summary>
        public int SignerFluxDepot(string aSrcFile, string aDestFile)
        {
            // Variables 
            int l = 0;
            var idSign = Marshal.StringToCoTaskMemAnsi("sigFlux");
            var lpBufDoc = IntPtr.Zero;
            var lpBuffSignature = IntPtr.Zero;
            int nMaxCountDoc = -1;
            int nMaxCountSignature = -1;
            try
            {
                // The destination is deleted before signing, so a run that throws leaves no older
                // signed file in its place.
                if (File.Exists(aDestFile)) File.Delete(aDestFile);
                // Fills lpBufDoc with a CoTaskMem copy of the file's raw bytes and nMaxCountDoc
                // with their count.
                GetPtrFic(aSrcFile, ref lpBufDoc, ref nMaxCountDoc);

                // On return, lpBuffSignature points to the signed document and nMaxCountSignature
                // holds its byte count. GetTabBytePtr copies exactly that many bytes.
                l = ModOpenTrust.OT_SignDepotRequis(0, idSign, ref lpBuffSignature, ref nMaxCountSignature, IntPtr.Zero, 0, lpBufDoc, nMaxCountDoc, LieuSignaturePays, LieuSignatureVille, LieuSignatureCP);
                // Récupération du XML signé et copie dans le fichier destination
                byte[] tSerial = GetTabBytePtr(ref lpBuffSignature, ref nMaxCountSignature);
                FileHelper.SetFicBytes(aDestFile, tSerial);

                return 0;
            }
            catch (Exception ex)
            {
                log.Error("Erreur de signature du flux", ex);
            }
            finally
            {
                Marshal.FreeCoTaskMem(idSign);
                Marshal.FreeCoTaskMem(lpBufDoc);
                Marshal.FreeCoTaskMem(lpBuffSignature);
            }
            return -1;
        }

        /// <summary>
        /// Signs the node aIdSign of aSrcFile into aDestFile and returns the middleware code. The
        /// destination is written only when that code is 0.
        /// </summary>
        public int SignerNoeud(int ByNotaire, string aIdSign, string aSrcFile, string aDestFile)
        {
            int ret = 0;
            // Vérification
            if (File.Exists(aDestFile))
                File.Delete(aDestFile);
            IntPtr lpBufDoc = IntPtr.Zero;
            IntPtr lpBufSignature = IntPtr.Zero;
            int nMaxCountDoc = -1;
            int nMaxCountAlloc = -1;
            // On remplace les noeuds du type '<table-cell />' en '<table-cell></table-cell>' car sinon OpenTrust ne les traite pas
            string vContent = ReplaceTabCell(aSrcFile);
            // Ouverture du fichier en mode lecture binaire
            FileInfo vInfo = new FileInfo(aSrcFile);
            FileStream vFileStream = new FileStream(aSrcFile, FileMode.Open, FileAccess.Read);
            // The cast to int limits the file to int.MaxValue bytes.
            byte[] bufferToSign = new byte[vInfo.Length];
            BinaryReader vReader = new BinaryReader(vFileStream, Encoding.UTF8);
            bufferToSign = vReader.ReadBytes(((int)vInfo.Length));
            // Fermeture du fichier
            vReader.Close();

            // Récupération du contenu en bytes et de la longueur du fichier
            nMaxCountAlloc = bufferToSign.Length;
            // Initialisation du tableau des bytes à signer
            lpBufDoc = Marshal.AllocCoTaskMem(bufferToSign.Length);
            Marshal.Copy(bufferToSign, 0, lpBufDoc, bufferToSign.Length);

            // Goes in as 0 and comes back as the byte length of the signed buffer in
            // lpBufSignature.
            nMaxCountDoc = 0;
            // Signature des bytes
            IntPtr idSign = Marshal.StringToCoTaskMemAnsi(aIdSign);
            ret = ModOpenTrust.OT_SignActe(ByNotaire, idSign, ref lpBufSignature, ref nMaxCountDoc, lpBufDoc, nMaxCountAlloc, aIdSign + "-Ori", 0, LieuSignaturePays, LieuSignatureVille, LieuSignatureCP);
            Marshal.FreeCoTaskMem(idSign);
            if (ret == 0)
            {
                // Allocation du tableau de byte signé
                byte[] numArray3 = new byte[nMaxCountDoc];
                // Récupération du tableau signé
                Marshal.Copy(lpBufSignature, numArray3, 0, nMaxCountDoc);
                // Libération du tableau de bytes signé en mémoire
                Marshal.FreeCoTaskMem(lpBufSignature);
                // Ecriture dans le fichier en xml signé
                FileStream vWriteFileStream = new FileStream(aDestFile, FileMode.Create, FileAccess.Write);
                BinaryWriter vWriter = new BinaryWriter(vWriteFileStream, Encoding.UTF8);
                vWriter.Write(numArray3);
                vWriter.Close();
            }
            Marshal.FreeCoTaskMem(lpBufDoc);
            return ret;
        }

        /// <summary>
        /// Test entry used by SignTool. It opens its own session as notary with policy 0 and signs
        /// node pNoeud. The output path replaces every ".xml" in the full path, directory names
        /// included. For example, "C:\Pelvimex\DEPOT.xml" becomes "C:\Pelvimex\DEPOT_Signe.xml".
        /// </summary>
        public void Signer(string pFichier, string pNoeud)
        {
            IntPtr lpBufDn = IntPtr.Zero;
            IntPtr lpBufSign = IntPtr.Zero;
            IntPtr lpBufDoc= IntPtr.Zero;
            int nMaxCountSign = -1;
            int nMaxCountDoc = -1;
            IntPtr lpNoeud;
            // Initialisation de la session de signature
            int bynotaire = 1; // 1 si notaire, 0 si collaborateur
            int IsCarteNotaire = -1;
            bynotaire = 1;
            ModOpenTrust.VBInitSignActeOT(bynotaire, ref lpBufDn, 0, ref IsCarteNotaire);
            // Ouverture du fichier en mode lecture binaire
            FileInfo vInfo = new FileInfo(pFichier);
            FileStream vFileStream = new FileStream(vInfo.FullName, FileMode.Open, FileAccess.Read);
            byte[] bufferToSign = new byte[vInfo.Length];
            BinaryReader vReader = new BinaryReader(vFileStream, Encoding.UTF8);
            bufferToSign = vReader.ReadBytes(((int)vInfo.Length));
            // Fermeture du fichier
            vReader.Close();

            // Récupération du contenu en bytes et de la longueur du fichier
            nMaxCountDoc = bufferToSign.Length;
            // Initialisation du tableau des bytes à signer
            lpBufDoc = Marshal.AllocCoTaskMem(bufferToSign.Length);
            Marshal.Copy(bufferToSign, 0, lpBufDoc, bufferToSign.Length);
            lpNoeud = Marshal.StringToCoTaskMemAnsi(pNoeud);
            // Signature des bytes
            ModOpenTrust.OT_SignActe(bynotaire, lpNoeud, ref lpBufSign, ref nMaxCountSign, lpBufDoc, nMaxCountDoc, pNoeud + "-Ori", 0,"","","");
            // Allocation du tableau de byte signé
            byte[] tSigne = new byte[nMaxCountSign];
            // Récupération du tableau signé
            Marshal.Copy(lpBufSign, tSigne, 0, nMaxCountSign);
            // Ecriture dans le fichier en xml signé
            FileStream vWriteFileStream = new FileStream(vInfo.FullName.Replace(".xml", "_Signe.xml"), FileMode.Create, FileAccess.Write);
            BinaryWriter vWriter = new BinaryWriter(vWriteFileStream, Encoding.UTF8);
            vWriter.Write(tSigne);
            vWriter.Close();
            Marshal.FreeCoTaskMem(lpNoeud);
         
            Marshal.FreeCoTaskMem(lpBufSign);
            Marshal.FreeCoTaskMem(lpBufDoc);
        }

        /// <summary>
        /// Signs the XML text flux in memory and returns the signed text. It throws when
        /// OT_InitSigne or OT_Signe returns nonzero. The flux is sent as UTF-8, and the result is
        /// decoded as UTF-8.
        /// </summary>
        public string Signer(string role, string profile, string flux, string noeud, string idNoeud)
        {
            IntPtr lpNoeud = IntPtr.Zero;
            int nMaxOTNoeud = -1;
            if (ModOpenTrust.OT_InitSigne(ref lpNoeud, role, profile, ref nMaxOTNoeud) != 0)
            {
                throw new Exception("Erreur de signature");
            }
            // Récupération du tableau de bytes récupéré dans le XML
            UTF8Encoding enc = new UTF8Encoding(false);
            byte[] buffF = enc.GetBytes(flux);
            // Initialisation du tableau des bytes à signer
            IntPtr lpBufFlux = Marshal.AllocCoTaskMem(buffF.Length);
            int tailleMaxBuffFlux = buffF.Length;
            Marshal.Copy(buffF, 0, lpBufFlux, buffF.Length);
            IntPtr idNoeudNative = Marshal.StringToCoTaskMemAnsi(idNoeud);

            int maxSerial = -1;
            IntPtr serial = IntPtr.Zero;
            int ret = ModOpenTrust.OT_Signe(idNoeudNative, ref serial, ref maxSerial, lpBufFlux, tailleMaxBuffFlux, noeud, profile, role,LieuSignaturePays,LieuSignatureVille,LieuSignatureCP);
            if (ret != 0) throw new Exception("Erreur signature");

            byte[] fluxSigne = new byte[maxSerial];
            // Récupération du tableau signé
            Marshal.Copy(serial, fluxSigne, 0, maxSerial);
            var result = enc.GetString(fluxSigne) ;
            Marshal.FreeCoTaskMem(serial);

            Marshal.FreeCoTaskMem(idNoeudNative);
            Marshal.FreeCoTaskMem(lpBufFlux);

            return result;
        }

        /// <summary>
        /// Reads the seal image from the card, saves it to ImageDuSceau.gif and returns the bytes.
        /// The old file is deleted first, so when the middleware returns nonzero the result is null
        /// and no image file remains.
        /// </summary>
        public byte[] GetSceau()
        {
            log.Info("GetSceau");
            IntPtr BuffSceau = IntPtr.Zero;
            int nMaxCountBuff = -1;
            byte[] tBuffSceau = null;
            if (FichierImageDuSceau.Exists) FichierImageDuSceau.Delete();
            if (ModOpenTrust.OT_GetImage("SCEAU", ref BuffSceau, ref nMaxCountBuff,true) == 0)
            {
                // Allocation du tableau de byte signé
                tBuffSceau = new byte[nMaxCountBuff];
                // Récupération du tableau signé
                Marshal.Copy(BuffSceau, tBuffSceau, 0, nMaxCountBuff);
                // Ecriture dans le fichier en xml signé
                Marshal.FreeCoTaskMem(BuffSceau);
                // The native buffer was already freed, so the file is written from the managed
                // copy.
                FileStream vWriteFileStream = new FileStream(FichierImageDuSceau.FullName, FileMode.Create, FileAccess.Write);
                BinaryWriter vWriter = new BinaryWriter(vWriteFileStream);
                vWriter.Write(tBuffSceau);
                vWriter.Flush();
                vWriter.Close();

            }
            else
            {
                log.Info("SCEAU Nothing");
            }
            return tBuffSceau;
        }

        /// <summary>
        /// Same flow as GetSceau, for the "GRAPHSIG" image saved to ImageSignature.gif. It returns
        /// null and leaves no file when the read fails.
        /// </summary>
        public byte[] GetSignature()
        {
            log.Info("GetSignature");
            IntPtr lpBuffSign = IntPtr.Zero;
            int nMaxCountSign = 0;
            byte[] tBuffSign = null;
            if (FichierImageSignature.Exists) FichierImageSignature.Delete();
            if (ModOpenTrust.OT_GetImage("GRAPHSIG", ref lpBuffSign, ref nMaxCountSign,true) == 0)
            {
                // Allocation du tableau de byte signé
                tBuffSign = new byte[nMaxCountSign];
                // Récupération du tableau signé
                Marshal.Copy(lpBuffSign, tBuffSign, 0, nMaxCountSign);
                // Ecriture dans le fichier en xml signé
                Marshal.FreeCoTaskMem(lpBuffSign);
                FileStream vWriteFileStream = new FileStream(FichierImageSignature.FileInfo.FullName, FileMode.Create, FileAccess.Write);
                BinaryWriter vWriter = new BinaryWriter(vWriteFileStream);
                vWriter.Write(tBuffSign);
                vWriter.Flush() ;
                vWriter.Close();

            }
            else
            {
                log.Info("GRAPHSIG Nothing");
            }
            return tBuffSign;
        }

        /// <summary>
        /// The middleware extracts the signer DN from the file's contents.
        /// </summary>
        public string ExtractDN(FileInfo fichier)
        {
            return ModOpenTrust.VBExtractDnSignature(FileHelper.GetFic(fichier));
        }

        /// <summary>
        /// Rewrites aNomFic on disk as UTF-8 without a BOM. Each "&lt;table-cell /&gt;" becomes an
        /// open tag and a close tag, with the close tag on its own line and indented like the
        /// original. For example, "\r\n    &lt;table-cell /&gt;" becomes "\r\n
        /// &lt;table-cell&gt;\r\n    &lt;/table-cell&gt;".
        /// </summary>
        private string ReplaceTabCell(string aNomFic)
        {
            // On remplace les noeuds du type '<table-cell />' en '<table-cell></table-cell>' car sinon OpenTrust ne les traite pas
            StreamReader vRead;
            StreamWriter vWrite;
            string vContent = "";
            vRead = new StreamReader(aNomFic, Encoding.UTF8);
            vContent = vRead.ReadToEnd();
            vRead.Close();
            // Recherche du noeud '<table-cell />'
            int nPosTab = vContent.LastIndexOf("<table-cell />");
            while (nPosTab >= 0)
            {
                // Recherche des espaces au début du noeud
                int nPosEspace = vContent.LastIndexOf('\n', nPosTab - 1);
                string vEspace = vContent.Substring(nPosEspace + 1, nPosTab - nPosEspace - 1);
                vEspace = vEspace.Substring(0, vEspace.Length - vEspace.TrimStart().Length);
                // Suppression de la ligne '<table-cell />'
                vContent = vContent.Remove(nPosTab, 14);
                // On la réinsère en ouvrant et fermant le noeud
                vContent = vContent.Insert(nPosTab, "<table-cell>\r\n" + vEspace + "</table-cell>");
                // On regarde dans le reste du texte si on retrouve cette balise
                nPosTab = vContent.LastIndexOf("<table-cell />", nPosTab - 1);
            }
            // On remplace le fichier par le fichier sans les '<table-cell />'
            Encoding vEncoding = new UTF8Encoding(false);
            vWrite = new StreamWriter(aNomFic, false, vEncoding);
            vWrite.Write(vContent);
            vWrite.Close();
            return vContent;
        }
        /// <summary>
        /// Copies the file into a new CoTaskMem block. The caller owns lpBufDoc and must free it
        /// with Marshal.FreeCoTaskMem.
        /// </summary>
        private void GetPtrFic(string aNomFic, ref IntPtr lpBufDoc, ref int nMaxCountDoc)
        {
            // Ouverture du fichier en mode lecture binaire
            FileInfo vInfo = new FileInfo(aNomFic);
            FileStream vFileStream = new FileStream(aNomFic, FileMode.Open, FileAccess.Read);
            byte[] bufferToSign = new byte[vInfo.Length];
            BinaryReader vReader = new BinaryReader(vFileStream, Encoding.UTF8);
            bufferToSign = vReader.ReadBytes(((int)vInfo.Length));
            // Fermeture du fichier
            vReader.Close();

            // Récupération du contenu en bytes et de la longueur du fichier
            nMaxCountDoc = bufferToSign.Length;
            // Initialisation du tableau des bytes à signer
            lpBufDoc = Marshal.AllocCoTaskMem(bufferToSign.Length);
            Marshal.Copy(bufferToSign, 0, lpBufDoc, bufferToSign.Length);
        }
        /// <summary>
        /// Copies nMaxCountSign bytes from the native buffer and leaves that buffer allocated.
        /// </summary>
        private byte[] GetTabBytePtr(ref IntPtr lpBufSign, ref int nMaxCountSign) 
        {
            byte[] tSerial = new byte[nMaxCountSign];
            Marshal.Copy(lpBufSign, tSerial, 0, nMaxCountSign);
            return tSerial;
        }
    }
}
