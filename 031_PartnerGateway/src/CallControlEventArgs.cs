/*
 * Event data carrying a call identifier and a number, both null until assigned.
 */
using System;

namespace PartnerGateway
{
	public class CallControlEventArgs : EventArgs
	{
		public string CallId { get; set; }
		public string Number { get; set; }
		public CallControlEventArgs() {}
	}
}
