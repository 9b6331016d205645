using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Exchange.WebServices.Data;
using Xunit;
using GraphUser = Microsoft.Azure.ActiveDirectory.GraphClient.User;

namespace UCUsers.Tests
{
    public class UCUsersTests
    {
        private class Directory : IDirectoryProvider
        {
            public List<GraphUser> Users = new List<GraphUser>();
            public event EventHandler<LogEventArgs> Log;
            public IEnumerable FindAll() { return Users.Select(u => new DirectoryUser(u)).ToList(); }
            public void UpdateUserInDirectory(DirectoryUser directoryUser) { }
        }

        private static GraphUser User(string name, bool enabled = true)
        {
            return new GraphUser { ObjectId = Guid.NewGuid().ToString(), DisplayName = name, UserPrincipalName = name + "@acme.test", AccountEnabled = enabled, TelephoneNumber = "201" };
        }

        [Fact]
        public void AvailabilityFromTheAppointmentsFreeBusyStatus()
        {
            string Status(LegacyFreeBusyStatus s) => new AppointmentEvent { Status = s }.UCStatus;
            Assert.Equal("BUSY", Status(LegacyFreeBusyStatus.Busy));
            Assert.Equal("AWAY", Status(LegacyFreeBusyStatus.OOF));
            Assert.Equal("AVAILABLE", Status(LegacyFreeBusyStatus.Free));
            Assert.Equal("AVAILABLE", Status(LegacyFreeBusyStatus.Tentative));

            var appt = new Appointment { Id = new ItemId("a1"), Subject = "Review", Start = new DateTime(2030, 1, 1, 9, 0, 0), End = new DateTime(2030, 1, 1, 10, 0, 0), LegacyFreeBusyStatus = LegacyFreeBusyStatus.Busy };
            var events = new List<AppointmentEvent> { new AppointmentEvent("u", appt, false, false), new AppointmentEvent("u", appt, true, false) };
            events.Sort();
            Assert.True(events[0].IsStart);
            Assert.Equal(appt.Start, events[0].When);
            Assert.Equal(appt.End, events[1].When);
        }

        [Fact]
        public void SyncFindsCreatedUpdatedAndDeletedUsers()
        {
            var directory = new Directory();
            GraphUser ann = User("ann"), bob = User("bob"), cid = User("cid", false);
            directory.Users.AddRange(new[] { ann, bob, cid });
            var sync = new DirectorySync { LicenseCount = 999 };
            var created = new List<string>();
            var updated = new List<string>();
            var deleted = new List<Guid?>();
            sync.UserCreate += (s, e) => created.Add(e.User.DisplayName);
            sync.UserUpdate += (s, e) => updated.Add(e.User.DisplayName);
            sync.UserDelete += (s, e) => deleted.Add(e.Id);
            sync.Start(directory);
            sync.Stop();
            sync.DoSync();
            Assert.Equal(new[] { "ann", "bob" }, created.OrderBy(n => n));
            Assert.Empty(updated);
            Assert.Same(sync["BOB"], sync["bob"]);

            bob.TelephoneNumber = "202";
            directory.Users.Remove(ann);
            created.Clear();
            sync.DoSync();
            Assert.Empty(created);
            Assert.Equal(new[] { "bob" }, updated);
            Assert.Equal(new Guid?[] { new Guid(ann.ObjectId) }, deleted);
            Assert.Null(sync["ann"]);

            // Without licences nothing is downloaded.
            var unlicensed = new DirectorySync();
            unlicensed.Start(directory);
            unlicensed.Stop();
            unlicensed.UserCreate += (s, e) => created.Add(e.User.DisplayName);
            unlicensed.DoSync();
            Assert.Empty(created);
        }
    }
}
