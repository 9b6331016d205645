using System;
using System.Collections;

namespace UCUsers
{
    /// <summary>
    /// A directory the users are synchronised with (Active Directory or Azure AD).
    /// </summary>
    interface IDirectoryProvider
    {
        event EventHandler<LogEventArgs> Log;

        /// <summary>All the directory's users (of its group, when one is set), as DirectoryUser.</summary>
        IEnumerable FindAll();

        void UpdateUserInDirectory(DirectoryUser directoryUser);
    }
}
