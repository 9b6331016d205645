/*
 * Entry point. It registers an assembly resolver for UCClient, enables TLS 1.2, and then waits for
 * a machine-wide named mutex so that only one instance runs. While holding the mutex, it shows a
 * debug window if the command line ends in " DEBUG", or otherwise runs the Windows service. The
 * mutex is released when either one returns.
 */
using System;
using System.Windows.Forms;
using System.ServiceProcess;
using System.Reflection;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Threading;
using System.Net;
using System.IO;
using System.Diagnostics;
using Newtonsoft.Json;

namespace PartnerGateway
{
    static class Program
    {
        /// <summary>
        /// Set in Main once the mutex is held, and read by Head's constructor and the debug window
        /// title.
        /// </summary>
        internal static Version VersionNumber;

        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            // The resolver is registered first, before any code touches UCClient types.
            AppDomain.CurrentDomain.AssemblyResolve += CurrentDomain_AssemblyResolve;

            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            // The |= adds TLS 1.2 without removing protocols that are already enabled.
            ServicePointManager.SecurityProtocol |= SecurityProtocolType.Tls12;

            // Ensure this is the only running instance
            // See http://stackoverflow.com/a/229567/235469
            bool mutexIsNew;
            var mutexSecurity = new MutexSecurity();
            // Grants full control to the World SID, so a desktop run and a service run under
            // different accounts can both open the same Global mutex.
            var rule = new MutexAccessRule(new SecurityIdentifier(WellKnownSidType.WorldSid, null), MutexRights.FullControl, AccessControlType.Allow);
            mutexSecurity.AddAccessRule(rule);
            using (var engineMutex = new Mutex(false, "Global\\UCPartnerGateway", out mutexIsNew, mutexSecurity))
            {
                bool engineMutexOwned = false;
                try
                {
                    try
                    {
                        // Waits up to 5 seconds. A timeout throws, the catch below logs it, and
                        // Main returns without running anything.
                        engineMutexOwned = engineMutex.WaitOne(5000, false);
                        if (!engineMutexOwned)
                            throw new System.TimeoutException("Timeout waiting for exclusive access");
                    }
                    catch (AbandonedMutexException)
                    {
                        // Log the fact that the mutex was abandoned, but can be ignored in our situation
                        engineMutexOwned = true;
                        // An abandoned mutex is still acquired by this thread, so it counts as
                        // owned and is released in the finally block.
                        Engine.Log(TraceEventType.Warning, (int)Engine.LogLevel.General, "Acquired abandoned mutex. Previous instance may have crashed.");
                    }

                    VersionNumber = Assembly.GetExecutingAssembly().GetName().Version;
                    string commandLine = Environment.CommandLine;
                    // The match ignores case and must be at the very end, so "PartnerGateway.exe
                    // debug" runs the form but "debug x" does not.
                    if (commandLine.ToUpperInvariant().EndsWith(" DEBUG"))
                    {
                        // Run in debug/desktop mode for testing
                        Engine.Log(TraceEventType.Information, (int)Engine.LogLevel.General, $"Application v{VersionNumber} started in debug mode. Command line = " + commandLine);

                        FormDebug debugForm = new FormDebug()
                        {
                            Text = string.Format("UC Partner Gateway Service - {0} ({1})", VersionNumber, FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileVersion)
                        };

                        // ShowDialog blocks until the form closes, and the trace output is flushed
                        // after that.
                        debugForm.ShowDialog();

                        Trace.Flush();
                    }
                    else
                    {
                        // Run as a service
                        Engine.Log(TraceEventType.Information, (int)Engine.LogLevel.General, $"Service v{VersionNumber} started. Command line = " + commandLine);
                        // Blocks until the service stops.
                        ServiceBase.Run(new Service1());
                    }
                }
                catch (Exception e)
                {
                    // Any exception from the wait, from the debug form or from the service run is
                    // logged here under the same message.
                    Engine.Log(TraceEventType.Critical, (int)Engine.LogLevel.General, "Could not acquire mutex. Another instance is probably already running. Exception: " + e.ToString());
                }
                finally
                {
                    // ReleaseMutex is called only when the mutex was acquired, because releasing a
                    // mutex that is not owned throws.
                    if (engineMutexOwned)
                        engineMutex.ReleaseMutex();
                }
            }
        }

        /// <summary>
        /// Handles only names that start with "UCClient," by loading UCClient.dll from the
        /// executable's folder. Every other name, and any exception, returns null, so normal
        /// resolution fails as usual.
        /// </summary>
        static Assembly CurrentDomain_AssemblyResolve(object sender, ResolveEventArgs args)
        {
            try
            {
                Engine.Log(TraceEventType.Verbose, (int)Engine.LogLevel.General, string.Format("CurrentDomain_AssemblyResolve: {0}", args.Name));

                if (args.Name.StartsWith("UCClient,"))
                {
                    string assemblyPath = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "UCClient.dll");
                    return Assembly.LoadFile(assemblyPath);
                }
            }
            catch(Exception e)
            {
                Engine.Log(TraceEventType.Critical, (int)Engine.LogLevel.General, "Exception handling assembly resolve event, returning null.\r\n" + e.ToString());
            }
            return null;
        }
    }
}
