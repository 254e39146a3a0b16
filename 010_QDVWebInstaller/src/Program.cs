/*
 * Enables visual styles and TextRenderer text by default, then runs the WebInstaller form's
 * message loop until the form closes.
 */
using System;
using System.Windows.Forms;

namespace QDV_Web_Installer
{
    static class Program
    {
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new WebInstaller());
        }
    }
}
