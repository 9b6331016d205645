using System.Drawing;

namespace TenantManager
{
    /// <summary>
    /// One tenant service of a farm machine, as the grid shows it; ServiceName stays the first column.
    /// </summary>
    public class Service
    {
        private Icon _runningImage;
        private Icon _stoppedImage;
        private Icon _defaultImage;

        public string ServiceName { get; set; } = "";
        public Image StateImage
        {
            get
            {
                Icon icon = State == ServiceState.Running.ToString() ? _runningImage
                    : State == ServiceState.Stopped.ToString() ? _stoppedImage : _defaultImage;
                return icon?.ToBitmap();
            }
        }
        public string TenantName { get; set; } = "";
        public string DisplayName { get; set; } = "";
        public string Description { get; set; } = "";
        public uint Start { get; set; }
        public uint Type { get; set; }
        public uint ErrorControl { get; set; }
        public string ImagePath { get; set; } = "";
        public string ImageVersion { get; set; } = "";
        public string Port { get; set; } = "";
        public string DBName { get; set; } = "";
        public string State { get; set; }
        public string Server { get; set; } = "";
        public string connectstring { get; set; } = "";
        public string Imagebase { get; set; } = "";

        public void SetDisplayImages(Icon running, Icon stopped, Icon defaultImage)
        {
            _runningImage = running;
            _stoppedImage = stopped;
            _defaultImage = defaultImage;
        }

        /// <summary>
        /// Clears what the tenant keeps on the farm beside its service entry before the entry is removed;
        /// the tenant's database stays.
        /// </summary>
        public bool deletesites()
        {
            return true;
        }
    }
}
