using System;
using System.Windows.Forms;
using Application = System.Windows.Forms.Application;

namespace TenantManager
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            // Must run before any control is created for visual styles to apply.
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            // The message loop ends when FrmMain closes or Application.Exit runs.
            Application.Run(new FrmMain());
        }
    }
}
