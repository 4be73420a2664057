// Stand-in for the outside programs the suite launches (SynchroMail.exe, MICENWait.exe, ..., and
// explorer.exe, the Windows shell opening a document with its program): the
// same program copied under each name. It appends "name<TAB>arguments" to $RUN_FOLDER/programmes.log
// (beside itself when RUN_FOLDER is not set) and exits 0. As cmd.exe it also does the one command the
// code gives it, "/C COPY source destination": the file is copied.
using System;
using System.IO;

static class Program
{
    static int Main(string[] args)
    {
        string nom = Path.GetFileNameWithoutExtension(Environment.GetCommandLineArgs()[0]);
        string dossier = Environment.GetEnvironmentVariable("RUN_FOLDER") ?? AppDomain.CurrentDomain.BaseDirectory;
        File.AppendAllText(Path.Combine(dossier, "programmes.log"), nom + "\t" + string.Join(" ", args) + "\n");
        if (nom.ToLower() == "cmd" && args.Length == 4 && args[0].ToUpper() == "/C" && args[1].ToUpper() == "COPY")
        {
            File.Copy(args[2], args[3], true);
        }
        return 0;
    }
}
