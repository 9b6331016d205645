namespace TenantManager
{
    partial class FrmMain
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            this.txt_filter = new System.Windows.Forms.TextBox();
            this.btn_add = new System.Windows.Forms.Button();
            this.dgv_services = new System.Windows.Forms.DataGridView();
            this.btn_close = new System.Windows.Forms.Button();
            this.btnBackup = new System.Windows.Forms.Button();
            this.Farms = new System.Windows.Forms.ComboBox();
            this.TenantServer = new System.Windows.Forms.Label();
            this.btnConnect = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.svrConnected = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.dgv_services)).BeginInit();
            this.SuspendLayout();
            // 
            // txt_filter
            // 
            this.txt_filter.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txt_filter.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txt_filter.Location = new System.Drawing.Point(114, 62);
            this.txt_filter.Name = "txt_filter";
            this.txt_filter.Size = new System.Drawing.Size(270, 20);
            this.txt_filter.TabIndex = 3;
            this.txt_filter.TextChanged += new System.EventHandler(this.txt_filter_TextChanged);
            this.txt_filter.Enter += new System.EventHandler(this.txt_filter_Enter);
            this.txt_filter.Validated += new System.EventHandler(this.txt_filter_Validated);
            // 
            // btn_add
            // 
            this.btn_add.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btn_add.Location = new System.Drawing.Point(623, 451);
            this.btn_add.Name = "btn_add";
            this.btn_add.Size = new System.Drawing.Size(108, 32);
            this.btn_add.TabIndex = 6;
            this.btn_add.Text = "New Tenant";
            this.btn_add.UseVisualStyleBackColor = true;
            this.btn_add.Click += new System.EventHandler(this.newService_Click);
            // 
            // dgv_services
            // 
            this.dgv_services.AllowUserToDeleteRows = false;
            dataGridViewCellStyle1.BackColor = System.Drawing.Color.White;
            dataGridViewCellStyle1.ForeColor = System.Drawing.Color.DarkViolet;
            this.dgv_services.AlternatingRowsDefaultCellStyle = dataGridViewCellStyle1;
            this.dgv_services.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgv_services.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgv_services.Location = new System.Drawing.Point(12, 88);
            this.dgv_services.Name = "dgv_services";
            this.dgv_services.ReadOnly = true;
            this.dgv_services.RowHeadersVisible = false;
            this.dgv_services.RowTemplate.DividerHeight = 1;
            this.dgv_services.RowTemplate.Height = 26;
            this.dgv_services.Size = new System.Drawing.Size(833, 357);
            this.dgv_services.TabIndex = 7;
            this.dgv_services.DoubleClick += new System.EventHandler(this.configure_Click);
            this.dgv_services.MouseClick += new System.Windows.Forms.MouseEventHandler(this.dgv_services_MouseClick);
            // 
            // btn_close
            // 
            this.btn_close.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btn_close.Location = new System.Drawing.Point(737, 451);
            this.btn_close.Name = "btn_close";
            this.btn_close.Size = new System.Drawing.Size(108, 32);
            this.btn_close.TabIndex = 8;
            this.btn_close.Text = "Close";
            this.btn_close.UseVisualStyleBackColor = true;
            this.btn_close.Click += new System.EventHandler(this.close_Click);
            // 
            // btnBackup
            // 
            this.btnBackup.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnBackup.Location = new System.Drawing.Point(15, 449);
            this.btnBackup.Name = "btnBackup";
            this.btnBackup.Size = new System.Drawing.Size(108, 32);
            this.btnBackup.TabIndex = 9;
            this.btnBackup.Text = "Backup";
            this.btnBackup.UseVisualStyleBackColor = true;
            this.btnBackup.Click += new System.EventHandler(this.Backup);
            // 
            // Farms
            // 
            this.Farms.FormattingEnabled = true;
            this.Farms.Items.AddRange(new object[] {
            "Localhost"});
            this.Farms.Location = new System.Drawing.Point(114, 16);
            this.Farms.Name = "Farms";
            this.Farms.Size = new System.Drawing.Size(188, 21);
            this.Farms.TabIndex = 11;
            this.Farms.SelectedValueChanged += new System.EventHandler(this.Farms_SelectedValueChanged);
            this.Farms.TextChanged += new System.EventHandler(this.Farms_TextChanged);
            // 
            // TenantServer
            // 
            this.TenantServer.AutoSize = true;
            this.TenantServer.Location = new System.Drawing.Point(12, 19);
            this.TenantServer.Name = "TenantServer";
            this.TenantServer.Size = new System.Drawing.Size(72, 13);
            this.TenantServer.TabIndex = 10;
            this.TenantServer.Text = "Tenant Farms";
            // 
            // btnConnect
            // 
            this.btnConnect.Location = new System.Drawing.Point(308, 16);
            this.btnConnect.Name = "btnConnect";
            this.btnConnect.Size = new System.Drawing.Size(67, 21);
            this.btnConnect.TabIndex = 12;
            this.btnConnect.Text = "browse";
            this.btnConnect.UseVisualStyleBackColor = true;
            this.btnConnect.Click += new System.EventHandler(this.connect_Click);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(12, 43);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(93, 13);
            this.label1.TabIndex = 13;
            this.label1.Text = "Server Connected";
            // 
            // svrConnected
            // 
            this.svrConnected.AutoSize = true;
            this.svrConnected.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.svrConnected.ForeColor = System.Drawing.SystemColors.ButtonShadow;
            this.svrConnected.Location = new System.Drawing.Point(114, 43);
            this.svrConnected.Name = "svrConnected";
            this.svrConnected.Size = new System.Drawing.Size(270, 13);
            this.svrConnected.TabIndex = 14;
            this.svrConnected.Text = "<Select a Tenant farm or typ in an ip address>";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(12, 65);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(95, 13);
            this.label2.TabIndex = 15;
            this.label2.Text = "Filter Tenant name";
            // 
            // FrmMain
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(857, 493);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.svrConnected);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.btnConnect);
            this.Controls.Add(this.Farms);
            this.Controls.Add(this.TenantServer);
            this.Controls.Add(this.btnBackup);
            this.Controls.Add(this.btn_close);
            this.Controls.Add(this.dgv_services);
            this.Controls.Add(this.btn_add);
            this.Controls.Add(this.txt_filter);
            this.KeyPreview = true;
            this.MinimumSize = new System.Drawing.Size(800, 300);
            this.Name = "FrmMain";
            this.Text = "UC Tenant Manager";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FrmMain_FormClosing);
            this.Load += new System.EventHandler(this.FrmMain_Load);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.FrmMain_KeyDown);
            ((System.ComponentModel.ISupportInitialize)(this.dgv_services)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.TextBox txt_filter;
        private System.Windows.Forms.Button btn_add;
        private System.Windows.Forms.DataGridView dgv_services;
        private System.Windows.Forms.Button btn_close;
        private System.Windows.Forms.Button btnBackup;
        private System.Windows.Forms.ComboBox Farms;
        private System.Windows.Forms.Label TenantServer;
        private System.Windows.Forms.Button btnConnect;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label svrConnected;
        private System.Windows.Forms.Label label2;
    }
}
