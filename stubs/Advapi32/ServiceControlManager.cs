// Stand-in for the Windows service control manager (the advapi32 service functions that 036_TenantManager's
// ServiceInstaller calls). A service is its key under HKLM\SYSTEM\CurrentControlSet\services in Mono's registry
// (ImagePath, DisplayName, Type, Start, ErrorControl); starting it runs its ImagePath as a process (under Mono
// for an .exe) and keeps the process id in the key, stopping it ends that process.
using System;
using System.Diagnostics;
using System.IO;
using Microsoft.Win32;

namespace Advapi32
{
    public class ServiceControlManager
    {
        public const string ServicesKey = @"SYSTEM\CurrentControlSet\services";
        private readonly RegistryKey _services;

        public ServiceControlManager(string machineName)
        {
            _services = RemoteRegistry.OpenRemoteBaseKey(RegistryHive.LocalMachine, machineName).CreateSubKey(ServicesKey);
            if (_services == null) throw new IOException("The service control manager is not reachable.");
        }

        public ServiceHandle OpenService(string serviceName)
        {
            RegistryKey key = _services.OpenSubKey(serviceName, true);
            return key == null || key.GetValue("ImagePath") == null ? null : new ServiceHandle(_services, serviceName, key);
        }

        public ServiceHandle CreateService(string serviceName, string displayName, int serviceType, int startType, int errorControl, string binaryPathName)
        {
            if (OpenService(serviceName) != null) throw new InvalidOperationException("The specified service already exists.");
            RegistryKey key = _services.CreateSubKey(serviceName);
            key.SetValue("DisplayName", displayName);
            key.SetValue("ImagePath", binaryPathName, RegistryValueKind.ExpandString);
            key.SetValue("Type", serviceType, RegistryValueKind.DWord);
            key.SetValue("Start", startType, RegistryValueKind.DWord);
            key.SetValue("ErrorControl", errorControl, RegistryValueKind.DWord);
            key.Flush();
            return OpenService(serviceName);
        }
    }

    public class ServiceHandle
    {
        public const int Stopped = 1, Running = 4;
        private readonly RegistryKey _services, _key;
        private readonly string _name;

        internal ServiceHandle(RegistryKey services, string name, RegistryKey key)
        {
            _services = services;
            _name = name;
            _key = key;
        }

        private Process RunningProcess()
        {
            object pid = _key.GetValue("ProcessId");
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
            get { return RunningProcess() == null ? Stopped : Running; }
        }

        public void Start()
        {
            if (RunningProcess() != null) throw new InvalidOperationException("An instance of the service is already running.");
            string imagePath = ((string)_key.GetValue("ImagePath")).Trim();
            string exe, args;
            int end = imagePath.StartsWith("\"") ? imagePath.IndexOf('"', 1) + 1 : imagePath.IndexOf(".exe", StringComparison.OrdinalIgnoreCase) + 4;
            if (end < 4) end = imagePath.Length;
            exe = imagePath.Substring(0, end).Trim('"');
            args = imagePath.Substring(end).Trim();
            if (!File.Exists(exe)) throw new FileNotFoundException("The system cannot find the file specified.", exe);
            var info = new ProcessStartInfo { UseShellExecute = false, WorkingDirectory = Path.GetDirectoryName(exe) };
            if (Path.DirectorySeparatorChar == '/' && exe.EndsWith(".exe", StringComparison.OrdinalIgnoreCase))
            {
                info.FileName = "mono";
                info.Arguments = "\"" + exe + "\" " + args;
            }
            else
            {
                info.FileName = exe;
                info.Arguments = args;
            }
            Process p = Process.Start(info);
            _key.SetValue("ProcessId", p.Id, RegistryValueKind.DWord);
            _key.Flush();
            Trace.WriteLine($"service {_name} started as process {p.Id}");
        }

        public void Stop()
        {
            Process p = RunningProcess();
            if (p == null) throw new InvalidOperationException("The service has not been started.");
            p.Kill();
            p.WaitForExit(10000);
            _key.DeleteValue("ProcessId", false);
            _key.Flush();
        }

        public void ChangeConfig(string binaryPathName, string displayName)
        {
            if (binaryPathName != null) _key.SetValue("ImagePath", binaryPathName, RegistryValueKind.ExpandString);
            if (displayName != null) _key.SetValue("DisplayName", displayName);
            _key.Flush();
        }

        public void Delete()
        {
            if (RunningProcess() != null) Stop();
            _services.DeleteSubKeyTree(_name);
            _services.Flush();
        }
    }
}
