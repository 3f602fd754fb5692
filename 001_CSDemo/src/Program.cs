using System;
using System.Windows.Forms;

namespace CSDemo
{
    static class Program
    {
        /// <summary>
        /// Windows Forms needs a single-threaded apartment for its clipboard, drag and drop and
        /// common dialogs.
        /// </summary>
        [STAThread]
        static void Main()
        {
			// These defaults must be set before the first window is created.
			Application.EnableVisualStyles();
			Application.SetCompatibleTextRenderingDefault(false);
#if NETCOREAPP
			Application.SetHighDpiMode(HighDpiMode.PerMonitorV2);
#endif
            Application.Run(new frmMain());
        }
    }
}
