/*
 * Runs the FTP program's Main in-process with command-line arguments, then checks its exit code
 * and console lines against a local FTP account. Run swaps Console.Out for a StringWriter and
 * restores it in finally, even if Main throws.
 */
using System;
using System.IO;
using System.Linq;
using Xunit;

namespace FTP.Tests
{
    // Drives FTP.exe's Main against vsftpd on 127.0.0.1 (account user/password, made by ./start --prepare).
    public class FtpMainTests
    {
        const string User = "user", Password = "password";

        static Tuple<int, string[]> Run(params string[] args)
        {
            StringWriter output = new StringWriter();
            TextWriter old = Console.Out;
            Console.SetOut(output);
            // Empty entries are dropped, so a trailing newline adds no blank line and a command
            // with no output gives an empty array.
            try { return Tuple.Create(Program.Main(args), output.ToString().Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries)); }
            finally { Console.SetOut(old); }
        }

        [Fact]
        public void UploadIntoNewFolderListDownloadAndEmpty()
        {
            // The folder is new and nested, so the upload has to create both levels. LIST and
            // EMPTYDIR take the folder URL with its trailing slash.
            string folder = "ftp://127.0.0.1/ftptest_" + Guid.NewGuid().ToString("N") + "/sub/";
            byte[] data = new byte[25000];
            // The fixed seed gives the same 25,000 bytes on every run.
            new Random(7).NextBytes(data);
            // The space in the name checks that it survives both the URL and the local path.
            string local = Path.Combine(Path.GetTempPath(), "data file.bin");
            File.WriteAllBytes(local, data);

            Assert.Equal(0, Run("UPLOAD", local, folder + "data file.bin", User, Password).Item1);
            Assert.Equal(new[] { "data file.bin" }, Run("LIST", folder, User, Password).Item2);

            string dest = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dest);
            Assert.Equal(0, Run("DOWNLOAD", folder + "data file.bin", User, Password, dest).Item1);
            Assert.Equal(data, File.ReadAllBytes(Path.Combine(dest, "data file.bin")));

            Assert.Equal(0, Run("EMPTYDIR", folder, User, Password).Item1);
            Assert.Empty(Run("LIST", folder, User, Password).Item2);
        }

        [Fact]
        public void WrongPasswordComesBackAsTheError()
        {
            string local = Path.GetTempFileName();
            Tuple<int, string[]> result = Run("UPLOAD", local, "ftp://127.0.0.1/ftptest_denied/x.txt", User, "wrong");
            // A refused login makes Main return 1 and print the error.
            Assert.Equal(1, result.Item1);
            Assert.NotEmpty(result.Item2);
        }
    }
}
