/*
 * Syncs user records with Azure Active Directory through the Graph client. It reads users page by
 * page, either every tenant user or the members of a configured group, and writes contact fields,
 * and optionally a photo, back to an existing entry. Each public operation first gets an app-only
 * access token from the client id and secret for the tenant, wraps it in a new Graph connection,
 * and then calls the Graph API. Progress goes out through a Log event; exceptions thrown by its
 * handlers are caught and written to log4net. Three small event argument classes carry a packet
 * and result, a string, or a current flag.
 */
using System.Collections;
using Microsoft.Azure.ActiveDirectory.GraphClient;
using Microsoft.IdentityModel.Clients.ActiveDirectory;
using System;
using System.IO;
using log4net;
using UCClient;

namespace UCUsers
{
    #region Event Args

    class PacketEventArgs : EventArgs
    {
        public dbPacket Packet { get; set; }
        public dbResult Result { get; set; }
        /// <summary>
        /// Result starts as null until something assigns it after construction.
        /// </summary>
        public PacketEventArgs(dbPacket packet)
        {
            Packet = packet;
            Result = null;
        }
    }

    class StringEventArgs : EventArgs
    {
        public string Str { get; set; }
        public StringEventArgs(string str)
        {
            Str = str;
        }
    }

    class CurrentChangedEventArgs : EventArgs
    {
        public bool IsCurrent { get; set; }
        public CurrentChangedEventArgs(bool isCurrent)
        {
            IsCurrent = isCurrent;
        }
    }

    #endregion


    class WaadProvider : IDirectoryProvider
    {
        #region Event Publishers

        public event EventHandler<LogEventArgs> Log;

        #endregion //Event Publishers
        #region Member Variables

        static readonly ILog log = LogManager.GetLogger(typeof(WaadProvider));

        string clientId;
        string clientSecret;
        string tenant;
        string groupId;

        #endregion //Member Variables

        public WaadProvider(string id, string secret, string tenant, string group)
        {
            OnLog(String.Format("Initializing WAAD provider. Id = {0}. Tenant = {1}", id, tenant), 2);
            this.clientId = id;
            this.clientSecret = secret;
            this.tenant = tenant;
            this.groupId = group;

        }

        /// <summary>
        /// Maps both null and "" to null, so blank source fields clear the directory attribute
        /// instead of storing an empty string.
        /// </summary>
        private static string nullIfEmpty(string test)
        {
            return String.IsNullOrEmpty(test) ? null : test;
        }

        /// <summary>
        /// Loads the existing directory object by the user's id, overwrites display name, phone,
        /// department, mobile and fax, and saves it with a single Update call. Any exception is
        /// logged as fatal and rethrown unchanged, so callers still see the failure.
        /// </summary>
        public void UpdateUserInDirectory(DirectoryUser user)
        {
            try
            {
                OnLog(String.Format("Updating WAAD entry of '{0}'", user.DisplayName), 130);

                var graphConnection = getGraphConnection();

                OnLog("Getting existing user with id " + user.Id, 1);
                var waadUser = graphConnection.Get<global::Microsoft.Azure.ActiveDirectory.GraphClient.User>(user.Id.ToString());

                waadUser.DisplayName = nullIfEmpty(user.DisplayName);
                waadUser.TelephoneNumber = nullIfEmpty(user.VoiceTelephoneNumber);
                waadUser.Department = nullIfEmpty(user.Department);
                waadUser.Mobile = nullIfEmpty(user.Mobile);
                // The directory fax attribute is filled from the user's IPPhone value.
                waadUser.FacsimileTelephoneNumber = nullIfEmpty(user.IPPhone);

                // The photo is touched only when photo sync is on. A null byte array clears the
                // stored photo. Otherwise the bytes are copied into a new memory stream.
                if (Engine.ADSyncPhotos)
                {
                    if (user.ThumbnailPhotoBytes == null)
                    {
                        waadUser.ThumbnailPhoto = null;
                    }
                    else
                    {
                        waadUser.ThumbnailPhoto = new MemoryStream();
                        waadUser.ThumbnailPhoto.Write(user.ThumbnailPhotoBytes, 0, user.ThumbnailPhotoBytes.Length);
                    }
                }
                OnLog("Saving WAAD User: " + waadUser.ObjectId, 3);
                graphConnection.Update(waadUser);

                OnLog("Updated WAAD entry: " + user.GetDebugString(), 1);

                // The stream is disposed only after Update has used it.
                if (Engine.ADSyncPhotos && waadUser.ThumbnailPhoto != null)
                {
                    waadUser.ThumbnailPhoto.Dispose();
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while updating user in WAAD", ex);
                throw;
            }
        }

        /// <summary>
        /// Every call gets a fresh token and connection, and a new Guid for the call context.
        /// </summary>
        private GraphConnection getGraphConnection()
        {
            string accessToken = getAccessToken();
            OnLog("Creating WAAD Graph CallContext", 1);
            var context = new CallContext(accessToken, Guid.NewGuid());
            OnLog(String.Format("Created WAAD Graph CallContext. API v{0}. Domain = {1}", context.ApiVersion, context.GraphApiDomainName), 1);

            return new GraphConnection(context);
        }

        private string getAccessToken()
        {
            var aadInstance = "https://graph.windows.net";
            var authority = "https://login.windows.net/" + tenant;

            var authenticationContext = new AuthenticationContext(authority);
            var credential = new ClientCredential(clientId, clientSecret);
            OnLog(string.Format("Acquiring WAAD Graph access token for tenant {0}", tenant), 1);
            // Blocks on the async token request through .Result, so a failure surfaces as an
            // AggregateException.
            AuthenticationResult result = authenticationContext.AcquireTokenAsync(aadInstance, credential).Result;

            return result.AccessToken;
        }

        /// <summary>
        /// Because of yield return, nothing here runs, not even token acquisition, until the caller
        /// starts enumerating. An empty groupId lists all tenant users instead of group members.
        /// </summary>
        public IEnumerable FindAll()
        {
            var graphConnection = getGraphConnection();
            var filterGenerator = new FilterGenerator();

            OnLog("Listing users from WAAD", 1);
            PagedResults results = null;
            Microsoft.Azure.ActiveDirectory.GraphClient.Group group = null;

            if (!String.IsNullOrEmpty(groupId))
            {
                group = graphConnection.Get<global::Microsoft.Azure.ActiveDirectory.GraphClient.Group>(groupId);
            }

            // An empty token asks for the first page. The loop then follows each returned
            // PageToken until IsLastPage is true.
            string pageToken = String.Empty;
            do
            {
                if (group != null)
                {
                    results = graphConnection.GetLinks(group, "members", pageToken);
                }
                else
                {
                    results = graphConnection.List<global::Microsoft.Azure.ActiveDirectory.GraphClient.User>(pageToken, filterGenerator);
                }

                foreach (DirectoryObject obj in results.Results)
                {
                    // A member that is not a User becomes null through the as cast before it
                    // reaches the DirectoryUser constructor.
                    var user = new DirectoryUser(obj as global::Microsoft.Azure.ActiveDirectory.GraphClient.User);
                    yield return user;
                }

                pageToken = results.PageToken;
            } while (!results.IsLastPage);
        }

        void OnLog(string msg, int level = 0)
        {
            try
            {
                // Copying the delegate to a local means an unsubscribe between the null check and
                // the call cannot null it. The catch keeps a faulty handler from breaking the sync
                // operation.
                var handler = Log;
                if (handler != null)
                {
                    handler(this, new LogEventArgs(msg, level, LogCategories.AD));
                }
            }
            catch (System.Exception ex)
            {
                log.Fatal("Exception while logging", ex);
            }
        }
    }
}
