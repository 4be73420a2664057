// Example of part 004 (./start AuthenticRealServices [file]): opens a Tele@ctes conversation on the
// server stand-in, sends the file (a small text by default) in it and reads it back.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Authentic.Real.Services;
using Authentic.Real.Services.Datas;

static class Program
{
    static int Main(string[] args)
    {
        string fichier = args.Length > 0 ? args[0] : @"C:\Pelvimex\Authentic\tmp\exemple.txt";
        if (args.Length == 0) File.WriteAllText(fichier, "Acte de vente du " + DateTime.Now + "\n");
        const string lcl = "Exemple";

        var service = new TeleacteService();
        string conv = service.GetNewConversationId();
        string msg = service.SendMessage(conv, "EXEMPLE", null, "BAL-EXEMPLE", lcl, new List<SendPart> { new SendPart("fichier", new FileInfo(fichier)) });
        GetResponse recu = service.Get("EXEMPLE", lcl);
        byte[] octets = service.GetAttachment(recu.msg, recu.pjs[0].code, lcl);
        service.Commit(recu.msg, lcl);

        bool identique = recu.msg == msg && octets.SequenceEqual(File.ReadAllBytes(fichier));
        Console.WriteLine("conversation " + conv + ", message " + msg + " envoyé, " + octets.Length + " octets relus : " + (identique ? "identiques" : "différents"));
        return identique ? 0 : 1;
    }
}
