using System;

namespace UCRecorder
{
  /// <summary>
  /// Event argument for the ConnectionUpdate delegate
  /// </summary>
  public class ConnectionUpdateEventArgs : EventArgs
  {
    /// <summary>
    /// Create a new instance of the ConnectionUpdateEventArgs
    /// </summary>
    /// <param name="con">Connection instance</param>
    /// <param name="callid">Call Id</param>
    public ConnectionUpdateEventArgs( Connection con , string callid )
    {
      this.Connection = con;
      this.CallId = callid;
    }
    /// <summary>
    /// Create a new instance of the ConnectionUpdateEventArgs
    /// </summary>
    public ConnectionUpdateEventArgs()
    {
      this.Connection = new Connection();
      this.CallId = string.Empty;
    }
    /// <summary>
    /// Get/Set a Connection instance
    /// </summary>
    public Connection Connection { get; set; }
    /// <summary>
    /// Get/Set the Call Id of the connection.
    /// </summary>
    public string CallId { get; set; }
  }
}
