using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace CDCOCTI.Tests
{
    public class CDCOCTITests
    {
        [Fact]
        public void StopsWhenRestartPhrasesFillTheClientLog()
        {
            string home = Path.Combine(Path.GetTempPath(), "cs_octi_" + Guid.NewGuid().ToString("N"));
            string logs = Path.Combine(home, "CTI Data Connector for Salesforce 5", "logs");
            Directory.CreateDirectory(logs);
            string clientLog = Path.Combine(logs, "cdcsfeTAPI.log");
            File.WriteAllText(clientLog, "Disconnected before the start is not counted\n");
            var info = new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "OCTI", "CDCOCTI.exe") + "\" http://127.0.0.1:9/octi alice secret")
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
            };
            info.EnvironmentVariables["HOME"] = home;
            info.EnvironmentVariables["MONO_IOMAP"] = "all";
            string regPath = @"Software\Fabrikam Software\CTI Data Connector for Salesforce 5\OCTI";
            try
            {
                using (Process octi = Process.Start(info))
                {
                    string banner = octi.StandardOutput.ReadLine();
                    Assert.StartsWith("CDCOCTI ", banner);
                    Assert.Equal("using URL http://127.0.0.1:9/octi for user alice", octi.StandardOutput.ReadLine());
                    Assert.False(octi.WaitForExit(6000));

                    // Three restart phrases within the app.config's time range make the connector ask to stop.
                    File.AppendAllText(clientLog, "line Disconnected\nline Timeout\nok\nline disconnected\n");
                    Assert.True(octi.WaitForExit(20000));
                    Assert.Contains("CDCOCTI ended.", octi.StandardOutput.ReadToEnd());
                }
                // The count is kept in the user's registry, which Mono keeps under that user's home.
                string values = File.ReadAllText(Path.Combine(home, ".mono", "registry", "CurrentUser", regPath.ToLowerInvariant().Replace('\\', '/'), "values.xml"));
                Assert.Contains("RestartPhraseOccs", values);
                Assert.Contains(">3<", values);
                Assert.True(File.Exists(Path.Combine(logs, "cdcocti.log")));
            }
            finally
            {
                Directory.Delete(home, true);
            }
        }
    }
}
