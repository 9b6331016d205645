// Stand-in for the Azure AD Graph client library (Microsoft.Azure.ActiveDirectory.GraphClient) that 005_UCUsers'
// WaadProvider calls: the called members only. Azure AD is a sign-in and directory service that can't be had here:
// every call to the Graph service fails as it does when the service can't be reached.
using System;
using System.Collections.Generic;
using System.IO;

namespace Microsoft.Azure.ActiveDirectory.GraphClient
{
    public class CallContext
    {
        public CallContext(string accessToken, Guid requestId)
        {
            AccessToken = accessToken;
            RequestId = requestId;
        }
        public string AccessToken { get; }
        public Guid RequestId { get; }
        public string ApiVersion { get; set; } = "2013-04-05";
        public string GraphApiDomainName { get; set; } = "graph.windows.net";
    }

    public class DirectoryObject
    {
        public string ObjectId { get; set; }
    }

    public class User : DirectoryObject
    {
        public bool? AccountEnabled { get; set; }
        public string DisplayName { get; set; }
        public string UserPrincipalName { get; set; }
        public string Mail { get; set; }
        public string Department { get; set; }
        public string TelephoneNumber { get; set; }
        public string Mobile { get; set; }
        public string FacsimileTelephoneNumber { get; set; }
        public Stream ThumbnailPhoto { get; set; }
    }

    public class Group : DirectoryObject
    {
        public string DisplayName { get; set; }
    }

    public class FilterGenerator
    {
    }

    public class PagedResults
    {
        public IList<DirectoryObject> Results { get; } = new List<DirectoryObject>();
        public string PageToken { get; set; }
        public bool IsLastPage => string.IsNullOrEmpty(PageToken);
    }

    public class GraphConnection
    {
        public GraphConnection(CallContext context)
        {
            Context = context;
        }

        public CallContext Context { get; }

        private Exception Unreachable()
        {
            return new System.Net.WebException("The Azure AD Graph service at " + Context.GraphApiDomainName + " can't be reached.");
        }

        public T Get<T>(string objectId) where T : DirectoryObject
        {
            throw Unreachable();
        }

        public PagedResults List<T>(string pageToken, FilterGenerator filter) where T : DirectoryObject
        {
            throw Unreachable();
        }

        public PagedResults GetLinks(DirectoryObject parent, string linkName, string pageToken)
        {
            throw Unreachable();
        }

        public void Update(DirectoryObject entity)
        {
            throw Unreachable();
        }
    }
}
