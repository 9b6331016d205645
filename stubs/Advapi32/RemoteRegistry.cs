// Stand-in for the remote registry service: Mono has no remote registry access (RegistryKey.OpenRemoteBaseKey throws
// NotImplementedException), so this machine's own registry answers for this machine (with the service control
// manager's key, as on any machine), and any other machine is reported unreachable, as Windows does when the remote
// registry can't be reached.
using System;
using System.IO;
using System.Net;
using Microsoft.Win32;

namespace Advapi32
{
    public static class RemoteRegistry
    {
        public static RegistryKey OpenRemoteBaseKey(RegistryHive hKey, string machineName)
        {
            try
            {
                return RegistryKey.OpenRemoteBaseKey(hKey, machineName);
            }
            catch (NotImplementedException)
            {
                if (IsThisMachine(machineName))
                {
                    RegistryKey baseKey = RegistryKey.OpenBaseKey(hKey, RegistryView.Default);
                    // The service control manager's database is always there on a machine.
                    if (hKey == RegistryHive.LocalMachine) baseKey.CreateSubKey(ServiceControlManager.ServicesKey).Close();
                    return baseKey;
                }
                throw new IOException("The network path was not found: " + machineName);
            }
        }

        public static bool IsThisMachine(string machineName)
        {
            string name = (machineName ?? "").Trim().TrimStart('\\').TrimEnd('\\', '/');
            if (name == "" || name == "." || name.Equals("localhost", StringComparison.OrdinalIgnoreCase)
                || name.Equals(Environment.MachineName, StringComparison.OrdinalIgnoreCase)) return true;
            try
            {
                foreach (IPAddress a in Dns.GetHostAddresses(name))
                    if (IPAddress.IsLoopback(a)) return true;
            }
            catch (Exception)
            {
            }
            return false;
        }
    }
}
