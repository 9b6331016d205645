/*
 * Reads user accounts from an Active Directory domain and writes selected user attributes back,
 * using System.DirectoryServices.AccountManagement with the domain, credentials, container and
 * optional group stored at construction. FindAll lazily yields a DirectoryUser for each user under
 * the container, or for each member of the named group when one is set. UpdateUserInDirectory
 * looks a user up by GUID, sets display name and phone on the principal and raw attributes on its
 * underlying DirectoryEntry, then saves. Progress goes out through the Log event; failures go to
 * log4net.
 */
using log4net;
using System;
using System.Collections.Generic;
using System.Collections;
using System.Linq;
using System.DirectoryServices.AccountManagement;

namespace UCUsers
{
    class AddsProvider : IDirectoryProvider
    {
        public event EventHandler<LogEventArgs> Log;

        /// <summary>
        /// One log4net logger shared by all instances; the static attribute helpers write through
        /// it because they cannot raise the instance Log event.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(AddsProvider));
        string adDomain;
        string adUsername;
        string adPassword;
        /// <summary>
        /// May be rewritten by FindAll when empty, so later calls reuse the derived domain root.
        /// </summary>
        string adContainer;
        string adGroup;

        public AddsProvider(string domain, string username, string password, string container, string group)
        {
            // The password is left out of this message; the other four settings are logged as
            // given.
            OnLog(string.Format("Initializing AD provider. Domain = {0}. User = {1}. Container = {2}. Group = {3}",
                domain, username, container, group), 2);

            adDomain = domain;
            adUsername = username;
            adPassword = password;
            adContainer = container;
            adGroup = group;
        }

        /// <summary>
        /// Clears the attribute when there are no bytes, otherwise replaces its value with the
        /// whole array as a single binary value.
        /// </summary>
        static void RemoveOrSetProperty(byte[] bytes, string property, System.DirectoryServices.DirectoryEntry entry)
        {
            if (bytes == null || bytes.Length == 0)
            {
                log.Info(string.Format("Removing AD property '{0}' from entry {1}", property, entry.Guid));
                if (entry.Properties[property].Count > 0)
                {
                    // Only one value, the first, is removed; an attribute with no values is left
                    // alone.
                    entry.Properties[property].RemoveAt(0);
                }
            }
            else
            {
                log.Info(string.Format("Setting AD property '{0}' of entry {1} to {2} bytes", property, entry.Guid, bytes.Length));
                // InvokeSet goes through the ADSI object, so this changes the entry in memory; the
                // save at the end of UpdateUserInDirectory follows these calls.
                entry.InvokeSet(property, new object[] { bytes });
            }
        }

        /// <summary>
        /// Same rule as the byte version: null or an empty string clears the attribute, any other
        /// text replaces it.
        /// </summary>
        static void RemoveOrSetProperty(string value, string property, System.DirectoryServices.DirectoryEntry entry)
        {
            if (string.IsNullOrEmpty(value))
            {
                log.Info(string.Format("Removing AD property '{0}' from entry {1}", property, entry.Guid));
                if (entry.Properties[property].Count > 0)
                {
                    entry.Properties[property].RemoveAt(0);
                }
            }
            else
            {
                log.Info(string.Format("Setting AD property '{0}' of entry {1} to '{2}'", property, entry.Guid, value));
                entry.InvokeSet(property, new object[] { value });
            }
        }

        public void UpdateUserInDirectory(DirectoryUser directoryUser)
        {
            try
            {
                OnLog(string.Format("Updating AD entry of '{0}'", directoryUser.DisplayName), 130);
                OnLog("Updated entry: " + directoryUser.GetDebugString(), 1);
                // A new domain context is opened on every update with the stored credentials and
                // disposed when the update ends.
                using (var pc = new PrincipalContext(ContextType.Domain, adDomain, adUsername, adPassword))
                {
                    // FindByIdentity returns null when no user has this GUID; the next property
                    // assignment then throws, and the outer catch logs and rethrows it.
                    UserPrincipal user = UserPrincipal.FindByIdentity(pc, IdentityType.Guid, directoryUser.Id.ToString());
                    try
                    {
                        // Properties like DisplayName and VoiceTelephone map to AD attributes without us having to do much other than give the right value
                        user.DisplayName = string.IsNullOrEmpty(directoryUser.DisplayName) ? null : directoryUser.DisplayName;
                        user.VoiceTelephoneNumber = string.IsNullOrEmpty(directoryUser.VoiceTelephoneNumber) ? null : directoryUser.VoiceTelephoneNumber;

                        // Others, like Mobile, require us to go down one level to the DirectoryEntry underlying the principal
                        using (System.DirectoryServices.DirectoryEntry de = user.GetUnderlyingObject() as System.DirectoryServices.DirectoryEntry)
                        {
                            RemoveOrSetProperty(directoryUser.Department, "department", de);
                            RemoveOrSetProperty(directoryUser.OtherTelephone, "otherTelephone", de);
                            RemoveOrSetProperty(directoryUser.Mobile, "mobile", de);
                            RemoveOrSetProperty(directoryUser.OtherMobile, "otherMobile", de);
                            RemoveOrSetProperty(directoryUser.IPPhone, "ipPhone", de);
                            RemoveOrSetProperty(directoryUser.OtherIPPhone, "otherIpPhone", de);

                            // With photo sync off, thumbnailPhoto is neither set nor cleared, so
                            // whatever AD holds stays.
                            if (Engine.ADSyncPhotos)
                            {
                                RemoveOrSetProperty(directoryUser.ThumbnailPhotoBytes, "thumbnailPhoto", de);
                            }
                            OnLog("Saving AD UserPrincipal: " + user.Guid, 3);
                            // Saving comes after all attribute edits on the entry, so principal
                            // properties and raw attributes are written in the same step.
                            user.Save(pc);
                        }
                    }
                    finally
                    {
                        // The check guards the null that FindByIdentity gives for an unknown GUID.
                        if (user != null)
                        {
                            user.Dispose();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while updating user in AD", ex);
                // Rethrown after logging so that DirectorySync.UpdateUserInDirectory can skip
                // raising its update event.
                throw;
            }
        }

        /// <summary>
        /// An iterator: nothing connects until the caller enumerates, and the context, searcher or
        /// group stay open until enumeration finishes or the enumerator is disposed.
        /// </summary>
        public IEnumerable FindAll()
        {
            OnLog(string.Format("Creating context for AD user search. Domain = {0}, OU = {1}", adDomain, adContainer), 1);
            // This is a workaround to allow for an empty adContainer
            if (string.IsNullOrEmpty(adContainer))
            {
                // Builds the domain root from the DNS name, for example "a.b.c" becomes
                // "dc=a,dc=b,dc=c".
                adContainer = "dc=" + String.Join(",dc=", adDomain.Split('.'));
            }
            using (var context = new PrincipalContext(ContextType.Domain,
                            adDomain, adContainer, adUsername, adPassword))
            {
                if (string.IsNullOrEmpty(adGroup))
                {
                    // A blank UserPrincipal used as a query-by-example filter sets no properties,
                    // so the searcher matches every user in the container.
                    UserPrincipal user = new UserPrincipal(context);
                    using (PrincipalSearcher searcher = new PrincipalSearcher(user))
                    {
                        OnLog("Searching for all AD users in context", 1);
                        foreach (Principal result in searcher.FindAll())
                        {
                            DirectoryUser directoryUser = new DirectoryUser(result);
                            yield return directoryUser;
                        }
                    }
                }
                else
                {
                    OnLog(string.Format("Finding Group '{0}' for AD user search", adGroup), 1);
                    // If no group has this name, group is null and GetMembers throws, which ends
                    // the enumeration with that exception.
                    using (GroupPrincipal group = GroupPrincipal.FindByIdentity(context, IdentityType.Name, adGroup))
                    {
                        OnLog("Getting all AD group members", 1);
                        // Passing true expands nested groups, so members of member groups are
                        // yielded as well.
                        foreach (Principal result in group.GetMembers(true))
                        {
                            DirectoryUser directoryUser = new DirectoryUser(result);
                            yield return directoryUser;
                        }
                    }
                }
            }
        }

        void OnLog(string msg, int level = 0)
        {
            try
            {
                // Copying the delegate first keeps an unsubscribe between the null check and the
                // call from causing a null call; handler exceptions are caught so logging cannot
                // break a directory operation.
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
    }
}
