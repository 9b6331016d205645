/*
 * Tests DirectorySync against an in-memory directory that this class supplies by implementing
 * IDirectoryProvider itself. The Sync helper uses reflection to give a new DirectorySync empty
 * lookup maps and this instance as its provider. It then records each create, update and delete
 * event as a short string. Each test sets the directory list, runs DoSync, and checks the recorded
 * changes and the logon index.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Azure.ActiveDirectory.GraphClient;
using Xunit;

namespace UCUsers.Tests
{
    /// <summary>
    /// Serves as the provider for the syncs it builds, so the directory field set before each
    /// DoSync is what that sync reads.
    /// </summary>
    public class DirectorySyncTests : IDirectoryProvider
    {
        private List<DirectoryUser> directory;

        /// <summary>
        /// Handlers added to the provider's Log event are dropped, so these syncs log nothing.
        /// </summary>
        event EventHandler<LogEventArgs> IDirectoryProvider.Log { add { } remove { } }

        IEnumerable IDirectoryProvider.FindAll()
        {
            // a null entry stands for the directory dropping the query there
            foreach (DirectoryUser user in directory)
            {
                // Users before the null entry have already been yielded, so the sync fails partway
                // through its enumeration rather than before it.
                if (user == null) throw new System.Net.WebException("The directory can't be reached.");
                yield return user;
            }
        }

        /// <summary>
        /// Writes back to the directory are ignored, so only the sync's own events show what
        /// changed.
        /// </summary>
        void IDirectoryProvider.UpdateUserInDirectory(DirectoryUser directoryUser)
        {
        }

        private static DirectoryUser User(int n, bool enabled = true, string department = "")
        {
            // The Guid's first group is n in hex. For example, User(1) gets an ObjectId starting
            // "00000001", which is what the delete handler reports.
            return new DirectoryUser(new User { ObjectId = new Guid(n, 0, 0, new byte[8]).ToString(), UserPrincipalName = "u" + n + "@acme.test", AccountEnabled = enabled, Department = department });
        }

        private DirectorySync Sync(List<string> changes)
        {
            // LicenseCount is set well above the three or four users these tests use.
            var sync = new DirectorySync { LicenseCount = 999 };
            typeof(DirectorySync).GetProperty("directoryUserByGuid").SetValue(sync, new Dictionary<Guid?, DirectoryUser>());
            typeof(DirectorySync).GetProperty("directoryUserByLogon").SetValue(sync, new Dictionary<string, DirectoryUser>());
            typeof(DirectorySync).GetField("directoryProvider", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).SetValue(sync, this);
            sync.UserCreate += (s, e) => changes.Add("create " + e.User.Logon);
            sync.UserUpdate += (s, e) => changes.Add("update " + e.User.Logon);
            // A deleted user is reported by the first eight characters of its id, for example
            // "delete 00000001".
            sync.UserDelete += (s, e) => changes.Add("delete " + e.Id.Value.ToString().Substring(0, 8));
            return sync;
        }

        [Fact]
        public void SyncThatFailsPartwayDeletesNoUser()
        {
            var changes = new List<string>();
            var sync = Sync(changes);
            directory = new List<DirectoryUser> { User(1), User(2) };
            sync.DoSync();

            changes.Clear();
            // The second pass yields u2 unchanged and then throws. The asserts expect no event at
            // all, and u1 must still be indexed.
            directory = new List<DirectoryUser> { User(2), null };
            sync.DoSync();
            Assert.Empty(changes);
            Assert.NotNull(sync["u1"]);
        }

        [Fact]
        public void SyncFollowsARenamedLogon()
        {
            var changes = new List<string>();
            var sync = Sync(changes);
            directory = new List<DirectoryUser> { User(1) };
            sync.DoSync();

            changes.Clear();
            var renamed = User(1);
            // Only the logon changes; the ObjectId is still 1, so the sync must match the user by
            // id.
            renamed.SamAccountName = "ann";
            directory = new List<DirectoryUser> { renamed };
            sync.DoSync();
            // One update under the new logon, and no delete or create. The old logon must no
            // longer resolve, and the new one must resolve in upper case.
            Assert.Equal(new[] { "update ann" }, changes);
            Assert.Null(sync["u1"]);
            Assert.NotNull(sync["ANN"]);
        }

        [Fact]
        public void SyncCreatesNewUsersUpdatesThoseStillThereAndDeletesThoseGone()
        {
            var sync = new DirectorySync { LicenseCount = 999 };
            typeof(DirectorySync).GetProperty("directoryUserByGuid").SetValue(sync, new Dictionary<Guid?, DirectoryUser>());
            typeof(DirectorySync).GetProperty("directoryUserByLogon").SetValue(sync, new Dictionary<string, DirectoryUser>());
            typeof(DirectorySync).GetField("directoryProvider", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).SetValue(sync, this);
            var changes = new List<string>();
            sync.UserCreate += (s, e) => changes.Add("create " + e.User.Logon);
            sync.UserUpdate += (s, e) => changes.Add("update " + e.User.Logon);
            sync.UserDelete += (s, e) => changes.Add("delete " + e.Id.Value.ToString().Substring(0, 8));

            // A disabled user of the directory is not created.
            directory = new List<DirectoryUser> { User(1), User(2), User(3, false) };
            sync.DoSync();
            Assert.Equal(new[] { "create u1", "create u2" }, changes);
            // The index is looked up as "U1" although the logon is "u1", so the test expects
            // case-insensitive lookup.
            Assert.NotNull(sync["U1"]);

            changes.Clear();
            directory = new List<DirectoryUser> { User(2, true, "Sales"), User(4) };
            sync.DoSync();
            // u1 is gone, u4 is new and u2's department changed. The asserted order is delete,
            // then create, then update.
            Assert.Equal(new[] { "delete 00000001", "create u4", "update u2" }, changes);
            Assert.Null(sync["U1"]);
            Assert.Equal("Sales", sync["u2"].Department);

            // Users whose values are the same are not updated.
            changes.Clear();
            directory = new List<DirectoryUser> { User(2, true, "Sales"), User(4) };
            sync.DoSync();
            Assert.Empty(changes);
        }
    }
}
