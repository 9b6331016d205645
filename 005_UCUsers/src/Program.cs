/*
 * Starts the program by configuring log4net and installing process-wide handlers for unhandled
 * exceptions and for resolving UCClient. With a "debug" argument it then shows FormDebug as a
 * modal dialog; otherwise it runs as a Windows service through Service. Any exception escaping
 * Main is logged as fatal rather than rethrown.
 */
using System;
using System.Linq;
using System.Windows.Forms;

namespace UCUsers
{
    static class Program
    {
        static readonly log4net.ILog log = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        [STAThread]
        static void Main(string[] args)
        {

            try
            {
                // Logging is configured first, from logconf.xml in the base directory. The file is
                // watched, so changes to it take effect while the program runs.
                log4net.Config.XmlConfigurator.ConfigureAndWatch(new System.IO.FileInfo(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, @"logconf.xml")));

                Application.EnableVisualStyles();
                Application.SetCompatibleTextRenderingDefault(false);

                // The handlers are attached before the form or service is created, so assembly
                // loads and exceptions triggered by them are covered.
                AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(CurrentDomain_AssemblyResolve);
                AppDomain.CurrentDomain.UnhandledException += new UnhandledExceptionEventHandler(CurrentDomain_UnhandledException);
                Application.ThreadException += new System.Threading.ThreadExceptionEventHandler(Application_ThreadException);

                // The "debug" argument matches case-insensitively and may appear anywhere among
                // the arguments.
                if (args.Length > 0 && args.Contains("debug", StringComparer.OrdinalIgnoreCase))
                {
                    log.InfoFormat("Application started in debug mode. Args = {0}", string.Join(" ", args));

                    FormDebug formDebug = new FormDebug();
                    string commonVersionInfo = string.Empty;
                    System.Reflection.Assembly asm = System.Reflection.Assembly.GetExecutingAssembly();

                    // The window title shows the assembly version followed by the file version in
                    // parentheses.
                    formDebug.Text = string.Format("UC User Sync / Availability Service - {0} ({1}){2}", asm.GetName().Version.ToString(), System.Diagnostics.FileVersionInfo.GetVersionInfo(asm.Location).FileVersion.ToString(), commonVersionInfo);
                    formDebug.ShowDialog();
                    formDebug.Dispose();
                }
                else
                {
                    log.InfoFormat("Application started. Args = {0}", string.Join(" ", args));
                    System.ServiceProcess.ServiceBase.Run(new Service());
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception in main", ex);
            }
        }

        private static void Application_ThreadException(object sender, System.Threading.ThreadExceptionEventArgs e)
        {
            log.Fatal("Thread exception", e.Exception);
        }

        static void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            log.Fatal("Unhandled exception", e.ExceptionObject as Exception);
        }

        static System.Reflection.Assembly CurrentDomain_AssemblyResolve(object sender, ResolveEventArgs args)
        {
            try
            {
                log.InfoFormat("CurrentDomain_AssemblyResolve: {0}", args.Name);

                // Only names starting with "UCClient," are resolved, by loading UCClient.dll from
                // the executable's folder. Returning null for any other name leaves the normal
                // load failure in place.
                if (args.Name.StartsWith("UCClient,"))
                {
                    return System.Reflection.Assembly.LoadFile(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Application.ExecutablePath), "UCClient.dll"));
                }

                return null;
            }
            catch (Exception ex)
            {
                // An error while resolving is logged and turned into null instead of propagating.
                log.Fatal("Exception handling assembly resolve event, returning null", ex);
                return null;
            }
        }
    }
}
