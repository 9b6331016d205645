/*
 * Keeps an in-memory cache of directory users, keyed by GUID and by upper-cased logon, and raises
 * create, update and delete events for the differences found on each refresh from an
 * IDirectoryProvider. Start builds empty dictionaries, stores the provider and starts an hourly
 * timer whose callback calls Engine.CheckLicensesBeforeDirectoryDownload. DoSync compares a fresh
 * provider listing with the cache under a lock, capped by LicenseCount, and raises its events only
 * after the lock is released. Start must run before DoSync, the indexer or UpdateUserInDirectory,
 * since the dictionaries and provider are null until then.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using log4net;

namespace UCUsers
{
    class DirectorySync : IDisposable
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(DirectorySync));

        public event EventHandler<LogEventArgs> Log;
        public event EventHandler<UserChangeEventArgs> UserCreate;
        public event EventHandler<UserChangeEventArgs> UserUpdate;
        public event EventHandler<UserDeleteEventArgs> UserDelete;
        public event EventHandler<GotUsersEventArgs> GotUsers;

        /// <summary>
        /// The dictionary object doubles as the lock for DoSync, so overlapping syncs from the
        /// timer and StartSyncNow run one after the other.
        /// </summary>
        public Dictionary<Guid?, DirectoryUser> directoryUserByGuid { get; private set; }
        /// <summary>
        /// Keys are logons upper-cased with the invariant culture, which makes lookups through the
        /// indexer case-insensitive.
        /// </summary>
        public Dictionary<string, DirectoryUser> directoryUserByLogon { get; private set; }

        private Timer syncTimer;
        private int syncInterval;
        private IDirectoryProvider directoryProvider;

        /// <summary>
        /// Becomes true at the end of the first DoSync that gets past the license check, even if
        /// that download failed partway.
        /// </summary>
        public bool DoneFirstRun { get; set; }

        public DirectorySync()
        {
            DoneFirstRun = false;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// The finalizer passes false, so the timer, a managed object, is not touched during
        /// finalization.
        /// </summary>
        ~DirectorySync()
        {
            Dispose(false);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (syncTimer != null)
                {
                    syncTimer.Dispose();
                    syncTimer = null;
                }
            }
        }

        /// <summary>
        /// Upper-cases the name the same way the keys were stored; an unknown logon is logged and
        /// returns null rather than throwing.
        /// </summary>
        public DirectoryUser this[string shortname]
        {
            get
            {
                if (directoryUserByLogon.ContainsKey(shortname.ToUpperInvariant()))
                {
                    return directoryUserByLogon[shortname.ToUpperInvariant()];
                }
                else
                {
                    OnLog("Dictionary doesn't contain user " + shortname, 3);
                    return null;
                }
            }
        }

        /// <summary>
        /// Caps how many users DoSync accepts from the provider; 0 makes DoSync skip the download
        /// entirely, and 999 lifts the cap.
        /// </summary>
        public int LicenseCount { get; set; }

        public void UpdateUserInDirectory(DirectoryUser directoryUser)
        {
            OnLog("UpdateUserInDirectory: " + directoryUser.Id, 1);
            try
            {
                // The provider logs and rethrows any failure, so the catch below only has to stop
                // the update event.
                directoryProvider.UpdateUserInDirectory(directoryUser);
            }
            catch (Exception)
            {
                // logged by the provider; the directory was not changed
                return;
            }
            // Reached only when the write succeeded; the cache itself is not changed here.
            OnUserUpdate(directoryUser);
        }

        public void Start(IDirectoryProvider provider)
        {
            try
            {
                OnLog("Starting AD", 130);
                directoryUserByGuid = new Dictionary<Guid?, DirectoryUser>();
                directoryUserByLogon = new Dictionary<string, DirectoryUser>();
                directoryProvider = provider;
                syncInterval = 3600000; // 3600 seconds = 1 hour  
                // A due time of 0 runs the first callback at once on a thread-pool thread, then
                // every 3,600,000 ms.
                syncTimer = new Timer(new TimerCallback(syncNow), null, 0, syncInterval);
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while starting AD", ex);
            }
        }

        public void Stop()
        {
            try
            {
                OnLog("Stopping AD", 130);
                // The field is not cleared here; a later Dispose disposes the same timer again.
                syncTimer.Dispose();
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while stopping AD", ex);
            }
        }

        public void StartSyncNow()
        {
            try
            {
                OnLog("Performing unscheduled sync", 129);
                // Runs the timer's callback on the caller's thread, so it can overlap a scheduled
                // run.
                syncNow(null);
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while calling sync", ex);
            }
        }

        public void DoSync()
        {
            try
            {
                // With no licenses known yet, nothing is downloaded, no events fire and
                // DoneFirstRun stays unchanged.
                if (LicenseCount == 0)
                {
                    OnLog("Not got any licenses yet. Skipping user download for now", 3);
                    return;
                }
                OnLog("Downloading users...", 129);
                List<Guid?> deletedGuids = new List<Guid?>();
                List<DirectoryUser> createUsers = new List<DirectoryUser>();
                List<DirectoryUser> updateUsers = new List<DirectoryUser>();
                List<DirectoryUser> downloadedUsers = new List<DirectoryUser>();
                try
                {
                    lock (directoryUserByGuid)
                    {
                        // Starts as every cached GUID; each enabled user seen again is taken out,
                        // and whatever remains at the end is treated as deleted.
                        deletedGuids = new List<Guid?>(directoryUserByGuid.Keys);
                        int userCount = 0;
                        foreach (DirectoryUser directoryUser in directoryProvider.FindAll())
                        {
                            userCount++;
                            // With LicenseCount 5, users one to five are processed and the sixth
                            // ends the loop, so users past the cap are never seen and any cached
                            // ones among them stay in deletedGuids.
                            if (userCount > LicenseCount && LicenseCount != 999)
                            {
                                OnLog("Number of licenses exceeded. Not downloading any more users", 131);
                                break;
                            }
                            // Added before the disabled check, so the GotUsers list includes
                            // disabled users within the cap.
                            downloadedUsers.Add(directoryUser);
                            if (!directoryUserByGuid.ContainsKey(directoryUser.Id))
                            {
                                if (!directoryUser.Disabled)
                                {
                                    OnLog(string.Format("New user found: {0}", directoryUser.DisplayName), 130);
                                    OnLog(string.Format("ID of new user: {0}", directoryUser.Id), 0);
                                    directoryUserByGuid.Add(directoryUser.Id, directoryUser);
                                    // Add throws if another cached user already has the same
                                    // upper-cased logon, which ends the download through the catch
                                    // below.
                                    directoryUserByLogon.Add(directoryUser.Logon.ToUpperInvariant(), directoryUser);
                                    createUsers.Add(directoryUser);
                                }
                                else
                                {
                                    OnLog(string.Format("Disabled user found: {0}", directoryUser.DisplayName), 129);
                                    // A new disabled user is not cached, so if later enabled it
                                    // shows up as a create.
                                    OnLog(string.Format("ID of new disabled user: {0}", directoryUser.Id), 0);
                                }
                            }
                            else
                            {
                                if (!directoryUser.Disabled)
                                {
                                    // This user still exists in the directory
                                    deletedGuids.Remove(directoryUser.Id);
                                    DirectoryUser cachedDirectoryUser = directoryUserByGuid[directoryUser.Id];
                                    // Only a user whose Equals says it differs from the cached
                                    // copy is replaced and reported as an update.
                                    if (!directoryUser.Equals(cachedDirectoryUser))
                                    {
                                        OnLog(string.Format("Existing user updated: {0}", directoryUser.DisplayName), 130);
                                        OnLog(string.Format("ID of existing user: {0}", directoryUser.Id), 0);
                                        directoryUserByGuid[directoryUser.Id] = directoryUser;
                                        // The old logon key is removed first so a renamed account
                                        // does not leave a stale entry pointing at it.
                                        directoryUserByLogon.Remove(cachedDirectoryUser.Logon.ToUpperInvariant());
                                        directoryUserByLogon[directoryUser.Logon.ToUpperInvariant()] = directoryUser;
                                        updateUsers.Add(directoryUser);
                                    }
                                }
                                else
                                {
                                    // This GUID is not removed from deletedGuids, so a user
                                    // disabled in the directory is dropped from the cache and
                                    // reported as deleted.
                                    OnLog(string.Format("Existing user is now disabled, may be deleted from UC: {0}", directoryUser.DisplayName), 130);
                                    OnLog(string.Format("ID of disabled existing user: {0}", directoryUser.Id), 0);
                                }
                            }
                        }

                        /* Any GUIDs remaining here no longer exist and should be deleted */
                        foreach (Guid? deleteGuid in deletedGuids)
                        {
                            // SamAccountName is used for the message while the logon key is what
                            // gets removed.
                            string logon = directoryUserByGuid[deleteGuid].SamAccountName;
                            OnLog(string.Format("User no longer exists: {0}", logon), 130);
                            directoryUserByLogon.Remove(directoryUserByGuid[deleteGuid].Logon.ToUpperInvariant());
                            directoryUserByGuid.Remove(deleteGuid);
                        }
                    }
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception while syncing ADUsers", ex);
                    OnLog("Exception while downloading: " + ex.Message, 131);
                    // Clearing keeps a partial listing from treating users it never reached as
                    // deleted; creates and updates gathered before the failure are still raised.
                    deletedGuids.Clear();
                }

                // Events go out outside the lock, deletes first, then creates, then updates.
                foreach (Guid? id in deletedGuids)
                {
                    OnUserDelete(id);
                }
                foreach (DirectoryUser directoryUser in createUsers)
                {
                    OnUserCreate(directoryUser);
                }
                foreach (DirectoryUser directoryUser in updateUsers)
                {
                    OnUserUpdate(directoryUser);
                }

                if (DoneFirstRun)
                {
                    OnLog("Subsequent download complete.", 129);
                }
                else
                {
                    DoneFirstRun = true;
                    OnLog("Initial download complete.", 129);
                }
                // Subscribers get every user downloaded within the cap, not only the changed ones.
                OnGotUsers(downloadedUsers.ToArray());
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while syncing", ex);
                OnLog("Exception while syncing changes: " + ex.Message, 131);
            }
        }

        void syncNow(object state)
        {
            // The timer callback ignores its state and only calls this Engine method.
            Engine.CheckLicensesBeforeDirectoryDownload();
        }

        void OnLog(string msg, int level = 0)
        {
            try
            {
                // Copied to a local so an unsubscribe between check and call cannot cause a null
                // call; handler failures are logged, not rethrown.
                EventHandler<LogEventArgs> handler = Log;
                if (handler != null)
                {
                    handler(this, new LogEventArgs(msg, level, LogCategories.AD));
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while logging", ex);
            }
        }

        void OnGotUsers(DirectoryUser[] users)
        {
            try
            {
                OnLog(string.Format("OnGotUsers: {0} users", users.Length), 1);
                EventHandler<GotUsersEventArgs> handler = GotUsers;
                if (handler != null)
                {
                    handler(this, new GotUsersEventArgs(users));
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception firing got users event", ex);
            }
        }

        /// <summary>
        /// Each event helper catches subscriber exceptions, so one failing handler does not stop
        /// the remaining events of a sync, though later subscribers of that same event are skipped.
        /// </summary>
        void OnUserCreate(DirectoryUser user)
        {
            try
            {
                OnLog("OnUserCreate: " + user.GetDebugString(), 1);
                EventHandler<UserChangeEventArgs> handler = UserCreate;
                if (handler != null)
                {
                    handler(this, new UserChangeEventArgs(user));
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception firing user create event", ex);
            }
        }

        void OnUserUpdate(DirectoryUser user)
        {
            try
            {
                OnLog("OnUserUpdate: " + user.GetDebugString(), 1);
                EventHandler<UserChangeEventArgs> handler = UserUpdate;
                if (handler != null)
                {
                    handler(this, new UserChangeEventArgs(user));
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception firing user update event", ex);
            }
        }

        void OnUserDelete(Guid? id)
        {
            try
            {
                OnLog("OnUserDelete: " + id, 1);
                EventHandler<UserDeleteEventArgs> handler = UserDelete;
                if (handler != null)
                {
                    handler(this, new UserDeleteEventArgs(id));
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception firing user delete event", ex);
            }
        }
    }
}
