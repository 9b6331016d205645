using System;
using System.IO;
using System.Threading;

/// <summary>
/// The user's one connector: CDCOCTI runs once per user, and CDCTerminate stops the running one before it starts
/// its own. A test that starts the connector holds this lock (a file lock, which other test processes on the
/// machine see) until its connector is gone.
/// </summary>
static class ConnectorLock
{
    public static IDisposable Take()
    {
        var file = new FileStream(Path.Combine(Path.GetTempPath(), "cdcocti-connector.lock"), FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite);
        DateTime until = DateTime.Now.AddSeconds(120);
        while (true)
        {
            try
            {
                file.Lock(0, 1);
                return file;
            }
            catch (IOException) when (DateTime.Now < until)
            {
                Thread.Sleep(100);
            }
        }
    }
}
