/*
 * Points the CDC value under HKLM's Profiles key at a unique HKCU base key for each test, then
 * runs CDCTerminate.exe under mono and checks what each switch does to the registry. /SyncOctiReg
 * moves the values of the OCTI subkey into the base key and leaves OCTI empty. An unknown switch
 * changes nothing. /restartocti creates the OCTI subkey and starts the connector, which the test
 * finds through /proc and kills. Dispose removes the Profiles value and the whole per-test tree.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Microsoft.Win32;
using Xunit;

namespace CDCTerminate.Tests
{
    public class CDCTerminateTests : IDisposable
    {
        private const string Profiles = @"SOFTWARE\Mirage\Profiles";
        /// <summary>
        /// A new GUID for each test instance, so parallel or leftover runs never share a base key.
        /// </summary>
        private readonly string basePath = @"Software\CsTest" + Guid.NewGuid().ToString("N") + @"\CDC";

        public CDCTerminateTests()
        {
            using (RegistryKey profiles = Registry.LocalMachine.CreateSubKey(Profiles))
                profiles.SetValue("CDC", basePath);
            Registry.CurrentUser.CreateSubKey(basePath).Close();
        }

        public void Dispose()
        {
            using (RegistryKey profiles = Registry.LocalMachine.CreateSubKey(Profiles))
                profiles.DeleteValue("CDC", false);
            // "Software\" takes indexes 0 to 8, so the search from index 9 finds the backslash
            // before "CDC", and the whole Software\CsTest<guid> tree is deleted, not just the CDC
            // key.
            Registry.CurrentUser.DeleteSubKeyTree(basePath.Substring(0, basePath.IndexOf('\\', 9)), false);
        }

        /// <summary>Runs CDCTerminate; its output is read only when asked, since the programs it starts inherit it.</summary>
        private static string Run(string args, bool output = true)
        {
            var info = new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CDCTerminate.exe") + "\" " + args)
            {
                UseShellExecute = false,
                RedirectStandardOutput = output,
            };
            // Lets Mono resolve paths regardless of case and backslashes.
            info.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (Process p = Process.Start(info))
            {
                // The output is read to its end before waiting, because a full pipe would stop the
                // child and the wait would time out.
                string text = output ? p.StandardOutput.ReadToEnd() : "";
                Assert.True(p.WaitForExit(30000));
                // Exit code 0 is expected even for an unknown switch.
                Assert.Equal(0, p.ExitCode);
                return text;
            }
        }

        [Fact]
        public void SyncMovesTheConnectorValuesIntoTheClientKey()
        {
            using (RegistryKey octi = Registry.CurrentUser.CreateSubKey(basePath + @"\OCTI"))
            {
                octi.SetValue("SwitchURL", "http://127.0.0.1:9/switch");
                octi.SetValue("User", "alice");
            }
            // The switch is echoed in lowercase even though it was passed as /SyncOctiReg.
            Assert.Contains("/syncoctireg started", Run("/SyncOctiReg"));
            using (RegistryKey cdc = Registry.CurrentUser.OpenSubKey(basePath))
            using (RegistryKey octi = Registry.CurrentUser.OpenSubKey(basePath + @"\OCTI"))
            {
                Assert.Equal("http://127.0.0.1:9/switch", cdc.GetValue("SwitchURL"));
                Assert.Equal("alice", cdc.GetValue("User"));
                // After the move the OCTI subkey still exists but holds no values.
                Assert.Empty(octi.GetValueNames());
            }
        }

        [Fact]
        public void UnknownSwitchChangesNothing()
        {
            using (RegistryKey octi = Registry.CurrentUser.CreateSubKey(basePath + @"\OCTI"))
                octi.SetValue("User", "alice");
            Assert.Contains("/nonsense started", Run("/nonsense"));
            using (RegistryKey octi = Registry.CurrentUser.OpenSubKey(basePath + @"\OCTI"))
                Assert.Equal("alice", octi.GetValue("User"));
        }

        [Fact]
        public void RestartOctiPreparesTheSettingsAndStartsTheConnector()
        {
            // The OCTI subkey is removed first, so the check on the next lines shows that
            // /restartocti created it.
            Registry.CurrentUser.DeleteSubKeyTree(basePath + @"\OCTI", false);
            string logs = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "CTI Data Connector for Salesforce 5");
            // The logs folder is deleted afterwards only if this test created it.
            bool hadLogs = Directory.Exists(logs);
            // The lock is held until the started connector has been killed in the finally block.
            IDisposable theConnector = ConnectorLock.Take();
            Run("/restartocti", false);
            Process connector = null;
            try
            {
                Assert.NotNull(Registry.CurrentUser.OpenSubKey(basePath + @"\OCTI"));
                // The connector starts asynchronously, so Connector() is polled for up to 10 s.
                Assert.True(System.Threading.SpinWait.SpinUntil(() => (connector = Connector()) != null, 10000));
                Assert.False(connector.HasExited);
            }
            finally
            {
                connector?.Kill();
                connector?.WaitForExit(5000);
                theConnector.Dispose();
                if (!hadLogs && Directory.Exists(logs)) Directory.Delete(logs, true);
            }
        }

        /// <summary>The connector process that CDCTerminate started from this folder (Mono names it after the runtime, not the program).</summary>
        private static Process Connector()
        {
            // Walks the numeric entries of /proc, which are process ids, and matches each command
            // line against the CDCOCTI.exe path in this folder.
            foreach (string dir in Directory.GetDirectories("/proc"))
            {
                if (!int.TryParse(Path.GetFileName(dir), out int pid)) continue;
                try
                {
                    // Any entry that fails to read or parse is skipped, for example a process that
                    // exited during the scan.
                    if (File.ReadAllText(Path.Combine(dir, "cmdline")).Replace('\\', '/').Contains(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "OCTI/CDCOCTI.exe"))) return Process.GetProcessById(pid);
                }
                catch (Exception)
                {
                }
            }
            // Null tells the SpinUntil caller to keep polling.
            return null;
        }
    }
}
