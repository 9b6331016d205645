/*
 * Event arguments for a device group going offline or coming online; the online form also carries
 * a channel count and the ids of connections already present.
 */
using System;

namespace UCRecorder
{
  public class DevicesOfflineEventArgs : EventArgs
  {
    public DevicesOfflineEventArgs( string groupid )
    {
      Group = groupid;
    }
    public string Group { get; set; }
  }
  public class DevicesOnlineEventArgs : EventArgs
  {
    public DevicesOnlineEventArgs( string groupid , Int32 channels )
    {
      Group = groupid;
      ChannelCount = channels;
      // The two-argument form sets an empty array rather than null when no existing connections
      // are given.
      ExistingConnections = new Guid[] { };
    }
    public DevicesOnlineEventArgs( string groupid , Int32 channels , Guid[] existingConnections )
    {
      Group = groupid;
      ChannelCount = channels;
      ExistingConnections = existingConnections;
    }
    public string Group { get; set; }
    public Int32 ChannelCount { get; set; }
    public Guid[] ExistingConnections { get; set; }
  }
}
