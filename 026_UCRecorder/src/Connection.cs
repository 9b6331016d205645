using System;
using System.Linq;
using System.Threading;
using UCClient;
using System.Diagnostics;

namespace UCRecorder
{
  /// <summary>
  /// A far-end connection whose changes are sent as update events.
  /// </summary>
  public class Connection
  {
    private string cli;
    private string ddi;
    private ConnectionDirection dirn;
    private ConnectionState state;
    private string muted;
    private string filename;
    private Guid devid;
    private int secsToConnect;
    /// <summary>
    /// Create a new Connection instance
    /// </summary>
    public Connection()
    {
      cli = ddi = muted = filename = string.Empty;
      dirn = ConnectionDirection.Empty;
      state = ConnectionState.Empty;
      devid = Guid.Empty;
      Changes = new dbPacket( "Values" );
      secsToConnect = 0;
    }
    /// <summary>
    /// Create a new Connection instance with an Id.
    /// </summary>
    /// <param name="id">Connection Id</param>
    public Connection( Guid id )
    {
      Id = id;
      cli = ddi = muted = filename = string.Empty;
      dirn = ConnectionDirection.Empty;
      state = ConnectionState.Empty;
      Changes = new dbPacket( "Values" );
      secsToConnect = 0;
    }
    /// <summary>
    /// Get/Set how many seconds it took from Start to Connected.
    /// </summary>
    public int SecsToConnect
    {
      get
      {
        return secsToConnect;
      }
      set
      {
        try
        {
          if( secsToConnect != value )
          {
            secsToConnect = value;
            Changes.set_Value( "DurationRinging" , null , secsToConnect );
          }
        }
        catch( Exception ex )
        {
          Trace.WriteLine( "Exception setting Connection.SecsToConnect: " + ex.Message , "exception" );
        }    
      }
    }
    /// <summary>
    /// Calculate seconds to connect and set the property.
    /// </summary>
    /// <param name="started">DateTime connection started</param>
    /// <param name="connected">DateTime connection connected</param>
    /// <returns>total number of seconds to connect</returns>
    public Int32 SetSecsToConnect( DateTime started , DateTime connected )
    {
      // calculate the secs to connect
      this.SecsToConnect = Convert.ToInt32(connected.Subtract( started ).TotalSeconds);
      return SecsToConnect;
    }
    /// <summary>
    /// Get/Set the calling telephone number.
    /// </summary>
    public string CallerTel
    {
      get
      {
        return cli;
      }
      set
      {
        try
        {
          if( !value.Equals( cli , StringComparison.OrdinalIgnoreCase ) )
          {
            cli = value;
            Changes.set_Value( "Caller\\Tel" , null , cli );
          }
        }
        catch( Exception ex )
        {
          Trace.WriteLine( "Exception setting Connection.CallerTel: " + ex.Message , "exception" );
        }
      }
    }
    /// <summary>
    /// Get/Set the called telephone number.
    /// </summary>
    public string CalledTel
    {
      get
      {
        return ddi;
      }
      set
      {
        try
        {
          if( !value.Equals( ddi , StringComparison.OrdinalIgnoreCase ) )
          {
            ddi = value;
            Changes.set_Value( "Called\\Tel" , null , ddi );
          }
        }
        catch( Exception ex )
        {
          Trace.WriteLine( "Exception setting Connection.CalledTel: " + ex.Message , "exception" );
        }
      }
    }
    /// <summary>
    /// Get/Set the connection direction.
    /// </summary>
    public ConnectionDirection Direction
    {
      get
      {
        return dirn;
      }
      set
      {
        try
        {
          if( dirn != value )
          {
            dirn = value;
            Changes.set_Value( "Direction" , null , dirn.ToString()[0] );
          }
        }
        catch( Exception ex )
        {
          Trace.WriteLine( "Exception setting Connection.Direction: " + ex.Message , "exception" );
        }
      }
    }
    /// <summary>
    /// Get/Set the connection muted state.
    /// </summary>
    public string Muted
    {
      get
      {
        return muted;
      }
      set
      {
        // easier to write this way
        Changes.set_Value( "Muted" , null , value );
        muted = value;
      }
    }
    /// <summary>
    /// Get/Set the file recording name
    /// </summary>
    public string Filename
    {
      get
      {
        return filename;
      }
      set
      {
        try
        {
          if( filename != value )
          {
            filename = value;
            Changes.set_Value( "Filename" , null , value );
          }
        }
        catch( Exception ex )
        {
          Trace.WriteLine( "Exception setting Connection.Filename: " + ex.Message , "exception" );
        }
      }
    }
    /// <summary>
    /// Get/Set the timer being used to delay Sending updates.
    /// </summary>
    public Timer SendTimer { get; set; }
    /// <summary>
    /// Get/Set the collection of changes to the object.
    /// </summary>
    public dbPacket Changes { get; set; }
    /// <summary>
    /// Get/Set the UC Connection Id
    /// </summary>
    public Guid Id { get; set; }
    /// <summary>
    /// Get/Set the device this connection is on.
    /// </summary>
    public Guid DeviceId 
    {
      get
      {
        return devid;
      }
      set
      {
        try
        {
          if( !value.Equals( devid ) )
          {
            devid = value;
            Changes.set_Value( "DeviceId" , null , devid.ToString() );
          }
        }
        catch(Exception ex)
        {
          Trace.WriteLine( "Exception setting Connection.DeviceId: " + ex.Message , "exception" );
        }
      }
    }
    /// <summary>
    /// Get/Set the state of the connection.
    /// </summary>
    public ConnectionState State
    {
      get
      {
        return state;
      }
      set
      {
        try
        {
          if( state != value )
          {
            state = value;
            Changes.set_Value( "State" , null , state.ToString() );
          }
        }
        catch( Exception ex )
        {
          Trace.WriteLine( "Exception setting Connection.ConnectionState: " + ex.Message , "exception" );
        }
      }
    }
    /// <summary>
    /// Sends an update packet with the connections changes
    /// </summary>
    /// <param name="sess">UC Session</param>
    public void Send( Object sess )
    {
      try
      {
        if( this.SendTimer != null )
        {
          this.SendTimer.Change( -1 , -1 );
          this.SendTimer.Dispose();
          this.SendTimer = null;
        }
        // create the packet
        dbPacket pkt = new dbPacket();
        pkt.set_Value( "Entity" , null , "Connection" );
        pkt.set_Attribute( "Type" , string.Empty , "Event" );
        pkt.set_Value( "Id" , null , this.Id );
        pkt.set_Value( "Event" , null , "Update" );
        // append changes
        pkt.Append( this.Changes );
        // log it
        Trace.WriteLine( "Sending event: " + pkt.OuterXml , "ucevent" );
        // send it
        ( sess as Session ).Send( pkt );
        // clear changes
        this.Changes = new dbPacket( "Values" );
        if( State == ConnectionState.Idle )
        {
          pkt = new dbPacket();
          pkt.set_Value( "Entity" , null , "Connection" );
          pkt.set_Attribute( "Type" , string.Empty , "Event" );
          pkt.set_Value( "Id" , null , this.Id );
          pkt.set_Value( "Event" , null , "Remove" );
          // log it
          Trace.WriteLine( "Sending event: " + pkt.OuterXml , "ucevent" );
          // send it
          ( sess as Session ).Send( pkt );
        }
      }
      catch( Exception ex )
      {
        Trace.WriteLine( "Exception sending event: " + ex.Message , "exception" );
      }
    }
    /// <summary>
    /// Converts a Connection to a string.
    /// </summary>
    /// <param name="format">Not used</param>
    /// <returns>A description of the connection</returns>
    public string ToString( int format )
    {
      try
      {
        return string.Format( "{0}@{1} ({2}->{3}) is {4} {5}. {6}" ,
          this.Id.ToString() ,
          this.DeviceId.ToString() ,
          this.CallerTel ,
          this.CalledTel ,
          this.State.ToString() ,
          this.Direction.ToString() ,
          this.Muted
          );
      }
      catch( Exception ex )
      {
        Trace.WriteLine( "Exception converting Connection ToString: " + ex.Message , "exception" );
        return string.Empty;
      }
    }
  }
}
