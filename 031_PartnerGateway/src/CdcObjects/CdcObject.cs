/*
 * Models the CDC payload, a Head plus a list of call Actions, and keeps that list in step with
 * connection updates that arrive from UC as dbPackets. UpdateAction turns each packet into a
 * candidate Action and maps its state string to a perform code through Call.getPerformCode. It
 * then merges the candidate into an existing action, found by connection id or by an unbound
 * DIALING action with the same dialed number, or it creates a new one. List changes go through
 * AddAction, RemoveAction, ClearActions or OnActionsChanged, which stamp Head.LastUpdate and raise
 * ActionsChanged. New actions take a sequential id from GetNextCallId.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;
using UCClient;

namespace PartnerGateway.CdcObjects
{
    /// <summary>
    /// A key/value pair whose two strings both start empty, so neither is null after construction.
    /// </summary>
    public class CdcSetting
    {
        public string Key { get; set; }
        public string Value { get; set; }

        public CdcSetting()
        {
            Key = string.Empty;
            Value = string.Empty;
        }
    }
    /// <summary>
    /// Header of the CDC object. Its constructor always seeds OCTISettings with an OCTIVersion
    /// entry.
    /// </summary>
    public class Head
    {
        public string Version { get; set; }
        public string Username { get; set; }
        public int CDCStatus { get; set; }
        public DateTime LastUpdate { get; set; }
        public string StatusText { get; set; }
        public Dictionary<string, string> OCTISettings { get; set; }

        public Head(string pbxType)
        {
            OCTISettings = new Dictionary<string, string>();
            OCTISettings.Add("OCTIVersion", string.Format("{0} ({1})", Program.VersionNumber, pbxType));
        }

        /// <summary>
        /// A one-line log form. Each setting is written as "key = value, ", so the list inside the
        /// brackets keeps a trailing separator.
        /// </summary>
        public override string ToString()
        {
            string settings = "";
            if (null != OCTISettings)
            {
                foreach (string key in OCTISettings.Keys)
                {
                    settings += string.Format("{0} = {1}, ", key, OCTISettings[key]);
                }
            }

            return string.Format(
                "{{Version = {0}; Username = {1}; CDCStatus = {2}; LastUpdate = {3}; StatusText = {4}; OCTISettings = [{5}]}}",
                Version, Username, CDCStatus, LastUpdate, StatusText, settings
            );
        }
    }
    /// <summary>
    /// Every string part starts empty and Params starts as an empty dictionary, so callers can
    /// compare or concatenate the parts without null checks.
    /// </summary>
    public class TelNumber
    {
        public string AreaCode { get; set; }
        public string CountryCode { get; set; }
        public string LocalNumber { get; set; }
        public string Number { get; set; }
        public Dictionary<string, string> Params { get; set; }

        public TelNumber()
        {
            AreaCode = string.Empty;
            CountryCode = string.Empty;
            LocalNumber = string.Empty;
            Number = string.Empty;
            Params = new Dictionary<string, string>();
        }

        /// <summary>
        /// Joins the parts with no separator, in the order area code, country code, local number,
        /// then Number in parentheses. For example, "20", "44", "123" and "+4420123" give
        /// "2044123(+4420123)".
        /// </summary>
        public override string ToString()
        {
            return string.Join(
                "",
                new string[] {
                    AreaCode,
                    CountryCode,
                    LocalNumber,
                    "(" + Number + ")",
                }
            );
        }
    }
    /// <summary>
    /// One call as it appears inside an Action. Params carries the string flags IsInternal and
    /// GalnotecCallId, and the GalnotecCallId and HangupTime properties read and write those
    /// entries.
    /// </summary>
    public class Call
    {
        public string CallId { get; set; }
        public TelNumber CallerNumber { get; set; }
        public TelNumber DialedNumber { get; set; }
        public string WhoId { get; set; } // The who of the callerNumber
        public string WhoName { get; set; } // The who of the callerNumber
        public string WhoType { get; set; } // The type of record of the callerNumber, like Contact or Account
        public string WhatId { get; set; } // The what of the dialedNumber
        public string WhatName { get; set; } // The what of the dialedNumber
        public string WhatType { get; set; } // The type of record of the dialedNumber, like Opportunity or Case
        public bool IsOnTransfer { get; set; }
        public bool IsOnOneStepTransfer { get; set; }
        public string TransferedTo { get; set; }
        public string DialedSFNumber { get; set; } // This is the number which was dialed through the CRM client, when the CallType is 2 and a different dialedNumber. This is sometimes populated instead of DialedNumber by some CTI connectors, maybe if IsMuted == true? It may need to be copied into DialedNumber if not already populated
        public bool Historicised { get; set; }
        public CdcEnums.CallType CallDirection { get; set; }
        public Dictionary<string, string> Params { get; set; }

        /// <summary>
        /// The value is stored in Params["GalnotecCallId"], so it reaches JSON through Params
        /// rather than as its own property. The constructor seeds this key with "", and the setter
        /// creates Params if it is null.
        /// </summary>
        [JsonIgnore]
        public string GalnotecCallId
        {
            get { return Params != null ? Params["GalnotecCallId"] : ""; }
            set
            {
                if (null == Params) Params = new Dictionary<string, string>();
                Params["GalnotecCallId"] = value;
            }
        }

        /// <summary>
        /// Returns "" when Params is null or has no HangupTime entry. The Action.Perform setter
        /// writes this value when a call is hung up, and Action.HasFailed reads it back.
        /// </summary>
        [JsonIgnore]
        public string HangupTime
        {
            get { return (null != Params && Params.ContainsKey("HangupTime")) ? Params["HangupTime"] : ""; }
            set
            {
                if (null == Params) Params = new Dictionary<string, string>();
                Params["HangupTime"] = value;
            }
        }

        /// <summary>
        /// Params starts with IsInternal "false" and GalnotecCallId "". UpdateAction later
        /// overwrites IsInternal from the packet's External flag.
        /// </summary>
        public Call()
        {
            CallerNumber = new TelNumber();
            CallId = string.Empty;
            DialedNumber = new TelNumber();
            Params = new Dictionary<string, string>();
            Params.Add("IsInternal", "false");
            Params.Add("GalnotecCallId", "");
        }

        /// <summary>
        /// Used in log lines. It reads GalnotecCallId, which is why the constructor seeds that key.
        /// </summary>
        public override string ToString()
        {
            return string.Format(
                "{{CallId = {0}; CTI id = '{1}'; From = '{2}'; To = '{3}'; Direction = {4}; Hangup = '{5}'}}",
                CallId, GalnotecCallId, CallerNumber.Number, DialedNumber.Number, CallDirection, HangupTime
            );
        }

        /// <summary>
        /// Maps a UC connection state to a CDC perform code, ignoring case. Null, empty or unlisted
        /// states give ACTION_IGNORE, and any exception is logged and also gives ACTION_IGNORE. For
        /// example, "ringback" gives ACTION_DIALINGCALL, and "Busy" gives ACTION_HANGUPCALL.
        /// </summary>
        internal static CdcEnums.Action getPerformCode(string state)
        {
            try
            {
                /*
                 * If you cannot receive call related event,
                 * Check to ensure that the event is not going to EventSinkOnCall.
                 *
                 * Or the parameter related to the call does not conatin Call.
                 *
                 * Call State Events
                 *  DIALBACK            Initiating a transfer (?)
                 *  DIALING             Dialing / transferring (during transfer, sometimes appears to transfer call to self?)
                 *  COMPLETED
                 *  CONFERENCED         ?
                 *  BUSY                Callee got a busy signal, call will be coming to nothing unless callee becomes free.
                 *  DIALTONE            We called someone, as opposed to hearing the ringing noise, OR after a transfer is completed, OR after a failed transfer
                 *  DISCONNECTED
                 *  HELD                picked up call from hold
                 *  HELDXFER
                 *  NETWORK             Telling the call to dial
                 *  PARKED
                 *  PENDING             Making an outgoing call?
                 *  RINGBACK            Making an outgoing call, sometimes on transfer AFTER successful transfer
                 *  RINGING
                 *  TRANSFERING
                 *  UNKNOWN             Not sure.
                 */
                CdcEnums.Action performCode = CdcEnums.Action.ACTION_IGNORE;
                // A null or empty state skips the switch and keeps the ACTION_IGNORE set above.
                if (!string.IsNullOrEmpty(state))
                {
                    // The state is upper-cased with the invariant culture so that "Ringing" and
                    // "RINGING" map the same way.
                    switch (state.ToUpperInvariant())
                    {
                        case "RINGING":
                        case "PENDING":
                        case "DIALBACK":
                        case "DIALING":
                        case "NETWORK":
                        case "RINGBACK":
                            performCode = CdcEnums.Action.ACTION_DIALINGCALL;
                            break;
                        case "CONNECTED":
                        case "CONFERENCED":
                            performCode = CdcEnums.Action.ACTION_ANSWERCALL;
                            break;
                        case "HELD":
                            performCode = CdcEnums.Action.ACTION_HOLDCALL;
                            break;
                        case "HELDXFER":
                        case "TRANSFERING":
                            performCode = CdcEnums.Action.ACTION_TRANSFERCALL;
                            break;
                        case "DISCONNECTED":
                        case "BUSY":
                        case "PARKED":
                            performCode = CdcEnums.Action.ACTION_HANGUPCALL;
                            break;
                        // These three states are listed only for clarity and behave like the
                        // default. UpdateAction still treats DIALTONE specially even though it
                        // maps to ACTION_IGNORE here.
                        case "COMPLETED":
                        case "UNKNOWN":
                        case "DIALTONE":
                        default:
                            performCode = CdcEnums.Action.ACTION_IGNORE;
                            break;
                    }
                }
                return performCode;
            }
            catch (Exception ex)
            {
                Engine.Log(System.Diagnostics.TraceEventType.Error, (int)Engine.LogLevel.Actions, "Failed to get perform code: " + ex.ToString());
                return CdcEnums.Action.ACTION_IGNORE;
            }
        }
    }
    /// <summary>
    /// One tracked call action. Perform, Call and Params are serialized. GalnotecState,
    /// GalnotecConnId and Start are excluded from JSON and serve only for matching packets in
    /// UpdateAction and for the age checks in HasFailed.
    /// </summary>
    public class Action
    {
        public Call Call { get; set; }
        /// <summary>
        /// A backing field, so the Perform setter can see the previous value and detect a
        /// transition.
        /// </summary>
        private CdcEnums.Action perform;
        public Dictionary<string, string> Params { get; set; }
        [JsonIgnore]
        public string GalnotecState { get; set; }
        [JsonIgnore]
        public string GalnotecConnId { get; set; }
        [JsonIgnore]
        public DateTimeOffset Start { get; set; }

        public CdcEnums.Action Perform
        {
            get
            {
                return perform;
            }
            set
            {
                // HangupTime is stamped only on a change into ACTION_HANGUPCALL. Setting
                // HANGUPCALL again keeps the first timestamp, which is what HasFailed measures
                // from. Call is created first if it is null.
                if (perform != value && CdcEnums.Action.ACTION_HANGUPCALL == value)
                {
                    if (null == Call) Call = new Call();
                    // The time is written with the current culture's default format, and HasFailed
                    // parses it back with DateTimeOffset.Parse under the same culture.
                    Call.HangupTime = DateTimeOffset.UtcNow.ToString();
                }
                this.perform = value;
            }
        }

        /// <summary>
        /// Call is created before Perform is assigned, because the setter may write into Call.
        /// GalnotecState and GalnotecConnId start non-null, so the case-insensitive Equals lookups
        /// in UpdateAction can call methods on them.
        /// </summary>
        public Action()
        {
            this.Call = new Call();
            Perform = CdcEnums.Action.ACTION_IGNORE;
            Params = new Dictionary<string, string>();
            GalnotecState = "UNKNOWN";
            GalnotecConnId = "";
        }

        /// <summary>
        /// A log form in which each parameter is written as "key = value, ", with a trailing
        /// separator.
        /// </summary>
        public override string ToString()
        {

            string parameters = "";
            if (null != Params)
            {
                foreach (string key in Params.Keys)
                {
                    parameters += string.Format("{0} = {1}, ", key, Params[key]);
                }
            }

            return string.Format(
                "{{Perform = {0}; Call = {1}; Params = [{2}]}}",
                Perform, Call, parameters
            );
        }

        /// <summary>
        /// Returns true in two cases: a hung-up action whose HangupTime is more than 60 seconds
        /// old, or an action in state PENDING whose Start is more than 5 seconds old. For example,
        /// a PENDING action that started 6 seconds ago fails. A HangupTime that cannot be parsed is
        /// caught and logged, and the method returns false.
        /// </summary>
        public bool HasFailed()
        {
            try
            {
                // An empty HangupTime means this action was never moved to ACTION_HANGUPCALL, so
                // the 60-second check does not apply.
                if (!String.IsNullOrEmpty(this.Call.HangupTime))
                {
                    DateTimeOffset hangupTime = DateTimeOffset.Parse(this.Call.HangupTime);
                    if (CdcEnums.Action.ACTION_HANGUPCALL == this.Perform)
                    {
                        if ((DateTimeOffset.UtcNow - hangupTime).TotalSeconds > 60)
                        {
                            Engine.Log(System.Diagnostics.TraceEventType.Information, (int)Engine.LogLevel.Actions, $"Action for conn '{this.GalnotecConnId}' has failed as it has been disconnected since {hangupTime}");
                            return true;
                        }
                    }
                }
                if ("PENDING".Equals(this.GalnotecState, StringComparison.OrdinalIgnoreCase))
                {
                    // If Start was never set, it is DateTimeOffset.MinValue, so a PENDING action
                    // with no start passes this check immediately.
                    if ((DateTimeOffset.UtcNow - this.Start).TotalSeconds > 5)
                    {
                        // Connection has been pending in UC for more than 5 seconds, and cannot reach a state it can be reverted from.
                        Engine.Log(System.Diagnostics.TraceEventType.Information, (int)Engine.LogLevel.Actions, $"Action for conn '{this.GalnotecConnId}' has failed as it has been pending since {this.Start}");
                        return true;
                    }
                }
                return false;
            }
            catch(Exception e)
            {
                Engine.Log(System.Diagnostics.TraceEventType.Critical, (int)Engine.LogLevel.Actions, "Couldn't check if action has failed: " + e.ToString());
                return false;
            }
        }
    }
    /// <summary>
    /// The whole CDC document plus the bookkeeping that is kept out of JSON, namely LastCallId and
    /// ServerDeltaSeconds.
    /// </summary>
    public class Object
    {
        public event EventHandler ActionsChanged;
        /// <summary>
        /// Raised by GetNextCallId with each newly issued numeric id.
        /// </summary>
        public event EventHandler<IntEventArgs> CallIdGenerated;
        public class IntEventArgs : EventArgs
        {
            public int Int { get; set; }
            public IntEventArgs(int value)
            {
                Int = value;
            }
        }
        public Head Head { get; set; }
        public List<Action> Actions { get; set; }
        [JsonIgnore]
        public int LastCallId { get; set; }
        [JsonIgnore]
        public double ServerDeltaSeconds { get; set; }

        /// <summary>
        /// LastUpdate is stamped with raw UtcNow here, because ServerDeltaSeconds is still 0 at
        /// construction.
        /// </summary>
        public Object(string pbxType)
        {
            this.Head = new Head(pbxType);
            this.Head.LastUpdate = DateTime.UtcNow;
            Actions = new List<Action>();
        }

        public override string ToString()
        {
            string actions = "";
            if (null != Actions)
            {
                foreach (Action action in Actions)
                {
                    actions += action + ", ";
                }
            }

            return string.Format(
                "{{Head: {0}; Actions: [{1}]}}",
                Head, actions
            );
        }

        /// <summary>
        /// Removes only the first action whose CallId matches, ignoring case, and raises
        /// ActionsChanged once. If nothing matches, it raises no event. A null list or a null or
        /// empty id returns without any change.
        /// </summary>
        public void RemoveAction(string mirageCallId)
        {
            if (null == Actions || String.IsNullOrEmpty(mirageCallId)) return;
            for (int i = 0; i < Actions.Count; ++i)
            {
                if (Actions[i].Call.CallId.Equals(mirageCallId, StringComparison.OrdinalIgnoreCase))
                {
                    Engine.Log(System.Diagnostics.TraceEventType.Verbose, (int)Engine.LogLevel.Actions, string.Format("Removing action {0} (Mirage call #{1})", i, mirageCallId));
                    // Returning straight after RemoveAt means the loop never runs on with shifted
                    // indices.
                    Actions.RemoveAt(i);
                    OnActionsChanged();
                    return;
                }
            }
        }

        /// <summary>
        /// Appends the action without checking for duplicates, then raises ActionsChanged.
        /// UpdateAction assigns a CallId before calling this.
        /// </summary>
        public void AddAction(Action newAction)
        {
            Engine.Log(
                System.Diagnostics.TraceEventType.Verbose,
                (int)Engine.LogLevel.Actions,
                string.Format(
                    "Adding action for Mirage call #{0} (CTI conn '{1}')",
                    newAction.Call.CallId,
                    newAction.GalnotecConnId
                )
            );
            Actions.Add(newAction);
            OnActionsChanged();
        }

        /// <summary>
        /// Empties the list and raises ActionsChanged even if the list was already empty.
        /// </summary>
        public void ClearActions()
        {
            Engine.Log(System.Diagnostics.TraceEventType.Verbose, (int)Engine.LogLevel.Actions, "Clearing actions");
            Actions.Clear();
            OnActionsChanged();
        }

        public void OnActionsChanged()
        {
            // The update time is shifted by ServerDeltaSeconds. For example, with a delta of -2.5,
            // a local 12:00:10 is stamped as 12:00:07.5. The stamp is set before the event fires,
            // so handlers see the new time.
            this.Head.LastUpdate = DateTime.UtcNow.AddSeconds(this.ServerDeltaSeconds);
            ActionsChanged?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>
        /// Merges one UC connection packet into Actions. It first builds a throwaway Action from
        /// the packet, then finds or creates the target action, and then copies over only those
        /// fields that are known and different. Any exception is logged and swallowed, so a bad
        /// packet can leave a partly merged action behind.
        /// </summary>
        public void UpdateAction(dbPacket packet)
        {
            try
            {
                string connId = packet.Id;
                // "?" marks a missing field, and the merge below never copies a value equal to
                // "?".
                string stateStr = packet.get_Value("Values\\State", "?").ToString();

                Action newAction = new Action();

                newAction.GalnotecConnId = connId;
                newAction.GalnotecState = stateStr;
                // A missing CallStart yields MinValue parsed as UTC. The merge treats MinValue as
                // "no start" and does not copy it.
                newAction.Start = DateTimeOffset.Parse(packet.get_Value("Values\\CallStart", DateTimeOffset.MinValue).ToString(), null, System.Globalization.DateTimeStyles.AssumeUniversal);
                newAction.Perform = Call.getPerformCode(stateStr);
                // An External value of "1" means IsInternal is "false", and "0" means "true". Any
                // other value leaves the constructor's "false" in place.
                string externalValue = packet.get_Value("Values\\External", "0").ToString();
                if ("1".Equals(externalValue))
                {
                    newAction.Call.Params["IsInternal"] = "false";
                }
                else if ("0".Equals(externalValue))
                {
                    newAction.Call.Params["IsInternal"] = "true";
                }
                //If we don't know the direction then we can assume that it is outgoing if it's being dialled from the dialtone
                string directionValue = packet.get_Value("Values\\Direction", "DIALTONE".Equals(stateStr, StringComparison.OrdinalIgnoreCase) ? "O" : "?").ToString();
                // "I" means incoming whatever External says. "O" becomes outgoing when External is
                // "1" or internal when it is "0". Any other combination leaves the direction
                // unset.
                if ("I".Equals(directionValue, StringComparison.OrdinalIgnoreCase))
                {
                    newAction.Call.CallDirection = CdcEnums.CallType.CALLTYPE_INCOMING;
                }
                else if ("O".Equals(directionValue, StringComparison.OrdinalIgnoreCase))
                {
                    if ("1".Equals(externalValue)) // Direction is 1 when call is to an external UC user and O when outgoing
                    {
                        newAction.Call.CallDirection = CdcEnums.CallType.CALLTYPE_OUTGOING;
                    }
                    else if ("0".Equals(externalValue)) // Direction is 0 when call is to an internal UC user and O when outgoing
                    {
                        newAction.Call.CallDirection = CdcEnums.CallType.CALLTYPE_INTERNAL;
                    }
                }
                newAction.Call.CallerNumber.Number = packet.get_Value("Values\\CallerTel", "?").ToString();
                newAction.Call.DialedNumber.Number = packet.get_Value("Values\\CalledTel", "?").ToString();
                newAction.Call.GalnotecCallId = packet.get_Value("Values\\CallId", "?").ToString();

                // The first lookup is by connection id, ignoring case, and is the normal match for
                // later packets on a known connection.
                Action foundAction = Actions.FirstOrDefault(a => a.GalnotecConnId.Equals(connId, StringComparison.OrdinalIgnoreCase));
                bool actionsChanged = false;
                bool createdNewAction = false;
                if (null == foundAction) // Connection for this action not yet set
                {
                    // An unknown connection that is already DISCONNECTED is skipped, so no action
                    // is created for it.
                    if ("DISCONNECTED".Equals(stateStr, StringComparison.OrdinalIgnoreCase)) // If we're not yet aware of this action, and it's a DISCONNECTED event, we don't care. Nothing to revert.
                    {
                        Engine.Log(System.Diagnostics.TraceEventType.Verbose, (int)Engine.LogLevel.Actions, $"No existing action for this {stateStr} connection '{connId}'. Nothing to do.");
                        // if we don't know about the action while it's still going on and the event is that it was disconnected, we don't care.
                        // no action to destroy.
                    }
                    else
                    {
                        // The second lookup finds a DIALING action with the same dialed number but
                        // no CTI call id yet, meaning one that was created before UC reported the
                        // connection. The number match here is case-sensitive, unlike the other
                        // comparisons.
                        foundAction = Actions.FirstOrDefault(a => a.Perform == CdcEnums.Action.ACTION_DIALINGCALL
                            && a.Call.DialedNumber.Number.Equals(newAction.Call.DialedNumber.Number)
                            && string.IsNullOrEmpty(a.Call.GalnotecCallId));

                        if (null == foundAction) // We don't have the conn id, there is no previous action matching on the number (which may be null), we didn't originate it...
                        {
                            // A new action is created only when the state maps to a real action,
                            // or for DIALTONE, which maps to ignore. It starts with just the
                            // connection id and IsInternal. The merge below fills in the rest,
                            // because foundAction is now non-null.
                            if (CdcEnums.Action.ACTION_IGNORE != newAction.Perform || "DIALTONE".Equals(stateStr, StringComparison.OrdinalIgnoreCase))
                            {
                                Engine.Log(System.Diagnostics.TraceEventType.Information, (int)Engine.LogLevel.Actions, $"Creating new action for conn {newAction.GalnotecConnId}");
                                createdNewAction = true;
                                foundAction = new Action();
                                foundAction.GalnotecConnId = newAction.GalnotecConnId;
                                foundAction.Call.Params["IsInternal"] = newAction.Call.Params["IsInternal"];
                            }
                            else
                            {
                                // if we don't know about the action, and the state doesn't usually involve us taking any action on this call, we can ignore it. No action to create.
                                Engine.Log(System.Diagnostics.TraceEventType.Verbose, (int)Engine.LogLevel.Actions, $"Not going to add an {newAction.Perform} action for this {stateStr} connection '{connId}'. Nothing to do.");
                            }
                        }
                        else // We don't have the conn id, but we found a previous action with no conn id matching on the number. Use this existing action to capture the conn id.
                        {
                            Engine.Log(System.Diagnostics.TraceEventType.Information, (int)Engine.LogLevel.Actions, $"Setting CTI call id '{newAction.Call.GalnotecCallId}' and conn id '{connId}' for existing DIALING action #{foundAction.Call.CallId}");
                            // Binding the connection id lets later packets for this connection
                            // match on the first lookup.
                            foundAction.Call.GalnotecCallId = newAction.Call.GalnotecCallId;
                            foundAction.GalnotecConnId = connId;
                            actionsChanged = true;
                        }

                    }
                }
                if (null != foundAction)
                {
                    // A PENDING packet changes nothing on the target action. A newly created
                    // action is still added below, but with only its connection id and IsInternal
                    // set.
                    if ("PENDING".Equals(newAction.GalnotecState, StringComparison.OrdinalIgnoreCase))
                    {
                        Engine.Log(System.Diagnostics.TraceEventType.Warning, (int)Engine.LogLevel.Actions, $"Connection cannot go from {foundAction.GalnotecState} to PENDING");
                        // Assume this is just an informational status to show in Galnotec
                    }
                    else
                    {
                        // A DISCONNECTED packet for an action that was never acted on removes that
                        // action instead of turning it into a hangup. The early return skips the
                        // event logic at the end.
                        if ("DISCONNECTED".Equals(stateStr, StringComparison.OrdinalIgnoreCase) && CdcEnums.Action.ACTION_IGNORE == foundAction.Perform)
                        {
                            Engine.Log(System.Diagnostics.TraceEventType.Verbose, (int)Engine.LogLevel.Actions, $"Ignored action #{foundAction.Call.CallId} will be removed rather than becoming hung up.");
                            this.RemoveAction(foundAction.Call.CallId);
                            return;
                        }

                        // A change of state alone does not set actionsChanged.
                        if (!"?".Equals(newAction.GalnotecState) && !foundAction.GalnotecState.Equals(newAction.GalnotecState, StringComparison.OrdinalIgnoreCase))
                        {
                            Engine.Log(System.Diagnostics.TraceEventType.Verbose, (int)Engine.LogLevel.Actions, string.Format("Updating action #{0} state to {1}", foundAction.Call.CallId, newAction.GalnotecState));
                            foundAction.GalnotecState = newAction.GalnotecState;
                        }
                        // ACTION_IGNORE never overwrites an existing perform code, so, for
                        // example, COMPLETED arriving after CONNECTED leaves ACTION_ANSWERCALL.
                        // Moving to ACTION_HANGUPCALL stamps HangupTime through the setter.
                        if (CdcEnums.Action.ACTION_IGNORE != newAction.Perform && foundAction.Perform != newAction.Perform)
                        {
                            Engine.Log(System.Diagnostics.TraceEventType.Verbose, (int)Engine.LogLevel.Actions, string.Format("Updating action #{0} perform to {1}", foundAction.Call.CallId, newAction.Perform));
                            actionsChanged = true;
                            foundAction.Perform = newAction.Perform;
                        }
                        // Once an action is hung up, its start, direction, numbers and CTI call id
                        // are frozen. The check uses the perform just updated, so the packet that
                        // causes the hangup does not update them either.
                        if (CdcEnums.Action.ACTION_HANGUPCALL != foundAction.Perform)
                        {
                            if (DateTimeOffset.MinValue != newAction.Start && foundAction.Start != newAction.Start)
                            {
                                Engine.Log(System.Diagnostics.TraceEventType.Verbose, (int)Engine.LogLevel.Actions, string.Format("Updating action #{0} start to {1}", foundAction.Call.CallId, newAction.Start));
                                foundAction.Start = newAction.Start;
                            }
                            // Only directions with a numeric value above zero are copied, so an
                            // enum left at its default of 0 never overwrites a known direction.
                            if (0 < (int)newAction.Call.CallDirection)
                            {
                                if (!foundAction.Call.CallDirection.Equals(newAction.Call.CallDirection))
                                {
                                    Engine.Log(System.Diagnostics.TraceEventType.Verbose, (int)Engine.LogLevel.Actions, string.Format("Updating action #{0} direction to {1}", foundAction.Call.CallId, newAction.Call.CallDirection));
                                    actionsChanged = true;
                                    foundAction.Call.CallDirection = newAction.Call.CallDirection;
                                }
                            }
                            if (!"?".Equals(newAction.Call.CallerNumber.Number) && !foundAction.Call.CallerNumber.Number.Equals(newAction.Call.CallerNumber.Number, StringComparison.OrdinalIgnoreCase))
                            {
                                Engine.Log(System.Diagnostics.TraceEventType.Verbose, (int)Engine.LogLevel.Actions, string.Format("Updating action #{0} caller to {1}", foundAction.Call.CallId, newAction.Call.CallerNumber.Number));
                                actionsChanged = true;
                                foundAction.Call.CallerNumber.Number = newAction.Call.CallerNumber.Number;
                            }
                            if (!"?".Equals(newAction.Call.DialedNumber.Number) && !foundAction.Call.DialedNumber.Number.Equals(newAction.Call.DialedNumber.Number, StringComparison.OrdinalIgnoreCase))
                            {
                                Engine.Log(System.Diagnostics.TraceEventType.Verbose, (int)Engine.LogLevel.Actions, string.Format("Updating action #{0} dialed to {1}", foundAction.Call.CallId, newAction.Call.DialedNumber.Number));
                                actionsChanged = true;
                                foundAction.Call.DialedNumber.Number = newAction.Call.DialedNumber.Number;
                            }
                            if (!"?".Equals(newAction.Call.GalnotecCallId) && !foundAction.Call.GalnotecCallId.Equals(newAction.Call.GalnotecCallId, StringComparison.OrdinalIgnoreCase))
                            {
                                Engine.Log(System.Diagnostics.TraceEventType.Verbose, (int)Engine.LogLevel.Actions, string.Format("Updating action #{0} CTI call id to {1}", foundAction.Call.CallId, newAction.Call.GalnotecCallId));
                                foundAction.Call.GalnotecCallId = newAction.Call.GalnotecCallId;
                            }
                        }
                    }
                }
                // A changed existing action raises one ActionsChanged. A new action is given an id
                // and added, and AddAction raises the event instead. Changes limited to state,
                // start or CTI call id raise nothing.
                if (actionsChanged && !createdNewAction)
                {
                    OnActionsChanged();
                }
                else if (null != foundAction && createdNewAction)
                {
                    // The id is taken only when the action is actually added. For example, a
                    // LastCallId of 41 gives "42".
                    foundAction.Call.CallId = GetNextCallId();
                    AddAction(foundAction);
                }
            }
            catch (Exception e)
            {
                Engine.Log(System.Diagnostics.TraceEventType.Error, (int)Engine.LogLevel.Actions, "Exception handling CTI Data Connector user update from UC: " + e.ToString());
            }
        }

        /// <summary>
        /// Increments LastCallId and wraps it from 9999 back to 1, so ids run from 1 to 9999. For
        /// example, 9999 becomes 1, and a starting 0 becomes 1. CallIdGenerated is raised before
        /// the id is returned as a decimal string.
        /// </summary>
        public string GetNextCallId()
        {
            LastCallId++;
            if (LastCallId > 9999)
            {
                LastCallId = 1;
            }
            CallIdGenerated?.Invoke(this, new IntEventArgs(LastCallId));
            return "" + LastCallId;
        }
    }
}
