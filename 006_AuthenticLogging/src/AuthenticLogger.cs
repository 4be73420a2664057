/*
 * Appends log records to a shared text file and reads them back as Log objects. WriteInternal
 * sends each Common.Logging call to WriteTrace or WriteTraceException. Each write takes gTraceLock
 * and opens the file through OpenTrace, which first renames the file to a timestamped name once it
 * passes MaxFileSize and may delete the oldest renamed file. It then writes one tagged record and
 * closes the file in CloseTrace, retrying up to ten times after short random sleeps. ReadTraceFile
 * splits file text on the same tags and separator to rebuild records, using ordonner to put
 * rotated files oldest first and the current file last.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using Common.Logging;
using Common.Logging.Factory;
using System.IO;
using System.Threading;
using System.Diagnostics;
using System.Globalization;

namespace Authentic.Logging
{
    /// <summary>
    /// This Common Logging adapter class stores all logging into a text file
    /// </summary>
    public class AuthenticLogger : AbstractLogger
    {
        #region TraceProperties

        public const string gNomFichierActivationTrace = @"C:\Pelvimex\Authentic\exe\RaoVBTraceActive.txt";

        /// <summary>
        /// Set by OpenTrace and cleared by CloseTrace, so they refer to an open file only between
        /// those two calls, inside gTraceLock.
        /// </summary>
        public FileStream gFicTraceStream = null;
        public StreamWriter gFicTrace = null;
        /// <summary>
        /// Becomes true the first time OpenTrace renames the file; the class never sets it back to
        /// false.
        /// </summary>
        public bool gNewFichierTrace = false;
        /// <summary>
        /// Serializes writers of this instance so the shared gFicTrace fields are not opened and
        /// closed concurrently; it does not cover other instances or processes using the same file,
        /// whose failures the retry loop in WriteTrace absorbs.
        /// </summary>
        private readonly object gTraceLock = new object();
        #endregion TraceProperties

        #region Properties
        /// <summary>
        /// Minimum level: each IsXxxEnabled property is true when Level is at or below that level,
        /// so LogLevel.All enables every level.
        /// </summary>
        public LogLevel Level { get; set; } = LogLevel.All;
        public bool ShowLevel { get; set; } = false;
        public bool ShowLogName { get; set; } = false;
        public bool ShowDataTime { get; set; } = true;
        /// <summary>
        /// Used both to write timestamps and to parse them back in ReadTraceFile, so after a
        /// change, older records fail ParseExact and are skipped.
        /// </summary>
        public string DateTimeFormat { get; set; } = "dd/MM/yyyy HH:mm:ss.ffff";
        /// <summary>
        /// C# has no octal literals, so the leading zero is ignored and the limit is 2,000,000,
        /// compared with FileInfo.Length in bytes by OpenTrace.
        /// </summary>
        public int MaxFileSize { get; set; } = 02000000;
        /// <summary>
        /// After a rotation, OpenTrace deletes the single oldest rotated file when more than this
        /// many exist.
        /// </summary>
        public int NbTraceFile { get; set; } = 20;
        public string NomAppliTrace { get; set; } = "RAOVB";
        /// <summary>
        /// Joined to file names by plain concatenation, so it must end with a directory separator.
        /// </summary>
        public string RepertoireTrace { get; set; } = @"C:\Pelvimex\Authentic\Journaux\";
        /// <summary>
        /// Rotation code drops the last four characters, assuming an extension such as .txt, then
        /// appends _dd_MM_yyyy_HH_mm_ss.txt.
        /// </summary>
        public string NomFichierTrace { get; set; } = @"RaoVBTrace.txt";

        private string TagDebutFichier = "#F.";
        /// <summary>
        /// WriteTrace frames each record with these markers and ReadTraceFile splits on the same
        /// strings, so text that itself contains one of them is cut at that point when read back.
        /// </summary>
        private string TagDebutLog = "#L.";
        private string SeparateurLog = " - ";
        private string TagDebutStackTrace = "#S.";
        private string TagFinLog = "<-L#";
        #endregion Properties

        /// <summary>
        /// Sole constructor
        /// </summary>
        /// <param name="loggerName"></param>
        public AuthenticLogger(string loggerName)
        {
            this.Name = loggerName;
        }

        public string Name { get; }

        public override bool IsTraceEnabled
        {
            get { return this.Level <= LogLevel.Trace; }
        }

        public override bool IsDebugEnabled
        {
            get { return this.Level <= LogLevel.Debug; }
        }

        public override bool IsInfoEnabled
        {
            get { return this.Level <= LogLevel.Info; }
        }

        public override bool IsWarnEnabled
        {
            get { return this.Level <= LogLevel.Warn; }
        }

        public override bool IsErrorEnabled
        {
            get { return this.Level <= LogLevel.Error; }
        }

        public override bool IsFatalEnabled
        {
            get { return this.Level <= LogLevel.Fatal; }
        }
        /// <summary>
        /// Perform logging
        /// </summary>
        protected override void WriteInternal(LogLevel level, object message, Exception exception)
        {
            // Message starts null and WriteTrace fills it by appending each text it writes;
            // concatenating onto null yields just the new text.
            Log log = new Log(Name, level, System.DateTime.Now, null, exception != null ? exception.StackTrace : null);
            // An exception with no message goes to WriteTraceException, which writes three
            // records; a call with neither writes one record with empty text.
            if (message != null)
            {
                if (exception != null)
                {
                    // One record is written as the message, a colon and the exception message,
                    // followed by the exception's stack trace.
                    this.WriteTrace(level, message.ToString(), exception, log);
                }
                else
                {
                    // A message whose ToString is empty, with no exception, writes nothing, but
                    // OnLog still runs.
                    if (!string.IsNullOrEmpty(message.ToString()))
                        this.WriteTrace(level, message.ToString(), string.Empty, log);
                }
            }
            else if (exception != null)
                this.WriteTraceException(level, exception, log);
            else
                this.WriteTrace(level, string.Empty, string.Empty, log);
            // Runs even when every retry failed, in which case Message is still null.
            OnLog(log);
        }
        #region Trace
        /// <summary>
        /// Opens the trace file for appending, rotating it first when needed; each call creates a
        /// new writer in gFicTrace, so callers hold gTraceLock and pair it with CloseTrace.
        /// </summary>
        private void OpenTrace()
        {
            // GetDirectoryName of a path ending in a separator returns that path without the
            // separator, so the trace directory itself is created when missing.
            if (!Directory.Exists(Path.GetDirectoryName(this.RepertoireTrace)))
                Directory.CreateDirectory(Path.GetDirectoryName(this.RepertoireTrace));

            FileInfo fi = new FileInfo(this.RepertoireTrace + this.NomFichierTrace);
            // Checked before every record: with MaxFileSize 2,000,000 a 2,000,100-byte file is
            // renamed to RaoVBTrace_dd_MM_yyyy_HH_mm_ss.txt, while one of exactly 2,000,000 bytes
            // is kept.
            if (fi.Exists && fi.Length > MaxFileSize)
            {
                fi.MoveTo(this.RepertoireTrace + this.NomFichierTrace.Substring(0, this.NomFichierTrace.Length - 4) +
                    "_" + System.DateTime.Now.ToString("dd_MM_yyyy_HH_mm_ss") + ".txt");
                this.gNewFichierTrace = true;
                System.DateTime minDate = System.DateTime.MaxValue;
                string oldestFichier = string.Empty;
                // The underscore in the pattern matches only rotated files, not the current one.
                string[] vFiles = Directory.GetFiles(this.RepertoireTrace, this.NomFichierTrace.Substring(0, this.NomFichierTrace.Length - 4) + "_*.txt");
                // At most one file goes per rotation: with NbTraceFile 20 and 21 rotated files,
                // the one with the oldest last write time is deleted, leaving 20.
                if (vFiles.Length > this.NbTraceFile)
                {
                    foreach (string file in vFiles)
                    {
                        FileInfo fifile = new FileInfo(file);
                        if (fifile.LastWriteTime < minDate)
                        {
                            minDate = fifile.LastWriteTime;
                            oldestFichier = file;
                        }
                    }
                    System.IO.File.Delete(oldestFichier);
                }
            }
            // FileMode.Append creates the file when absent, as right after a rotation, and writes
            // at its end.
            gFicTraceStream = new System.IO.FileStream(this.RepertoireTrace + this.NomFichierTrace, System.IO.FileMode.Append, System.IO.FileAccess.Write);
            gFicTrace = new System.IO.StreamWriter(gFicTraceStream);
        }

        public void WriteTrace(LogLevel level, string aStr, Exception ex, Log log)
        {
            WriteTrace(level, aStr + ":" + ex.Message, ex.StackTrace, log);
        }

        /// <summary>
        /// Writes one record such as "#L.&lt;timestamp&gt; - PID:  123 - Info - RAOVB -
        /// text&lt;-L#"; with a stack trace, a newline, a "#S." line and the stack come before
        /// "&lt;-L#".
        /// </summary>
        public void WriteTrace(LogLevel level, string aStr, string pStackTrace, Log log)
        {            
            const int maxNbPass = 10;
            
            int processId = Process.GetCurrentProcess().Id;
            int iPass = 1;
            // Each failed attempt, such as the file held by another process, sleeps 0 to 20 ms and
            // retries; after ten failures the record is dropped without an error.
            while (iPass <= maxNbPass)
            {
                // The lock is taken per attempt and the sleep happens inside it, so other threads
                // of this instance wait as well.
                lock (gTraceLock)
                {
                try
                {
                    OpenTrace();
                    gFicTrace.Write(string.Format(TagDebutLog + "{1}{0}PID:{2}{0}{3}{0}{4}{0}{5}",
                        this.SeparateurLog, log.Timestamp.ToString(this.DateTimeFormat), processId.ToString().PadLeft(5, ' '),
                        level.ToString(), this.NomAppliTrace, aStr));
                    if (!string.IsNullOrEmpty(pStackTrace))
                    {
                        gFicTrace.WriteLine();
                        gFicTrace.WriteLine(this.TagDebutStackTrace);
                        gFicTrace.Write(pStackTrace);
                    }
                    gFicTrace.WriteLine(this.TagFinLog);
                    gFicTrace.Flush();
                    // Appended only after a successful flush, so the Log holds only what reached
                    // the file.
                    log.Message += aStr;
                    log.StackTrace += pStackTrace;
                    break;
                }
                catch
                {
                    // Adding the process id to the seed gives processes that fail in the same
                    // millisecond different wait times.
                    Random r = new Random(System.DateTime.Now.Millisecond + processId);
                    Thread.Sleep(System.Convert.ToInt32(20 * r.NextDouble()));
                }
                finally
                {
                    // Runs after success too, so the file is closed after every record and other
                    // processes can open or rotate it between writes.
                    this.CloseTrace();
                }
                }
                iPass++;
            }
        }

        /// <summary>
        /// Closing the StreamWriter also closes its FileStream; errors are swallowed so closing
        /// never throws out of WriteTrace's finally.
        /// </summary>
        private void CloseTrace()
        {
            try
            {
                if (gFicTrace != null)
                    gFicTrace.Close();
                gFicTrace = null;
                gFicTraceStream = null;
            }
            catch
            {
                //pass
            }
        }

        /// <summary>
        /// Returns records from the current file, or from every file starting with the base name
        /// when allFiles is true, oldest rotated file first; records whose fields do not parse are
        /// skipped.
        /// </summary>
        public IEnumerable<Log> ReadTraceFile(bool allFiles)
        {
            List<Log> lLog = new List<Log>();
            string[] files;

            //regarder si c'est le fichier principal(aujourd'hui ou la derniere trace en cours, pour la boucle qui suit) ou tous les fichiers trace
            if (allFiles)
            {
                // The pattern matches the current file as well as rotated ones; paths are rebuilt
                // from RepertoireTrace so they match the strings ordonner compares against.
                files = System.IO.Directory.GetFiles(RepertoireTrace, NomFichierTrace.Replace(".txt", "") + "*").Select(f => RepertoireTrace + Path.GetFileName(f)).ToArray();
                ordonner(files);
            }
            else
            {
                files = new string[1];
                files[0] = RepertoireTrace + NomFichierTrace;
            }
            foreach (string file in files)
            {
                string fileText = System.IO.File.ReadAllText(file);
                // The first element is the text before the first "#L.", normally empty; it fails
                // ParseExact and is skipped.
                string[] logTabs = SplitByString(fileText, TagDebutLog);
                foreach (string log in logTabs)
                {
                    // Keeps the text before "<-L#", dropping the newline and anything written
                    // between records.
                    string log2 = SplitByString(log, TagFinLog)[0];
                    Log aLog = null;
                    string message, stackTrace;
                    LogLevel niveau = LogLevel.Trace;
                    DateTime date;
                    string cloggerName, process;
                    bool isLogOK = true;

                    string[] decompose;
                    // With a stack trace, element 0 is the header ending in a newline; neither
                    // part is trimmed.
                    if (SplitByString(log2, TagDebutStackTrace).Length > 1)
                    {
                        string[] stack = SplitByString(log2, TagDebutStackTrace);
                        message = stack[0];
                        stackTrace = stack[1];
                    }
                    else
                    {
                        message = log2;
                        stackTrace = "";
                    }
                    // Fields by index are 0 timestamp, 1 PID, 2 level, 3 NomAppliTrace (stored as
                    // LoggerName) and 4 the text (stored as Message); text containing " - " keeps
                    // only its first part.
                    decompose = SplitByString(message, SeparateurLog);
                    // A record with fewer than five fields throws IndexOutOfRangeException here
                    // and is skipped like a parse failure.
                    try
                    {
                        date = DateTime.ParseExact(decompose[0], DateTimeFormat, CultureInfo.InvariantCulture);
                        string nivs = decompose[2];
                        // Names match LogLevel.ToString output; any other name leaves the default
                        // Trace.
                        switch (nivs)
                        {
                            case "Trace":
                                niveau = LogLevel.Trace;
                                break;
                            case "Debug":
                                niveau = LogLevel.Debug; break;
                            case "Info":
                                niveau = LogLevel.Info; break;
                            case "Warn":
                                niveau = LogLevel.Warn; break;
                            case "Error":
                                niveau = LogLevel.Error; break;
                            case "Fatal":
                                niveau = LogLevel.Fatal; break;
                        }
                        cloggerName = decompose[3];
                        process = decompose[4];
                        aLog = new Log(cloggerName, niveau, date, process, stackTrace);
                    }
                    catch (Exception)
                    {
                        isLogOK = false;
                    }
                    if (isLogOK)
                    {
                        if (aLog != null)
                            lLog.Add(aLog);
                    }
                }
            }
            return lLog;
        }
        /// <summary>
        /// Reorders files in place: rotated files ascending by the timestamp in their names, the
        /// current file last, keyed by DateTime.Now.
        /// </summary>
        private void ordonner(string[] files)
        {
            //plus rapide dans le cas d'un seul fichier que d'utiliser la méthode de comparaison des dates de création des fichiers
            if (files.Count<string>() == 1)
                return;
            // With two files, only the current file is moved to the end.
            if (files.Count<string>() == 2)
            {
                if (files[0] == RepertoireTrace + NomFichierTrace)
                {
                    files[0] = files[1];
                    files[1] = RepertoireTrace + NomFichierTrace;
                }
            }
            else
            {
                //récupère les dates de création des fichiers afin de les ranger selon ces dates
                Dictionary<DateTime, string> ds = new Dictionary<DateTime, string>();
                foreach (string file in files)
                {
                    if (file == RepertoireTrace + NomFichierTrace)
                        ds.Add(System.DateTime.Now, file);
                    else
                    {
                        string date = file.Replace(RepertoireTrace + NomFichierTrace.Replace(".txt", "") + "_", "");
                        date = date.Replace(".txt", "");
                        // A matching file whose name lacks the dd_MM_yyyy_HH_mm_ss suffix makes
                        // ParseExact throw out of ReadTraceFile.
                        DateTime dh = DateTime.ParseExact(date, "dd_MM_yyyy_HH_mm_ss", CultureInfo.InvariantCulture);
                        ds.Add(dh, file);
                    }
                }
                List<DateTime> dates = ds.Keys.ToList<DateTime>();
                dates.Sort();
                // IndexOf gives each date's sorted position: keys t2, t1, Now become t1, t2, Now
                // and files is rewritten in that order.
                foreach (DateTime date in dates)
                    files[dates.IndexOf(date)] = ds[date];
            }
        }
        #endregion Trace

        /// <summary>
        /// Record passed to OnLog and returned by ReadTraceFile; Message and StackTrace have
        /// internal setters so WriteTrace can append to them.
        /// </summary>
        public class Log
        {
            string _message;
            string _stackTrace;

            public Log(string _loggerName, LogLevel _level, DateTime _timestamp, string _message, string _stack)
            {
                this.LoggerName = _loggerName;
                this.Level = _level;
                this.Timestamp = _timestamp;
                this.Message = _message;
                this.StackTrace = _stack;
            }

            public string LoggerName { get; }
            public LogLevel Level { get; }
            public DateTime Timestamp { get; }
            public string Message
            {
                get { return _message; }
                internal set { _message = value; }
            }
            public string StackTrace
            {
                get { return _stackTrace; }
                internal set { _stackTrace = value; }
            }


        }

        /// <summary>
        /// Hook called once per WriteInternal call, after the file writes, with the accumulated
        /// record; it does nothing here.
        /// </summary>
        protected virtual void OnLog(Log log)
        {
        }

        #region Trace_Utils

        /// <summary>
        /// Frames the exception between two dashed records, so one exception-only call writes three
        /// records and appends all three texts to the same Log.
        /// </summary>
        public void WriteTraceException(LogLevel level, Exception pEx, Log log)
        {
            this.WriteTrace(level, "----------------------", string.Empty, log);
            this.WriteTrace(level, "Exception : " + pEx.Message, pEx.StackTrace, log);
            this.WriteTrace(level, "----------------------", string.Empty, log);
        }

        public string GetAuthenticVersion()
        {
            string versionRAO = "???";
            FileStream fcs = null;
            StreamReader stream = null;
            try
            {
                 stream = new StreamReader(fcs);
                versionRAO = stream.ReadToEnd();
            }
            catch
            {
                //pass
            }
            finally
            {
                if (stream != null)
                    stream.Close();
            }
            return versionRAO;
        }

        /// <summary>
        /// Appends one line per matching file: name padded to 30 characters, size padded to 10 and
        /// last write time; these lines have no "#L." framing, so ReadTraceFile drops them when
        /// they follow a "&lt;-L#" marker.
        /// </summary>
        public void WriteFileInfo(string pRepertoire, string pPattern)
        {
            string[] vFilePaths = Directory.GetFiles(pRepertoire, pPattern);
            // Returns before the trace file is opened when nothing matches.
            if (vFilePaths.Length == 0)
                return;
            lock (gTraceLock)
            {
                // Unlike WriteTrace there is no retry: a failure to open or write propagates to
                // the caller once the file is closed.
                try
                {
                    OpenTrace();
                    foreach (string filePath in vFilePaths)
                    {
                        FileInfo fileInfo = new FileInfo(filePath);
                        this.gFicTrace.WriteLine(string.Format("{0} : {1} {2} ", System.IO.Path.GetFileName(filePath).PadRight(30),
                            fileInfo.Length.ToString().PadRight(10), fileInfo.LastWriteTime.ToString(@"dd/MM/yyyy HH:mm:ss")));
                    }
                    this.gFicTrace.Flush();
                }
                finally
                {
                    this.CloseTrace();
                }
            }
        }

        /// <summary>
        /// StringSplitOptions.None keeps empty elements, so "a -  - b" split on " - " gives "a", ""
        /// and "b", keeping field positions stable.
        /// </summary>
        public string[] SplitByString(string s, string delimiter)
        {
            return s.Split(new string[] { delimiter }, StringSplitOptions.None);
        }

        #endregion Trace_Utils
    }
}
