/*
 * Implements the IDeviceTelephony contract as an object whose working parts are three settable
 * properties and two public methods that raise its events on demand. A caller subscribes to
 * PendingEvent or DeviceEvent, then calls OnPendingEvent or OnDeviceEvent, and the given dbResult
 * or dbPacket is handed to the handlers synchronously, on the calling thread. The properties and
 * the events share no state: State, Id and Disabled are stored and returned with no validation and
 * no change notification.
 */
using System;
using UCClient;
using UCClient.Interfaces;

namespace UCCA
{
    /// <summary>
    /// Declared internal, so only code in the same assembly can create it; the event handler types
    /// it exposes come from IDevice, which the region names also group the members under.
    /// </summary>
    internal class FakeCommon : IDeviceTelephony
    {
        /// <summary>
        /// Auto-property with no checks; starts as null until a caller assigns it.
        /// </summary>
        public string State { get; set; }
        /// <summary>
        /// Auto-property with no checks; starts as null, and nothing here keeps it unique or
        /// non-empty.
        /// </summary>
        public string Id { get; set; }
        /// <summary>
        /// Plain stored flag, false by default; no other member in this class reads it, so setting
        /// it changes no behaviour here.
        /// </summary>
        public bool Disabled { get; set; }

        /// <summary>
        /// Raises PendingEvent with pendingData exactly as given, null included; the
        /// null-conditional call makes this a no-op when nothing is subscribed, and handlers run in
        /// subscription order, so an exception from one handler stops the later ones and surfaces
        /// to this method's caller.
        /// </summary>
        public void OnPendingEvent(dbResult pendingData)
        {
            PendingEvent?.Invoke(pendingData);
        }

        /// <summary>
        /// Same pattern as OnPendingEvent but for DeviceEvent: a no-op with no subscribers,
        /// otherwise each handler receives the same deviceData object in turn and any handler
        /// exception propagates to the caller.
        /// </summary>
        public void OnDeviceEvent(dbPacket deviceData)
        {
            DeviceEvent?.Invoke(deviceData);
        }

        #region IDevice Related

        public ValidationResult ValidateDestination(string sDestination, bool bStyleOnly)
        {
            throw new NotImplementedException();
        }

        public dbPacket GetActions(dbPacket oEntity, string sEntityType)
        {
            throw new NotImplementedException();
        }

        public dbResult Search(string sType, dbPacket Filter)
        {
            throw new NotImplementedException();
        }

        public dbResult Save(string sType, string sEntityId, dbPacket xValues)
        {
            throw new NotImplementedException();
        }

        public dbResult Delete(string sType, string sEntityId)
        {
            throw new NotImplementedException();
        }

        #endregion

        #region IComponent Related

        public dbResult Initialize(dbPacket Config)
        {
            throw new NotImplementedException();
        }

        public dbResult Configure(dbPacket Config)
        {
            throw new NotImplementedException();
        }

        public dbResult Load()
        {
            throw new NotImplementedException();
        }

        public dbResult Unload()
        {
            throw new NotImplementedException();
        }

        public object GetProperty(string sProperty)
        {
            throw new NotImplementedException();
        }

        public System.Drawing.Image GetPicture(string sPicture)
        {
            throw new NotImplementedException();
        }

        public System.Drawing.Image GetPicture(string sPicture, string sState)
        {
            throw new NotImplementedException();
        }

        public void SetProperty(string sProperty, object sValue)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Field-like events can only be invoked from inside this class, which is why
        /// OnPendingEvent and OnDeviceEvent exist as public entry points; handlers must match the
        /// delegate signatures declared on IDevice.
        /// </summary>
        public event IDevice.PendingEventEventHandler PendingEvent;
        public event IDevice.DeviceEventEventHandler DeviceEvent;

        #endregion

        #region IDeviceTelephony Related

        public string GetHeldConnectionId(string sConsultId)
        {
            throw new NotImplementedException();
        }

        public string GetConnectionId(string sState)
        {
            throw new NotImplementedException();
        }

        public dbResult GetCalls(dbPacket Filter, int iMaxRows, int iPageNo)
        {
            throw new NotImplementedException();
        }

        public dbResult MakeCall(string Number, string sCustom = "")
        {
            throw new NotImplementedException();
        }

        public dbResult Feature(string Code, string sState)
        {
            throw new NotImplementedException();
        }

        public dbResult Pickup(string Number)
        {
            throw new NotImplementedException();
        }

        public dbResult Answer(string ConnectionId)
        {
            throw new NotImplementedException();
        }

        public dbResult Hangup(string ConnectionId)
        {
            throw new NotImplementedException();
        }

        public dbResult Hold(string ConnectionId)
        {
            throw new NotImplementedException();
        }

        public dbResult Unhold(string ConnectionId)
        {
            throw new NotImplementedException();
        }

        public dbResult TransferBlind(string ConnectionId, string Number)
        {
            throw new NotImplementedException();
        }

        public dbResult TransferVM(string ConnectionId, string Number)
        {
            throw new NotImplementedException();
        }

        public dbResult Deflect(string ConnectionId, string Number)
        {
            throw new NotImplementedException();
        }

        public dbResult SetupTransfer(string ConnectionId, string Number)
        {
            throw new NotImplementedException();
        }

        public dbResult SetupConference(string ConnectionId, string Number)
        {
            throw new NotImplementedException();
        }

        public dbResult TransferCancel(string ConnectionId, string ConsultId)
        {
            throw new NotImplementedException();
        }

        public dbResult TransferComplete(string ConnectionId, string ConsultId)
        {
            throw new NotImplementedException();
        }

        public dbResult ConferenceComplete(string ConnectionId, string ConsultId)
        {
            throw new NotImplementedException();
        }

        public dbResult SendDTMF(string ConnectionId, string DTMF)
        {
            throw new NotImplementedException();
        }

        public dbResult RecordStart(string ConnectionId, string Filename)
        {
            throw new NotImplementedException();
        }

        public dbResult RecordStop(string ConnectionId)
        {
            throw new NotImplementedException();
        }

        public dbResult RecordSuspend(string ConnectionId)
        {
            throw new NotImplementedException();
        }

        public dbResult RecordResume(string ConnectionId)
        {
            throw new NotImplementedException();
        }

        public dbResult AgentLogin(string sAgent, string sGroup, string sPassword)
        {
            throw new NotImplementedException();
        }

        public dbResult AgentChangeState(string sAgent, string sState)
        {
            throw new NotImplementedException();
        }

        public dbResult AgentLogout(string sAgent, string sGroup)
        {
            throw new NotImplementedException();
        }

        #endregion
    }
}
