/*
 * Tests that log entries written through Common.Logging reach the trace file in the expected text
 * format and can be read back with AuthenticLogger.ReadTraceFile. Each test first deletes every
 * LoggingTests file, so file counts and contents reflect only what that test writes. The first
 * test checks level filtering, the Info and Error line layouts and the parsed entries. The second
 * test writes enough warnings to force several rotations, then checks how many rotated files
 * remain, the size of the current file, and the order of the entries read back.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using Authentic.Logging;
using Common.Logging;
using Xunit;

namespace AuthenticLogging.Tests
{
    // Logs through Common.Logging as the programs do; App.config selects AuthenticLoggerFactoryAdapter
    // (level Info, application TESTS, C:\Pelvimex\Authentic\Journaux\LoggingTests.txt, 3000 bytes, 2 files).
    public class TraceFileTests
    {
        const string Folder = @"C:\Pelvimex\Authentic\Journaux\";

        static void Clean()
        {
            // The pattern matches the current trace and its rotated copies, so a rotation test
            // that ran earlier cannot change the counts seen here.
            foreach (string f in Directory.GetFiles(Folder, "LoggingTests*")) File.Delete(f);
        }

        [Fact]
        public void EntriesFromTheLevelUpLandInTheTraceAndReadBack()
        {
            Clean();
            ILog log = LogManager.GetLogger("Tests.Level");
            string id = Guid.NewGuid().ToString("N");
            log.Debug("debug " + id);
            log.Info("info " + id);
            try { throw new InvalidOperationException("boom"); }
            catch (Exception ex) { log.Error("error " + id, ex); }

            string text = File.ReadAllText(Folder + "LoggingTests.txt");
            Assert.DoesNotContain("debug " + id, text);
            // Pins the Info line layout: "#L.", date dd/MM/yyyy, time, a four-digit field, a
            // space-padded PID, level, the application name TESTS (not the logger name
            // "Tests.Level"), the message, then "<-L#".
            Assert.Matches(@"#L\.\d\d/\d\d/\d{4} \d\d:\d\d:\d\d \d{4} - PID: *\d+ - Info - TESTS - info " + id + "<-L#", text);
            // After the message, an Error line carries ":" and the exception text, then a "#S."
            // line, then a stack trace that names this test method.
            Assert.Matches(@" - Error - TESTS - error " + id + @":boom\r?\n#S\.\r?\n.*EntriesFromTheLevelUp", text);

            // Only two entries are expected, because the Debug call was below the Info level and
            // never reached the file.
            AuthenticLogger.Log[] entries = ((AuthenticLogger)log).ReadTraceFile(false).ToArray();
            Assert.Equal(2, entries.Length);
            Assert.Equal(new[] { LogLevel.Info, LogLevel.Error }, entries.Select(e => e.Level).ToArray());
            // LoggerName holds the configured application name, not the name passed to GetLogger.
            Assert.All(entries, e => Assert.Equal("TESTS", e.LoggerName));
            Assert.Equal("info " + id, entries[0].Message);
            Assert.True((DateTime.Now - entries[0].Timestamp).TotalMinutes < 1);
            Assert.Contains("EntriesFromTheLevelUp", entries[1].StackTrace);
        }

        [Fact]
        public void TraceRotatesPastMaxFileSizeKeepingNbTraceFile()
        {
            Clean();
            ILog log = LogManager.GetLogger("Tests.Rotation");
            // Each round writes 8 lines of about 406 characters, roughly 3300 bytes, which is past
            // the 3000-byte limit, so every round should trigger a rotation.
            string line = new string('x', 400);
            for (int round = 0; round < 4; round++)
            {
                for (int i = 0; i < 8; i++) log.Warn(line + " " + round + "." + i);
                // The pause makes each round start at least a second after the previous one, so
                // the rounds have distinct timestamps.
                Thread.Sleep(1100);
            }
            string[] rotated = Directory.GetFiles(Folder, "LoggingTests_*.txt");
            // Four rounds rotate more than twice, so exactly two rotated files remaining shows
            // that older copies are deleted.
            Assert.Equal(2, rotated.Length);
            // The 500-byte slack allows the current file to run past the limit by about one entry
            // before it rotates.
            Assert.True(new FileInfo(Folder + "LoggingTests.txt").Length <= 3000 + 500);

            AuthenticLogger.Log[] entries = ((AuthenticLogger)log).ReadTraceFile(true).ToArray();
            Assert.All(entries, e => Assert.Equal(LogLevel.Warn, e.Level));
            Assert.Equal(line + " 3.7", entries.Last().Message);
            // Entries read back across the files must already be in timestamp order.
            Assert.Equal(entries.OrderBy(e => e.Timestamp).Select(e => e.Message), entries.Select(e => e.Message));
            // The first line written is gone, because the file that held it was removed by
            // rotation.
            Assert.DoesNotContain(entries, e => e.Message == line + " 0.0");
        }
    }
}
