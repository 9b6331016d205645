/*
 * Windows service named UCPartnerGateway. Start and stop are forwarded to the static Engine.
 */
using System.ServiceProcess;

namespace PartnerGateway
{
    class Service1 : ServiceBase
    {
        private System.ComponentModel.IContainer components = null;

        public Service1()
        {
            InitializeComponent();
        }

        protected override void OnStart(string[] args)
        {
            // Engine.Start receives null, so the service start arguments are not passed on.
            Engine.Start(null);
        }

        protected override void OnStop()
        {
            Engine.Stop();
        }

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
            this.ServiceName = "UCPartnerGateway";
        }
    }
}
