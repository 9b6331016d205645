namespace UCRecorder
{
    using System;
    using System.Collections.Generic;

    using UCClient;

    public delegate void ConnectionUpdateEventHandler(object sender, ConnectionUpdateEventArgs e);

    public delegate void DevicesOnlineEventHandler(object sender, DevicesOnlineEventArgs e);

    public delegate void DevicesOfflineEventHandler(object sender, DevicesOfflineEventArgs e);

    public delegate void UpdateUCServerEventHandler(object sender, UpdateUCServerEventArgs e);

    /// <summary>
    /// A recorder the engine drives: it reports its channels and recorded calls, and mutes them and attaches
    /// CTI data on the server's commands.
    /// </summary>
    public interface IDriver
    {
        event ConnectionUpdateEventHandler ConnectionUpdate;

        event DevicesOfflineEventHandler DevicesOffline;

        event DevicesOnlineEventHandler DevicesOnline;

        event UpdateUCServerEventHandler UpdateUCServer;

        /// <summary>The UC connection id of each recorder call id.</summary>
        Dictionary<string, Guid> ConnectionIds { get; }

        /// <summary>The UC device id of each channel.</summary>
        Dictionary<Channel, Guid> DeviceIds { get; }

        RecorderSettings ProgramSettings { get; set; }

        dbPacket DriverSettings { get; set; }

        void Start();

        void Stop();

        void SetData(Channel channel, string data);

        void DeviceEnterConnection(Channel channel, string ext);

        void DeviceLeaveConnection(Channel channel, string ext);

        void PauseRecording(Channel ch, bool silence);

        void ContinueRecording(Channel ch);

        SaveCTIDataResult SaveCTIData(dbPacket p);
    }

    /// <summary>
    /// A change the driver asks the engine to make on the UC Server (dbSet of Entity where Filter with Values).
    /// </summary>
    public class UpdateUCServerEventArgs : EventArgs
    {
        public string Entity { get; set; }

        public dbFilter Filter { get; set; }

        public dbValues Values { get; set; }
    }

    public enum ConnectionState
    {
        Empty,
        Unknown,
        Idle,
        Ringing,
        Ringback,
        Connected
    }

    public enum ConnectionDirection
    {
        Empty,
        Unknown,
        Inbound,
        Outbound
    }

    public enum HyperEventType
    {
        Started,
        Alerted,
        Connected,
        Disconnected
    }

    public enum SaveCTIDataResult
    {
        Failed,
        Successful
    }
}
