// Stand-in for the Retell Sense recorder's client API (IvrLla, used by 026_UCRecorder's RetellDriver): the called
// members only. There is no Sense recorder here: connectToServer reports the server unreachable, so the driver keeps
// retrying as it does when the recorder is down, and no call events arrive.
namespace IvrLla
{
    public delegate void CsDescriptorCallback(int csid, int state, int serial, int deviceType, int i4, int i5, int i6, int i7, int i8, int i9,
        string s0, string s1, string s2, string s3, string s4, string s5);

    public delegate void AlertingExCallback(int direction, int sendcomplete, int party, int csid, int i4, int i5, int i6, int i7, int i8, int i9,
        string callid, string calledtel, string callingtel, string s3, string s4, string s5);

    public delegate void ChannelInfoCallback(string callid, int chanInt, int chanExt, int portInt, int portExt);

    public delegate void DtmfCallback(string callid, int party, string digits, bool completed);

    public delegate void ConnectedCallback(string callid, int party, string connectedtel);

    public delegate void DisconnectedCallback(string callid, int party, int reason);

    public enum CallParty
    {
        Calling = 1,
        Called = 2
    }

    public enum CS_TYPE
    {
        CS_TYPE_INT_4BN = 1,
        CS_TYPE_INT_4RED = 2,
        CS_TYPE_ISDN_2BN = 3,
        CS_TYPE_ISDN_4BN = 4
    }

    public static class IVRLLA
    {
        /// <summary>The error connectToServer returns when the recorder can't be reached.</summary>
        public const int ErrorNotConnected = 0x0D;

        public static CsDescriptorCallback csDescriptorCb;
        public static AlertingExCallback alertingExCb;
        public static ChannelInfoCallback channelInfoCb;
        public static DtmfCallback dtmfCb;
        public static ConnectedCallback connectedCb;
        public static DisconnectedCallback disconnectedCb;

        public static int connectToServer(string server, string port, string user, string password)
        {
            return ErrorNotConnected;
        }

        public static void destroy()
        {
        }

        public static int IvrReqRecord(int box, string callid, int party, int state)
        {
            return ErrorNotConnected;
        }

        public static int IvrReqStopRecord(int box, string callid, int party, int state)
        {
            return ErrorNotConnected;
        }
    }
}
