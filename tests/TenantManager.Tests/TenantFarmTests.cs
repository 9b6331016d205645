using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;

namespace TenantManager.Tests
{
    public class TenantFarmTests : IDisposable
    {
        private const string Name = "UCServer-cstest";
        private readonly string dir = Path.Combine(Path.GetTempPath(), "cs_tenant_" + Guid.NewGuid().ToString("N"));

        public TenantFarmTests()
        {
            // A program that runs until it is ended stands for the tenant's UCServer.exe.
            Directory.CreateDirectory(dir);
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CDC.exe"), Path.Combine(dir, "UCServer.exe"));
        }

        public void Dispose()
        {
            try { ServiceInstaller.Uninstall("localhost", Name); } catch (Exception) { }
            Directory.Delete(dir, true);
        }

        [Fact]
        public void AddStartStopRemoveTenant()
        {
            var farm = new TenantFarm("localhost", new Timer());
            var sm = farm.sm;
            var svc = new Service { ServiceName = Name, DisplayName = Name, TenantName = "cstest", DBName = "uc_cs_tenant",
                Port = sm.GetNextFreePort(22050, 10).ToString() };
            svc.ImagePath = sm.FormatImagePath(Path.Combine(dir, "UCServer.exe"), svc);

            Assert.True(sm.InstallService(svc));
            Assert.True(sm.StartService(Name));
            Assert.Equal(ServiceState.Running, ServiceInstaller.GetServiceStatus(Name));

            var relisted = new TenantFarm("localhost", new Timer());
            Service listed = relisted.sm.LocalServices.Single(s => string.Equals(s.ServiceName, Name, StringComparison.OrdinalIgnoreCase));
            Assert.Equal(svc.Port, listed.Port);
            Assert.Equal("uc_cs_tenant", listed.DBName);
            Assert.Equal("cstest", listed.TenantName);
            Assert.Contains(relisted.ucservers, u => u.ucpath == listed.Imagebase);

            Assert.True(sm.StopService(Name));
            Assert.Equal(ServiceState.Stopped, ServiceInstaller.GetServiceStatus(Name));
            sm.RemoveService(Name);
            Assert.Equal(ServiceState.NotFound, ServiceInstaller.GetServiceStatus(Name));
        }

        [Fact]
        public void NextFreePortSkipsUsedTenantPortsAndBusyPorts()
        {
            var sm = new TenantFarm("localhost", new Timer()).sm;
            sm.LocalServices.Clear();
            Assert.Equal(22050, sm.GetNextFreePort(22050, 10));

            // The block after the highest tenant port, moved on past a port that is in use.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            try
            {
                int busy = ((IPEndPoint)listener.LocalEndpoint).Port;
                using (var client = new TcpClient())
                {
                    client.Connect(IPAddress.Loopback, busy);
                    sm.LocalServices.Add(new Service { Port = (busy - 15).ToString() });
                    int port = sm.GetNextFreePort(22050, 10);
                    Assert.Equal(busy + 1, port);
                }
            }
            finally
            {
                listener.Stop();
            }
        }
    }
}
