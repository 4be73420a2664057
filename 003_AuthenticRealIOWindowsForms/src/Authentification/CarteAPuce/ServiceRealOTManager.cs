/*
 * Declares the signing-session state, the signing-manager contract and a card discovery service.
 * The Current and CurrentInfos properties check for a card and clear the temporary files. They
 * then call GetSignatureCarte or GetInfosCarte, which open a short OpenTrust session, write the
 * extracted DN (and the image) to those files, and close the session. The properties read the
 * files back, delete them and build a CarteAPuce. The isNotaire field carries the role from the
 * session to the card, so the Get method must run before the card is built.
 */
using System;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Authentic.Utile.IO;
using Common.Logging;
using ServiceRealOT;
using ServiceRealOT.WSoid;
using AR=Authentic.Real.IO.Authentification.CarteAPuce;

namespace Authentic.Real.IO.Windows.Forms.Authentification.CarteAPuce
{
    /// <summary>
    /// OpenTrustManager and DemoManager both leave NonInitialise in InitSignature, choosing
    /// InitialiseNotaire when bynotaire is 1.
    /// </summary>
    public enum E_EtatSessionSignature
    {
        NonInitialise, InitialiseCcollaborateur, InitialiseNotaire
    }
    /// <summary>
    /// Shared by OpenTrustManager and DemoManager, so callers can switch between them. In both,
    /// UserDn throws until InitSignature has run.
    /// </summary>
    public interface ISignatureManager
    {
        E_EtatSessionSignature Etat { get; }
        string UserDn { get; }
        void SetLieuSignature(string aPays = "", string aVille = "", string aCP = "");
        int InitSignature(int bynotaire, ref IntPtr lpBufDn, int Policie, ref int IsCarteNotaire, string aPays = "", string aVille = "", string aCP = "");

        int SignerFluxDepot(string aSrcFile, string aDestFile);
        int SignerNoeud(int ByNotaire, string aIdSign, string aSrcFile, string aDestFile);
        void Signer(string pFichier, string pNoeud);
        string Signer(string role, string profile, string flux, string noeud, string idNoeud);

        byte[] GetSceau();
        byte[] GetSignature();
        string ExtractDN(FileInfo fichier);
    }
}
namespace Authentic.Real.IO.Windows.Forms.Authentification.CarteAPuce.ServiceRealOT
{
	public class ServiceRealOTManager : AR.ICarteAPuceDiscoveryService
	{
		private static ILog log = LogManager.GetLogger(typeof(ServiceRealOTManager));
		public const int TimeOut = 30000;
		AutoRefreshFileInfo FichierDn { get; } = new AutoRefreshFileInfo(@"C:\Pelvimex\Authentic\Fichiers\DnDeLaCarte.txt");
		AutoRefreshFileInfo FichierSignature { get; } = new AutoRefreshFileInfo(@"C:\Pelvimex\Authentic\Fichiers\ImageDeLaSignature.gif");

		/// <summary>
		/// Return code of the last VBInitSignActeOT call; any nonzero value makes the Get methods
		/// return 1.
		/// </summary>
		public int gHSessionErr = 0;
		/// <summary>
		/// Last card built. When the DN file is absent after a successful read, this field is
		/// returned as it stands, so it may hold an earlier card or null.
		/// </summary>
		public CarteAPuce carte = null;
		/// <summary>
		/// Set from the isNotaire out value of the latest session (1 means true) and copied into
		/// each new card.
		/// </summary>
		bool isNotaire = false;
		/// <summary>
		/// Passed as the last argument of OT_GetImage in GetSignatureCarte.
		/// </summary>
		private bool avecVisuErrSignature = true;

		public ServiceRealOTManager(bool pAvecVisuErrSignature = true)
		{
			this.avecVisuErrSignature = pAvecVisuErrSignature;
		}

		/// <summary>
		/// Reads only the DN, without the image. It returns null when no card is detected, for any
		/// nonzero code, or when something inside throws, because the catch ignores the exception.
		/// </summary>
		public AR.ICarteAPuce CurrentInfos
		{
			get
			{
				if (Convert.ToBoolean(this.CarteDetectee))
				{
					try
					{
						// Deleting the old files first means the existence check below only sees a
						// DN written by this call.
						if (this.FichierDn.Exists) this.FichierDn.Delete();
						if (this.FichierSignature.Exists) this.FichierSignature.Delete();
						var result = this.GetInfosCarte();
						switch (result)
						{
							case 0:
								// Lecture du fichier temporaire où les DN ont été écrits
								if (this.FichierDn.Exists)
								{
									FileStream utf8Fic = this.FichierDn.Open(FileMode.Open, FileAccess.Read, FileShare.None);
									string vTextDn = string.Empty;
									// Récupération du fichier utf8 pour automatiquement convertir en Ansi avec accents
									using (StreamReader reader = new StreamReader(utf8Fic))
									{
										vTextDn = reader.ReadToEnd();
									}
									// On efface le fichier temporaire contenant le DN
									this.FichierDn.Delete();
									this.carte = new CarteAPuce(this, vTextDn, null, this.isNotaire);
								}
								return carte;
							case 1:
								MessageBox.Show("L'image de votre signature n'est pas présente sur votre clé.");
								return null;
							case 2:
								return null;
							default:
								return null;
						}
					}
					catch { }
				}
				return null;
			}
		}

		/// <summary>
		/// Same flow as CurrentInfos but through GetSignatureCarte, so the card also carries the
		/// image when the image file exists.
		/// </summary>
		public AR.ICarteAPuce Current
		{
			get
			{
				if (Convert.ToBoolean(this.CarteDetectee))
				{
					try
					{
						if (this.FichierDn.Exists) this.FichierDn.Delete();
						if (this.FichierSignature.Exists) this.FichierSignature.Delete();
						Image signature = null;
						// The codes are 0 for success (including an image with zero bytes), 1 for
						// a session failure, 2 when OT_GetImage fails and 3 for an exception.
						var result = this.GetSignatureCarte(ref signature);
						switch (result)
						{
							case 0:
								// Lecture du fichier temporaire où les DN ont été écrits
								if (this.FichierDn.Exists)
								{
									FileStream utf8Fic = this.FichierDn.Open(FileMode.Open, FileAccess.Read, FileShare.None);
									string vTextDn = string.Empty;
									// Récupération du fichier utf8 pour automatiquement convertir en Ansi avec accents
									using (StreamReader reader = new StreamReader(utf8Fic))
									{
										vTextDn = reader.ReadToEnd();
									}
									// On efface le fichier temporaire contenant le DN
									this.FichierDn.Delete();
									Image image = null;
									if (this.FichierSignature.Exists)
									{
										FileStream pictureFile = this.FichierSignature.Open(FileMode.Open, FileAccess.Read, FileShare.None);
										using (BinaryReader vReader = new BinaryReader(pictureFile))
										{
											var picture = vReader.ReadBytes(Convert.ToInt32(pictureFile.Length));
											MemoryStream ms = new MemoryStream(picture);
											// The MemoryStream is not disposed because
											// Image.FromStream needs its stream for the life of
											// the image; copying the bytes into it first lets the
											// file be deleted.
											image = Image.FromStream(ms);
										}
										this.FichierSignature.Delete();
									}
									this.carte = new CarteAPuce(this, vTextDn, image, this.isNotaire);
								}
								return carte;
							case 1:
								MessageBox.Show("L'image de votre signature n'est pas présente sur votre clé.");
								return null;
							case 2:
								return null;
							default:
								return null;
						}
					}
					catch { }
				}
				return null;
			}
		}
		#region InfosDetecteesAvecServiceOpenTrust
		/// <summary>
		/// Indique si la carte à puce est insérée
		/// </summary>
		public bool CarteDetectee
		{
			get
			{
				if (ModOpenTrust.VBTestCarte())
					return true;
				else
					return false;
			}
		}
		/// <summary>
		/// Permet de récupérer l'image de la signature de la carte
		/// </summary>
		/// <param name="img">Image en retour</param>
		public int GetSignatureCarte(ref Image img)
		{
			IntPtr lpBufDn = IntPtr.Zero;
			int isNotaire = -1;
			bool sessionOuverte = false;
			try
			{
				// Opens a session with first argument 0 and policy 3; the isNotaire out value
				// reports the role of the card itself.
				gHSessionErr = ModOpenTrust.VBInitSignActeOT(0, ref lpBufDn,3, ref isNotaire);
				if (gHSessionErr != 0)
				{
					// sessionOuverte stays false, so the finally block does not call
					// VBDeInitSignActeOT.
					return 1;
				}
				else
				{
					sessionOuverte = true;
					this.isNotaire = (isNotaire == 1) ? true : false;
				}
				// Récupération du DN
				string vDnComplet = Marshal.PtrToStringAnsi(lpBufDn).ToUpper();
				Marshal.FreeCoTaskMem(lpBufDn);
				string tOU;
				string vDn = vDnComplet;
				// Keeps only the text between the first "(" and the next ")". For example, "CN=AB
				// CD (1234567890),O=X" becomes "1234567890". If there is no ")", Substring throws
				// and the method returns 3.
				vDnComplet = vDnComplet.Substring(vDnComplet.IndexOf("(") + 1);
				vDnComplet = vDnComplet.Substring(0, vDnComplet.IndexOf(")"));
				// Requires at least eight characters in the extracted value; a shorter value
				// throws and also ends in code 3.
				tOU = vDnComplet.Substring(7, 1);
				vDn = vDn.Substring(vDn.IndexOf("(") + 1);
				vDn = vDn.Substring(0, vDn.IndexOf(")"));

				// Ecriture du DN dans le fichier
				if (FichierDn.Exists) FichierDn.TryDelete(3);
				// OpenWrite does not truncate, so without the preceding delete a shorter DN would
				// leave the old trailing bytes in the file.
				var writeDn = new StreamWriter(FichierDn.FileInfo.OpenWrite());
				writeDn.Write(vDn);
				writeDn.Close();
				// Récupération de l'image de la signature
				IntPtr lpBufSign = IntPtr.Zero;
				int nMaxCountSign = 0;
				if (FichierSignature.Exists) FichierSignature.TryDelete(3);
				// A failed image call gives code 2. A successful call with zero bytes leaves img
				// null and still returns 0.
				if (ModOpenTrust.OT_GetImage("GRAPHSIG", ref lpBufSign, ref nMaxCountSign, avecVisuErrSignature) == 0)
				{
					if (nMaxCountSign > 0)
					{
						// Allocation du tableau de byte signé
						byte[] tSign = new byte[nMaxCountSign];
						// Récupération du tableau signé
						Marshal.Copy(lpBufSign, tSign, 0, nMaxCountSign);
						Marshal.FreeCoTaskMem(lpBufSign);
						var vWriteFileStream = FichierSignature.FileInfo.OpenWrite();
						BinaryWriter vWriter = new BinaryWriter(vWriteFileStream, System.Text.Encoding.UTF8);
						vWriter.Write(tSign, 0, nMaxCountSign);
						// Convertir le tableau de bytes en Image
						System.ComponentModel.TypeConverter tc = System.ComponentModel.TypeDescriptor.GetConverter(typeof(Bitmap));
						// The same bytes go both to the signature file, which Current reads back,
						// and to a Bitmap built through its TypeConverter.
						img = (Image)tc.ConvertFrom(tSign);
						vWriter.Close();
					}
				}
				else
				{
					return 2;
				}
				return 0;
			}
			catch (Exception ex)
			{
				log.Error("Exception GetSignatureCarte", ex);
				return 3;
			}
			finally
			{
				// The session is closed on every exit after it opens, including the exception
				// path.
				if (sessionOuverte) ModOpenTrust.VBDeInitSignActeOT();
			}
		}


		/// <summary>
		/// Same session and DN steps as GetSignatureCarte without the image: it returns 0 after
		/// writing the DN file, 1 when the session fails and 3 on an exception.
		/// </summary>
		public int GetInfosCarte()
		{
			IntPtr lpBufDn = IntPtr.Zero;
			int isNotaire = -1;
			bool sessionOuverte = false;
			try
			{
				gHSessionErr = ModOpenTrust.VBInitSignActeOT(0, ref lpBufDn,3, ref isNotaire);
				if (gHSessionErr != 0)
				{
					return 1;
				}
				else
				{
					sessionOuverte = true;
					this.isNotaire = (isNotaire == 1) ? true : false;
				}
				// Récupération du DN
				string vDnComplet = Marshal.PtrToStringAnsi(lpBufDn).ToUpper();
				Marshal.FreeCoTaskMem(lpBufDn);
				string tOU;
				string vDn = vDnComplet;
				vDnComplet = vDnComplet.Substring(vDnComplet.IndexOf("(") + 1);
				vDnComplet = vDnComplet.Substring(0, vDnComplet.IndexOf(")"));
				tOU = vDnComplet.Substring(7, 1);
				vDn = vDn.Substring(vDn.IndexOf("(") + 1);
				vDn = vDn.Substring(0, vDn.IndexOf(")"));

				// Ecriture du DN dans le fichier
				if (FichierDn.Exists) FichierDn.TryDelete(3);
				var writeDn = new StreamWriter(FichierDn.FileInfo.OpenWrite());
				writeDn.Write(vDn);
				writeDn.Close();
				return 0;
			}
			catch (Exception ex)
			{
				log.Error("Exception GetSignatureCarte", ex);
				return 3;
			}
			finally
			{
				if (sessionOuverte) ModOpenTrust.VBDeInitSignActeOT();
			}
		}
		/// <summary>
		/// Returns null when no card is detected.
		/// </summary>
		public AR.InfosCarte GetInfosCarteWsOid(int policie)
		{
			if (ModOpenTrust.VBTestCarte())
			{
				checkSignatureCertificateResult result = ModOpenTrust.VBGetInfosCarteWsOid(0, policie);
				string nom = "";
				string prenom = "";
				string prenom1 = "";
				string noms = "";
				AR.InfosCarte.E_PROFILE pro = AR.InfosCarte.E_PROFILE.COLLABORATEUR;
				// Words are scanned in order. An all-uppercase word turns every word read so far
				// into the family name and moves the pending first name into prenom1. For "Ab CD",
				// nom becomes "Ab CD" and prenom1 "Ab"; since prenom ends up empty, the block
				// below sets prenom to "Ab" and nom to " CD".
				string[] splitted = result.info.name.Split(' ');
				foreach (string s in splitted)
				{
					noms += s + " ";
					if (s.ToUpper() == s)
					{
						nom = noms.Substring(0, noms.Length - 1);
						if (prenom == "") prenom1 = s;
						else prenom1 = prenom;
						prenom = "";
						continue;
					}

					if (prenom == "")
					{
						prenom = s;
						continue;
					}
					prenom = prenom + " " + s;
				}

				if (prenom == "")
				{
					prenom = prenom1;
					nom = nom.Replace(prenom1, "");
				}

				// Case is ignored; any other profile keeps COLLABORATEUR.
				if (result.info.profile.ToUpper() == "COLLABORATEUR") pro = AR.InfosCarte.E_PROFILE.COLLABORATEUR;
				if (result.info.profile.ToUpper() == "NOTAIRE") pro = AR.InfosCarte.E_PROFILE.NOTAIRE;

				var infos = new AR.InfosCarte(nom,
							prenom,
							pro,
							result.info.crpcen
							);
				return infos;
			}
			else return null;
		}
		#endregion
	}
}
