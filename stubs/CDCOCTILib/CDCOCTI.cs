// Stand-in for CDCOCTILib, the CTI Data Connector library that 001_CDCOCTI hosts (the connector's whole logic):
// the CDCOCTI constructor, logcheck.setValues and doStopMe. It connects nothing; its log check watches the
// connector's log file and asks the host to stop when the restart phrases occur too often.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using Microsoft.Win32;

namespace CDCOCTILib
{
    public class CDCOCTI
    {
        public LogCheck logcheck { get; }

        /// <summary>Set when the connector wants its host to end.</summary>
        public bool doStopMe { get; set; }

        public CDCOCTI(string switchURL, string url, string user, string pwd, string clientVersion, string clientVersionShort,
            int daysToKeepCallFiles, string proxyURL, string proxyUser, string proxyPW)
        {
            Console.WriteLine($"CDCOCTILib stand-in: switch {switchURL}, connector {url}, user {user}, version {clientVersion} ({clientVersionShort})");
            logcheck = new LogCheck(this);
        }
    }

    public class LogCheck
    {
        private readonly CDCOCTI owner;
        private Timer timer;
        private string logFile, regPath, regKey;
        private int timerangeInMins, noOfOccsInTimerange;
        private List<string> phrases;
        private long readTo;
        private readonly List<DateTime> occurrences = new List<DateTime>();

        internal LogCheck(CDCOCTI owner)
        {
            this.owner = owner;
        }

        /// <summary>
        /// Every noOfSecsToCheck seconds, counts the restart phrases in what was added to logFile; when
        /// noOfOccsInTimerange of them fall within timerangeInMins, stores the count in HKCU regPath\regKey and
        /// sets doStopMe. A zero count or interval turns the check off.
        /// </summary>
        public void setValues(string logFile, int timerangeInMins, int noOfOccsInTimerange, int noOfSecsToCheck,
            string regPath, string regKey, List<string> restartPhrases, int maxLinesChecked)
        {
            this.logFile = logFile;
            this.timerangeInMins = timerangeInMins;
            this.noOfOccsInTimerange = noOfOccsInTimerange;
            this.regPath = regPath;
            this.regKey = regKey;
            phrases = restartPhrases ?? new List<string>();
            timer?.Dispose();
            if (noOfSecsToCheck <= 0 || noOfOccsInTimerange <= 0 || phrases.Count == 0 || string.IsNullOrEmpty(logFile)) return;
            readTo = File.Exists(logFile) ? new FileInfo(logFile).Length : 0;
            timer = new Timer(_ => Check(), null, noOfSecsToCheck * 1000, noOfSecsToCheck * 1000);
        }

        private void Check()
        {
            try
            {
                if (!File.Exists(logFile)) return;
                string added;
                using (var fs = new FileStream(logFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite | FileShare.Delete))
                {
                    if (fs.Length < readTo) readTo = 0;
                    fs.Seek(readTo, SeekOrigin.Begin);
                    added = new StreamReader(fs).ReadToEnd();
                    readTo = fs.Length;
                }
                DateTime now = DateTime.Now;
                foreach (string line in added.Split('\n'))
                    if (phrases.Any(p => line.IndexOf(p, StringComparison.OrdinalIgnoreCase) >= 0)) occurrences.Add(now);
                occurrences.RemoveAll(t => timerangeInMins > 0 && t < now.AddMinutes(-timerangeInMins));
                if (occurrences.Count >= noOfOccsInTimerange)
                {
                    using (RegistryKey key = Registry.CurrentUser.CreateSubKey(regPath))
                        key.SetValue(regKey, occurrences.Count.ToString());
                    timer.Dispose();
                    owner.doStopMe = true;
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine("log check: " + ex.Message);
            }
        }
    }
}
