using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Win32;
using TenantManager.Properties;

namespace TenantManager
{
    /// <summary>
    /// A farm machine: its tenant services (sm) and the UCServer programs new tenants can run (ucservers).
    /// </summary>
    public class TenantFarm
    {
        public string Machinename { get; }
        public ServiceManager sm { get; }
        public List<UCserver> ucservers { get; } = new List<UCserver>();

        public TenantFarm(string machinename, Timer timer)
        {
            Machinename = machinename;
            sm = new ServiceManager(timer, machinename);
            var paths = sm.LocalServices.Select(s => s.Imagebase).ToList();
            paths.Add(Path.Combine(sm.InstallationDirectory ?? "", Settings.Default.ServiceExe));
            foreach (var path in paths.Where(p => p != "" && File.Exists(p)).Distinct(StringComparer.OrdinalIgnoreCase))
            {
                ucservers.Add(new UCserver { ucpath = path, ucversion = Helpers.GalnotecFileVersionFromPath(path) });
            }
        }

        /// <summary>
        /// True when the machine's service list can be read; otherwise tells the user and returns false.
        /// </summary>
        public static bool CheckServer(IWin32Window owner, string servername)
        {
            if (string.IsNullOrWhiteSpace(servername)) return false;
            try
            {
                using (var key = Advapi32.RemoteRegistry.OpenRemoteBaseKey(RegistryHive.LocalMachine, servername)
                    .OpenSubKey(Settings.Default.ServicesRegKey))
                {
                    if (key != null) return true;
                }
            }
            catch (Exception)
            {
            }
            MessageBox.Show(owner, "Service Manager is not accesible on this Server ");
            return false;
        }

        /// <summary>
        /// A tenant farm keeps the master port free: no tenant runs on it.
        /// </summary>
        public bool IsTenantFarm()
        {
            return sm.LocalServices.All(s => s.Port != ServiceManager.C_MasterPort);
        }

        /// <summary>
        /// Moves the service on the master port to the next free tenant port, keeping its tenant and database names.
        /// </summary>
        public bool ConvertToTenantFarm()
        {
            try
            {
                bool ok = true;
                foreach (var service in sm.LocalServices.Where(s => s.Port == ServiceManager.C_MasterPort).ToList())
                {
                    var port = sm.GetNextFreePort(Settings.Default.PortLowerBound, Settings.Default.PortsNeeded);
                    ok &= sm.CheckandsetService(service.ServiceName,
                        $"-port={port} -dbname={service.DBName} -tenantname={service.TenantName}");
                }
                sm.Refresh();
                return ok && IsTenantFarm();
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
