namespace PartnerGateway
{
    internal static partial class Engine
    {
        /// <summary>
        /// Trace event ids of the messages that aren't the engine's own (msg_*) or a user's (msg_USER + number).
        /// </summary>
        internal enum LogLevel
        {
            General = 0,
            Calls = 6,
            Actions = 7,
        }
    }
}
