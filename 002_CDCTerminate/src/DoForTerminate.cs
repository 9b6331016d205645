using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Threading;
using Microsoft.Win32;

namespace CDCTerminate
{
    /// <summary>
    /// Static helpers behind each command-line switch. Every public action swallows its own
    /// exceptions, so a failing step never stops the steps that follow it in Main.
    /// </summary>
    class DoForTerminate
    {
        public static string sCDCProductname = "";
        public static string sCDCBaseRegPath = "";

        /// <summary>
        /// Lazily loaded. Because an empty value triggers the registry read, a read that leaves it
        /// empty is repeated on every access.
        /// </summary>
        public static string CDCProductname
        {
            get
            {
                if (String.IsNullOrEmpty(sCDCProductname))
                {
                    //nicht angelegt? dann von Registry holen
                    readCDCSettingsFromRegistry();
                }
                return sCDCProductname;
            }//get
        }

        /// <summary>
        /// Can still be null or empty after the read when the profile value is absent. Callers then
        /// open a key under that path or combine it.
        /// </summary>
        public static string CDCBaseRegPath
        {
            get
            {
                if (String.IsNullOrEmpty(sCDCBaseRegPath))
                {
                    //nicht angelegt? dann von Registry holen
                    readCDCSettingsFromRegistry();
                }
                return sCDCBaseRegPath;
            }//get
        }

        public static void doStartCDCifNotRunning()
        {
            try
            {
                // Starts the executable from this tool's own directory, named after the product,
                // only when no instance exists in the current session.
                if (!isProcessRunningInMySession(CDCProductname))
                    { // no session? -> start cdc
                        string openFile = Path.Combine(getCDCTerminatePath(), CDCProductname + ".exe");
                        Process.Start(openFile);
                    } // isCDCSession
                    else
                    { // session found -> abort
                    }
            }
            catch (Exception)
            {
            } // try-catch
        }

        public static void doStartCDCWizz()
        {
            try
            {
            // The "/T" argument is passed through unchanged to the wizard executable.
            string openFile = Path.Combine(getCDCTerminatePath(), CDCProductname + "Wizz.exe");
            Process.Start(openFile, "/T");
            }
            catch (Exception)
            {
            } // try-catch
        }

        /// <summary>
        /// Kills rather than asks to close. The wait applies only when a process was found, and a
        /// zero or negative waitMS skips it.
        /// </summary>
        public static void doKillOCTIifNecAndWait(int waitMS)
        {
            // terminate CDC OpenCSI Interface - CDCOCTI if nec
            try
            {
                if (isProcessRunningInMySession("CDCOCTI"))
                { // session found -> kill process and wait...
                    if (killProcessInMySession("CDCOCTI"))
                    {
                    }
                    else
                    {
                    }
                    if (waitMS > 0)
                    {
                        Thread.Sleep(waitMS);
                    }// wait x ms
                }
            }
            catch (Exception)
            {
            }
        }

        public static void doStartCDCOCTI()
        {
            // start cdcocti
            try
            {
                string cmdFile = Path.Combine(getCDCTerminatePath(), "OCTI\\OCTIcfg.exe"); //Filename of executable file of cfg
                // Blocks until the "/init" run of the configuration tool exits, so its registry
                // entries exist before CDCOCTI starts.
                Process cfgProcess=Process.Start(cmdFile, "/init");// start guiless to create registry entries
                cfgProcess.WaitForExit();
                cmdFile = Path.Combine(getCDCTerminatePath(), "OCTI\\CDCOCTI.exe");
                Process.Start(cmdFile);
            }
            catch (Exception)
            {
            }
        }

        public static void doStartOCTIcfg()
        {
            // start cfg
            try
            {
                string cmdFile = Path.Combine(getCDCTerminatePath(), "OCTI\\OCTIcfg.exe"); //Filename of executable file of cfg
                Process p=Process.Start(cmdFile);
                p.WaitForExit();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Stores the full path of the client executable under LaunchCDC, so the wizard can start
        /// the client again. Nothing is written if the base key is missing.
        /// </summary>
        public static void doSetCdcForRestartFromWizz()
        {
            // set CDC for restart from Wizz
            try
            {
                RegistryKey rkSession = Registry.CurrentUser.OpenSubKey(CDCBaseRegPath, true);
                if (rkSession != null)
                {
                    // set if nec
                    rkSession.SetValue("LaunchCDC", Path.Combine(getCDCTerminatePath(), CDCProductname + ".exe"));
                }// rkSession not null
                else
                {
                }// null

            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Asks the running client to quit through COM automation with ProgID CDC.CDCApp. This can
        /// create a COM instance, so it is guarded by the session check.
        /// </summary>
        public static void doStopCDCandWait(int waitMS)
        {
            // terminate CDC if nec
            try
            {
                if (isProcessRunningInMySession(CDCProductname))
                { // session found -> terminate cdc and wait...
                    Type cdcCOM = Type.GetTypeFromProgID("CDC.CDCApp");
                    dynamic cdcApp = Activator.CreateInstance(cdcCOM);
                    cdcApp.Quit();
                    if (waitMS > 0)
                    {
                        Thread.Sleep(waitMS);
                    }// wait x ms
                }
            }
            catch (Exception)
            {
            }
        }

        public static void doKillCDCandWait(int waitMS)
        {
            // terminate CDC if nec
            try
            {
                if (isProcessRunningInMySession(CDCProductname))
                { // session found -> kill process and wait...
                    if (killProcessInMySession(CDCProductname))
                    {
                    }
                    else
                    {
                    }
                    if (waitMS > 0)
                    {
                        Thread.Sleep(waitMS);
                    }// wait x ms
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Moves every value from the OCTI subkey up into the client's base key and deletes it from
        /// the subkey. A later run therefore finds nothing left to move.
        /// </summary>
        public static void doSyncOCTIRegValuesWithCDC()
        {
            // read registry values and sync with CDC
            try
            {
                string octiBaseRegPath = Path.Combine(CDCBaseRegPath, "OCTI");
                RegistryKey rkSessionOCTI = Registry.CurrentUser.OpenSubKey(octiBaseRegPath, true);
                if (rkSessionOCTI != null)
                { /* read all values */
                    RegistryKey rkSession = Registry.CurrentUser.OpenSubKey(CDCBaseRegPath, true);
                    if (rkSession != null)
                    {
                        string[] valueNames = rkSessionOCTI.GetValueNames();
                        foreach (string valueName in valueNames)
                        {
                            /* sync CDC registry -> save value */
                            string val = (string)rkSessionOCTI.GetValue(valueName);
                            rkSession.SetValue(valueName, val);
                            rkSessionOCTI.DeleteValue(valueName);
                        }// for all values
                    }
                    else
                    {
                    }// null
                }// rkSession not null
                else
                {
                }// null
            }
            catch (Exception)
            {
            }
        }

        //returns true for one process with processname if found
        public static bool isProcessRunningInMySession(String processname)
        {
            bool bRC = false;
            try
            {
                int currSessionID = Process.GetCurrentProcess().SessionId;
                Process[] sameProcessName = Process.GetProcessesByName(processname);
                foreach (Process somePs in sameProcessName)
                {
                    if (somePs.SessionId == currSessionID)
                    {
                        //Process is running anywhere in the same session.
                        bRC = true;
                        break;
                    }
                }
            }
            catch (Exception)
            {
            }
            return bRC;
        }

        //kills one process with processname in the same session, returns true if killed
        public static bool killProcessInMySession(String processname)
        {
            bool bRC = false;
            try
            {
                int currSessionID = Process.GetCurrentProcess().SessionId;
                Process[] sameProcessName = Process.GetProcessesByName(processname);
                foreach (Process somePs in sameProcessName)
                {
                    if (somePs.SessionId == currSessionID)
                    {
                        //Process is running anywhere in the same session.
                        somePs.Kill();
                        bRC = true;
                        break;
                    }
                }
            }
            catch (Exception)
            {
            }
            return bRC;
        }

        private static string getCDCTerminatePath()
        {
            return Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location); // Pfad on local System, ASSUMPTION: CDCTerminate resides in same dir as CDC!
        }

        /// <summary>
        /// Resets the product name to "CDC" first, so it falls back to that default whenever the
        /// profile or CDCEXENAME is missing. The base path is stored relative to HKLM, and the same
        /// path is later opened under HKCU.
        /// </summary>
        public static bool readCDCSettingsFromRegistry()
        {
            bool bRc = false;
            try
            {
                // default values CDC or Wizz
                sCDCProductname = "CDC";

                sCDCBaseRegPath = (string)Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Mirage\\Profiles", "CDC", null);

                if (!String.IsNullOrEmpty(sCDCBaseRegPath))
                {
                    string sTmp = (string)Registry.GetValue("HKEY_LOCAL_MACHINE\\" + sCDCBaseRegPath, "CDCEXENAME", null);
                    if (!String.IsNullOrEmpty(sTmp))
                    {
                        sCDCProductname = sTmp;
                    } // found Productname Value
                    else
                    { // not found take default
                    }
                }
                else
                {
                }

                bRc = true;
            }
            catch (Exception)
            {
                bRc = false;
            }
            return bRc;
        }
    }
}
