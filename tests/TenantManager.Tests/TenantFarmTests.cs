/*
 * Tests the tenant manager against the local machine's service control: installing, starting,
 * listing, converting and removing a UCServer tenant service, picking free ports, backing up the
 * tenant list and filtering the main form's grid. Each test instance copies CDC.exe into its own
 * temporary directory as UCServer.exe. Disposal uninstalls the fixed service name, so a failed
 * test does not leave the service behind. The tests use the ServiceManager (sm) of a TenantFarm
 * built with a new Timer. Several replace its LocalServices with hand-made entries so that results
 * do not depend on the machine's real tenants.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Linq;
using Microsoft.Win32;
using Xunit;

namespace TenantManager.Tests
{
    public class TenantFarmTests : IDisposable
    {
        private const string Name = "UCServer-cstest";
        /// <summary>
        /// A new GUID per instance gives each test its own directory, which Dispose deletes.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "cs_tenant_" + Guid.NewGuid().ToString("N"));

        public TenantFarmTests()
        {
            // A program that runs until it is ended stands for the tenant's UCServer.exe.
            Directory.CreateDirectory(dir);
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CDC.exe"), Path.Combine(dir, "UCServer.exe"));
        }

        public void Dispose()
        {
            // Uninstalling fails when a test never installed the service; that failure is ignored
            // so the directory is still deleted.
            try { ServiceInstaller.Uninstall("localhost", Name); } catch (Exception) { }
            Directory.Delete(dir, true);
        }

        [Fact]
        public void AddStartStopRemoveTenant()
        {
            var farm = new TenantFarm("localhost", new Timer());
            var sm = farm.sm;
            // GetNextFreePort picks a port that clashes neither with existing tenant ports nor
            // with ports in use.
            var svc = new Service { ServiceName = Name, DisplayName = Name, TenantName = "cstest", DBName = "uc_cs_tenant",
                Port = sm.GetNextFreePort(22050, 10).ToString() };
            // FormatImagePath builds the service's command line from the program path and the
            // service's settings.
            svc.ImagePath = sm.FormatImagePath(Path.Combine(dir, "UCServer.exe"), svc);

            Assert.True(sm.InstallService(svc));
            Assert.True(sm.StartService(Name));
            Assert.Equal(ServiceState.Running, ServiceInstaller.GetServiceStatus(Name));

            // A second farm lists the services anew, so the checks below test what was stored with
            // the installed service, not the in-memory svc.
            var relisted = new TenantFarm("localhost", new Timer());
            Service listed = relisted.sm.LocalServices.Single(s => string.Equals(s.ServiceName, Name, StringComparison.OrdinalIgnoreCase));
            Assert.Equal(svc.Port, listed.Port);
            Assert.Equal("uc_cs_tenant", listed.DBName);
            Assert.Equal("cstest", listed.TenantName);
            // The listed program's folder, Imagebase, must also appear among the farm's known
            // UCServer installs.
            Assert.Contains(relisted.ucservers, u => u.ucpath == listed.Imagebase);

            Assert.True(sm.StopService(Name));
            Assert.Equal(ServiceState.Stopped, ServiceInstaller.GetServiceStatus(Name));
            sm.RemoveService(Name);
            Assert.Equal(ServiceState.NotFound, ServiceInstaller.GetServiceStatus(Name));
        }

        [Fact]
        public void ConvertToTenantFarmFailsWhenTheServiceDoesNotStartAgain()
        {
            // The service starts on the master port, which conversion moves it off; the restart
            // after that move is the step that fails.
            var svc = new Service { ServiceName = Name, DisplayName = Name, TenantName = "cstest", DBName = "uc_cs_tenant", Port = ServiceManager.C_MasterPort };
            var sm = new TenantFarm("localhost", new Timer()).sm;
            svc.ImagePath = sm.FormatImagePath(Path.Combine(dir, "UCServer.exe"), svc);
            Assert.True(sm.InstallService(svc));
            Assert.True(sm.StartService(Name));
            // Without the program file, the restart during conversion has nothing to run.
            File.Delete(Path.Combine(dir, "UCServer.exe"));

            // Only this service is converted; the restart after the port change finds no program.
            var farm = new TenantFarm("localhost", new Timer());
            // Removing every other listed service keeps the conversion away from real tenants on
            // this machine.
            foreach (var other in farm.sm.LocalServices.Where(s => !string.Equals(s.ServiceName, Name, StringComparison.OrdinalIgnoreCase)).ToList()) farm.sm.LocalServices.Remove(other);
            Assert.False(farm.ConvertToTenantFarm());
            // Conversion reports false and leaves the service stopped.
            Assert.Equal(ServiceState.Stopped, ServiceInstaller.GetServiceStatus(Name));
        }

        [Fact]
        public void NextFreePortSkipsUsedTenantPortsAndBusyPorts()
        {
            var sm = new TenantFarm("localhost", new Timer()).sm;
            // With no tenants at all, the search returns the base port itself.
            sm.LocalServices.Clear();
            Assert.Equal(22050, sm.GetNextFreePort(22050, 10));

            // The block after the highest tenant port, moved on past a port that is in use. The ports after it are
            // the machine's own (other programs' connections may hold them), so the block may move on further.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            try
            {
                int busy = ((IPEndPoint)listener.LocalEndpoint).Port;
                using (var client = new TcpClient())
                {
                    client.Connect(IPAddress.Loopback, busy);
                    // Taking a block as ten ports, the one after the tenant at busy - 15 runs from
                    // busy - 5 to busy + 4. It covers busy, so the result must lie past busy.
                    sm.LocalServices.Add(new Service { Port = (busy - 15).ToString() });
                    int port = sm.GetNextFreePort(22050, 10);
                    Assert.True(port > busy, port + " is not past " + busy);
                }
            }
            finally
            {
                listener.Stop();
            }
        }

        /// <summary>
        /// Builds a tenant entry whose ImagePath carries its port, database and tenant name as
        /// command-line switches.
        /// </summary>
        private static Service Tenant(string name, string port) =>
            new Service { ServiceName = "UCServer-" + name, TenantName = name, DisplayName = "UCServer-" + name, DBName = "uc_" + name,
                Port = port, ImagePath = "/opt/uc/UCServer.exe -port=" + port + " -dbname=uc_" + name + " -tenantname=" + name };

        [Fact]
        public void BackupWritesEachTenantOfTheFarmToAClosedFile()
        {
            var sm = new TenantFarm("localhost", new Timer()).sm;
            sm.LocalServices.Clear();
            sm.LocalServices.Add(Tenant("cst1", "22050"));
            sm.LocalServices.Add(Tenant("cst2", "22060"));
            string file = Path.Combine(dir, "backup.xml");
            // SaveToFile is private, so it is invoked by reflection with the target path.
            typeof(ServiceManager).GetMethod("SaveToFile", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(sm, new object[] { file });

            // Opening it unshared fails while the writer still holds it.
            using (var stream = new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.None))
            {
                // Joins each saved element's attributes as name=value with |, in document order.
                // The assert therefore checks both the values and the attribute order for every
                // tenant, in list order.
                var saved = XDocument.Load(stream).Root.Elements().Select(e => string.Join("|", e.Attributes().Select(a => a.Name + "=" + a.Value)));
                Assert.Equal(sm.LocalServices.Select(t => $"ServiceName={t.ServiceName}|TenantName={t.TenantName}|DisplayName={t.DisplayName}" +
                    $"|ImagePath={t.ImagePath}|Port={t.Port}|DBName={t.DBName}"), saved);
            }
        }

        [Fact]
        public void VersionOfAProgramWithoutVersionResourceIsEmpty()
        {
            // A shell script has no version resource, so the helper must return an empty string.
            string script = Path.Combine(dir, "UCServer.sh");
            File.WriteAllText(script, "#!/bin/sh\n");
            Assert.Equal("", Helpers.GalnotecFileVersionFromPath(script));
        }

        [Fact]
        public void FilterShowsOnlyMatchingTenantsWhicheverRowIsCurrent()
        {
            var shown = new List<string>();
            // Every 100 ms the timer records the text of any open message box and closes it with
            // No, so a box raised by the filter neither blocks the test nor goes unnoticed.
            var answer = new Timer { Interval = 100, Enabled = true };
            answer.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MessageBoxForm").ToList())
                {
                    // The message text is read from the box form's private msgbox_text field.
                    shown.Add((string)f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f));
                    f.DialogResult = DialogResult.No;
                }
            };
            using (var form = new FrmMain())
            {
                form.Show();
                form.Controls["Farms"].Text = "localhost";
                ((Button)form.Controls["btnConnect"]).PerformClick();
                // After connecting, the listed services are replaced by two known tenants, which
                // the grid is expected to show in that order.
                form._serviceManager.LocalServices.Clear();
                form._serviceManager.LocalServices.Add(Tenant("cst1", "22050"));
                form._serviceManager.LocalServices.Add(Tenant("cst2", "22060"));
                var grid = (DataGridView)form.Controls["dgv_services"];
                Func<string> visible = () => string.Join(",", grid.Rows.Cast<DataGridViewRow>().Where(r => r.Visible).Select(r => r.Cells["TenantName"].Value));
                shown.Clear();

                // Filtering is checked with each of the two rows current in turn; with row 0
                // current, cst1 must still be hidden.
                foreach (var row in new[] { 0, 1 })
                {
                    grid.CurrentCell = grid.Rows[row].Cells["TenantName"];
                    form.Controls["txt_filter"].Text = "cst2";
                    Assert.Equal("cst2", visible());
                    form.Controls["txt_filter"].Text = "";
                    Assert.Equal("cst1,cst2", visible());
                }
                // No message box may have appeared during any of the filtering.
                Assert.Empty(shown);
            }
            // The timer is disposed after the form, so it answers boxes for as long as the form
            // exists.
            answer.Dispose();
        }
    }
}
