/*
 * Runs the recorder as a Windows service or, when the first argument is "debug" in any letter
 * case, with a debug window that shows trace output. Before anything else it hooks assembly
 * resolution so that requests for UCClient load UCClient.dll from the executable's folder. It also
 * sends unhandled exceptions to the trace listeners.
 */
using System;
using System.IO;
using System.Reflection;
using System.ServiceProcess;
using System.Diagnostics;

namespace UCRecorder {
    static class Program {

        /// <summary>
        /// Punto di ingresso principale dell'applicazione.
        /// </summary>
        internal static void Main(string[] args) {
           
            // Hooked first so UCClient can be resolved before any later code needs it.
            AppDomain.CurrentDomain.AssemblyResolve += CurrentDomain_AssemblyResolve;
            AppDomain.CurrentDomain.ReflectionOnlyAssemblyResolve += CurrentDomain_ReflectionOnlyAssemblyResolve;

            AppDomain.CurrentDomain.UnhandledException += CurrentDomain_UnhandledException;

            // /debug must be used if 'normal' mode is not working.. as normal mode now has no debugging window
            if (args.Length > 0 && args[0].Equals("debug", StringComparison.OrdinalIgnoreCase)) {
                FormDebug fd = new FormDebug();
                string maybeUnsafe = string.Empty;
                var assembly = Assembly.GetExecutingAssembly();
                fd.Text = string.Format("{0} - {1} ({2}){3}", "Recorder Debug", assembly.GetName().Version.ToString(), FileVersionInfo.GetVersionInfo(assembly.Location).FileVersion.ToString(), maybeUnsafe);
                fd.Visible = true;
                Trace.Listeners.Add(fd.Trace);    

                Trace.WriteLine("Starting in debug mode", "info");
                Engine.Start();
                // ShowDialog throws on a form that is already visible, so the form is hidden
                // first. ShowDialog then blocks until the window is closed, and only after that is
                // the engine stopped.
                fd.Visible = false;
                fd.ShowDialog();
                Trace.WriteLine("Stopping", "info");
                Engine.Stop();
                fd.Dispose();
            }
                
            else {
                ServiceBase.Run(new ServiceBase[] 
				{ 
					new UCRecorder.SvcRecorder() 
				});
            }
        }

        private static void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e) {
            Trace.WriteLine(e.ExceptionObject.ToString(), "exception");
        }

        internal static Assembly CurrentDomain_ReflectionOnlyAssemblyResolve(object sender, ResolveEventArgs args) {
            if (args.Name.StartsWith("UCClient", StringComparison.InvariantCultureIgnoreCase)) {
                return Assembly.LoadFile(Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "UCClient.dll"));
            }
            return null;
        }

        /// <summary>
        /// Any name starting with UCClient, whatever its version or culture, maps to UCClient.dll
        /// beside the executable. Other names return null, so normal resolution failure applies.
        /// </summary>
        internal static Assembly CurrentDomain_AssemblyResolve(object sender, ResolveEventArgs args) {
            if (args.Name.StartsWith("UCClient", StringComparison.InvariantCultureIgnoreCase)) {
                return Assembly.LoadFile(Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "UCClient.dll"));
            }
            return null;
        }

    }

}
