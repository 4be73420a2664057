// Part of the Word stand-in (Word.cs): what the desktop shows of Word. Each window of a visible
// document of a visible Word is a top-level window of the X display, titled as Word titles it
// ("AC_1234.doc - Word") and never mapped (nothing is drawn), so that a program that lists the
// desktop's windows by their titles (EnumWindows and GetWindowText, the win32 stand-in) finds the
// documents Word shows, whichever program runs that Word. Without a display there is none.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Word
{
    static class Bureau
    {
        [DllImport("libX11.so.6")] static extern IntPtr XOpenDisplay(IntPtr nom);
        [DllImport("libX11.so.6")] static extern IntPtr XDefaultRootWindow(IntPtr ecran);
        [DllImport("libX11.so.6")] static extern IntPtr XCreateSimpleWindow(IntPtr ecran, IntPtr parent, int x, int y, uint largeur, uint hauteur, uint bord, UIntPtr couleurBord, UIntPtr fond);
        [DllImport("libX11.so.6")] static extern int XStoreName(IntPtr ecran, IntPtr fenetre, string titre);
        [DllImport("libX11.so.6")] static extern int XDestroyWindow(IntPtr ecran, IntPtr fenetre);
        [DllImport("libX11.so.6")] static extern int XFlush(IntPtr ecran);

        static readonly Dictionary<Window, IntPtr> fenetres = new Dictionary<Window, IntPtr>();
        static IntPtr ecran;
        static bool essaye;

        /// <summary>Brings the desktop in line with the application: a window for each of its visible
        /// windows while it is visible, under its document's current name; none for the others.</summary>
        internal static void Montrer(Application app)
        {
            lock (fenetres)
            {
                if (!essaye)
                {
                    essaye = true;
                    try { if (Environment.GetEnvironmentVariable("DISPLAY") != null) ecran = XOpenDisplay(IntPtr.Zero); }
                    catch (DllNotFoundException) { }
                }
                if (ecran == IntPtr.Zero) return;
                foreach (var w in fenetres.Keys.Where(w => w.Application == app && !(app.Visible && w.Visible && app.ListeFenetres.Contains(w))).ToList())
                {
                    XDestroyWindow(ecran, fenetres[w]);
                    fenetres.Remove(w);
                }
                foreach (var w in app.ListeFenetres.Where(w => app.Visible && w.Visible))
                {
                    if (!fenetres.ContainsKey(w)) fenetres[w] = XCreateSimpleWindow(ecran, XDefaultRootWindow(ecran), 0, 0, 1, 1, 0, UIntPtr.Zero, UIntPtr.Zero);
                    XStoreName(ecran, fenetres[w], w.Document.Name + " - Word");
                }
                XFlush(ecran);
            }
        }
    }
}
