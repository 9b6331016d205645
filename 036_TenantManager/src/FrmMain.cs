/*
 * Main window that connects to a tenant farm server, shows its services in a grid and runs per-row
 * actions on them. Farm names from settings fill the combo box; picking one, or pressing the
 * connect button, passes the name through TenantFarm.CheckServer and then SetTenantFarm.
 * SetTenantFarm creates the farm with the shared status timer, takes its service manager and binds
 * LocalServices to the grid. Each completed binding restyles the columns and reapplies the name
 * filter. Add, edit, remove, start/stop, configure, backup and F5 refresh all go through
 * _serviceManager, and add and configure also need _TenantFarm to be set.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TenantManager.Properties;
using UCClient;
using Application = System.Windows.Forms.Application;
using MessageBox = System.Windows.Forms.MessageBox;
using Screen = System.Windows.Forms.Screen;
using Timer = System.Windows.Forms.Timer;
using ContextMenuStrip = System.Windows.Forms.ContextMenuStrip;

namespace TenantManager
{
    public partial class FrmMain : Form
    {
        /// <summary>
        /// Created in the constructor and handed to every TenantFarm built by SetTenantFarm, so all
        /// farms share this one 2000 ms timer; no Tick handler is attached in this class.
        /// </summary>
        Timer statusCheckTimer;
        /// <summary>
        /// Currently connected farm; null until a connection succeeds, and set back to null when a
        /// requested tenancy conversion fails.
        /// </summary>
        TenantFarm _TenantFarm;
        /// <summary>
        /// Service manager of the current farm, copied from _TenantFarm.sm; the grid is bound to
        /// its LocalServices list.
        /// </summary>
        public ServiceManager _serviceManager;

        public FrmMain()
        {
            InitializeComponent();
            Icon = Resources.formicon;
            statusCheckTimer = new Timer
            {
                Interval = 2000,
                Enabled = true
            };

            // Runs after InitializeComponent so the saved farms are appended after the designer's
            // "Localhost" entry.
            initialiseTenantFarms();
            if (Settings.Default.LastFarmConnected != "")
            {
                // When the saved name matches a list entry, the selection change raises
                // Farms_SelectedValueChanged, which connects to that farm before the form is
                // shown.
                Farms.SelectedItem = Settings.Default.LastFarmConnected;

            }

        }

        private void initialiseTenantFarms()
        {

            // An empty setting adds nothing; no trimming is done, so "farmA, farmB" adds "farmA"
            // and " farmB" with a leading space, and "farmA,,farmB" adds an empty entry.
            if (Settings.Default.Farms != "")
            {
                var farms = Settings.Default.Farms.Split(',');
                foreach (var farmip in farms)
                {
                    Farms.Items.Add(farmip);
                }
            }

        }


        private struct DgvColumnSetting
        {
            /// <summary>
            /// For internal use
            /// </summary>
            public string Name;
            /// <summary>
            /// Header text of the column
            /// </summary>
            public string DisplayName;
            /// <summary>
            /// If column is to be displayed
            /// </summary>
            public bool Visible;
            /// <summary>
            /// Not useful if AutoSizeMode is set
            /// </summary>
            public int Width;
            /// <summary>
            /// Not useful if AutoSizeMode is set
            /// </summary>
            public int MinimumWidth;
            /// <summary>
            /// How the AutoSize will be distributed across other columns
            /// </summary>
            public int Weight;
            /// <summary>
            /// The order at which the column will be displayed
            /// </summary>
            public int DisplayIndex;
            /// <summary>
            /// Determines how the column's width will be calculated
            /// </summary>
            public DataGridViewAutoSizeColumnMode mode;

            public DgvColumnSetting(string name, string displayName, bool visible, int width, int minimumWidth, int displayIndex, DataGridViewAutoSizeColumnMode mode, int weight)
            {
                // Zero-fills every field first, so no field is left unassigned before the
                // assignments below.
                this = new DgvColumnSetting();
                DisplayName = displayName;
                Name = name;
                Visible = visible;
                Width = width;
                DisplayIndex = displayIndex;
                this.mode = mode;
                Weight = weight;
                MinimumWidth = minimumWidth;
            }
        }







        /// <summary>
        /// Running without administrator rights only shows a warning; the form still loads.
        /// </summary>
        private void FrmMain_Load(object sender, EventArgs e)
        {
            if (!Helpers.ApplicationIsRunningAsAdmin())
            {
                MessageBox.Show(Resources.FrmMain_FrmMain_Load_AdminFail);
            }
            // Subscribed here, so only bindings that complete after Load get the column setup
            // below.
            dgv_services.DataBindingComplete += dgv_services_DataBindingComplete;
        }

        /// <summary>
        /// Runs after every data binding: sets the grid style, applies the column table below, then
        /// reapplies the current filter so a new farm's rows obey the text already in the filter
        /// box.
        /// </summary>
        void dgv_services_DataBindingComplete(object sender, DataGridViewBindingCompleteEventArgs e)
        {
            dgv_services.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            dgv_services.MultiSelect = false;
            // Runs on each binding completion, so every new binding adds one more subscription.
            dgv_services.RowPrePaint += dgv_RowPrePaint;



            dgv_services.BackgroundColor = Color.White;

            dgv_services.AllowUserToAddRows = false;
            dgv_services.AlternatingRowsDefaultCellStyle = new DataGridViewCellStyle { BackColor = Color.Lavender };


            dgv_services.CellBorderStyle = DataGridViewCellBorderStyle.None;
            dgv_services.CurrentCell = null;
            dgv_services.AllowUserToResizeRows = false;




            // Only TenantName, ImageVersion, Port and DBName use Fill mode; with equal weights of
            // 10 they share the spare width equally, each kept at or above its minimum width (200,
            // 100, 50 and 150). Width applies only to the None-mode columns, and StateImage is the
            // only visible one of those.
            var columnsToDisplay = new List<DgvColumnSetting>
            {
                new DgvColumnSetting("StateImage","State",true,10,40,0,DataGridViewAutoSizeColumnMode.None,10),
                new DgvColumnSetting("ServiceName", "Service Name", false, 10, 40, 1, DataGridViewAutoSizeColumnMode.None, 10),
                new DgvColumnSetting("TenantName", "Tenant Name", true, 200, 200, 2, DataGridViewAutoSizeColumnMode.Fill, 10),
                new DgvColumnSetting("DisplayName", "Display Name", false, 10, 40, 3, DataGridViewAutoSizeColumnMode.None, 10),
                new DgvColumnSetting("Description","Description",false,10,40,4,DataGridViewAutoSizeColumnMode.None,10),
                new DgvColumnSetting("Start","Start",false,10,40,5,DataGridViewAutoSizeColumnMode.None,10),
                new DgvColumnSetting("Type", "Type", false, 10, 40, 6, DataGridViewAutoSizeColumnMode.None, 10),
                new DgvColumnSetting("ErrorControl", "Error Control", false, 10, 40, 7, DataGridViewAutoSizeColumnMode.None, 10),
                new DgvColumnSetting("ImagePath", "Image Path", false, 50, 40, 8, DataGridViewAutoSizeColumnMode.None, 10),
                new DgvColumnSetting("ImageVersion", "Server Version", true, 50, 100, 9, DataGridViewAutoSizeColumnMode.Fill, 10),
                new DgvColumnSetting("Port", "Port", true, 50, 50, 10, DataGridViewAutoSizeColumnMode.Fill, 10),
                new DgvColumnSetting("DBName", "Database Name", true, 150, 150, 11, DataGridViewAutoSizeColumnMode.Fill, 10),
                new DgvColumnSetting("State", "State", false, 10, 40, 12, DataGridViewAutoSizeColumnMode.None, 10),
                 new DgvColumnSetting("Server","Server",false,10,40,13,DataGridViewAutoSizeColumnMode.None,10),
                new DgvColumnSetting("connectstring","connectstring",false,10,40,14,DataGridViewAutoSizeColumnMode.None,10),
                new DgvColumnSetting("Imagebase","imagebase",false,10,40,15,DataGridViewAutoSizeColumnMode.None,10),
            };




            foreach (var dgvInfo in columnsToDisplay)
            {
                // A missing column shows the error once per missing entry, and the loop goes on
                // with the remaining columns.
                if (dgv_services.Columns[dgvInfo.Name] != null)
                {
                    dgv_services.Columns[dgvInfo.Name].AutoSizeMode = dgvInfo.mode;
                    dgv_services.Columns[dgvInfo.Name].DisplayIndex = dgvInfo.DisplayIndex;
                    dgv_services.Columns[dgvInfo.Name].HeaderText = dgvInfo.DisplayName;
                    dgv_services.Columns[dgvInfo.Name].Width = dgvInfo.Width;

                    dgv_services.Columns[dgvInfo.Name].Visible = dgvInfo.Visible;

                    dgv_services.Columns[dgvInfo.Name].FillWeight = dgvInfo.Weight;
                    dgv_services.Columns[dgvInfo.Name].MinimumWidth = dgvInfo.MinimumWidth;




                } else
                {
                    MessageBox.Show(Resources.FrmMain_FrmMain_Load_Error_setting_up_datagridview_);
                }
            }

            // Reads the box text; ApplyFilter itself skips the placeholder text.
            ApplyFilter(txt_filter.Text);
        }

        /// <summary>
        /// Removes the focus rectangle from every row as it is painted.
        /// </summary>
        void dgv_RowPrePaint(object sender, DataGridViewRowPrePaintEventArgs e)
        {
            e.PaintParts &= ~DataGridViewPaintParts.Focus;
            return;
        }










        /// <summary>
        /// Builds a context menu for the row under the cursor; right-clicks on headers or empty
        /// grid space report RowIndex -1 and show no menu.
        /// </summary>
        private void dgv_services_MouseClick(object sender, MouseEventArgs e)
        {
            if (e.Button != MouseButtons.Right)
                return;
            //Use HitTest to get the correct cell
            var hitTest = dgv_services.HitTest(e.X, e.Y);

            //Play it safe, check the RowIndex (Which is the row's index)
            if (hitTest.RowIndex == -1)
                return;



            // Selecting the clicked row first means the menu handlers, which all read
            // SelectedRows[0], act on this row and not on one selected earlier.
            dgv_services.Rows[hitTest.RowIndex].Selected = true;


            var index = dgv_services.SelectedRows[0].Index;

            var name = (string) dgv_services["TenantName", index].Value;

            var dbname = (string)dgv_services["DBName", index].Value;



            var state = (string)dgv_services["State", index].Value;



            //Create the new menu strip
            var cms = new ContextMenuStrip();



            // Any state other than "Running" offers "Start", but startStop_Click acts only on
            // "Running" and "Stopped", so for other states the item does nothing.
            if (state == "Running")
            {
                cms.Items.Add("Stop", null, startStop_Click);

            } else
            {
                cms.Items.Add("Start", null, startStop_Click);
            }

            cms.Items.Add("Edit", null, editService_Click);
            cms.Items.Add("Configure", null, configure_Click);
            // The instance whose tenant name and database name are both "UCServer" gets a
            // greyed-out Remove item with no handler.
            if (name == "UCServer" && dbname == "UCServer")
            {
                cms.Items.Add("Remove", null, null).Enabled = false;
            } else
            {
                cms.Items.Add("Remove", null, uninstall_Click);
            }


            cms.Show(dgv_services, new Point(e.X, e.Y));
        }

        /// <summary>
        /// Installs a new tenant service from the FrmService dialog and starts it; nothing happens
        /// with no farm connected or when the dialog ends with anything but OK.
        /// </summary>
        private void newService_Click(object sender, EventArgs e)
        {
            if (_TenantFarm == null)
            {
                return;
            }

            var f = new FrmService(_TenantFarm);

            DialogResult res = f.ShowAddService(this);
            switch (res)
            {
                case DialogResult.OK:
                    break;
                case DialogResult.Cancel:
                    return;
                default:
                    return;
            }

            var svc = f.GetModalData();

            // A failed install returns before the start is tried; a failed start shows a message
            // but the installed service stays.
            var b1 = _serviceManager.InstallService(svc);
            if(!b1)
            {

                MessageBox.Show(this, "Service failed to install.");
                return;
            }
            var b = _serviceManager.StartService(svc.ServiceName);
            if (!b)
            {
                MessageBox.Show(this, "Service failed to start.");
            }
        }






        /// <summary>
        /// Edits the selected service's configuration; errors anywhere, including a name with no
        /// match in LocalServices (First throws), end in the one message shown in the catch.
        /// </summary>
        private void editService_Click(object sender, EventArgs e)
        {
            try
            {
                if (dgv_services.SelectedRows.Count != 1)
                {
                    return;
                }

                // Cells[0] is the column at collection index 0, which the DisplayIndex values set
                // earlier do not change; its text is matched against ServiceName.
                var serviceName = dgv_services.SelectedRows[0].Cells[0].Value.ToString();

                var svc = _serviceManager.LocalServices.First(x => x.ServiceName == serviceName);

                var f = new FrmService(_TenantFarm);

                DialogResult res = f.ShowEditService(svc, this);
                switch (res)
                {
                    case DialogResult.OK:

                        var newSvc = f.GetModalData();

                        _serviceManager.UpdateServiceConfig(newSvc);


                        break;
                    case DialogResult.Cancel:
                        break;
                }

            }
            catch
            {
                MessageBox.Show(this, Resources.FrmMain_btn_editService_Click_Exception);
            }

        }

        /// <summary>
        /// Asks for confirmation, then removes the selected tenant only when deletesites returns
        /// true; a false result removes nothing and shows no message.
        /// </summary>
        private void uninstall_Click(object sender, EventArgs e)
        {
            if (dgv_services.SelectedRows.Count == 1)
            {
                //Get the tenant name 
                var tenant = dgv_services.SelectedRows[0].Cells["TenantName"].Value.ToString();
                var serviceName = dgv_services.SelectedRows[0].Cells["ServiceName"].Value.ToString();

                if (MessageBox.Show(this, string.Format("Are you sure you wish to remove this Tenant? {0}.", tenant), "Remove", MessageBoxButtons.YesNo) == DialogResult.Yes
                )
                {

                    Service svc = _serviceManager.LocalServices.First(x => x.ServiceName == serviceName);

                    try
                    {
                        if (svc.deletesites())
                        {
                            _serviceManager.RemoveService(serviceName);
                        }
                    } catch
                    {
                        MessageBox.Show(this, Resources.FrmMain_btn_uninstall_Click_Error_uninstalling_service_);

                    }
                }
            }
            else
            {
                MessageBox.Show(this, Resources.FrmMain_btn_uninstall_Click_Please_select_a_single_service_to_delete_);
            }
        }

        /// <summary>
        /// Starts the external configuration program for the selected tenant, passing host:port and
        /// the extra parameter. With Machinename "farmA", Port "8080" and ConfigExtraParam "-x",
        /// the argument is "farmA:8080 -x".
        /// </summary>
        private void configure_Click(object sender, EventArgs e)
        {
            if (dgv_services.SelectedRows.Count == 0 || _TenantFarm == null)
            {
                return;
            }

            var index = dgv_services.SelectedRows[0].Index;

            var port = (string)dgv_services["Port", index].Value;


            var arg = string.Format("{0}:{1} {2}", _TenantFarm.Machinename, port, Settings.Default.ConfigExtraParam);



            if (File.Exists(Settings.Default.ConfigExe))
            {
                System.Diagnostics.Process.Start(Settings.Default.ConfigExe, arg);
            } else
            {
                // The dialog's filter pattern is the stored ConfigExe value, and a picked file is
                // saved back to ConfigExe so later calls find it directly.
                var ofd = new OpenFileDialog
                {
                    Filter = string.Format("Configuration Application | {0}", Settings.Default.ConfigExe)
                };

                if (ofd.ShowDialog() == DialogResult.OK)
                {
                    Settings.Default.ConfigExe = ofd.FileName;
                    Settings.Default.Save();
                    System.Diagnostics.Process.Start(ofd.FileName, arg);
                }
                else
                {
                    return;
                }
            }
        }

        /// <summary>
        /// Reached from the context menu, whose right-click handler has already selected a row, so
        /// SelectedRows[0] exists.
        /// </summary>
        private void startStop_Click(object sender, EventArgs e)
        {
            var index = dgv_services.SelectedRows[0].Index;

            var servicename = (string)dgv_services["ServiceName", index].Value;

            var state = (string)dgv_services["State", index].Value;
            if (state == null || servicename == null)
            {
                MessageBox.Show("Error getting service name/state.");
                return;
            }

            // Stops a running service or starts a stopped one; the return values are not checked,
            // so failures show no message.
            switch (state)
            {
                case "Running":
                    _serviceManager.StopService(servicename);

                    break;

                case "Stopped":
                    _serviceManager.StartService(servicename);

                    break;

                default:
                    return;
            }
        }

        private void close_Click(object sender, EventArgs e)
        {
            // Application.Exit still raises FormClosing, so the last farm is saved on this path
            // too.
            Application.Exit();
        }

        /// <summary>
        /// Every text change re-filters, including the changes the Enter and Validated handlers
        /// make themselves.
        /// </summary>
        private void txt_filter_TextChanged(object sender, EventArgs e)
        {
            ApplyFilter(txt_filter.Text);
        }


        public string _servername { get; set; }
  
       


        /// <summary>
        /// Together with txt_filter_Validated this keeps an italic placeholder in the empty box.
        /// Clearing it here raises TextChanged, and ApplyFilter("") then shows every row with a
        /// non-null tenant name.
        /// </summary>
        private void txt_filter_Enter(object sender, EventArgs e)
        {
            if (((TextBox) sender).Text == Resources.txt_filter_Validated)
            {
                ((TextBox) sender).Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular);
                ((TextBox) sender).Text = "";
            }
        }

        private void txt_filter_Validated(object sender, EventArgs e)
        {
            // Putting the placeholder back also raises TextChanged, but ApplyFilter returns early
            // for it, so rows stay as the empty filter left them.
            if (((TextBox) sender).Text == "")
            {
                ((TextBox) sender).Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Italic);
                ((TextBox) sender).Text = Resources.txt_filter_Validated;
            }
        }

        /// <summary>
        /// Hides rows whose TenantName does not contain the filter. The match is case-sensitive, so
        /// "Ac" keeps "Acme" but hides "acme". Rows with a null name are always hidden, and any
        /// exception becomes a single message.
        /// </summary>
        private void ApplyFilter(string filter)
        {


            // Tests the text box and not the parameter, so the placeholder disables filtering
            // whatever is passed in.
            if (txt_filter.Text == Resources.txt_filter_Validated) { return; }
            try
            {
                // A bound grid refuses to hide the row at its currency position, so the first matching row is made current.
                var firstMatch = dgv_services.Rows.Cast<DataGridViewRow>().FirstOrDefault(r => (r.Cells["TenantName"].Value as string)?.Contains(filter) == true);
                // With no match this sets CurrentCell to null, so no row is current while all of
                // them are hidden.
                dgv_services.CurrentCell = firstMatch?.Cells["TenantName"];
                foreach (DataGridViewRow row in dgv_services.Rows)
                {



                    var tenName = row.Cells["TenantName"].Value as string;

                    if (tenName == null || !tenName.Contains(filter))
                    {
                        row.Visible = false;

                        continue;
                    }

                    row.Visible = true;
                }
            }
            catch (Exception)
            {
                MessageBox.Show("Error during filter process.");
            }
        }


        /// <summary>
        /// Escape exits the application whatever control has focus, typing in the filter box
        /// included; every other key is reported as not handled here.
        /// </summary>
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            if (keyData == Keys.Escape)
            {
                Application.Exit();
                return true;
            }
            return false;
        }

        /// <summary>
        /// Saves the current service list through SaveToFile to a user-chosen path; dialog or save
        /// exceptions show their message, and a cancelled dialog does nothing.
        /// </summary>
        private void Backup(object sender, EventArgs e)
        {
            try
            {
                var sfd = new SaveFileDialog();
                if (sfd.ShowDialog() == DialogResult.OK)
                {
                    _serviceManager.SaveToFile(sfd.FileName);
                }
            } catch (Exception ex)
            {
                MessageBox.Show(this,"There was a problem saving the file."+ ex.Message,"Backup Error");

                
            }
        }


        /// <summary>
        /// Chooses where the server name comes from by the button caption: typed or picked combo
        /// text once it reads "Connect", otherwise the server picker.
        /// </summary>
        private void connect_Click(object sender, EventArgs e)
        {

            try
            {
                string servername = "";
                if (btnConnect.Text == "Connect")
                {
                    servername = Farms.Text;
                }
                else
                {
                    servername = Helpers.SelectServer();
                    // Only the root of the picked path is kept; for a UNC path such as
                    // \\farmA\share\dir that is \\farmA\share.
                    servername = Path.GetPathRoot(servername);
                }


                // CheckServer decides whether to connect, and exceptions from it or from
                // SetTenantFarm all show the same message.
                if (TenantFarm.CheckServer(this, servername))
                {
                    SetTenantFarm(servername);
                }
            }
            catch (Exception)
            {

                MessageBox.Show("Service Manager is not accesible on this Server ");
            }
         
            
        }

       

        /// <summary>
        /// Connects as soon as an entry is picked; exceptions from SetTenantFarm are not caught
        /// here.
        /// </summary>
        private void Farms_SelectedValueChanged(object sender, EventArgs e)
        {
            var servername = (sender as ComboBox).Text;
            if (TenantFarm.CheckServer(this, servername))
            { SetTenantFarm(servername); }
        }

        /// <summary>
        /// Makes the named server the current farm and binds its services to the grid, which raises
        /// DataBindingComplete and so the column setup and filter.
        /// </summary>
        private void SetTenantFarm(string servername)
        {
            try
            {
                // The new farm is built before the old one is dropped, so if this constructor
                // throws, the previous farm and grid stay in place.
                var newFarm = new TenantFarm(servername, statusCheckTimer);
                if(_TenantFarm != null)
                {
                    _TenantFarm = null;
                }
                _TenantFarm = newFarm;
                svrConnected.Text = _TenantFarm.Machinename;
                _serviceManager = _TenantFarm.sm;
                dgv_services.DataSource = _serviceManager.LocalServices;
                // The prompt appears only when the service manager reports DefaultUCexists;
                // answering No keeps the farm connected as it is.
                if (_serviceManager.DefaultUCexists)
                {
                    
                    var b = MessageBox.Show(this,
                        "This server is not configured for Tenancy features. Do you want to convert to Tenancy Mode?",
                        "Non-Tenancy Configuration Detected", MessageBoxButtons.YesNo);
                    if (b == DialogResult.Yes)
                    {
                        if(!_TenantFarm.ConvertToTenantFarm())
                        {
                            MessageBox.Show(this, "System could not be changed to Tenancy farm.",
                                "Could not convert", MessageBoxButtons.OK);
                            // Only _TenantFarm is cleared: _serviceManager and the grid keep the
                            // new farm's data, so Backup and F5 still work while add and configure
                            // return early.
                            _TenantFarm = null;
                        }
        
                    }
                
                    
                   

                }
            }
            catch (Exception ex)
            {
                // Sends the exception on to the caller; connect_Click catches it, while
                // Farms_SelectedValueChanged does not.
                throw ex;
            }
        }

        private void Farms_TextChanged(object sender, EventArgs e)
        {
            // Any change to the combo text, typed or picked, switches the button to connect mode;
            // no shown code sets it back to browse.
            btnConnect.Text = "Connect";

        }
        /// <summary>
        /// Stores the farm as the startup selection only when it reports itself as a tenant farm.
        /// </summary>
        private void FrmMain_FormClosing(object sender, FormClosingEventArgs e)
        {
           if(_TenantFarm != null)
            if(_TenantFarm.IsTenantFarm())
            {
                Settings.Default.LastFarmConnected = _TenantFarm.Machinename;
                Settings.Default.Save();
            }
        }

        private void FrmMain_KeyDown(object sender, KeyEventArgs e)
        {
            // KeyPreview is on, so F5 reaches the form while the grid or filter box has focus;
            // without a connected farm it does nothing.
            if (e.KeyCode == Keys.F5 && _serviceManager != null)
            {
                _serviceManager.Refresh();
            }


        }
    }
}
