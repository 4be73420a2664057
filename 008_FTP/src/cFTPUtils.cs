/*
 * Static helpers that upload, download, list and delete files over FTP with FtpWebRequest, and
 * that publish progress through public static fields. ftpUpLoad first makes sure the remote folder
 * exists, creating missing levels one by one. It then opens the upload stream with up to three
 * tries and sends the local file in 10240-byte chunks. ftpDownLoad asks for the file size, then
 * copies the data in 1024-byte blocks into a local folder. During a transfer, CalculeTemps updates
 * the progress fields and SetStatus updates sStatus and pumps window messages; the loops check
 * bStop between chunks, and each method returns an error message, with "" meaning success.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Windows.Forms;

namespace FTP
{
    /// <summary>
    /// All state is static and unsynchronized, so two transfers running at once would overwrite
    /// each other's progress fields.
    /// </summary>
    static class cFTPUtils
    {
        #region Variables globales

        /// <summary>
        /// False while ftpUpLoad or ftpDownLoad is running and set back to true on their return
        /// paths; ftpEmptyDir and ftpGetFileList leave it alone.
        /// </summary>
        public static bool bEnd = true;

        // Arrêt requis
        public static bool bStop = false;

        // Info restante traitement
        public static string sDureeRestante = "";
        /// <summary>
        /// Transfer rate text in Ko/sec, recomputed by CalculeTemps.
        /// </summary>
        public static string sTaux = "";
        /// <summary>
        /// Latest progress message, or the error text when an upload fails.
        /// </summary>
        public static string sStatus = "";
        public static long done = 0;
        public static long toDo = 0;
        public static decimal prcDone = 0;

        #endregion

        /// <summary>
        /// Time from the start of ftpUpLoad to the end of its send loop, so directory checks are
        /// counted too.
        /// </summary>
        private static TimeSpan timeSpanUpload;

        /// <summary>
        /// sRemoteFile is a full FTP URI including the file name; the return value is the last
        /// exception message, or "" on success.
        /// </summary>
        public static string ftpUpLoad(string sLocalFile, string sRemoteFile, string sUserName, string sPassword)
        {
            bEnd = false;
            DateTime dStart = DateTime.Now;

            long UPLOAD_BUFFER = 10240;
            string Error = "";
            FtpWebResponse ftpResponse = null;
            FtpWebRequest ftpRequest;

            //--- Gestion du répertoire ----
            string sCreateDir = Path.GetDirectoryName(sRemoteFile);
            string[] tsCreateDir = sCreateDir.Split(new[] { '\\', '/' }, StringSplitOptions.RemoveEmptyEntries);
            sCreateDir = tsCreateDir[0] + "//";
            for (int i = 1; (i < tsCreateDir.GetLength(0)) && (Error == ""); i++)
                sCreateDir = sCreateDir + tsCreateDir[i] + "/";
            
            //----
            SetStatus("Connexion à " + sCreateDir);
            // Listing the whole folder works as an existence probe: if it succeeds, no folder is
            // created.
            ftpRequest = (FtpWebRequest)WebRequest.Create(sCreateDir);
            ftpRequest.Proxy = null;
            ftpRequest.Method = WebRequestMethods.Ftp.ListDirectory;
            ftpRequest.Credentials = new NetworkCredential(sUserName, sPassword);
            ftpRequest.UsePassive = true;
            ftpRequest.UseBinary = true;
            ftpRequest.KeepAlive = false;

            try
            {
                ftpResponse = ftpRequest.GetResponse() as FtpWebResponse;
                ftpResponse.Close();
            }
            catch (Exception ex) { Error = ex.Message; }

            if (Error != "")
            {
                Error = "";

                sCreateDir = tsCreateDir[0] + "//";
                // The loop stops at the first level that can be neither listed nor created,
                // leaving Error set and sCreateDir pointing at that level.
                for (int i = 1; (i < tsCreateDir.GetLength(0)) && (Error == ""); i++)
                {
                    sCreateDir = sCreateDir + tsCreateDir[i] + "/";

                    //----
                    SetStatus("Vérification du chemin " + sCreateDir);
                    ftpRequest = (FtpWebRequest)WebRequest.Create(sCreateDir);
                    ftpRequest.Proxy = null;
                    ftpRequest.Method = WebRequestMethods.Ftp.ListDirectory;
                    ftpRequest.Credentials = new NetworkCredential(sUserName, sPassword);
                    ftpRequest.UsePassive = true;
                    ftpRequest.UseBinary = true;
                    ftpRequest.KeepAlive = false;

                    try
                    {
                        ftpResponse = ftpRequest.GetResponse() as FtpWebResponse;
                        ftpResponse.Close();
                    }
                    catch (Exception ex) { Error = ex.Message; }

                    if (Error != "")
                    {
                        //--- Création du repertoire ----
                        SetStatus("Création du chemin " + sCreateDir);
                        ftpRequest = (FtpWebRequest)WebRequest.Create(sCreateDir);
                        ftpRequest.Proxy = null;
                        ftpRequest.Method = WebRequestMethods.Ftp.MakeDirectory;
                        ftpRequest.Credentials = new NetworkCredential(sUserName, sPassword);
                        ftpRequest.UsePassive = true;
                        ftpRequest.UseBinary = true;
                        ftpRequest.KeepAlive = false;

                        try
                        {
                            ftpResponse = ftpRequest.GetResponse() as FtpWebResponse;
                            ftpResponse.Close();
                            // Clearing Error after a successful creation lets the walk continue to
                            // the next level.
                            Error = "";
                        }
                        catch (Exception ex) { Error = ex.Message; }
                    }
                }
            }
            //------

            Stream ftpStream = null;

            // Up to three attempts to open the upload stream. Error is cleared at the start of
            // each one, so only the latest failure counts.
            for (int i = 1; i <= 3; i++)
            {
                Error = "";
                SetStatus("Connexion à " + sCreateDir);
                try
                {
                    //--- Création du fichier ----
                    ftpRequest = (FtpWebRequest)WebRequest.Create(sRemoteFile);
                    ftpRequest.Proxy = null;
                    ftpRequest.Method = WebRequestMethods.Ftp.UploadFile;
                    ftpRequest.Credentials = new NetworkCredential(sUserName, sPassword);
                    ftpRequest.UsePassive = true;
                    ftpRequest.UseBinary = true;
                    ftpRequest.KeepAlive = false;
                    ftpStream = ftpRequest.GetRequestStream();
                    // Forcing i to 3 ends the loop after a successful open; Error is still "", so
                    // no folder creation follows.
                    i = 3;
                }
                catch (Exception ex) { Error = ex.Message; }

                // On failure, creation of sCreateDir is tried again before the next attempt; after
                // three failures Error still holds a message, so no data is sent.
                if (Error != "")
                {
                    //--- Création du repertoire ----
                    SetStatus("Création du chemin " + sCreateDir);
                    ftpRequest = (FtpWebRequest)WebRequest.Create(sCreateDir);
                    ftpRequest.Proxy = null;
                    ftpRequest.Method = WebRequestMethods.Ftp.MakeDirectory;
                    ftpRequest.Credentials = new NetworkCredential(sUserName, sPassword);
                    ftpRequest.UsePassive = true;
                    ftpRequest.UseBinary = true;
                    ftpRequest.KeepAlive = true;
                    
                    try
                    {
                        ftpResponse = ftpRequest.GetResponse() as FtpWebResponse;
                        ftpResponse.Close();
                    }
                    catch (Exception ex) { Error = ex.Message; }
                }
            }

            //--------------

            if (Error == "")
            {
                //--- Poste le fichier ----
                try
                {
                    //--- Lecture du fichier à transfèrer ----
                    FileStream fs = File.OpenRead(sLocalFile);
                    long fileLength = fs.Length;
                    long totalSend = 0;

                    // info
                    SetStatus("Téléchargement de " + Path.GetFileName(sLocalFile));

                    // Sending stops when the whole file is sent, when a write fails, or when bStop
                    // is true; bStop is never cleared here, so the caller must reset it.
                    while ((totalSend < fileLength) && (!bStop) && (Error == ""))
                    {
                        // The last chunk is trimmed to what remains; for a 25000-byte file, after
                        // two chunks totalSend is 20480, so the third chunk is 4520 bytes.
                        if (totalSend + UPLOAD_BUFFER > fileLength)
                            UPLOAD_BUFFER = fileLength - totalSend;
        
                        byte[] bArraySend = new byte[UPLOAD_BUFFER];
                        // Each chunk is read from an explicit offset, so the file position always
                        // matches totalSend.
                        fs.Seek(totalSend, SeekOrigin.Begin);
                        fs.Read(bArraySend, 0, (int)UPLOAD_BUFFER);

                        try
                        {
                            ftpStream.Write(bArraySend, 0, (int)UPLOAD_BUFFER);
                        }
                        catch (Exception ex) { Error = ex.Message; }

                        // Counters move forward only after a successful write, so progress counts
                        // bytes accepted by the stream.
                        if (Error == "")
                        {
                            totalSend += UPLOAD_BUFFER;

                            // info
                            CalculeTemps(dStart, totalSend, fileLength);
                            SetStatus("Téléchargement de " + Path.GetFileName(sLocalFile));
                        }
                    }

                    // Closing the request stream ends the FTP data transfer.
                    ftpStream.Close();
                    fs.Close();
                    
                    timeSpanUpload = (DateTime.Now - dStart);

                    // A final update is made only for a complete upload; after a stop, the fields
                    // keep the partial values.
                    if ((Error == "") && (!bStop))
                    {
                        CalculeTemps(dStart, totalSend, fileLength);
                        SetStatus("Téléchargement de " + Path.GetFileName(sLocalFile));
                    }
                }
                catch (Exception ex) { Error = ex.Message; }
            }

            // The error is also stored in sStatus so a form polling it can show it.
            if (Error != "") SetStatus(Error);

            bEnd = true;
            return Error;
        }

        /// <summary>
        /// sRemotePath must end with "/" because file names are appended to it directly. Only
        /// non-directory entries are deleted, a failure does not stop the loop, and only the last
        /// error message is returned. A listing failure gives an empty list, so "" is returned.
        /// </summary>
        public static string ftpEmptyDir(string sRemotePath, string sUserName, string sPassword)
        {
            string Error = "";
            FtpWebRequest ftpRequest = null;

            //---
            List<string> lsFiles = ftpGetFileList(sRemotePath, sUserName, sPassword);
            for (int ir = 0; ir < lsFiles.Count; ir++)
            {
                ftpRequest = WebRequest.Create(sRemotePath + lsFiles[ir]) as FtpWebRequest;
                ftpRequest.Proxy = null;
                ftpRequest.Method = WebRequestMethods.Ftp.DeleteFile;
                ftpRequest.Credentials = new NetworkCredential(sUserName, sPassword);
                ftpRequest.UsePassive = true;
                ftpRequest.UseBinary = true;
                ftpRequest.KeepAlive = false;

                try
                {
                    FtpWebResponse ftpResponse = ftpRequest.GetResponse() as FtpWebResponse;
                    ftpResponse.Close();
                }
                catch (Exception ex) { Error = ex.Message; }
            }

            return Error;
        }

        /// <summary>
        /// The file is saved as sDestPath plus the remote file name, overwriting any existing file.
        /// </summary>
        public static string ftpDownLoad(string sFTPSourceFile, string sUserName, string sPassword, string sDestPath)
        {
            DateTime dStart = DateTime.Now;

            FtpWebRequest ftpRequest = null;
            long fileLength = 0;
            string sError = "";

            // Taille fichier
            bEnd = false;
            // The size query is tried up to three times; setting i to 3 ends the loop on success.
            for (int i = 1; i <= 3; i++)
            {
                try
                {
                    sError = "";
                    ftpRequest = WebRequest.Create(sFTPSourceFile) as FtpWebRequest;
                    ftpRequest.Proxy = null;
                    ftpRequest.Method = WebRequestMethods.Ftp.GetFileSize;
                    ftpRequest.Credentials = new NetworkCredential(sUserName, sPassword);
                    ftpRequest.UsePassive = true;
                    ftpRequest.UseBinary = true;
                    ftpRequest.KeepAlive = true;
                    using (WebResponse sizeResponse = ftpRequest.GetResponse())
                        fileLength = sizeResponse.ContentLength; // récupère la taille du fichier
                    i = 3;
                }
                catch (Exception ex) { sError = ex.Message; }
            }

            // The download starts only if a size was obtained, because fileLength controls the
            // receive loop.
            if (sError == "")
            {
                // Téléchargement fichier
                ftpRequest = WebRequest.Create(sFTPSourceFile) as FtpWebRequest;
                ftpRequest.Proxy = null;
                ftpRequest.Method = WebRequestMethods.Ftp.DownloadFile;
                ftpRequest.Credentials = new NetworkCredential(sUserName, sPassword);
                ftpRequest.UsePassive = true;
                ftpRequest.UseBinary = true;
                ftpRequest.KeepAlive = false;

                FtpWebResponse ftpResponse = null;
                Stream ftpStream = null;
                try
                {
                    // On failure, bEnd is restored before the early return so pollers do not see a
                    // transfer still running.
                    ftpResponse = ftpRequest.GetResponse() as FtpWebResponse;
                    ftpStream = ftpResponse.GetResponseStream();
                }
                catch (Exception ex)
                {
                    if (ftpResponse != null) ftpResponse.Close();
                    bEnd = true;
                    return ex.Message;
                }

                // Destination
                if (!sDestPath.EndsWith("\\")) sDestPath += "\\";
                try
                {
                    // Errors here are ignored; if the folder is missing, File.Open below fails and
                    // that error is reported.
                    Directory.CreateDirectory(sDestPath);
                }
                catch {}
               
                long BUFFER = 1024; // Fonctionnement le plus stable
                long totalRecv = 0;     // quantité téléchargée

                byte[] bArrayRecv = new byte[BUFFER];

                FileStream fs = null;

                try
                {
                    fs = File.Open(sDestPath + Path.GetFileName(sFTPSourceFile), FileMode.Create, FileAccess.Write);
                   
                    // info
                    SetStatus("Téléchargement de " + Path.GetFileName(sFTPSourceFile));
                }
                catch (Exception ex) { sError = ex.Message; }
                
                if (sError == "")
                {
                    // The loop runs until the reported size has arrived. If the size is 0 or less,
                    // no data is read and an empty file is left with no error.
                    while ((totalRecv < fileLength) && (!bStop) && (sError == ""))
                    {
                        try
                        {
                            int bytesRecv = ftpStream.Read(bArrayRecv, 0, bArrayRecv.Length);
                            // If the stream ends before fileLength bytes arrive, this exception's
                            // message becomes the returned error and ends the loop.
                            if (bytesRecv == 0) throw new EndOfStreamException();
                            fs.Seek(totalRecv, SeekOrigin.Begin);
                            fs.Write(bArrayRecv, 0, bytesRecv);
                            totalRecv += bytesRecv;

                            // info
                            CalculeTemps(dStart, totalRecv, fileLength);
                            SetStatus("Téléchargement de " + Path.GetFileName(sFTPSourceFile));
                        }
                        catch (Exception ex) { sError = ex.Message; }
                    }
                }

                // Each close has its own try, so one failure does not skip the others; this covers
                // fs being null when the file could not be opened.
                try { ftpStream.Close(); }
                catch { }
                try { fs.Close(); }
                catch { }
                try { ftpResponse.Close(); }
                catch { }
            }

            bEnd = true;
            return sError;
        }

        /// <summary>
        /// The progress fields are reset here, so a listing also clears the state of the previous
        /// transfer. Any connection or listing error gives an empty list rather than an exception.
        /// </summary>
        public static List<string> ftpGetFileList(string sRemotePath, string sUserName, string sPassword)
        {
            List<string> sContent = new List<string>();
            string Error = "";

            sDureeRestante = "";
            sTaux = "";
            sStatus = "";
            done = 0;
            toDo = 0;
            prcDone = 0;

            SetStatus("Connexion au répertoire distant : " + sRemotePath);

            FtpWebResponse ftpResponse = null;
            FtpWebRequest ftpRequest = WebRequest.Create(sRemotePath) as FtpWebRequest;
            ftpRequest.Proxy = null;
            // Printing the working directory checks that the connection and login work before the
            // detailed listing is requested.
            ftpRequest.Method = WebRequestMethods.Ftp.PrintWorkingDirectory;
            ftpRequest.Credentials = new NetworkCredential(sUserName, sPassword);
            ftpRequest.UsePassive = true;
            ftpRequest.UseBinary = true;
            ftpRequest.KeepAlive = false;

            try
            {
                ftpResponse = (FtpWebResponse)ftpRequest.GetResponse();
            }
            catch (Exception ex) { Error = ex.Message; }

            if (Error == "")
            {
                ftpResponse.Close();
                ftpRequest = (FtpWebRequest)WebRequest.Create(sRemotePath);
                ftpRequest.Proxy = null;
                ftpRequest.Method = WebRequestMethods.Ftp.ListDirectoryDetails;
                ftpRequest.Credentials = new NetworkCredential(sUserName, sPassword);
                ftpRequest.UsePassive = true;
                ftpRequest.UseBinary = true;
                ftpRequest.KeepAlive = false;

                try
                {
                    ftpResponse = (FtpWebResponse)ftpRequest.GetResponse();
                }
                catch (Exception ex) { Error = ex.Message; }

                if (Error == "")
                {
                    // Lecture Repertoire
                    SetStatus("Lecture du répertoire distant : " + sRemotePath);
                    Stream responseStream = ftpResponse.GetResponseStream();
                    StreamReader readStream = new StreamReader(responseStream);
                    string tmpStr = readStream.ReadToEnd();
                    string[] tmpList = tmpStr.Split('\n');

                    for (int i = 0; i < tmpList.GetLength(0); i++)
                        if ((tmpList[i] != null) && (tmpList[i] != ""))
                        {
                            // Entries starting with "d" or "D" are directories in Unix-style
                            // listings and are skipped. For files, the line is split into at most
                            // 9 pieces, so the ninth piece is the name with inner spaces kept, as
                            // it follows permissions, link count, owner, group, size and three
                            // date/time fields.
                            if (!tmpList[i].ToUpper().StartsWith("D"))
                                sContent.Add(tmpList[i].Split(new[] { ' ' }, 9, StringSplitOptions.RemoveEmptyEntries)[8].Replace("\r",""));
                        }

                    readStream.Close();
                }

                ftpResponse.Close();
            }

            return sContent;
        }

        /// <summary>
        /// Example: 2048000 of 10240000 bytes after 4 s gives prcDone 20 and a rate of 512000 B/s.
        /// The remaining 8192000 bytes take 16 s, plus 1, giving "17 secondes"; sTaux becomes "500
        /// Ko/sec.".
        /// </summary>
        private static void CalculeTemps(DateTime dStart, long pDone, long pToDo)
        {
            done = pDone;
            toDo = pToDo;

            // When both counts are 0, this branch avoids dividing by zero in decimal, which would
            // throw.
            if (done != toDo)
                prcDone = ((decimal)done / (decimal)toDo) * 100;
            else prcDone = 100;

            double totalReste = toDo - done;
            // Calcul durée restante
            TimeSpan TS = DateTime.Now - dStart;
            double totalSecondes = TS.TotalSeconds;

            double dTaux = (double)done / totalSecondes;
            // Adding one second means a finished transfer (nothing left) still shows "1 seconde".
            double dDuree = totalReste / dTaux + 1;

            // Example: 3725.4 s gives 1 hour with 125.4 left, then 2 minutes with 5.4 left, then 5
            // seconds, shown as "1 heure 2 minutes 5 secondes".
            int iHeures = (int)(dDuree / 3600);
            dDuree -= iHeures * 3600;
            int iMinutes = (int)(dDuree / 60);
            dDuree -= iMinutes * 60;
            int iSecondes = (int)dDuree;

            sDureeRestante = "";
            if (iHeures > 0)
            {
                sDureeRestante = iHeures.ToString() + " heure";
                if (iHeures > 1) sDureeRestante += "s";
            }

            if (iMinutes > 0)
            {
                if (sDureeRestante != "") sDureeRestante += " ";
                sDureeRestante = sDureeRestante + iMinutes.ToString() + " minute";
                if (iMinutes > 1) sDureeRestante += "s";
            }

            if (iSecondes > 0)
            {
                if (sDureeRestante != "") sDureeRestante += " ";
                sDureeRestante = sDureeRestante + iSecondes.ToString() + " seconde";
                if (iSecondes > 1) sDureeRestante += "s";
            }

            // This text replaces the empty result when all three parts round down to zero.
            if ((iHeures + iMinutes + iSecondes) < 1) sDureeRestante = "moins d'une seconde";

            // Calcul Taux Ko/Sec.
            sTaux = ((double)(dTaux / 1024)).ToString("0") + " Ko/sec.";
        }

        /// <summary>
        /// Application.DoEvents handles the calling thread's pending window messages. On the UI
        /// thread, this lets forms repaint and a stop action set bStop while a transfer blocks that
        /// thread.
        /// </summary>
        private static void SetStatus(string s)
        {
            sStatus = s;
            Application.DoEvents();
        } 
    }
}
