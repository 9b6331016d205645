using System;
using Newtonsoft.Json;

namespace PartnerGateway
{
    /// <summary>
    /// A command read from the CTI Data Connector web service (ReadCommands).
    /// </summary>
    public class CdcCommand
    {
        public int CommandId { get; set; }
        public CdcEnums.Command Perform { get; set; }
        public string CallId { get; set; }
        public string Number { get; set; }
        public string ObjectId { get; set; }
        public string ObjectName { get; set; }
        public string ObjectType { get; set; }
        /// <summary>
        /// When the web service created the command, in its own clock.
        /// </summary>
        public string Created { get; set; }
        /// <summary>
        /// Created in this machine's clock.
        /// </summary>
        [JsonIgnore]
        public DateTimeOffset LocalCreated { get; set; }
        [JsonIgnore]
        public bool Processed { get; set; }
    }
}
