/*
 * Hosts the Windows service named "UCUsers": starting it calls Engine.Start(null), and stopping it
 * calls Engine.Stop.
 */
using System.ServiceProcess;
using System.ComponentModel;

namespace UCUsers
{
    class Service : ServiceBase
    {
        public Service()
        {
            InitializeComponent();
        }
        protected override void OnStart(string[] args)
        {
            Engine.Start(null);
        }

        protected override void OnStop()
        {
            Engine.Stop();
        }

        #region Component Designer generated code

        private IContainer components = null;

        /// <summary>
        /// Designer components are disposed only on explicit disposal.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.ServiceName = "UCUsers";
        }

        #endregion
    }
}
