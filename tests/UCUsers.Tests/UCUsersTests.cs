/*
 * Runs the service's engine against a live server shared through ServiceFixture, with requests
 * sent as an administrator over Client. Results are read from the server's answers and from the
 * engine's own user list. Some tests call private members of UCServerUsers through reflection to
 * trigger a reconnect fetch or feed in a response. The last test needs no server and checks how
 * AppointmentEvent maps free/busy states and sorts.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Threading;
using Microsoft.Exchange.WebServices.Data;
using Xunit;

namespace UCUsers.Tests
{
    /// <summary>
    /// Joining the "Service" collection makes xUnit build one ServiceFixture for all these tests
    /// and keep them from running in parallel with each other.
    /// </summary>
    [Collection("Service")]
    public class UCUsersTests
    {
        private readonly ServiceFixture service;

        public UCUsersTests(ServiceFixture service)
        {
            this.service = service;
        }

        [Fact]
        public void StartHostsTheSystemPages()
        {
            Assert.True(service.Online);
        }

        [Fact]
        public void UsersAreLoadedAndFollowTheServer()
        {
            Assert.NotNull(service.User("ANN"));
            using (var admin = new Client(true))
            {
                admin.Request("<Entity>User</Entity><Command>Create</Command><Values><ShortName>BOB</ShortName><Name>Bob</Name></Values>");
                // The engine learns of the new user only through the server, so the test polls its
                // list for up to 10 s; on timeout SpinUntil returns false and the assert fails.
                Assert.True(SpinWait.SpinUntil(() => service.User("BOB") != null, 10000));
                admin.Request("<Entity>User</Entity><Command>Set</Command><Filter><ShortName>BOB</ShortName></Filter><Values><Department>Sales</Department></Values>");
                // ?. keeps the poll going while BOB is not yet in the list, instead of throwing.
                Assert.True(SpinWait.SpinUntil(() => service.User("BOB")?.get_Value("Department", "").ToString() == "Sales", 10000));
            }
        }

        [Fact]
        public void UsersAreNotAddedAgainWhenTheListIsFetchedAgain()
        {
            Assert.NotNull(service.User("ANN"));
            int count = service.Users.Count;
            // as on the server's READY after a reconnect
            typeof(UCServerUsers).GetMethod("GetUCUsers", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(service.Users, null);
            // This waits up to 3 s for any change, so a late duplicate would still show up. The
            // test passes only if the count stays the same.
            SpinWait.SpinUntil(() => service.Users.Count != count, 3000);
            Assert.Equal(count, service.Users.Count);
        }

        [Fact]
        public void AStateAnswerForAUserNoLongerListedEndsTheWait()
        {
            // This simulates one outstanding change. The assert expects the counter back at zero,
            // so it assumes nothing else was pending.
            service.Users.PendingChanges++;
            var answer = new UCClient.dbPacket("AsyncResponse");
            answer.set_Value("Packet\\Result", null, "SUCCESS");
            typeof(UCServerUsers).GetMethod("ProcessUCResponse", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                .Invoke(service.Users, new object[] { "UserState:" + Guid.NewGuid() + "=BUSY", answer });
            Assert.Equal(0, service.Users.PendingChanges);
        }

        [Fact]
        public void DirectorySyncStopsWithoutTheDirectoryLicence()
        {
            using (var admin = new Client(true))
            {
                // The server's user count is taken before sync is enabled, so it can be compared
                // after a refresh.
                string users = Client.Value(admin.Request("<Entity>User</Entity><Command>Count</Command>"), "Count");
                admin.Request("<Entity>SystemPage</Entity><Command>Set</Command><Filter><Id>USERSYNC</Id></Filter><Values><EnableADSync>1</EnableADSync>" +
                              "<ADDomain>127.0.0.1:22589</ADDomain><ADContainer>ou=people,dc=acme,dc=test</ADContainer><ADUsername>admin</ADUsername></Values>");
                // State polls every 0.5 s for up to 20 s until the page reports NOLICENSE.
                Assert.Equal("NOLICENSE", service.State(admin, "USERSYNC", "NOLICENSE"));
                // Without the licence, RefreshUsers is still answered SUCCESS, but the count check
                // after it expects no user to be added.
                Assert.Contains("<Result>SUCCESS</Result>", admin.Request("<Entity>SystemPage</Entity><Command>RefreshUsers</Command><Id>USERSYNC</Id>"));
                Thread.Sleep(1000);
                Assert.Equal(users, Client.Value(admin.Request("<Entity>User</Entity><Command>Count</Command>"), "Count"));
            }
        }

        [Fact]
        public void AvailabilityStopsWithoutTheCalendarLicence()
        {
            // ANN's mailbox holds an appointment that is on now
            var url = new Uri("http://127.0.0.1:22551/ews/exchange.asmx");
            Directory.CreateDirectory(MailboxStore.Folder(url));
            // The appointment started five minutes ago and ends in an hour. Times are written in
            // the sortable "s" format with a Z suffix as UTC, and the status is Busy.
            File.WriteAllText(Path.Combine(MailboxStore.Folder(url), "ann@acme.test.xml"), string.Format("<Mailbox><Appointment Id=\"a1\" Subject=\"Review\" Start=\"{0:s}Z\" End=\"{1:s}Z\" Status=\"Busy\"/></Mailbox>",
                DateTime.UtcNow.AddMinutes(-5), DateTime.UtcNow.AddHours(1)));
            using (var admin = new Client(true))
            {
                admin.Request("<Entity>SystemPage</Entity><Command>Set</Command><Filter><Id>CALENDAR</Id></Filter><Values><EnableAvailability>1</EnableAvailability>" +
                              "<EWSURL>" + url + "</EWSURL><EWSUsername>svc</EWSUsername><EWSClientAddress>127.0.0.1</EWSClientAddress></Values>");
                Assert.Equal("NOLICENSE", service.State(admin, "CALENDAR", "NOLICENSE"));
                Thread.Sleep(1000);
                // Without the licence, ANN's Availability must stay empty despite the busy
                // appointment.
                Assert.Equal("", Client.Value(admin.Request("<Entity>User</Entity><Command>Get</Command><Filter><ShortName>ANN</ShortName></Filter><Fields><Availability/></Fields>"), "Availability"));

                // the push listener still runs: Exchange is told to drop a subscription that the service doesn't hold
                var push = WebRequest.Create("http://127.0.0.1:21020/Notification");
                push.Method = "POST";
                push.ContentType = "text/xml; charset=utf-8";
                // The SOAPAction is built from the listener's own Messages namespace, as in the
                // envelope below.
                push.Headers.Add("SOAPAction", "\"" + EwsPushListener.ListenService.Messages + "/SendNotification\"");
                using (var writer = new StreamWriter(push.GetRequestStream()))
                {
                    writer.Write("<s:Envelope xmlns:s=\"http://schemas.xmlsoap.org/soap/envelope/\"><s:Body><m:SendNotification xmlns:m=\"{0}\" xmlns:t=\"{1}\"><m:ResponseMessages>" +
                                 "<m:SendNotificationResponseMessage ResponseClass=\"Success\"><m:Notification><t:SubscriptionId>s0</t:SubscriptionId><t:StatusEvent/></m:Notification>" +
                                 "</m:SendNotificationResponseMessage></m:ResponseMessages></m:SendNotification></s:Body></s:Envelope>",
                                 EwsPushListener.ListenService.Messages, EwsPushListener.ListenService.Types);
                }
                using (var reader = new StreamReader(push.GetResponse().GetResponseStream()))
                {
                    // A status event for the unknown subscription "s0" must be answered with an
                    // Unsubscribe.
                    Assert.Contains(">Unsubscribe</", reader.ReadToEnd());
                }
            }
        }

        [Fact]
        public void CommandsFromTheServerAreAnswered()
        {
            using (var admin = new Client(true))
            {
                Assert.Contains("<Result>SUCCESS</Result>", admin.Request("<Entity>SystemPage</Entity><Command>RefreshUsers</Command><Id>USERSYNC</Id>"));
                // Both calendar commands, relayed to the service for ANN, must come back with
                // error code NOTAVAILABLE rather than stay PENDING.
                foreach (string command in new[] { "RefreshAvailability", "GetAppointments" })
                {
                    string answer = admin.Request("<Entity>SystemPage</Entity><Command>" + command + "</Command><Id>CALENDAR</Id><User>ann@acme.test</User>");
                    Assert.Contains("<ErrorCode>NOTAVAILABLE</ErrorCode>", answer);
                }
            }
        }

        [Fact]
        public void AvailabilityFromTheAppointmentsFreeBusyStatus()
        {
            // Busy maps to BUSY and OOF to AWAY, while Free and Tentative both map to AVAILABLE.
            string Status(LegacyFreeBusyStatus s) => new AppointmentEvent { Status = s }.UCStatus;
            Assert.Equal("BUSY", Status(LegacyFreeBusyStatus.Busy));
            Assert.Equal("AWAY", Status(LegacyFreeBusyStatus.OOF));
            Assert.Equal("AVAILABLE", Status(LegacyFreeBusyStatus.Free));
            Assert.Equal("AVAILABLE", Status(LegacyFreeBusyStatus.Tentative));

            var appt = new Appointment { Id = new ItemId("a1"), Subject = "Review", Start = new DateTime(2030, 1, 1, 9, 0, 0), End = new DateTime(2030, 1, 1, 10, 0, 0), LegacyFreeBusyStatus = LegacyFreeBusyStatus.Busy };
            var events = new List<AppointmentEvent> { new AppointmentEvent("u", appt, false, false), new AppointmentEvent("u", appt, true, false) };
            // The two events share one appointment but differ in the third argument. The asserts
            // expect Sort to put the start event at 9:00 ahead of the end event at 10:00.
            events.Sort();
            Assert.True(events[0].IsStart);
            Assert.Equal(appt.Start, events[0].When);
            Assert.Equal(appt.End, events[1].When);
        }
    }
}
