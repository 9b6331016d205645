/*
 * Runs Engine as a Windows service named UCRecorder: the service controller's start and stop map
 * directly to Engine.Start and Engine.Stop.
 */
using System.ServiceProcess;

namespace UCRecorder {
    public class SvcRecorder : ServiceBase {
        private System.ComponentModel.IContainer components;

        public SvcRecorder() {
            InitializeComponent();
        }

        protected override void OnStart(string[] args) {
            Engine.Start();
        }

        protected override void OnStop() {
            Engine.Stop();
        }

        /// <summary>
        /// Disposes the component container when one exists.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (disposing && (this.components != null))
                this.components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent() {
            this.ServiceName = "UCRecorder";
        }
    }
}
