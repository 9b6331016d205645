// Stand-in for the Windows service control manager (the advapi32 service functions that 036_TenantManager's
// ServiceInstaller calls). A service is its key under HKLM\SYSTEM\CurrentControlSet\services in Mono's registry
// (ImagePath, DisplayName, Type, Start, ErrorControl); starting it runs its ImagePath as a process (under
// mono-service for an .exe) and keeps the process id in the key, stopping it ends that process.
using System;
using System.Diagnostics;
using System.IO;
using Microsoft.Win32;

namespace Advapi32
{
    public class ServiceControlManager
    {
        public const string ServicesKey = @"SYSTEM\CurrentControlSet\services";
        private readonly string _machineName;

        public ServiceControlManager(string machineName)
        {
            _machineName = machineName;
            Services().Close();
        }

        // Opened anew for each use: Mono's registry doesn't show one handle's changes through another older one.
        internal RegistryKey Services()
        {
            RegistryKey services = RemoteRegistry.OpenRemoteBaseKey(RegistryHive.LocalMachine, _machineName).CreateSubKey(ServicesKey);
            if (services == null) throw new IOException("The service control manager is not reachable.");
            return services;
        }

        public ServiceHandle OpenService(string serviceName)
        {
            using (RegistryKey services = Services())
            using (RegistryKey key = services.OpenSubKey(serviceName))
            {
                return key == null || key.GetValue("ImagePath") == null ? null : new ServiceHandle(this, serviceName);
            }
        }

        public ServiceHandle CreateService(string serviceName, string displayName, int serviceType, int startType, int errorControl, string binaryPathName)
        {
            if (OpenService(serviceName) != null) throw new InvalidOperationException("The specified service already exists.");
            using (RegistryKey services = Services())
            using (RegistryKey key = services.CreateSubKey(serviceName))
            {
                key.SetValue("DisplayName", displayName);
                key.SetValue("ImagePath", binaryPathName, RegistryValueKind.ExpandString);
                key.SetValue("Type", serviceType, RegistryValueKind.DWord);
                key.SetValue("Start", startType, RegistryValueKind.DWord);
                key.SetValue("ErrorControl", errorControl, RegistryValueKind.DWord);
            }
            return OpenService(serviceName);
        }
    }

    public class ServiceHandle
    {
        public const int Stopped = 1, Running = 4;
        private readonly ServiceControlManager _scm;
        private readonly string _name;

        internal ServiceHandle(ServiceControlManager scm, string name)
        {
            _scm = scm;
            _name = name;
        }

        private RegistryKey Key()
        {
            using (RegistryKey services = _scm.Services())
                return services.OpenSubKey(_name, true) ?? throw new InvalidOperationException("The specified service does not exist as an installed service.");
        }

        private Process RunningProcess()
        {
            object pid;
            using (RegistryKey key = Key()) pid = key.GetValue("ProcessId");
            if (pid == null) return null;
            try
            {
                Process p = Process.GetProcessById(Convert.ToInt32(pid));
                return p.HasExited ? null : p;
            }
            catch (ArgumentException)
            {
                return null;
            }
        }

        public int Status
        {
            // Only two states exist here: Running while the recorded process is alive, otherwise
            // Stopped; the Windows service control manager also reports pending states such as
            // start pending and stop pending.
            get { return RunningProcess() == null ? Stopped : Running; }
        }

        public void Start()
        {
            if (RunningProcess() != null) throw new InvalidOperationException("An instance of the service is already running.");
            string imagePath;
            using (RegistryKey key = Key()) imagePath = ((string)key.GetValue("ImagePath")).Trim();
            string exe, args;
            int end = imagePath.StartsWith("\"") ? imagePath.IndexOf('"', 1) + 1 : imagePath.IndexOf(".exe", StringComparison.OrdinalIgnoreCase) + 4;
            if (end < 4) end = imagePath.Length;
            exe = imagePath.Substring(0, end).Trim('"');
            args = imagePath.Substring(end).Trim();
            if (!File.Exists(exe)) throw new FileNotFoundException("The system cannot find the file specified.", exe);
            var info = new ProcessStartInfo { UseShellExecute = false, WorkingDirectory = Path.GetDirectoryName(exe) };
            if (Path.DirectorySeparatorChar == '/' && exe.EndsWith(".exe", StringComparison.OrdinalIgnoreCase))
            {
                // A .NET service runs under Mono's service host, in the foreground, with a lock file of its own. The host
                // exits at once while that file is there; one that Stop killed left it behind, as no instance runs now.
                string lockFile = Path.Combine(Path.GetTempPath(), _name + ".lock");
                File.Delete(lockFile);
                info.FileName = "mono-service";
                info.Arguments = "--debug \"-l:" + lockFile + "\" \"" + exe + "\" " + args;
            }
            else
            {
                info.FileName = exe;
                info.Arguments = args;
            }
            Process p = Process.Start(info);
            using (RegistryKey key = Key()) key.SetValue("ProcessId", p.Id, RegistryValueKind.DWord);
            Trace.WriteLine($"service {_name} started as process {p.Id}");
        }

        public void Stop()
        {
            Process p = RunningProcess();
            if (p == null) throw new InvalidOperationException("The service has not been started.");
            // The process is killed outright, whereas Windows sends the service a stop control and
            // lets it shut itself down.
            p.Kill();
            p.WaitForExit(10000);
            using (RegistryKey key = Key()) key.DeleteValue("ProcessId", false);
        }

        public void ChangeConfig(string binaryPathName, string displayName)
        {
            using (RegistryKey key = Key())
            {
                if (binaryPathName != null) key.SetValue("ImagePath", binaryPathName, RegistryValueKind.ExpandString);
                if (displayName != null) key.SetValue("DisplayName", displayName);
            }
        }

        public void Delete()
        {
            // A running service is stopped here before its key is removed; Windows instead marks a
            // running service for deletion and removes it only once it stops.
            if (RunningProcess() != null) Stop();
            using (RegistryKey services = _scm.Services()) services.DeleteSubKeyTree(_name);
        }
    }
}
