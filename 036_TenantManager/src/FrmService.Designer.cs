using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.ComponentModel;
using TenantManager.Properties;

namespace TenantManager
{
    internal class FrmService : Form
    {
        private readonly ServiceManager _serviceManager;
        private readonly TenantFarm _tf;

        // Dialog data
        private Service _service;
        
        #region Forms
        private enum FormMode { Add, Edit }
        private FormMode formMode;

        public FrmService(TenantFarm tf)
        {
            InitializeComponent();
            _tf = tf;
            _serviceManager = tf.sm;

            this.Icon = TenantManager.Properties.Resources.formicon;
            this.MinimizeBox = false;
            this.MaximizeBox = false;
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.StartPosition = FormStartPosition.CenterParent;
            
            var dro = new BindingList<UCserver>();
            foreach (var item in _tf.ucservers)
            {
                dro.Add(item);
            }

            cbServerinstance.ValueMember = null;
            cbServerinstance.DisplayMember = "ucversion";
            cbServerinstance.DataSource = dro;

            if(cbServerinstance.Items.Count > 0)
            {
                cbServerinstance.SelectedIndex = 0;
            }

            string spokenlangs = Settings.Default.AddServiceServerLanguages;
            string[] languages = spokenlangs.Split(',');
            foreach (string lang in languages)
            {
                cbo_language.Items.Add(lang);
            }

            cbo_language.SelectedIndex = 0;
        }


        public DialogResult ShowEditService(Service service, IWin32Window owner)
        {
            formMode = FormMode.Edit;
            this.Text = "Tenant Edit";
            btn_one.Text = "Save";
            btn_two.Text = "Cancel";
           
            try
            {
                _service = service;
               
                txt_tenantName.Text = _service.TenantName;
                txt_tenantName.Enabled = false;

                // Try and extract the location - client tools is messed up in 3.2
                string tempExe = Settings.Default.ServiceExe;
                int locationindex = service.ImagePath.IndexOf(tempExe, StringComparison.InvariantCultureIgnoreCase);

                txt_imagepath.Text = _service.Imagebase;
                string serviceExePath = _service.ImagePath.Substring(0, locationindex + tempExe.Length);

                txt_version.Text = Helpers.GalnotecFileVersionFromPath(serviceExePath);
                txt_port.Text = _service.Port;
                txt_database.Text = _service.DBName;

                btn_folderChoice.Enabled = false;
                txt_imagepath.Enabled = false;
                txt_version.Enabled = false;
                txt_database.Enabled = false;
                txt_port.Enabled = false;
            }
            catch
            {
                MessageBox.Show(Resources.FrmEditService_SetEditServiceForm_Exception);
            }

            return ShowDialog(owner);
        }

        public DialogResult ShowAddService (IWin32Window owner)
        {
            _service = new Service();
            formMode = FormMode.Add;
            this.Text = "New Tenant";
            btn_one.Text = "Add Tenant";
            btn_two.Text = "Cancel";

            try
            {
                txt_tenantName.Text = "";
                
                txt_tenantName.Enabled = true;

                txt_port.Text = Convert.ToString(_serviceManager.GetNextFreePort(Settings.Default.PortLowerBound, Settings.Default.PortsNeeded));

                btn_folderChoice.Enabled = false;
                txt_imagepath.Enabled = false;
                txt_version.Enabled = false;
                txt_database.Enabled = false;
                txt_port.Enabled = false;
            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message);
            }

            return ShowDialog(owner);
        }
        #endregion

        #region Buttons and Checkers
        /// <summary>
        /// Modal1 Button Events
        /// </summary>
        private void btn_one_Click(object sender, EventArgs e)
        {
            // validate
            if (txt_version.Text == "")
            {
                MessageBox.Show("No UCServer set. Please choose a valid UCServer location.");
                return;
            }
            if (txt_tenantName.Text == "")
            {
                MessageBox.Show("No Tenant name set.");
                return;
            }
            if (txt_database.Text == "")
            {
                MessageBox.Show("No Database name set.");
                return;
            }
            if (txt_port.Text == "")
            {
                MessageBox.Show("Please enter a valid port number.");
                return;
            }

            switch (formMode)
            {
                case FormMode.Add:
                    // Build service name - servicebasename + "-" + tenantname.
                    _service.ServiceName = $"{Settings.Default.ServiceBaseName}-{txt_tenantName.Text}";
                    _service.TenantName = txt_tenantName.Text;
                    _service.DisplayName = _service.ServiceName;
                    _service.Port = txt_port.Text;
                    _service.DBName = txt_database.Text;
                    _service.ImagePath = _serviceManager.FormatImagePath(txt_imagepath.Text, _service);
                    DialogResult = DialogResult.OK;
                    break;

                case FormMode.Edit:
                    _service.TenantName = txt_tenantName.Text;
                    _service.DisplayName = _service.ServiceName;
                    _service.Port = txt_port.Text;
                    _service.DBName = txt_database.Text;
                    _service.ImagePath = _serviceManager.FormatImagePath(txt_imagepath.Text, _service);
                    DialogResult = DialogResult.OK;
                    break;

                default:
                    MessageBox.Show("Error due to form mode selector.");
                    break;
            }
        }
        
        private void btn_two_Click(object sender, EventArgs e)
        {
            switch (formMode)
            {
                case FormMode.Add:
                    DialogResult = DialogResult.Cancel;
                    this.Visible = false;
                    break;

                case FormMode.Edit:
                    DialogResult = DialogResult.Cancel;
                    this.Visible = false;
                    break;

                default:
                    MessageBox.Show("Error due to form mode selector.");
                    break;
            }
        }

        /// <summary>
        /// Allows thie selection of the UCServer match.
        /// </summary>
        private void btn_folderChoice_Click(object sender, EventArgs e)
        {
            // Use the last folder used if it exists
            FolderBrowserDialog seldir = new FolderBrowserDialog
            {
                SelectedPath = Settings.Default.LastSelectedFolder
            };
            
            DialogResult result = seldir.ShowDialog();

            if (result == DialogResult.OK)
            {
                // Check server folder and it's version
                bool serverFound = CheckFolderPath(seldir.SelectedPath);

                // Return if invalid - nothing good comes from continuing
                if (!serverFound) return;

                // On submit of the form, just re-construct the service's path.
                string direxe = $"{seldir.SelectedPath}{Path.DirectorySeparatorChar}{Settings.Default.ServiceExe}";

                txt_imagepath.Text = $"{seldir.SelectedPath}";
                txt_version.Text = Helpers.GalnotecFileVersionFromPath(direxe);
                Settings.Default.LastSelectedFolder = seldir.SelectedPath;
            }
        }

        /// <summary>
        /// Yeah, it is what it says. 
        /// </summary>
        private void btn_customize_Click(object sender, EventArgs e)
        {
            btn_folderChoice.Enabled = true;
            txt_imagepath.Enabled = true;
            txt_port.Enabled = true;
            txt_database.Enabled = true;
        }
        
        /// <summary>
        /// Automagically fills out the database name for a user.
        /// </summary>
        private void txt_tenantName_TextChanged(object sender, EventArgs e)
        {
            if (txt_tenantName.Text != _service.TenantName && formMode == FormMode.Add)
            {
                txt_database.Text = $"{txt_tenantName.Text}".Replace(" ", "_");
            }
        }

        /// <summary>
        /// Allows a return of the service that has been edited by the user for later parsing.
        /// </summary>
        /// <returns></returns>
        public Service GetModalData()
        {
            return _service;
        }


        private void MFormClosing(object sender, FormClosingEventArgs e)
        {
            if (e.CloseReason == CloseReason.UserClosing && this.DialogResult == DialogResult.None)
            {
                e.Cancel = true;
                this.DialogResult = DialogResult.Cancel;
                this.Visible = false;
            }
        }

        /// <summary>
        /// Checks to see if UCServer exists in the folder path.
        /// </summary>
        /// <param name="path"></param>
        private bool CheckFolderPath(string path)
        {
            string[] files = Directory.GetFiles(path);
            string expectedExePath = $"{path}{Path.DirectorySeparatorChar}{Settings.Default.ServiceExe}";

            return files.Contains(expectedExePath, StringComparer.InvariantCultureIgnoreCase);
        }

        private void cbServerinstance_SelectedValueChanged(object sender, EventArgs e)
        {
            // Selects directory from SelectedValue
            if (cbServerinstance.SelectedValue != null)
            {
                var item = (UCserver)cbServerinstance.SelectedValue;
                txt_imagepath.Text = item.ucpath.ToString();
                txt_version.Text = item.ucversion;
            }
        }

        #endregion

        #region Designer
        private IContainer components;
        private Button btn_one;
        private ComboBox cbo_language;
        private TextBox txt_database;
        private TextBox txt_port;
        private TextBox txt_imagepath;
        private Label label1;
        private Panel panel1;
        private Label label4;
        private Label label3;
        private Label label2;
        private Label label6;
        private TextBox txt_tenantName;
        private Button btn_two;
        private GroupBox grpbox_ucserver;
        private Label label5;
        private TextBox txt_version;
        private Button btn_folderChoice;
        private Button btn_customize;
        private Label label7;
        private ComboBox cbServerinstance;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.btn_one = new Button();
            this.cbo_language = new ComboBox();
            this.txt_database = new TextBox();
            this.txt_port = new TextBox();
            this.txt_imagepath = new TextBox();
            this.label1 = new Label();
            this.panel1 = new Panel();
            this.label7 = new Label();
            this.cbServerinstance = new ComboBox();
            this.grpbox_ucserver = new GroupBox();
            this.btn_customize = new Button();
            this.btn_folderChoice = new Button();
            this.label5 = new Label();
            this.txt_version = new TextBox();
            this.label2 = new Label();
            this.label3 = new Label();
            this.btn_two = new Button();
            this.label6 = new Label();
            this.txt_tenantName = new TextBox();
            this.label4 = new Label();
            this.panel1.SuspendLayout();
            this.grpbox_ucserver.SuspendLayout();
            this.SuspendLayout();
            // 
            // btn_one
            // 
            this.btn_one.Location = new Point(303, 255);
            this.btn_one.Name = "btn_one";
            this.btn_one.Size = new Size(75, 32);
            this.btn_one.TabIndex = 1;
            this.btn_one.UseVisualStyleBackColor = true;
            this.btn_one.Click += new EventHandler(this.btn_one_Click);
            // 
            // cbo_language
            // 
            this.cbo_language.FormattingEnabled = true;
            this.cbo_language.Location = new Point(133, 36);
            this.cbo_language.Name = "cbo_language";
            this.cbo_language.Size = new Size(150, 21);
            this.cbo_language.TabIndex = 2;
            // 
            // txt_database
            // 
            this.txt_database.Location = new Point(117, 78);
            this.txt_database.Name = "txt_database";
            this.txt_database.Size = new Size(150, 20);
            this.txt_database.TabIndex = 3;
            // 
            // txt_port
            // 
            this.txt_port.Location = new Point(117, 104);
            this.txt_port.Name = "txt_port";
            this.txt_port.Size = new Size(150, 20);
            this.txt_port.TabIndex = 4;
            // 
            // txt_imagepath
            // 
            this.txt_imagepath.Location = new Point(117, 26);
            this.txt_imagepath.Name = "txt_imagepath";
            this.txt_imagepath.Size = new Size(287, 20);
            this.txt_imagepath.TabIndex = 5;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new Point(13, 29);
            this.label1.Name = "label1";
            this.label1.Size = new Size(51, 13);
            this.label1.TabIndex = 6;
            this.label1.Text = "Location:";
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.label7);
            this.panel1.Controls.Add(this.cbServerinstance);
            this.panel1.Controls.Add(this.grpbox_ucserver);
            this.panel1.Controls.Add(this.btn_two);
            this.panel1.Controls.Add(this.label6);
            this.panel1.Controls.Add(this.txt_tenantName);
            this.panel1.Controls.Add(this.label4);
            this.panel1.Controls.Add(this.btn_one);
            this.panel1.Controls.Add(this.cbo_language);
            this.panel1.Location = new Point(2, 2);
            this.panel1.Name = "panel1";
            this.panel1.Size = new Size(476, 290);
            this.panel1.TabIndex = 7;
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Location = new Point(13, 66);
            this.label7.Name = "label7";
            this.label7.Size = new Size(79, 13);
            this.label7.TabIndex = 24;
            this.label7.Text = "Server Version:";
            // 
            // cbServerinstance
            // 
            this.cbServerinstance.FormattingEnabled = true;
            this.cbServerinstance.Location = new Point(133, 63);
            this.cbServerinstance.Name = "cbServerinstance";
            this.cbServerinstance.Size = new Size(287, 21);
            this.cbServerinstance.TabIndex = 23;
            this.cbServerinstance.SelectedValueChanged += new EventHandler(this.cbServerinstance_SelectedValueChanged);
            // 
            // grpbox_ucserver
            // 
            this.grpbox_ucserver.Controls.Add(this.btn_customize);
            this.grpbox_ucserver.Controls.Add(this.btn_folderChoice);
            this.grpbox_ucserver.Controls.Add(this.label5);
            this.grpbox_ucserver.Controls.Add(this.txt_version);
            this.grpbox_ucserver.Controls.Add(this.txt_imagepath);
            this.grpbox_ucserver.Controls.Add(this.txt_port);
            this.grpbox_ucserver.Controls.Add(this.txt_database);
            this.grpbox_ucserver.Controls.Add(this.label1);
            this.grpbox_ucserver.Controls.Add(this.label2);
            this.grpbox_ucserver.Controls.Add(this.label3);
            this.grpbox_ucserver.Location = new Point(16, 98);
            this.grpbox_ucserver.Name = "grpbox_ucserver";
            this.grpbox_ucserver.Size = new Size(450, 130);
            this.grpbox_ucserver.TabIndex = 22;
            this.grpbox_ucserver.TabStop = false;
            this.grpbox_ucserver.Text = "UC Server";
            // 
            // btn_customize
            // 
            this.btn_customize.Location = new Point(368, 89);
            this.btn_customize.Name = "btn_customize";
            this.btn_customize.Size = new Size(75, 32);
            this.btn_customize.TabIndex = 12;
            this.btn_customize.Text = "Customize";
            this.btn_customize.UseVisualStyleBackColor = true;
            this.btn_customize.Click += new EventHandler(this.btn_customize_Click);
            // 
            // btn_folderChoice
            // 
            this.btn_folderChoice.Location = new Point(410, 26);
            this.btn_folderChoice.Name = "btn_folderChoice";
            this.btn_folderChoice.Size = new Size(33, 20);
            this.btn_folderChoice.TabIndex = 11;
            this.btn_folderChoice.UseVisualStyleBackColor = true;
            this.btn_folderChoice.Click += new EventHandler(this.btn_folderChoice_Click);
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new Point(12, 55);
            this.label5.Name = "label5";
            this.label5.Size = new Size(45, 13);
            this.label5.TabIndex = 10;
            this.label5.Text = "Version:";
            // 
            // txt_version
            // 
            this.txt_version.Location = new Point(117, 52);
            this.txt_version.Name = "txt_version";
            this.txt_version.Size = new Size(150, 20);
            this.txt_version.TabIndex = 9;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new Point(13, 81);
            this.label2.Name = "label2";
            this.label2.Size = new Size(85, 13);
            this.label2.TabIndex = 7;
            this.label2.Text = "Database name:";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new Point(13, 107);
            this.label3.Name = "label3";
            this.label3.Size = new Size(29, 13);
            this.label3.TabIndex = 8;
            this.label3.Text = "Port:";
            // 
            // btn_two
            // 
            this.btn_two.Location = new Point(384, 255);
            this.btn_two.Name = "btn_two";
            this.btn_two.Size = new Size(75, 32);
            this.btn_two.TabIndex = 18;
            this.btn_two.UseVisualStyleBackColor = true;
            this.btn_two.Click += new EventHandler(this.btn_two_Click);
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new Point(13, 13);
            this.label6.Name = "label6";
            this.label6.Size = new Size(73, 13);
            this.label6.TabIndex = 13;
            this.label6.Text = "Tenant name:";
            // 
            // txt_tenantName
            // 
            this.txt_tenantName.Location = new Point(133, 10);
            this.txt_tenantName.Name = "txt_tenantName";
            this.txt_tenantName.Size = new Size(287, 20);
            this.txt_tenantName.TabIndex = 12;
            this.txt_tenantName.TextChanged += new EventHandler(this.txt_tenantName_TextChanged);
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new Point(13, 39);
            this.label4.Name = "label4";
            this.label4.Size = new Size(58, 13);
            this.label4.TabIndex = 9;
            this.label4.Text = "Language:";
            // 
            // FrmService
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(490, 304);
            this.Controls.Add(this.panel1);
            this.Name = "FrmService";
            this.FormClosing += new FormClosingEventHandler(this.MFormClosing);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.grpbox_ucserver.ResumeLayout(false);
            this.grpbox_ucserver.PerformLayout();
            this.ResumeLayout(false);
        }
        #endregion
    }
}
