/*
 * Installs, updates, starts, stops and removes services on a named machine, opening a fresh
 * ServiceControlManager and service handle on every call instead of keeping either between calls.
 * InstallService creates a service that runs in its own process and starts automatically, or, if
 * the service already exists, rewrites only its path and display name. StartService and
 * StopService return at once when the service is already in the wanted state; otherwise they send
 * the command and poll the status until it matches or time runs out. The methods that need an
 * installed service throw ApplicationException when it is missing, while GetServiceStatus,
 * ServiceIsInstalled and Uninstall treat a missing service as an ordinary result.
 */
using System;
using System.Threading;
using Advapi32;

namespace TenantManager
{
    /// <summary>
    /// Installs, starts, stops and removes services through the machine's service control manager.
    /// </summary>
    public static class ServiceInstaller
    {
        private const int SERVICE_WIN32_OWN_PROCESS = 0x00000010;

        public static ServiceState GetServiceStatus(string serviceName)
        {
            return GetServiceStatus(".", serviceName);
        }

        public static ServiceState GetServiceStatus(string machineName, string serviceName)
        {
            ServiceHandle service = new ServiceControlManager(machineName).OpenService(serviceName);
            // The handle's numeric status is cast straight to ServiceState, so the enum's values
            // must match the status codes the handle reports.
            return service == null ? ServiceState.NotFound : (ServiceState)service.Status;
        }

        public static bool ServiceIsInstalled(string machineName, string serviceName)
        {
            return new ServiceControlManager(machineName).OpenService(serviceName) != null;
        }

        public static void InstallService(string machineName, string serviceName, string displayName, string fileName)
        {
            var scm = new ServiceControlManager(machineName);
            ServiceHandle service = scm.OpenService(serviceName);
            if (service == null)
            {
                scm.CreateService(serviceName, displayName, SERVICE_WIN32_OWN_PROCESS, (int)ServiceBootFlag.AutoStart,
                    (int)ServiceError.Normal, fileName);
            }
            else
            {
                // For an existing service only the path and display name are passed on, so its
                // start type and error control stay as they were.
                service.ChangeConfig(fileName, displayName);
            }
        }

        public static void ChangeServiceSettings(string machineName, string serviceName, string fileName, string displayName)
        {
            OpenService(machineName, serviceName).ChangeConfig(fileName, displayName);
        }

        public static void StartService(string machineName, string serviceName)
        {
            ServiceHandle service = OpenService(machineName, serviceName);
            if (service.Status != (int)ServiceState.Running)
            {
                service.Start();
                WaitForServiceStatus(service, ServiceState.Running);
            }
        }

        public static void StopService(string machineName, string serviceName)
        {
            ServiceHandle service = OpenService(machineName, serviceName);
            if (service.Status != (int)ServiceState.Stopped)
            {
                service.Stop();
                WaitForServiceStatus(service, ServiceState.Stopped);
            }
        }

        public static void Uninstall(string machineName, string serviceName)
        {
            ServiceHandle service = new ServiceControlManager(machineName).OpenService(serviceName);
            if (service == null) return;
            if (service.Status != (int)ServiceState.Stopped) service.Stop();
            service.Delete();
        }

        private static ServiceHandle OpenService(string machineName, string serviceName)
        {
            ServiceHandle service = new ServiceControlManager(machineName).OpenService(serviceName);
            if (service == null) throw new ApplicationException("Service not installed: " + serviceName);
            return service;
        }

        private static bool WaitForServiceStatus(ServiceHandle service, ServiceState desiredStatus)
        {
            // Checks every 100 ms for at most 100 tries, about ten seconds, then gives back false
            // instead of throwing.
            for (int i = 0; i < 100; i++)
            {
                if (service.Status == (int)desiredStatus) return true;
                Thread.Sleep(100);
            }
            return false;
        }
    }
}
