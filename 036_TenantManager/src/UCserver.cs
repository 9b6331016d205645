namespace TenantManager
{
    /// <summary>
    /// A UCServer program found on the farm machine, offered for new tenants.
    /// </summary>
    public class UCserver
    {
        public string ucversion { get; set; }
        public string ucpath { get; set; }
    }
}
