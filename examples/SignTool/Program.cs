// Example of 003: opens the SignTool dialog; "Signer" signs the node given (sigActe) of the file
// given (C:\Pelvimex\DEPOT.xml) with the card and writes <file>_Signe.xml.
using System;
using System.Windows.Forms;

namespace SignTool
{
    static class Program
    {
        [STAThread]
        static void Main()
        {
            Application.Run(new Authentic.Real.IO.Windows.Forms.SignTool());
        }
    }
}
