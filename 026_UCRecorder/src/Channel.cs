namespace UCRecorder
{
  /// <summary>
  /// Represents a channel in a device which can handle a far-end connection.
  /// </summary>
	public class Channel
	{
    /// <summary>
    /// Create a new instance
    /// </summary>
    /// <param name="group">Channel Group</param>
    /// <param name="index">Channel Index</param>
		public Channel(string group, int index)
		{
      Group = group;
      Index = index;
		}
    public string Group { get; set; }
    public int Index { get;  set; }
    /// <summary>
    /// Convert to a string in the format &lt;GROUP&gt;.&lt;INDEX&gt;
    /// </summary>
    /// <returns>A string representing the channel</returns>
    public override string ToString()
    {
      if( !string.IsNullOrEmpty( Group ) )
      {
        return string.Format( "{0}.{1}", Group, Index );
      }
      return "-.-";
    }
    /// <summary>
    /// Override the Equals function to use the overloaded version.
    /// </summary>
    /// <param name="obj">A Channel object</param>
    /// <returns>True or false</returns>
    public override bool Equals(object obj)
    {
      return Equals( obj as Channel );
    }
    /// <summary>
    /// Overload the Equals function t to use Group and Index to determine equality.
    /// </summary>
    /// <param name="ch">A Channel instance</param>
    /// <returns>True or false</returns>
    public bool Equals( Channel ch )
    {
      return (ch != null &&
              string.Equals( ch.Group, Group , System.StringComparison.OrdinalIgnoreCase ) &&
              ch.Index == Index);
    }
    /// <summary>
    /// Overridden GetHashCode method to use the new Equals function.
    /// </summary>
    /// <returns>Hash code of the Channel instance</returns>
    public override int GetHashCode()
    {
      return Index.GetHashCode() + ( Group == null ? 0 : System.StringComparer.OrdinalIgnoreCase.GetHashCode( Group ) );
    }
	}
}
