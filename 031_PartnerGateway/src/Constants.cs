using UCClient;

namespace PartnerGateway
{
    internal static class Constants
    {
        /// <summary>
        /// What the UC Server monitors send: the fields the engine and the CDC users read.
        /// </summary>
        internal static class UC
        {
            internal static readonly dbFields DeviceFields = new dbFields("ShortName,State,TENANT\\ShortName,EQUIPMENT\\PBXType,CdcSoftphoneVersion,CdcPassword,CdcWebServiceUrl,CdcLastCallId");
            internal static readonly dbFields CallFields = new dbFields("CalledContact\\Tel,CallerContact\\Tel,External,Start");
            internal static readonly dbFields ConnectionFields = new dbFields("DeviceId,CallId,State,Direction,External");
            internal static readonly dbOptions MonitorOptions = new dbOptions("InitialValues,SendValues");
        }
    }
}
