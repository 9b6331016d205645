/*
 * Runs one background thread that connects to a UC server and puts the session's asynchronous
 * events, monitor notifications and responses into one blocking queue. The thread then handles
 * them one at a time in arrival order. When the server reports READY, the engine hosts its service
 * record, marks it ONLINE, loads settings and starts monitors for devices, calls and connections.
 * Device events create, update and remove CdcUser objects, and call events keep a table of active
 * calls. Connection events are enriched from that table and passed to the matching user. Start
 * must run first; Stop completes the queue, and the thread then drains it, closes the session and
 * disposes the users.
 */
using System;
using System.Threading;
using UCClient;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Diagnostics;

namespace PartnerGateway
{
	internal static partial class Engine
	{
		/// <summary>
		/// Every Log call writes through this trace source first, and only then posts the message
		/// to the debug window.
		/// </summary>
		private static readonly TraceSource tracer = new TraceSource("PartnerGateway");

		// trace event ids
		private const int msg_INFO = 0;
		/// <summary>
		/// These ids are passed as the event id to TraceEvent and to the debug window. They group
		/// messages by area: main flow, queue activity, UC calls, monitors and user handling.
		/// </summary>
		private const int msg_MAIN = 1;
		private const int msg_QUEUE = 2;
		private const int msg_UC = 3;
		private const int msg_MONITOR = 5;
		private const int msg_USER = 1000;

		// the queue where all async events are placed for execution in the correct order
		private static BlockingCollection<dbPacket> eventQueue;

		// the background thread for the main engine
		private static Thread engine;

		// the debug window
		private static FormDebug debug;

		// the UC session
		private static Session session;

		// active calls at UC
		internal static Dictionary<string, UCCallInfo> UCCallInfo;

		// map connection id to device id
		internal static Dictionary<string, string> ConnectionDeviceId;

		// CDC users
		internal static List<CdcUser> CdcUsers;

		// maximum number of concurrent users that we allow
		private static int maxUsers = 0;

		// the match to use for user ids
		private static string userIdMatch;
		/// <summary>
		/// A null or empty value falls back to a pattern that captures the whole short name. With
		/// the default replacement "$1" the name passes through unchanged, so "jsmith" stays
		/// "jsmith".
		/// </summary>
		internal static string UserIdMatch
		{
			get
			{
				return (string.IsNullOrEmpty(userIdMatch)) ? "^(.*)" : userIdMatch;
			}
		}

		// the replace to use for user ids
		private static string userIdReplace;
		/// <summary>
		/// Used with UserIdMatch in Regex.Replace; "$1" substitutes the first capture group, which
		/// under the default match is the entire input.
		/// </summary>
		internal static string UserIdReplace
		{
			get
			{
				return (string.IsNullOrEmpty(userIdReplace)) ? "$1" : userIdReplace;
			}
		}

		// the CDC switch web service URL
		private static string switchWebServiceUrl;
		/// <summary>
		/// The backing field is set only by GetServiceSettings; until then, or if it comes back
		/// empty, the built-in default is returned.
		/// </summary>
		internal static string SwitchWebServiceUrl
		{
			get
			{
				return (string.IsNullOrEmpty(switchWebServiceUrl)) ? "https://switch.example/Switch/Switch.asmx" : switchWebServiceUrl;
			}
		}

		// the default softphone version to use (when it's not specified in UC)
		private static string defaultSoftphoneVersion;
		/// <summary>
		/// Read by AddCdcUser and UpdateCdcUser whenever a device packet carries no
		/// CdcSoftphoneVersion of its own.
		/// </summary>
		internal static string DefaultSoftphoneVersion
		{
			get
			{
				return (string.IsNullOrEmpty(defaultSoftphoneVersion)) ? "1.0" : defaultSoftphoneVersion;
			}
		}

		// the common web service URL to use (if it's not specified in UC)
		private static string defaultCdcWebServiceUrl;
		/// <summary>
		/// The backing field is filled by GetServiceSettings along with the others; the default is
		/// returned while it is null or empty.
		/// </summary>
		internal static string DefaultCdcWebServiceUrl
		{
			get
			{
				return (string.IsNullOrEmpty(defaultCdcWebServiceUrl)) ? "https://cti.example/CtiWebService/CtiWebService.asmx" : defaultCdcWebServiceUrl;
			}
		}

		// the queue of free user numbers (numbers are allocated sequentially when possible, but can be reused as other CDC users go offline)
		private static Queue<int> freeUserNumbers;

		/// <summary>
		/// This is false before Start because the queue is still null. It stays true after Stop
		/// until the remaining items have been taken, since IsCompleted needs both CompleteAdding
		/// and an empty collection.
		/// </summary>
		internal static bool IsRunning
		{
			get
			{
				return eventQueue != null && !eventQueue.IsCompleted;
			}
		}

		// logs to the debug window (and TraceSource)
		internal static void Log(TraceEventType eventType, string message)
		{
			// Messages logged without a source use msg_INFO as their event id.
			Log(eventType, msg_INFO, message);
		}
		internal static void Log(TraceEventType eventType, int source, string message)
		{
			// Failures while tracing or posting to the window are swallowed, so logging never
			// throws into its caller, including the catch blocks that depend on it.
			try
			{
				tracer.TraceEvent(eventType, source, message);
				if (debug != null)
				{
					// BeginInvoke posts the call to the window's UI thread without waiting. Log is
					// called from the engine thread and from session callbacks, not from the UI
					// thread.
					debug.BeginInvoke(new Action<TraceEventType, int, string>(debug.Log), eventType, source, message);
				}
			}
			catch {};
		}

		/// <summary>
		/// starts the engine
		/// </summary>
		internal static void Start(FormDebug debugWindow)
		{
			try
			{
				Log(TraceEventType.Information, msg_MAIN, "Start");
				
				// The queue must exist before the thread starts, because Main reads it at once and
				// the session handlers add to it.
				eventQueue = new BlockingCollection<dbPacket>();
				debug = debugWindow;

				// start the main engine thread
				engine = new Thread(Main);
				engine.Name = "Engine";
				// As a background thread it does not keep the process alive if the application
				// exits without calling Stop.
				engine.IsBackground = true;
				engine.Start();
			}
			catch (Exception ex)
			{
				Log(TraceEventType.Critical, msg_MAIN, "Exception while starting engine: " + ex.ToString());
			}
		}

		/// <summary>
		/// stops the engine
		/// </summary>
		internal static void Stop()
		{
			// stop processing the event queue (and then the engine thread will exit)
			try
			{
				Log(TraceEventType.Information, msg_MAIN, "Stop");
				// CompleteAdding lets the engine thread finish the items already queued. Once the
				// queue is empty, TryTake returns false, IsCompleted becomes true and Main leaves
				// its loop. Handlers firing after this see IsAddingCompleted and drop their
				// events.
				if (eventQueue != null) eventQueue.CompleteAdding();
			}
			catch (Exception ex)
			{
				Log(TraceEventType.Critical, msg_MAIN, "Exception while stopping engine: " + ex.ToString());
			}
		}

		/// <summary>
		/// the main engine execution thread
		/// </summary>
		private static void Main()
		{
			try
			{
				// initialise state
				UCCallInfo = new Dictionary<string, UCCallInfo>();
				// ConnectionDeviceId is keyed by upper-cased connection id and holds the device id
				// seen for that connection, for packets that later arrive without one.
				ConnectionDeviceId = new Dictionary<string, string>();

				// create a session with the UC Server
				using (session = new Session())
				{
					// we want asynchronous events as well as RPC responses
					session.AsyncEvent += Session_AsyncEvent;
					// The handlers are attached and AsyncEvents is enabled before connecting, so
					// events raised once connecting begins are already captured into the queue.
					session.AsyncMonitor += Session_AsyncMonitor;
					session.AsyncResponse += Session_AsyncResponse;
					session.AsyncEvents = true;

					// The trace line writes a mask in place of the password argument.
					Log(TraceEventType.Verbose, msg_UC, string.Format("Session.AutoConnectService({0}, {1}, XXXXXXXX, {2})...", Properties.Settings.Default.UCServer, "UC", "SDK"));
					dbResult result = session.AutoConnectService(Properties.Settings.Default.UCServer, "UC", "SERVICE_PASSWORD_PLACEHOLDER", "SDK");
					Log(TraceEventType.Verbose, msg_UC, string.Format("...Session.AutoConnectService: {0}", result.OuterXml));
					// A failed connect is only logged. The loop below still runs, so the engine
					// keeps waiting on the queue until Stop is called.
					if (!result.Success)
					{
						Log(TraceEventType.Error, msg_MAIN, string.Format("Could not connect to UCServer. Error {0}: {1}", result.ErrorCode, result.ErrorText));
					}

					// process events taken off the queue in the main thread
					while (!eventQueue.IsCompleted)
					{
						dbPacket item;
						// A timeout of -1 blocks until an item arrives, or until adding is
						// complete and the queue is empty. In that case TryTake returns false and
						// the while condition ends the loop.
						if (eventQueue.TryTake(out item, -1/*wait forever*/))
						{
							Log(TraceEventType.Verbose, msg_QUEUE, "Took event. Queue length is now " + eventQueue.Count);
							// The monitor and event handlers that change the call table, the
							// connection map and the user list are reached through this call. They
							// therefore run on this thread, one queued item at a time.
							ProcessDequeuedEvent(item);
						}
					}

					// stop the session
					session.AsyncEvents = false;
					// Handlers are detached once the loop has ended, so later callbacks no longer
					// try to queue into the completed collection while the session closes.
					session.AsyncEvent -= Session_AsyncEvent;
					session.AsyncMonitor -= Session_AsyncMonitor;
					session.AsyncResponse -= Session_AsyncResponse;
					Log(TraceEventType.Information, msg_UC, "Session.Close()");
					session.Close();
				}

				// dispose of users
				if (CdcUsers != null)
				{
					// Users are disposed only after the session is closed. The free-number pool is
					// reset, so any later numbering starts again from the user count.
					foreach (CdcUser user in CdcUsers)
					{
						user.Dispose();
					}
					CdcUsers.Clear();
					freeUserNumbers = new Queue<int>();
				}

				// close debug window
				if (debug != null)
				{
					// Close is posted to the window's UI thread, as in Log.
					debug.BeginInvoke(new Action(debug.Close));
				}

				// flush
				System.Diagnostics.Trace.AutoFlush = true;
				Log(TraceEventType.Verbose, msg_MAIN, "Exiting");
			}
			catch (Exception ex)
			{
				Log(TraceEventType.Critical, msg_MAIN, "Exception in main engine: " + ex.ToString());
			}
		}

		/// <summary>
		/// process events taken off the queue
		/// </summary>
		private static void ProcessDequeuedEvent(dbPacket item)
		{
			// The wrapper packets built by the three Session_ handlers are named AsyncEvent,
			// AsyncResponse and AsyncMonitor. The name is matched case-insensitively, and the
			// original payload is read back as the sub-packet named Packet.
			if (item == null)
			{
				Log(TraceEventType.Warning, msg_MAIN, "Cannot process dequeued null event.");
				return;
			}

			Log(TraceEventType.Verbose, msg_MAIN, "Process: " + item.OuterXml);
			switch (item.Name.ToUpperInvariant())
			{
				case "ASYNCEVENT":
					ProcessAsyncEvent(
						item.get_Value("Category", null).ToString(),
						item.get_Value("Name", null).ToString(),
						item.get_SubPacket("Packet", false));
					break;

				case "ASYNCRESPONSE":
					ProcessAsyncResponse(
						item.get_Value("RequestId", null).ToString(),
						item.get_SubPacket("Packet", false));
					break;

				case "ASYNCMONITOR":
					ProcessAsyncMonitor(
						item.get_Value("MonitorId", null).ToString(),
						item.get_Value("EventName", null).ToString(),
						item.get_SubPacket("Packet", false));
					break;

				default:
					Log(TraceEventType.Warning, msg_MAIN, "Don't know how to process: " + item.OuterXml);
					break;
			}
		}

		/// <summary>
		/// process a dequeued response packet
		/// </summary>
		private static void ProcessAsyncResponse(string sRequestId, dbPacket Result)
		{
			if (sRequestId == null)
			{
				Log(TraceEventType.Warning, msg_MAIN, "Cannot process async response with null id.");
				return;
			}
			// No request id has a case of its own, so each response reaching this switch is logged
			// as unexpected and dropped.
			switch (sRequestId.ToUpperInvariant())
			{
				default:
					Log(TraceEventType.Warning, msg_MAIN, string.Format("Ignoring unexpected response: {0}", sRequestId));
					break;
			}
		}

		/// <summary>
		/// process a dequeued monitor packet
		/// </summary>
		private static void ProcessAsyncMonitor(string monitorId, string eventName, dbPacket packet)
		{
			if (monitorId == null)
			{
				Log(TraceEventType.Warning, msg_MAIN, "Cannot process async monitor with null id.");
				return;
			}
			// The ids match those passed to dbMonitor in MonitorDevices and
			// MonitorCallsAndConnections; SERVICE events are only logged.
			switch (monitorId.ToUpperInvariant())
			{
				case "CONNS":
					UpdateConnections(eventName, packet);
					break;

				case "CALLS":
					UpdateCalls(eventName, packet);
					break;

				case "SERVICE":
					Log(TraceEventType.Warning, msg_MAIN, string.Format("Not doing anything about this service event: {0}", eventName));
					break;

				case "DEVS":
					UpdateDevices(eventName, packet);
					break;

				default:
					Log(TraceEventType.Warning, msg_MAIN, string.Format("Ignorning unknown monitor: {0}", monitorId));
					break;
			}
		}

		/// <summary>
		/// This handler only wraps the request id and the result packet into an AsyncResponse
		/// packet and queues it. All processing is left to the engine thread.
		/// </summary>
		private static void Session_AsyncResponse(string sRequestId, dbResult Result)
		{
			// add event to queue
			try
			{
				Log(TraceEventType.Verbose, msg_UC, string.Format("Response {0}: {1}", sRequestId, Result.OuterXml));
				// Checking IsAddingCompleted skips the Add after Stop, because adding to a
				// completed BlockingCollection throws.
				if (!eventQueue.IsAddingCompleted)
				{
					dbPacket packet = new dbPacket("AsyncResponse");
					packet.set_Value("RequestId", null, sRequestId);
					if (Result != null)
					{
						packet.Append(Result.Packet);
					}
					eventQueue.Add(packet);
					Log(TraceEventType.Verbose, msg_QUEUE, "Added response to queue. Queue length is now " + eventQueue.Count);
				}
				else
				{
					Log(TraceEventType.Verbose, msg_QUEUE, "Not adding response to queue, system is stopping.");
				}
			}
			catch (Exception ex)
			{
				Log(TraceEventType.Critical, msg_UC, "Exception handling response event from UC Server: " + ex.ToString());
			}
		}

		/// <summary>
		/// update connection monitor
		/// </summary>
		private static void UpdateConnections(string eventName, dbPacket packet)
		{
			// stage records the last step reached, so the exception log shows where processing
			// failed.
			string stage = "start";
			try
			{
				Log(TraceEventType.Verbose, msg_MONITOR, eventName + " connection: " + packet.Id);

				// find the device the connection is attached to
				stage = "get device id";
				string deviceId = packet.get_Value("Values\\DeviceId", null).ToString();
				// If the packet carries no device id, the id saved from an earlier event for the
				// same connection is used. Connection ids are stored upper-cased, so the lookup
				// ignores case.
				if (string.IsNullOrEmpty(deviceId))
				{
					// fall back on the old lookup (as connection packets sometimes seem to lose the deviceid)
					if (ConnectionDeviceId.ContainsKey(packet.Id.ToUpperInvariant()))
					{
						deviceId = ConnectionDeviceId[packet.Id.ToUpperInvariant()];
						Log(TraceEventType.Verbose, msg_MONITOR, string.Format("Using saved device id {0} for connection {1}", deviceId, eventName));
					}
					else
					{
						Log(TraceEventType.Warning, msg_MONITOR, string.Format("Ignoring connection {0} because there is no device id", eventName));
					}
				}
				if (!string.IsNullOrEmpty(deviceId))
				{
					// save the connection against the device for DISCONNECTED events
					if (!ConnectionDeviceId.ContainsKey(packet.Id.ToUpperInvariant()))
					{
						Log(TraceEventType.Verbose, msg_MONITOR, string.Format("Saving device id '{0}' for connection '{1}' {2}. Number of saved device ids before add: {3}", deviceId, packet.Id.ToUpperInvariant(), eventName, ConnectionDeviceId.Count));
						ConnectionDeviceId.Add(packet.Id.ToUpperInvariant(), deviceId);
					}
					else if ("REMOVE".Equals(eventName, StringComparison.OrdinalIgnoreCase))
					{
						// forget it for removed connections
						Log(TraceEventType.Verbose, msg_MONITOR, string.Format("Forgetting device id for connection '{0}'. Number of saved device ids before remove: {1}", packet.Id.ToUpperInvariant(), ConnectionDeviceId.Count));
						ConnectionDeviceId.Remove(packet.Id.ToUpperInvariant());
					}

					// see if we know anything about the device (and if it's one we care about)
					stage = "find user";
					// Devices that belong to no current CdcUser are ignored; the device identifier
					// is compared case-insensitively.
					CdcUser user = CdcUsers.FirstOrDefault(delegate(CdcUser u) { return u.UCDeviceIdentifier.Equals(deviceId, StringComparison.OrdinalIgnoreCase); });
					if (user == null)
					{
						Log(TraceEventType.Warning, msg_MONITOR, string.Format("Ignoring connection {0} because device {1} is unknown", eventName, deviceId));
					}
					else
					{
						// add the call information
						stage = "get call id";
						string callId = packet.get_Value("Values\\CallId", null).ToString();
						UCCallInfo callInfo = null;
						stage = "find call";
						// Call data is present only if a CALLS event for this call id was handled
						// earlier in the queue. A connection handled before its call is passed on
						// without the extra fields.
						if (string.IsNullOrEmpty(callId) || !UCCallInfo.ContainsKey(callId))
						{
							Log(TraceEventType.Verbose, msg_MONITOR, string.Format("Cannot add call info to connection because call '{0}' is not known", callId));
						}
						else
						{
							stage = "add call info";
							callInfo = UCCallInfo[callId];
							// The packet is changed in place. Caller number, called number, start
							// time and an External flag of "1" or "0" are added before the packet
							// is handed on.
							packet.set_Value("Values\\CallerTel", null, callInfo.CallerTel);
							packet.set_Value("Values\\CalledTel", null, callInfo.CalledTel);
							packet.set_Value("Values\\CallStart", null, callInfo.Start);
							packet.set_Value("Values\\External", null, (callInfo.External) ? "1" : "0");
						}

						// if it's disconnected mark it as such
						stage = "check event";
						// A REMOVE always reaches the user with State DISCONNECTED, whatever state
						// the removed connection last reported.
						if ("REMOVE".Equals(eventName, StringComparison.OrdinalIgnoreCase))
						{
							Log(TraceEventType.Information, msg_MONITOR, "Overriding state to DISCONNECTED because connection is removed");
							stage = "set state DISCONNECTED";
							packet.set_Value("Values\\State", null, "DISCONNECTED");
						}

						// pass the connection to the CDC user to process
						stage = "enqueue event";
						// The user receives the enriched packet stamped with the local time.
						user.EnqueueConnectionEvent(DateTimeOffset.Now, packet);
					}
				}

				// update debug window
				stage = "update debug";
				// The window is updated only when it exists, has been created, is not disposed and
				// is visible. ConnectionEvent is called directly on this thread.
				if ((debug != null) && debug.Created && !debug.IsDisposed && debug.Visible)
				{
					debug.ConnectionEvent(eventName, packet);
				}
			}
			catch (Exception ex)
			{
				Log(TraceEventType.Critical, msg_MAIN, "Exception while updating connections at " + stage + ": " + ex.ToString());
			}
		}

		/// <summary>
		/// update device monitor
		/// </summary>
		private static void UpdateDevices(string eventName, dbPacket packet)
		{
			try
			{
				// For device monitor packets the packet Id is the UC device identifier, the value
				// that CdcUser.UCDeviceIdentifier is compared with.
				string userId = packet.Id;
				Log(TraceEventType.Verbose, msg_MONITOR, string.Format("{0} user: {1}", eventName, userId));

				// Event names other than the four below match no case and are ignored.
				switch (eventName.ToUpperInvariant())
				{
					case "INITIAL":
					case "ADD":
						// INITIAL and ADD packets keep their fields in the Values sub-packet. A
						// device already OFFLINE is not made into a user here.
						packet = packet.get_SubPacket("Values", false);
						if (packet.get_Value("State", null).ToString().Equals("OFFLINE", StringComparison.OrdinalIgnoreCase))
						{
							Log(TraceEventType.Information, msg_MONITOR, string.Format("Ignoring new OFFLINE User {0}", userId));
						}
						else
						{
							AddCdcUser(packet);
						}
						break;

					case "REMOVE":
						// Find returns null for an unknown device, and RemoveCdcUser does nothing
						// with null.
						RemoveCdcUser(CdcUsers.Find(delegate(CdcUser u) { return u.UCDeviceIdentifier.Equals(userId, StringComparison.OrdinalIgnoreCase); }));
						break;

					case "UPDATE":
						UpdateCdcUser(packet.get_SubPacket("Values", false));
						break;
				}
			}
			catch (Exception ex)
			{
				Log(TraceEventType.Critical, msg_MAIN, "Exception while updating devices: " + ex.ToString());
			}
		}

		/// <summary>
		/// Keeps UCCallInfo in step with the CALLS monitor. For example, ADD for id c1 creates an
		/// entry, UPDATE for c1 passes the packet to its Update, and REMOVE for c1 deletes it. A
		/// REMOVE for an id never seen leaves callInfo null and changes nothing.
		/// </summary>
		private static void UpdateCalls(string eventName, dbPacket packet)
		{
			try
			{
				Log(TraceEventType.Verbose, msg_MONITOR, string.Format("Call {0}: ", eventName) + packet.Id);
				UCCallInfo callInfo = null;
				string callId = packet.Id;

				// store the call information
				if (string.IsNullOrEmpty(callId))
				{
					Log(TraceEventType.Warning, msg_MONITOR, string.Format("Ignoring call {0} as id is missing", eventName));
				}
				else
				{
					if (UCCallInfo.ContainsKey(callId))
					{
						Log(TraceEventType.Verbose, msg_MONITOR, "Call is already known");
						callInfo = UCCallInfo[callId];
					}
					else if (!"REMOVE".Equals(eventName, StringComparison.OrdinalIgnoreCase))
					{
						callInfo = new UCCallInfo();
						callInfo.Id = callId;
						Log(TraceEventType.Information, msg_MONITOR, "Adding new call. Number of CTI calls before add: " + UCCallInfo.Count);
						UCCallInfo.Add(callId, callInfo);
					}
					if (callInfo != null)
					{
						if ("REMOVE".Equals(eventName, StringComparison.OrdinalIgnoreCase))
						{
							Log(TraceEventType.Information, msg_MONITOR, string.Format("Removing call {0}. Number of CTI calls before remove: {1}", callId, UCCallInfo.Count));
							UCCallInfo.Remove(callId);
						}
						else
						{
							// The stored entry is what UpdateConnections later reads, by call id,
							// to enrich connection packets.
							callInfo.Update(packet, eventName);
						}
					}
				}

				// update debug window
				if ((debug != null) && debug.Created && !debug.IsDisposed && debug.Visible)
				{
					// For a REMOVE, the window receives the removed entry, or null if the call was
					// unknown.
					debug.CallEvent(eventName, callInfo);
				}
			}
			catch (Exception ex)
			{
				Log(TraceEventType.Critical, msg_MAIN, "Exception while updating calls: " + ex.ToString());
			}
		}

		/// <summary>
		/// Follows the same pattern as the response handler but stores the monitor id and event
		/// name. AddPendingCall also calls it directly, so its synthetic events take the same
		/// queued path as server events.
		/// </summary>
		private static void Session_AsyncMonitor(string sMonitorId, string sEventName, dbPacket xPacket)
		{
			// add event to queue
			try
			{
				Log(TraceEventType.Verbose, msg_UC, string.Format("Monitor {0}.{1}: {2}", sMonitorId, sEventName, xPacket.OuterXml));
				if (!eventQueue.IsAddingCompleted)
				{
					dbPacket packet = new dbPacket("AsyncMonitor");
					packet.set_Value("MonitorId", null, sMonitorId);
					packet.set_Value("EventName", null, sEventName);
					if (xPacket != null)
					{
						packet.Append(xPacket);
					}
					eventQueue.Add(packet);
					Log(TraceEventType.Verbose, msg_QUEUE, "Added monitor to queue. Queue length is now " + eventQueue.Count);
				}
				else
				{
					Log(TraceEventType.Verbose, msg_QUEUE, "Not adding monitor to queue, system is stopping.");
				}
			}
			catch (Exception ex)
			{
				Log(TraceEventType.Critical, msg_UC, "Exception handling monitor event from UC Server: " + ex.ToString());
			}
		}

		private static dbResult MonitorDevices()
		{
			// DEVS is the id that ProcessAsyncMonitor routes to UpdateDevices. The monitor id is
			// passed by reference, and the trace line after the call shows its value as it then
			// stands.
			string monitorId = "DEVS";
			dbFilter filter = new dbFilter("ClassType=DE");
			dbEvents events = new dbEvents("ShortName,State,TENANT\\ShortName,EQUIPMENT\\PBXType");
			Log(TraceEventType.Information, msg_UC, string.Format("Session.dbMonitor({0}, {1}, [{2}], [{3}], [{4}], {5})...", "DEVICE", monitorId, filter, events, Constants.UC.DeviceFields, Constants.UC.MonitorOptions));
			dbResult result = session.dbMonitor("DEVICE", ref monitorId, filter, events, Constants.UC.DeviceFields, Constants.UC.MonitorOptions);
			Log(TraceEventType.Verbose, msg_UC, string.Format("...Session.dbMonitor({0}): {1}", monitorId, result.OuterXml));
			// The result is returned, but RequestResource does not inspect it.
			return result;
		}

		private static void MonitorCallsAndConnections()
		{
			try
			{
				// CALLS and CONNS are the ids that ProcessAsyncMonitor routes to UpdateCalls and
				// UpdateConnections. Both monitors use All for filter and events.
				string monitorId = "CALLS";
				Log(TraceEventType.Information, msg_UC, string.Format("Session.dbMonitor({0}, {1}, All, All, [{2}], {3})...", "CALL", monitorId, Constants.UC.CallFields, Constants.UC.MonitorOptions));
				dbResult result = session.dbMonitor("CALL", ref monitorId, new dbFilter("All"), new dbEvents("All"), Constants.UC.CallFields, Constants.UC.MonitorOptions);
				Log(TraceEventType.Verbose, msg_UC, string.Format("...Session.dbMonitor({0}): {1}", monitorId, result.OuterXml));

				monitorId = "CONNS";
				Log(TraceEventType.Information, msg_UC, string.Format("Session.dbMonitor({0}, {1}, All, All, [{2}], {3})...", "CONNECTION", monitorId, Constants.UC.ConnectionFields, Constants.UC.MonitorOptions));
				result = session.dbMonitor("CONNECTION", ref monitorId, new dbFilter("All"), new dbEvents("All"), Constants.UC.ConnectionFields, Constants.UC.MonitorOptions);
				Log(TraceEventType.Verbose, msg_UC, string.Format("...Session.dbMonitor({0}): {1}", monitorId, result.OuterXml));
			}
			catch (Exception ex)
			{
				// A failure here is logged at Error level and does not stop the device monitor
				// that was already started.
				Log(TraceEventType.Error, msg_UC, "Exception while monitoring calls and connections: " + ex.ToString());
			}
		}

		/// <summary>
		/// try to host the service
		/// </summary>
		private static dbResult HostService()
		{
			Log(TraceEventType.Information, msg_UC, string.Format("Session.dbHost({0}, {1}, {2})...", "SYSTEMPAGE", "SERVICE", "PARTNERGATEWAY"));
			// ProcessAsyncEvent reads RowsAffected from this result: a null result, or zero rows,
			// leads to a disconnect.
			dbResult result = session.dbHost("SYSTEMPAGE", "SERVICE", new dbHosts("PARTNERGATEWAY"));
			Log(TraceEventType.Verbose, msg_UC, string.Format("...Session.dbHost({0}): {1}", "SERVICE", result.OuterXml));
			return result;
		}

		/// <summary>
		/// get the settings from the UC configuration page
		/// </summary>
		private static dbResult GetServiceSettings()
		{
			Log(TraceEventType.Information, msg_UC, string.Format("Session.dbGet({0}, Id={1})...", "SYSTEMPAGE", "PARTNERGATEWAY"));
			dbResult result = session.dbGet("SYSTEMPAGE", new dbFilter("Id=PARTNERGATEWAY"));
			Log(TraceEventType.Verbose, msg_UC, string.Format("...Session.dbGet({0}): {1}", "PARTNERGATEWAY", result.OuterXml));
			// On success each private field is filled, with the same default its property uses as
			// the fallback for a missing value. On failure the fields keep their values and the
			// properties supply defaults. This runs before RequestResource, so users created
			// afterwards see the loaded settings.
			if (result.Success)
			{
				switchWebServiceUrl = result.FirstEntity.get_Value("CdcSwitchWebServiceUrl", "https://switch.example/Switch/Switch.asmx").ToString();
				defaultCdcWebServiceUrl = result.FirstEntity.get_Value("DefaultCdcWebServiceUrl", "https://cti.example/CtiWebService/CtiWebService.asmx").ToString();
				userIdMatch = result.FirstEntity.get_Value("UserIdMatch", "^(.*)").ToString();
				userIdReplace = result.FirstEntity.get_Value("UserIdReplace", "$1").ToString();
				defaultSoftphoneVersion = result.FirstEntity.get_Value("DefaultSoftphoneVersion", "1.0").ToString();
				Log(TraceEventType.Information, msg_MAIN, string.Format("Got settings: CdcSwitchWebServiceUrl = {0}; DefaultCdcWebServiceUrl = {1}; UserIdMatch = {2}; UserIdReplace = {3}; DefaultSoftphoneVersion = {4}", switchWebServiceUrl, defaultCdcWebServiceUrl, userIdMatch, userIdReplace, defaultSoftphoneVersion));
			}
			return result;
		}

		/// <summary>
		/// update a (hopefully) existing CDC user
		/// </summary>
		private static void UpdateCdcUser(dbPacket values)
		{
			try
			{
				// A device that has gone OFFLINE is treated as a removal. Otherwise user name,
				// softphone version and password are recomputed as AddCdcUser does and compared
				// with the stored values.
				CdcUser user = CdcUsers.Find(delegate(CdcUser u) { return u.UCDeviceIdentifier.Equals(values.Id, StringComparison.OrdinalIgnoreCase); });
				if (user != null)
				{
					if (values.get_Value("State", null).ToString().Equals("OFFLINE", StringComparison.OrdinalIgnoreCase))
					{
						// treat it as a delete
						Log(TraceEventType.Information, msg_USER, string.Format("User {0} has gone OFFLINE", user.UCDeviceIdentifier));
						RemoveCdcUser(user);
					}
					else
					{
						// something changed (e.g. name or password)
						bool changed = false;
						// Example: ShortName "ext1234", match "^ext(\d+)$", replace "$1" and
						// tenant "t1" give "1234@t1". A missing ShortName falls back to "x".
						string username = Regex.Replace(values.get_Value("ShortName", "x").ToString(), UserIdMatch, UserIdReplace, RegexOptions.Compiled);
						string tenant = values.get_Value("TENANT\\ShortName", null).ToString();
						if (!string.IsNullOrEmpty(tenant))
						{
							username += "@" + tenant;
						}
						if (!user.User.Equals(username, StringComparison.OrdinalIgnoreCase))
						{
							changed = true;
							user.User = username;
						}
						string softphoneVersion = values.get_Value("CdcSoftphoneVersion", null).ToString();
						if (string.IsNullOrEmpty(softphoneVersion))
						{
							softphoneVersion = DefaultSoftphoneVersion;
						}
						if (!user.SoftphoneVersion.Equals(softphoneVersion, StringComparison.OrdinalIgnoreCase))
						{
							changed = true;
							user.SoftphoneVersion = softphoneVersion;
						}
						string password = values.get_Value("CdcPassword", null).ToString();
						// User name and version are compared ignoring case, but the password is
						// compared ordinally, so a change of letter case alone counts as a change.
						if (!user.Password.Equals(password, StringComparison.Ordinal))
						{
							changed = true;
							user.Password = password;
						}
						if (changed)
						{
							Log(TraceEventType.Verbose, msg_USER, string.Format("Updated user {0} to {1} v{2}", user.UCDeviceIdentifier, user.User, user.SoftphoneVersion));
							// Any change queues a GetWebServiceUrl action, with a UTC timestamp,
							// for the user to process.
							user.EnqueueAction(DateTimeOffset.UtcNow, CdcUser.UserActionName.GetWebServiceUrl);
						}
						else
						{
							Log(TraceEventType.Verbose, msg_USER, "User updated but nothing interesting changed.");
						}
					}
				}
				else
				{
					Log(TraceEventType.Warning, msg_USER, "Cannot update unknown user. Will add them instead: " + values.OuterXml);
					// An update for a device without a user is handled as an add, which still
					// applies the user limit.
					AddCdcUser(values);
				}
			}
			catch (Exception ex)
			{
				Log(TraceEventType.Critical, msg_MAIN, "Exception while updating CDC user: " + ex.ToString());
			}
		}

		/// <summary>
		/// delete a user
		/// </summary>
		private static void RemoveCdcUser(CdcUser user)
		{
			try
			{
				if (user != null)
				{
					Log(TraceEventType.Information, msg_USER, "Removing user: " + user.UCDeviceIdentifier);
					user.CdcWebServiceUrl = ""; // so it doesn't retry
					// The user's number goes back into the pool, so GetNextUserNumber can hand it
					// to the next new user.
					freeUserNumbers.Enqueue(user.UserNumber);
					CdcUsers.Remove(user);
					Log(TraceEventType.Verbose, msg_USER, "User count is now " + CdcUsers.Count);
					user.Dispose();
				}
			}
			catch (Exception ex)
			{
				Log(TraceEventType.Critical, msg_MAIN, "Exception while removing CDC user: " + ex.ToString());
			}
		}

		/// <summary>
		/// give out the next free user number (most likely sequentially)
		/// </summary>
		public static int GetNextUserNumber()
		{
			// Numbers freed by removals are reused first, in the order they were freed; otherwise
			// the next number is one more than the current user count. Example: with users 1, 2
			// and 3, removing 2 leaves count 2 and pool {2}, so the next call returns 2. With an
			// empty pool and 3 users, the next call returns 4.
			if (freeUserNumbers == null) freeUserNumbers = new Queue<int>();
			if (freeUserNumbers.Count == 0)
			{
				return (CdcUsers.Count + 1);
			}
			return freeUserNumbers.Dequeue();
		}

		/// <summary>
		/// add a new CDC user
		/// </summary>
		private static void AddCdcUser(dbPacket packet)
		{
			try
			{
				// CdcUsers is created only when RequestResource succeeds, so device events handled
				// before then add nothing.
				if (CdcUsers != null)
				{
					string userId = packet.Id;
					// The limit compares against the users currently held, so each removal frees a
					// slot.
					if (CdcUsers.Count < maxUsers)
					{
						string softphoneVersion = packet.get_Value("CdcSoftphoneVersion", null).ToString();
						if (string.IsNullOrEmpty(softphoneVersion))
						{
							softphoneVersion = DefaultSoftphoneVersion;
						}
						string username = Regex.Replace(packet.get_Value("ShortName", "x").ToString(), UserIdMatch, UserIdReplace, RegexOptions.Compiled);
						string tenant = packet.get_Value("TENANT\\ShortName", null).ToString();
						if (!string.IsNullOrEmpty(tenant))
						{
							username += "@" + tenant;
						}
						string password = packet.get_Value("CdcPassword", null).ToString();
						string webserviceUrl = packet.get_Value("CdcWebServiceUrl", null).ToString();
						string pbxType = packet.get_Value("EQUIPMENT\\PBXType", null).ToString();
						int lastCdcCallId = 0;
						// A missing or unparseable CdcLastCallId leaves lastCdcCallId at 0,
						// because TryParse writes 0 on failure.
						int.TryParse(packet.get_Value("CdcLastCallId", null).ToString(), out lastCdcCallId);

						Log(TraceEventType.Information, msg_USER, string.Format("Adding user {0} as {1}", userId, username));
						// The new user is handed the shared UC session, with the name and version
						// derived as in UpdateCdcUser.
						CdcUser user = new CdcUser(username, password, webserviceUrl, userId, softphoneVersion, pbxType, lastCdcCallId, session);
						CdcUsers.Add(user);
						Log(TraceEventType.Verbose, msg_USER, "User count is now " + CdcUsers.Count);
					}
					else
					{
						Log(TraceEventType.Error, msg_USER, string.Format("Cannot add user {0} because there are no more available licenses.", userId));
					}
				}
			}
			catch (Exception ex)
			{
				Log(TraceEventType.Critical, msg_MAIN, "Exception while adding CDC user: " + ex.ToString());
			}
		}

		/// <summary>
		/// set the service state in the service record
		/// </summary>
		private static dbResult SetServiceState(string state)
		{
			dbValues values = new dbValues();
			((dbPacket)values).set_Value("State", null, state);
			Log(TraceEventType.Information, msg_UC, string.Format("Session.dbSet({0}, Id={1}, {2})...", "SYSTEMPAGE", "PARTNERGATEWAY", ((dbPacket)values).DebugOutput(string.Empty)));
			dbResult result = session.dbSet("SYSTEMPAGE", new dbFilter("Id=PARTNERGATEWAY"), values);
			Log(TraceEventType.Verbose, msg_UC, string.Format("...Session.dbSet({0}={1}): {2}", "SYSTEMPAGE", state, result.OuterXml));
			return result;
		}

		/// <summary>
		/// request resources
		/// </summary>
		private static void RequestResource()
		{
			try
			{
				Log(TraceEventType.Information, msg_UC, string.Format("Session.RequestResource({0}, 999)...", "SDK"));
				dbResult result = session.RequestResource("SDK", 999, "");
				Log(TraceEventType.Verbose, msg_UC, string.Format("...Session.RequestResource({0}, 999): {1}", "SDK", result.OuterXml));
				// Only a successful result creates the user list and starts the monitors. A Count
				// that does not parse is logged.
				if (result.Success)
				{
					if (!int.TryParse(result.get_Value("Count", 0).ToString(), out maxUsers))
					{
						Log(TraceEventType.Error, msg_MAIN, "RequestResource did not return a valid count");
					}

					// we allocate candidate devices/connections to CDC users
					CdcUsers = new List<CdcUser>();

					// we count up to the max, but since we track the UC device state we only count devices that are online/busy
					maxUsers = 9999;

					// start monitoring for users (to determine candidates)
					MonitorDevices();

					// start monitoring connections and calls
					MonitorCallsAndConnections();
				}
			}
			catch (Exception ex)
			{
				Log(TraceEventType.Critical, msg_MAIN, "Exception while requesting resource: " + ex.ToString());
			}
		}

		private static void ProcessAsyncEvent(string category, string name, dbPacket packet)
		{
			// stage is included in the exception log to show which branch failed.
			string stage = "at start";
			try
			{
				stage = "at category check";
				if (category == null)
				{
					Log(TraceEventType.Warning, msg_UC, "Cannot process a null event: " + packet);
					return;
				}
				stage = "at name check";
				if (name == null)
				{
					Log(TraceEventType.Warning, msg_UC, string.Format("Cannot process a null '{0}' event: {1}", category, packet));
					return;
				}

				stage = "at category switch";
				switch (category.ToUpperInvariant())
				{
					case "SYSTEM":
						stage = "at system name switch";
						switch (name.ToUpperInvariant())
						{
							case "DISCONNECTED":
							case "CONNECTIONFAILED":
								stage = "at connection failure";
								// Disconnect and connection failure are only logged; no reconnect
								// is started here.
								Log(TraceEventType.Warning, msg_UC, string.Format("Not connected to UC Server '{0}' because {1}", session.Server, name));
								break;

							case "READY":
								Log(TraceEventType.Information, msg_UC, "UCServer is ready: " + session.Server);

								// host the service
								stage = "at host service";
								// On READY, startup runs in this order: host the service, then, on
								// success, mark it ONLINE, load settings and request the resource.
								// Users created from device events depend on those settings and on
								// the list that RequestResource creates.
								dbResult hostResult = HostService();
								int rowsAffected = 0;
								if (hostResult == null)
								{
									stage = "at host service failure";
									Log(TraceEventType.Critical, msg_UC, string.Format("Could not host the {0} service. Unknown failure", "PARTNERGATEWAY"));
									Log(TraceEventType.Information, msg_UC, "Session.Disconnect()");
									session.Disconnect();
									// will eventually result in a Disconnected async event
								}
								else
								{
									stage = "at service check";
									// A missing or unparseable RowsAffected stays 0 and is treated
									// as a failure to host.
									int.TryParse(hostResult.get_Value("RowsAffected", "0").ToString(), out rowsAffected);
									if (rowsAffected > 0)
									{
										// service is hosted

										// mark the service state as online in the database
										stage = "at set service state";
										SetServiceState("ONLINE");

										// get the settings from the configuration
										stage = "at get service settings";
										GetServiceSettings();

										// request the client resource (this will monitor the users)
										stage = "at request resource";
										RequestResource();
									}
									else
									{
										stage = "at service host failure";
										Log(TraceEventType.Critical, msg_UC, string.Format("Could not host the {0} service. {1}", "PARTNERGATEWAY", hostResult.ErrorText));
										Log(TraceEventType.Information, msg_UC, "Session.Disconnect()");
										session.Disconnect();
										// will eventually result in a Disconnected async event
									}
								}
								break;

							case "CONNECTED":
								stage = "at connected";
								Log(TraceEventType.Information, msg_UC, "Connected to UC Server: " + session.Server);
								break;

							default:
								stage = "at unknown system event";
								Log(TraceEventType.Warning, msg_UC, string.Format("Ignoring unknown System event: {0}", name));
								break;
						}
						break;

					case "GENERAL":
						stage = "at general name switch";
						switch (name.ToUpperInvariant())
						{
							case "PING":
							// General events with an empty name are ignored along with pings.
							case "":
								// ignore pings
								break;

							default:
								Log(TraceEventType.Warning, msg_UC, string.Format("Ignoring unknown General event: {0}", name));
								break;
						}
						break;

					default:
						stage = "at unrecognized category";
						Log(TraceEventType.Warning, msg_UC, string.Format("Ignoring unknown event: {0}|{1}", category, name));
						break;
				}
			}
			catch (Exception ex)
			{
				Log(TraceEventType.Critical, msg_MAIN, "Exception while processing async event " + stage + ": " + ex.ToString());
			}
		}

		private static void Session_AsyncEvent(string sEventCategory, string sEventName, dbPacket xPacket)
		{
			// add event to queue
			try
			{
				// The event packet may be null. It is then logged as empty, and the queued wrapper
				// carries only the category and name.
				Log(TraceEventType.Verbose, msg_UC, string.Format("Event {0}.{1}: {2}", sEventCategory, sEventName, (xPacket != null) ? xPacket.OuterXml : string.Empty));
				if (!eventQueue.IsAddingCompleted)
				{
					dbPacket packet = new dbPacket("AsyncEvent");
					packet.set_Value("Category", null, sEventCategory);
					packet.set_Value("Name", null, sEventName);
					if (xPacket != null)
					{
						packet.Append(xPacket);
					}
					eventQueue.Add(packet);
					Log(TraceEventType.Verbose, msg_QUEUE, "Added event to queue. Queue length is now " + eventQueue.Count);
				}
				else
				{
					Log(TraceEventType.Verbose, msg_QUEUE, "Not adding event to queue, system is stopping.");
				}
			}
			catch (Exception ex)
			{
				// This catch uses the two-argument overload, so it is logged under the msg_INFO
				// id.
				Log(TraceEventType.Error, "Exception handling event from UC Server: " + ex.ToString());
			}
		}

		/// <summary>
		/// Builds a CALLS ADD packet and a CONNS ADD packet shaped like server monitor events and
		/// queues them, call first. When the connection is handled, UpdateConnections can then find
		/// the call in UCCallInfo and route the packet to the user whose device is deviceId. Both
		/// start in state PENDING with direction "O".
		/// </summary>
		public static void AddPendingCall(string deviceId, string destination, string callId, string connectionId, string caller)
		{
			try
			{
				// call
				Log(TraceEventType.Information, msg_MAIN, "Adding pending call with id " + callId);
				dbPacket packet = new dbPacket("Packet");
				packet.set_Attribute("type", null, "Event");
				packet.set_Value("Event", null, "ADD");
				packet.set_Value("EntityName", null, "CALL");
				packet.set_Value("MonitorId", null, "CALLS");
				packet.set_Value("Id", null, callId);
				dbPacket values = packet.get_SubPacket("Values", true);
				values.set_Attribute("Type", null, "CALL");
				values.set_Value("Id", null, callId);
				values.set_Value("CalledContact\\Tel", null, destination);
				values.set_Value("CallerContact\\Tel", null, caller);
				values.set_Value("Direction", null, "O");
				values.set_Value("External", null, "?");
				values.set_Value("Start", null, DateTimeOffset.UtcNow);
				values.set_Value("State", null, "PENDING");
				// Queuing instead of processing here means the method can be called from any
				// thread, and the pending call takes its place in order among real server events.
				Session_AsyncMonitor("CALLS", "ADD", packet);

				// connection
				packet = new dbPacket("Packet");
				packet.set_Attribute("type", null, "Event");
				packet.set_Value("Event", null, "ADD");
				packet.set_Value("EntityName", null, "CONNECTION");
				packet.set_Value("MonitorId", null, "CONNS");
				packet.set_Value("Id", null, connectionId);
				values = packet.get_SubPacket("Values", true);
				values.set_Attribute("Type", null, "CONNECTION");
				values.set_Value("Id", null, connectionId);
				values.set_Value("Start", null, DateTimeOffset.UtcNow);
				// DeviceId is set explicitly, so UpdateConnections can match the user without
				// relying on a saved mapping.
				values.set_Value("DeviceId", null, deviceId);
				values.set_Value("Direction", null, "O");
				values.set_Value("CallId", null, callId);
				values.set_Value("Completed", null, "0");
				values.set_Value("State", null, "PENDING");
				// The connection is queued after the call, so UpdateCalls has stored the call by
				// the time the connection is handled.
				Session_AsyncMonitor("CONNS", "ADD", packet);
			}
			catch (Exception ex)
			{
				Log(TraceEventType.Critical, msg_MAIN, "Exception while adding pending call: " + ex.ToString());
			}
		}
	}
}
