/*
 * Runs one copy per user of the CTI connector console host. It takes a global named mutex and
 * moves log4net's first file appender into a logs folder under the user's Documents folder. It
 * then takes the URL, user and password from the arguments or the app settings and builds a
 * CDCOCTILib.CDCOCTI object with version and proxy details. After setting up its log checker, it
 * polls doStopMe until a stop is requested, and writes any exception only to the console.
 */
namespace CDCOCTI {
  using CDCOCTILib;
  using log4net;
  using log4net.Appender;
  using log4net.Config;
  using log4net.Repository.Hierarchy;
  using SWBase.NET;
  using System;
  using System.Configuration;
  using System.Diagnostics;
  using System.Globalization;
  using System.IO;
  using System.Reflection;
  using System.Threading;

  class Program {
    private static readonly log4net.ILog log = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

    static void Main(string[] args) {
      try {
        // IMPORTANT: Make sure that only one instance per user session is running.
        // The unique key contains the user's domain and name.
        string mutexname = string.Format(CultureInfo.InvariantCulture, @"Global\CDCOCTI~{0}~{1}~08F50D73-6A43-464E-BA26-1F48C76DEF9E", Environment.UserDomainName, Environment.UserName);

        bool createdNew;
        // Because the name has the Global prefix, a second start by the same user in any session
        // gets createdNew false and does nothing further; the mutex is held until the process
        // exits.
        Mutex m = new Mutex(true, mutexname, out createdNew);

        // Stays empty when no FileAppender is configured, and is passed that way to the log
        // checker.
        var tapiLogFile = "";

        if (!createdNew) {
          // myApp is already running...
          Console.WriteLine("CDCOCTI is already running");
        } else {
          // Loads the log4net settings from the app config; this has to run before the appender is
          // moved.
          XmlConfigurator.Configure();
          Hierarchy h = (Hierarchy)LogManager.GetRepository();
          // Only the first FileAppender on the root logger is moved, because of the break.
          // ActivateOptions is what makes the new File path take effect.
          foreach (IAppender app in h.Root.Appenders) {
            if (app is FileAppender) {
              FileAppender fa = (FileAppender)app;
              string logFileName = "";
              // Environment.SpecialFolder.Personal resolves to the user's Documents folder.
              string appdatapath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
              FileInfo fi = new FileInfo(fa.File);

              tapiLogFile = Path.Combine(appdatapath, @"CTI Data Connector for Salesforce 5\logs\cdcsfeTAPI.log");

              // The configured file name is kept and only its folder changes: a configured file
              // "x\cdcocti.log" becomes "<Documents>\CTI Data Connector for Salesforce
              // 5\logs\cdcocti.log".
              logFileName = string.Format(Path.Combine(appdatapath, @"CTI Data Connector for Salesforce 5\logs") + "\\{0}", fi.Name);
              fa.File = logFileName;
              fa.ActivateOptions();

              break;
            }
          }

          Assembly assembly = Assembly.GetExecutingAssembly();
          var clientVersion = assembly.GetName().Version.ToString();

          FileVersionInfo fvi = FileVersionInfo.GetVersionInfo(assembly.Location);
          // The major and minor parts are joined with no separator, so 5.2 gives "52" and 5.12
          // gives "512".
          string clientVersionShort = fvi.FileMajorPart.ToString() + fvi.FileMinorPart.ToString();

          string url = "";
          string user = "";
          string pwd = "";

          Console.WriteLine("CDCOCTI " + clientVersion + " started...");
          log.Info("CDCOCTI " + clientVersion + " started...");
          log.Info("CDCOCTI running for user " + Environment.UserDomainName + "\\" + Environment.UserName);

          // The positional arguments are URL, user and password; a missing or empty URL or user
          // falls back to the app settings, while the password has no fallback.
          if (args.Length >= 1) {
            url = args[0];
          }

          if (args.Length >= 2) {
            user = args[1];
          }

          if (args.Length >= 3) {
            pwd = args[2];
          }

          if (string.IsNullOrEmpty(url)) {
            url = ConfigurationManager.AppSettings["OCTIURL"];
          }

          if (string.IsNullOrEmpty(user)) {
            user = ConfigurationManager.AppSettings["OCTIUser"];
          }

          Console.WriteLine("using URL " + url + " for user " + user);

          int daysToKeepCallFiles = SWUtil.strToIntDef(ConfigurationManager.AppSettings["DaysToKeepCallFiles"], 1);
          
          // AppSettings returns null for a missing key, so these values can still be null here.
          if (url != null) {
            url = url.Trim();
          }

          if (user != null) {
            user = user.Trim();
          }

          if (pwd != null) {
            pwd = pwd.Trim();
          }
          
          var proxyURL = ConfigurationManager.AppSettings["ProxyURL"];
          var proxyUser = ConfigurationManager.AppSettings["ProxyUser"];
          var proxyPW = ConfigurationManager.AppSettings["ProxyPW"];

          // Missing proxy settings become empty strings, so the constructor never gets null for
          // them.
          if (string.IsNullOrEmpty(proxyURL)) {
            proxyURL = "";
          }

          if (string.IsNullOrEmpty(proxyUser)) {
            proxyUser = "";
          }

          if (string.IsNullOrEmpty(proxyPW)) {
            proxyPW = "";
          }

          CDCOCTILib.CDCOCTI ocTI = new CDCOCTILib.CDCOCTI(ConfigurationManager.AppSettings["SwitchURL"], url, user, pwd, clientVersion, clientVersionShort, daysToKeepCallFiles, proxyURL, proxyUser, proxyPW);

          // Each of these log-check thresholds falls back to 0 when its setting is absent.
          int timerangeInMins = SWUtil.strToIntDef(SWUtil.getAppConfig("TimerangeInMins", "0"), 0);
          int noOfOccsInTimerange = SWUtil.strToIntDef(SWUtil.getAppConfig("NoOfOccsInTimerange", "0"), 0);
          int noOfSecsToCheck = SWUtil.strToIntDef(SWUtil.getAppConfig("NoOfSecsToCheck", "0"), 0);
          string regPath = SWUtil.getAppConfig("RegPath", "Software\\Fabrikam Software\\CTI Data Connector for Salesforce 5\\OCTI");
          string regKey = SWUtil.getAppConfig("RegKey", "RestartPhraseOccs");

          // RestartPhrases is split on blanks, so each phrase is passed on as its own search
          // string.
          System.Collections.Generic.List<string> listOfSearchStrings = SWUtil.splitByBlank(SWUtil.getAppConfig("RestartPhrases", ""));
          ocTI.logcheck.setValues(tapiLogFile, timerangeInMins, noOfOccsInTimerange, noOfSecsToCheck, regPath, regKey, listOfSearchStrings, 12);
          
          // The work happens inside ocTI; this thread only waits, so exit can lag a stop request
          // by up to 2.5 seconds.
          while (!ocTI.doStopMe) {
          // keep running until a stop has been requested
            Thread.Sleep(2500);
          }

          Console.WriteLine("CDCOCTI ended.");

          // keep the mutex alive for the whole run so that other instances detect this one
          GC.KeepAlive(m);
        }
      } catch (Exception ex) {
        // Only the message is written to the console; nothing is logged, and Main returns
        // normally.
        Console.WriteLine("Error in CDCOCTI:" + ex.Message);
      }
    } //main
  } //Program
} //namespace
