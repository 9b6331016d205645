namespace UCRecorder
{
    using System.ComponentModel;
    using System.Windows.Forms;

    partial class FormDebug
    {
        /// <summary>
        ///  Required designer variable.
        /// </summary>
        private IContainer components;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null) this.components.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormDebug));
            this.SplitContainer1 = new System.Windows.Forms.SplitContainer();
            this.ListBoxInfo = new System.Windows.Forms.ListBox();
            this.TextBoxDetail = new System.Windows.Forms.TextBox();
            this.SplitContainer1.Panel1.SuspendLayout();
            this.SplitContainer1.Panel2.SuspendLayout();
            this.SplitContainer1.SuspendLayout();
            this.SuspendLayout();
            // 
            // SplitContainer1
            // 
            this.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SplitContainer1.Location = new System.Drawing.Point(0, 0);
            this.SplitContainer1.Name = "SplitContainer1";
            this.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // SplitContainer1.Panel1
            // 
            this.SplitContainer1.Panel1.Controls.Add(this.ListBoxInfo);
            // 
            // SplitContainer1.Panel2
            // 
            this.SplitContainer1.Panel2.Controls.Add(this.TextBoxDetail);
            this.SplitContainer1.Size = new System.Drawing.Size(292, 273);
            this.SplitContainer1.SplitterDistance = 218;
            this.SplitContainer1.TabIndex = 0;
            // 
            // ListBoxInfo
            // 
            this.ListBoxInfo.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ListBoxInfo.FormattingEnabled = true;
            this.ListBoxInfo.IntegralHeight = false;
            this.ListBoxInfo.Location = new System.Drawing.Point(0, 0);
            this.ListBoxInfo.Name = "ListBoxInfo";
            this.ListBoxInfo.Size = new System.Drawing.Size(292, 218);
            this.ListBoxInfo.TabIndex = 1;
            this.ListBoxInfo.SelectedIndexChanged += new System.EventHandler(this.ListBoxInfo_SelectedIndexChanged);
            this.ListBoxInfo.DoubleClick += new System.EventHandler(this.ListBoxInfo_DoubleClick);
            // 
            // TextBoxDetail
            // 
            this.TextBoxDetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TextBoxDetail.Location = new System.Drawing.Point(0, 0);
            this.TextBoxDetail.Multiline = true;
            this.TextBoxDetail.Name = "TextBoxDetail";
            this.TextBoxDetail.Size = new System.Drawing.Size(292, 51);
            this.TextBoxDetail.TabIndex = 0;
            // 
            // FormDebug
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(292, 273);
            this.Controls.Add(this.SplitContainer1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "FormDebug";
            this.Text = "Recorder Debug";
            this.SplitContainer1.Panel1.ResumeLayout(false);
            this.SplitContainer1.Panel2.ResumeLayout(false);
            this.SplitContainer1.Panel2.PerformLayout();
            this.SplitContainer1.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.SplitContainer SplitContainer1;
        private System.Windows.Forms.ListBox ListBoxInfo;
        private System.Windows.Forms.TextBox TextBoxDetail;
    }
}
