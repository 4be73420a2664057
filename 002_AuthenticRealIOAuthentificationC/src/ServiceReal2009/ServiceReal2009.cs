/*
 * Reads a smart card by running an external program and exchanging results with it through fixed
 * files. CarteDetectee runs the program with TESTCARTE and treats exit code 1 as a card being
 * present. Current and CurrentInfos first check that, then clear both response files, run the
 * program with GETSIGNATURE, and build a CarteAPuce from the DN text file, the optional signature
 * image file and the exit code. A timeout, a missing DN file or any exception gives null rather
 * than an error. Each CarteAPuce keeps a reference back to this service so it can later call
 * TryGetSignature, which reads the card again through Current.
 */
using System.IO;
using System.Drawing;
using System.Diagnostics;
using Authentic.Utile.IO;
using System;

namespace Authentic.Real.IO.Authentification.CarteAPuce.ServiceReal2009
{
    public class ServiceReal2009 : ICarteAPuceDiscoveryService
    {
        #region membres statiques

        /// <summary>
        /// Fixed path of the external program; every property call below starts a new process from
        /// it.
        /// </summary>
        private const string exeServiceReal2009 = @"C:\Pelvimex\Authentic\exe\ServiceReal2009.exe";
        /// <summary>
        /// Milliseconds for each wait in Current and CurrentInfos. The input-idle wait and the exit
        /// wait each get up to 30 s, so a read can take about a minute before the process is
        /// killed.
        /// </summary>
        public const int TimeOut = 30000; // 30 secondes

        #endregion

        #region propriétés

        /// <summary>
        /// Same steps as Current. It gives the card read now, or null if there is no card, no exit
        /// in time, no DN file, or any exception.
        /// </summary>
        public ICarteAPuce CurrentInfos
        {
            get
            {
                CarteAPuce carte = null;

                // CarteDetectee runs its own process, so one read starts two processes in turn.
                if ( CarteDetectee )
                {
                    var p = new Process();
                    p.StartInfo.FileName = exeServiceReal2009;
                    p.StartInfo.Arguments = "GETSIGNATURE";

                    // Both files are removed before starting so that only files written by this
                    // run are read; an answer left from an earlier run would otherwise be taken
                    // for the current card.
                    try
                    {
                        // supression des fichiers réponses
                        if ( FichierDn.Exists )
                            FichierDn.Delete();
                        if ( FichierSignature.Exists )
                            FichierSignature.Delete();

                        // signature de l'utilisateur
                        p.Start();
                        p.WaitForInputIdle( TimeOut );
                        p.WaitForExit( TimeOut );
                        // HasExited is false only when the exit wait ran out. The process is then
                        // killed and null is returned.
                        if ( p.HasExited )
                        {
                            // Exit code 1 marks a notary card; any other value gives a card whose
                            // IsClerc is true.
                            var exitcode = p.ExitCode;

                            // traitement du fichier DN
                            if ( FichierDn.Exists )
                            {
                                // Disposing the StreamReader also closes this stream, which has to
                                // happen before the Delete below.
                                var fsdn = FichierDn.Open( FileMode.Open, FileAccess.Read, FileShare.None );
                                var dn = string.Empty;
                                using ( var sr = new StreamReader( fsdn ) )
                                    dn = sr.ReadToEnd();

                                // The DN file is removed once read, so a later call cannot reuse
                                // it.
                                FichierDn.Delete();

                                // traitement du fichier signature
                                Image img = null;
                                // A missing signature file still gives a card, with a null image
                                // that CarteAPuce.Signature will try to fetch again later.
                                if ( FichierSignature.Exists )
                                {
                                    var fs = FichierSignature.Open( FileMode.Open, FileAccess.Read, FileShare.None );
                                    MemoryStream mem;
                                    using ( var br = new BinaryReader( fs ) )
                                    {
                                        // The whole file is copied into memory so the file stream
                                        // can be closed and the file deleted while the image keeps
                                        // its own stream. GDI+ needs the stream passed to
                                        // Image.FromStream to stay open for the image's lifetime,
                                        // so mem is left undisposed.
                                        var bytes = br.ReadBytes( Convert.ToInt32( fs.Length ) );
                                        mem = new MemoryStream( bytes );
                                    }

                                    img = Image.FromStream( mem );
                                    FichierSignature.Delete();
                                }

                                carte = new CarteAPuce( this, dn, img, exitcode == 1 );
                            }
                        }
                        else
                            p.Kill();
                    }
                    catch { }
                }

                return carte;
            }
        }

        #region interface ICarteAPuceDiscoveryService

        /// <summary>
        /// Same steps and results as CurrentInfos; TryGetSignature goes through this property.
        /// </summary>
        public ICarteAPuce Current
        {
            get
            {
                CarteAPuce carte = null;

                if ( CarteDetectee )
                {
                    var p = new Process();
                    p.StartInfo.FileName = exeServiceReal2009;
                    p.StartInfo.Arguments = "GETSIGNATURE";

                    try
                    {
                        // supression des fichiers réponses
                        if ( FichierDn.Exists )
                            FichierDn.Delete();
                        // Reads share these two files, so they must not overlap: a second read
                        // would delete or consume the first one's answer.
                        if ( FichierSignature.Exists )
                            FichierSignature.Delete();

                        // signature de l'utilisateur
                        p.Start();
                        p.WaitForInputIdle( TimeOut );
                        p.WaitForExit( TimeOut );
                        if ( p.HasExited )
                        {
                            var exitcode = p.ExitCode;

                            // traitement du fichier DN
                            if ( FichierDn.Exists )
                            {
                                var fsdn = FichierDn.Open( FileMode.Open, FileAccess.Read, FileShare.None );
                                var dn = string.Empty;
                                using ( var sr = new StreamReader( fsdn ) )
                                    dn = sr.ReadToEnd();

                                FichierDn.Delete();

                                // traitement du fichier signature
                                Image img = null;
                                if ( FichierSignature.Exists )
                                {
                                    var fs = FichierSignature.Open( FileMode.Open, FileAccess.Read, FileShare.None );
                                    MemoryStream mem;
                                    using ( var br = new BinaryReader( fs ) )
                                    {
                                        var bytes = br.ReadBytes( Convert.ToInt32( fs.Length ) );
                                        mem = new MemoryStream( bytes );
                                    }

                                    img = Image.FromStream( mem );
                                    FichierSignature.Delete();
                                }

                                carte = new CarteAPuce( this, dn, img, exitcode == 1 );
                            }
                        }
                        else
                            p.Kill();
                    }
                    catch { }
                }

                return carte;
            }
        }

        /// <summary>
        /// Reads the card again, as Current does, and gives its signature image when it is still
        /// the same card.
        /// </summary>
        internal bool TryGetSignature( CarteAPuce carte, out Image img )
        {
            // Runs a full new read, with its processes and waits; a different card or a failed
            // read gives null and false. For example, a card built with Dn "CN=A" only gets an
            // image if the card read now also has Dn "CN=A" and its signature file existed.
            var lue = Current as CarteAPuce;
            img = lue != null && lue.Dn == carte.Dn ? lue._signature : null;
            return img != null;
        }

        public bool CarteDetectee
        {
            get
            {
                // Unlike the reads, these waits have no timeout, so the getter blocks until the
                // program exits.
                var p = new Process();
                p.StartInfo.FileName = exeServiceReal2009;
                p.StartInfo.Arguments = "TESTCARTE";
                try
                {
                    p.Start();
                    p.WaitForInputIdle();
                    p.WaitForExit();
                    var exitcode = p.ExitCode;

                    // Any other exit code, or any exception such as the program failing to start,
                    // gives false.
                    return exitcode == 1;
                }
                catch
                {
                    return false;
                }
            }
        }
        #endregion

        #endregion

        #region membres privés
        // le fichier qui va contenir le DN de la carte
        private AutoRefreshFileInfo FichierDn { get; } = new AutoRefreshFileInfo( @"C:\Pelvimex\Authentic\Fichiers\DnDeLaCarte.txt" );

        // le fichier qui va contenir l'image de la signature
        private AutoRefreshFileInfo FichierSignature { get; } = new AutoRefreshFileInfo( @"C:\Pelvimex\Authentic\Fichiers\ImageDeLaSignature.gif" );
        #endregion
    }
}
