namespace PartnerGateway.CdcEnums
{
    /// <summary>
    /// What the CRM shows for a call (Action.Perform).
    /// </summary>
    public enum Action
    {
        ACTION_IGNORE = 0,
        ACTION_DIALINGCALL = 1,
        ACTION_ANSWERCALL = 2,
        ACTION_HOLDCALL = 3,
        ACTION_TRANSFERCALL = 4,
        ACTION_HANGUPCALL = 5,
    }

    /// <summary>
    /// A call's direction (Call.CallDirection); 0 is not known yet.
    /// </summary>
    public enum CallType
    {
        CALLTYPE_UNKNOWN = 0,
        CALLTYPE_INCOMING = 1,
        CALLTYPE_OUTGOING = 2,
        CALLTYPE_INTERNAL = 3,
    }

    /// <summary>
    /// What the CRM asks to be done (CdcCommand.Perform).
    /// </summary>
    public enum Command
    {
        COMMAND_NONE = 0,
        COMMAND_REFRESHSETTINGS = 1,
        COMMAND_DIAL = 2,
        COMMAND_ANSWER = 3,
        COMMAND_HANGUP = 4,
        COMMAND_TERMINATE = 5,
        COMMAND_HOLD = 6,
        COMMAND_SETUPTRANSFER = 7,
        COMMAND_COMPLETETRANSFER = 8,
        COMMAND_ONESTEPTRANSFER = 9,
    }
}
