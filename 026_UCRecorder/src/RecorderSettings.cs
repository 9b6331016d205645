/*
 * Holds the recorder's per-equipment options. The constructor sets defaults: empty ids, a 2500
 * combining timeout, a leading zero added to incoming caller numbers, no driver type, and saving
 * of CTI data turned on.
 */
namespace UCRecorder
{
    using System;

    public class RecorderSettings
    {
        public RecorderSettings()
        {
            this.EquipmentId = Guid.Empty;
            this.EquipmentPBXId = Guid.Empty;
            this.EventCombiningTimeout = 2500;
            this.IncomingCallerTelPrependZero = true;
            this.DriverType = string.Empty;
            this.DisableSaveCTIData = false;
        }

        public Guid EquipmentId { get; set; }

        public Guid EquipmentPBXId { get; set; }

        public int EventCombiningTimeout { get; set; }

        public bool IncomingCallerTelPrependZero { get; set; }

        public string DriverType { get; set; }

        public bool DisableSaveCTIData { get; set; }
    }
}
