/*
 * Command-line front end that picks an FTP operation from the first argument, passes the remaining
 * arguments by position to cFTPUtils, and turns the outcome into an exit code.
 */
using System;

namespace FTP
{
    static class Program
    {
        // FTP UPLOAD local remote user password | DOWNLOAD remote user password destdir
        //     | LIST remote user password | EMPTYDIR remote user password
        internal static int Main(string[] args)
        {
            string error;
            // The command word is upper-cased, so "upload" also matches. With no arguments, the
            // empty string falls through to the usage text.
            switch (args.Length > 0 ? args[0].ToUpper() : "")
            {
                case "UPLOAD": error = cFTPUtils.ftpUpLoad(args[1], args[2], args[3], args[4]); break;
                case "DOWNLOAD": error = cFTPUtils.ftpDownLoad(args[1], args[2], args[3], args[4]); break;
                case "EMPTYDIR": error = cFTPUtils.ftpEmptyDir(args[1], args[2], args[3]); break;
                case "LIST":
                    // LIST prints each returned name on its own line and always exits with 0,
                    // since it yields names rather than an error string.
                    foreach (string file in cFTPUtils.ftpGetFileList(args[1], args[2], args[3]))
                        Console.WriteLine(file);
                    return 0;
                default:
                    Console.WriteLine("FTP UPLOAD local remote user password | DOWNLOAD remote user password destdir | LIST remote user password | EMPTYDIR remote user password");
                    return 2;
            }
            Console.WriteLine(error);
            // An empty error string counts as success and gives exit code 0; any other text gives
            // 1, and the usage path gives 2.
            return error == "" ? 0 : 1;
        }
    }
}
