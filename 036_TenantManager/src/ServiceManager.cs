/*
 * Finds server instances installed on a given machine by scanning the services registry key for
 * image paths that contain the configured executable name, and keeps them in a bindable list. Each
 * candidate is checked against the service control manager. Its fields come from its command-line
 * arguments first and are then overridden by named registry values. A timer tick polls each
 * service's run state. Install and remove set a flag that makes the next tick rescan the registry.
 * Other methods pick free port blocks, launch the configuration program, rewrite image paths and
 * export the list to XML.
 */
using System;
using System.Configuration;
using System.Drawing;
using System.IO;
using System.Diagnostics;
using System.Collections.Generic;
using System.Linq;
using System.Net.NetworkInformation;
using System.Text;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;
using TenantManager.Properties;

namespace TenantManager
{
	public class ServiceManager
	{
        /// <summary>
        /// A scanned service whose Port equals this exact string sets DefaultUCexists, and
        /// AssignFromImagePath assigns it when no arguments can be parsed.
        /// </summary>
        public const string C_MasterPort = "21050";
        public const string C_MasterInstance = "UCServer";
        public const string C_MasterInstanceDBname = "UCServer";

        /// <summary>
        /// Only the constructor sets this to false; a rescan can set it true but never clears it.
        /// </summary>
        public bool DefaultUCexists { get; set; }

        private readonly string _configExe = Settings.Default.ConfigExe;
		private readonly string _localHost = Settings.Default.LocalHost;
		private readonly string _serviceBaseName=Settings.Default.ServiceBaseName;
		private readonly string _serviceBaseExe=Settings.Default.ServiceExe;
		private readonly string _servicesRegKeyPath = Settings.Default.ServicesRegKey;
        /// <summary>
        /// Opened once in the constructor on the target machine and reused by every scan;
        /// SetServiceKeyOptionalValues opens its own writable child key.
        /// </summary>
        private readonly RegistryKey _serviceRootKey;
		/// <summary>
		/// Cleared and refilled in place, never replaced, so anything bound to this list keeps the
		/// same instance across rescans.
		/// </summary>
		public Helpers.SortableBindingList<Service> LocalServices = new Helpers.SortableBindingList<Service>();
		private string _serviceExe = Settings.Default.ServiceExe;
		private string _machinename;

		private readonly Icon _runningImage;
		private readonly Icon _stoppedImage;
		private readonly Icon _defaultImage;

		/// <summary>
		/// The icons are built before the registry is opened. An IOException from opening the
		/// remote key is printed and rethrown, so no manager exists for an unreachable machine. The
		/// timer is subscribed last, so the first tick already sees a populated list.
		/// </summary>
		public ServiceManager(Timer timer, string Machinename)
		{
		    _runningImage = new Icon(Properties.Resources.TenantActive1, 24, 24);
			_stoppedImage = new Icon(Properties.Resources.TenantInActive1, 24, 24);
			_defaultImage = new Icon(Properties.Resources.TenantDisabled1, 24, 24);

            DefaultUCexists = false;

		    _machinename = Machinename;
			try
			{
				_serviceRootKey = Advapi32.RemoteRegistry.OpenRemoteBaseKey(RegistryHive.LocalMachine, Machinename).OpenSubKey(_servicesRegKeyPath);
			}
			catch (IOException x)
			{
				Console.WriteLine("{0}: {1}", x.GetType().Name, x.Message);
				throw;
			}
			Initialise();
			//allows the local services list to be updated on each timer tick, to see if any services have been removed
			timer.Tick += ServiceStateCheckTimer_Elapsed;

		}

        /// <summary>
        /// Sets up paths and populates local services list
        /// </summary>
        private void Initialise()
        {
            // CodeBase is a file URI; LocalPath turns it into a path, and cutting after the last
            // separator keeps the trailing slash, e.g. C:\Apps\TM\TenantManager.exe becomes
            // C:\Apps\TM\, which TryConfig joins directly to the config file name.
            string installationPath = new Uri(Assembly.GetExecutingAssembly().CodeBase).LocalPath;
            InstallationDirectory = installationPath.Substring(0, installationPath.LastIndexOf(Path.DirectorySeparatorChar) + 1);
            LocalServices.Clear();
            foreach (var service in GetUpdatedLocalServicesList())
            {
                LocalServices.Add(service);
            }
        }

        /// <summary>
		/// Updates display if underlying list has changed
        /// Also checks the service status and updates screen as required
        /// </summary>
        private void ServiceStateCheckTimer_Elapsed(object sender, EventArgs e)
        {
            // Any exception from the rescan or a status query is printed and swallowed, so one
            // failing service does not stop later ticks. ResetItem is raised only for rows whose
            // state text changed.
            try
            {
                if (_updateRequired)
                {
                    LocalServices.Clear();
                    foreach (var service in GetUpdatedLocalServicesList())
                    {
                        LocalServices.Add(service);
                    }
                }
                for (int i = 0; i < LocalServices.Count; i++)
                {
                    Service service = LocalServices[i];
                    // States are compared as their enum names, e.g. "Running" versus "Stopped",
                    // because Service.State holds a string.
                    ServiceState state = ServiceInstaller.GetServiceStatus(service.ServiceName);
                    if (service.State != state.ToString())
                    {
                        service.State = state.ToString();
                        LocalServices.ResetItem(i);
                    }
                }
            }
            catch (Exception exception)
            {
                Console.WriteLine(exception.Message);
            }
        }

        private IEnumerable<Service> GetUpdatedLocalServicesList()
        {
            var serviceList = new List<Service>();
            // Each scan returns new Service objects, so per-item data set elsewhere does not
            // survive a rebuild.
            foreach (Service service in FindLocalServices(_serviceBaseExe))
            {
                //Sets appropriate img for grid for running/stopped/not installed
                service.SetDisplayImages(_runningImage, _stoppedImage, _defaultImage);
                serviceList.Add(service);
            }
            return serviceList;
        }

		/// <summary>
		/// Searches registry to find all instances of Galnotec service based on input token
		/// </summary>
		/// <param name="pathToken"></param>
		/// <returns></returns>
		private IEnumerable<Service> FindLocalServices(string pathToken)
		{
			string[] names = _serviceRootKey.GetSubKeyNames();

			//Finds all services registered for this machine matching the supplied token
			List<string> possibleServiceKeyNames = (from keyName in names
													let mKey = _serviceRootKey.OpenSubKey(keyName)
													where mKey != null
													let imagePath = (string) mKey.GetValue("ImagePath")
													where imagePath != null
													where imagePath.ToLower().Contains(pathToken.ToLower())
													select keyName).ToList();

			//Validates whether these exist as services (registry entries can remain after service has been removed)
			List<string> ServiceListValidated = new List<string>();
			// Each candidate costs one query to the service control manager on the target machine.
			foreach (var pk in possibleServiceKeyNames)
			{
			    if (IsServiceInstalled(_machinename, pk))
			    {
			        ServiceListValidated.Add(pk);
			    }
			}

			//Finds service names and sets propertes
			List<Service> servicelist = new List<Service>();
            foreach (var validatedService in ServiceListValidated)
			{
                RegistryKey serviceKey = _serviceRootKey.OpenSubKey(validatedService);
                var serviceitem = new Service { ServiceName = validatedService };
                if (serviceKey != null)
                {
                    // This runs before the value loop so that explicit Port, DBName and TenantName
                    // registry values overwrite what was parsed from the command line.
                    AssignFromImagePath(serviceitem, serviceKey);
                    var valueNames = serviceKey.GetValueNames();
                    foreach (var s in valueNames)
                    {
                        switch (s)
                        {
                            case "DisplayName":
                                serviceitem.DisplayName = (string)serviceKey.GetValue("DisplayName");
                                break;
                            case "Description":
                                serviceitem.Description = (string) serviceKey.GetValue("Description");
                                break;
                            case "ImagePath":
                                serviceitem.ImagePath = (string) serviceKey.GetValue("ImagePath");
                                serviceitem.ImagePath = serviceitem.ImagePath.Replace("\"", "");
                                break;
                            case "Type":
                                serviceitem.Type = Convert.ToUInt32(serviceKey.GetValue("Type"));
                                break;
                            case "Start":
                                {
                                    serviceitem.Start = Convert.ToUInt32(serviceKey.GetValue("Start"));
                                    break;
                                }
                            case "ErrorControl":
                                {
                                    serviceitem.ErrorControl = Convert.ToUInt32(serviceKey.GetValue("ErrorControl"));
                                    break;
                                }
                            case "Port":
                                {
                                    serviceitem.Port = (string)serviceKey.GetValue("Port");
                                    break;
                                }
                            case "DBName":
                                {
                                    serviceitem.DBName = (string)serviceKey.GetValue("DBName");
                                    break;
                                }
                            case "TenantName":
                                {
                                    serviceitem.TenantName = (string)serviceKey.GetValue("TenantName");
                                    break;
                                }
                        }
                    }

                    // This is an exact string comparison, so the port must be stored as "21050"
                    // for the instance to count as the master.
                    if (serviceitem.Port == C_MasterPort)
                        DefaultUCexists = true;
                }
                servicelist.Add(serviceitem);
			}

			for (int index = 0; index < servicelist.Count; index++)
			{
				var serviceitem = servicelist[index];
			    // The search ignores case, e.g. "C:\S\UCServer.exe -port=22050" gives Imagebase
			    // "C:\S\UCServer.exe". When ".exe" is not found (-1) or sits at index 0 or 1, the
			    // version becomes "Error parsing".
			    int pathEndIndex = serviceitem.ImagePath.LastIndexOf(".exe", StringComparison.InvariantCultureIgnoreCase);
				if (pathEndIndex > 1)
				{
                    serviceitem.Imagebase = serviceitem.ImagePath.Substring(0, pathEndIndex + 4);
                    serviceitem.ImageVersion = Helpers.GalnotecFileVersionFromPath(serviceitem.Imagebase);
				}
				else
				{
					serviceitem.ImageVersion = "Error parsing";
				}
			} 

			
			// Clears the flag so timer ticks stop rebuilding until InstallService or RemoveService
			// sets it again.
			_updateRequired = false;
			return servicelist;
		}

        /// <summary>
        /// Attempts to load additional informastion from image path
        /// Retrieves Port, database name and Tenant Name, from executable argument list
        /// </summary>
        private void AssignFromImagePath(Service mService, RegistryKey mKey)
        {
            try
            {
                mService.ImagePath = (string)mKey.GetValue("ImagePath");
                mService.ImagePath = mService.ImagePath.Replace("\"", "");
                var pathExe = Path.GetFileName(mService.ImagePath);
                // Unlike the scan in FindLocalServices, this search for ".exe" is case-sensitive.
                int pathEndIndex = mService.ImagePath.LastIndexOf(".exe");

                    //If these values are contained in the image path then pull them across by default
                    string argInput = mService.ImagePath.Substring(pathEndIndex + 4).Trim().ToLower();
                    // The text after the executable is lowercased before parsing, so port,
                    // database and tenant values taken from arguments come out in lowercase.
                    string[] argumentList = Helpers.ParseArguments(argInput);

                    // A null result from ParseArguments marks the master instance: port 21050,
                    // database UCServer, and the tenant name taken from DisplayName.
                    if (argumentList==null)
                    {
                        mService.Port = C_MasterPort;
                        mService.DBName = C_MasterInstanceDBname;
                        mService.TenantName = (string)mKey.GetValue("DisplayName");
                    }
                    else
                    {
                        foreach (var argument in argumentList)
                        {
                            // Matching uses Contains, and the value is kept only when splitting on
                            // '=' gives exactly two parts, e.g. "-port=22050" gives "22050"; a
                            // value that itself contains '=' is ignored.
                            if (argument.Contains("-port"))
                            {
                                var parts = argument.Split(new[] { '=' });
                                if (parts.Count() == 2)
                                    mService.Port = parts[1];
                                
                            }
                            if (argument.Contains("-dbname"))
                            {
                                var parts = argument.Split(new[] { '=' });
                                if (parts.Count() == 2)
                                    mService.DBName = parts[1];
                            }
                            if (argument.Contains("-tenantname"))
                            {
                                var parts = argument.Split(new[] { '=' });
                                if (parts.Count() == 2)
                                    mService.TenantName = parts[1];
                            }
                        }
                        // Only an empty string triggers the DisplayName fallback.
                        if (mService.TenantName == "")
                        {
                            mService.TenantName = (string)mKey.GetValue("DisplayName");
                        }
                    }
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        /// <summary>
        /// Set by InstallService and RemoveService, cleared at the end of FindLocalServices, and
        /// read on each timer tick.
        /// </summary>
        private bool _updateRequired;
		public string InstallationDirectory;

		public bool InstallService(Service service)
		{
			try
			{
			    string imagePath = service.ImagePath;
			    // The list is not rebuilt here; the new service appears on the next timer tick.
			    ServiceInstaller.InstallService(_machinename, service.ServiceName, service.DisplayName, imagePath);
				_updateRequired = true;
				return true;
			}
			catch
			{
				// Any exception becomes false, so the caller cannot see why the install failed.
				return false;
			}
		}

        /// <summary>
		/// Starts a windows service by name
		/// </summary>
		/// <param name="serviceName"></param>
		/// <returns></returns>
		public bool StartService(string serviceName)
		{
			try
			{
			    // A null name returns false without contacting the machine.
			    if (serviceName == null)
					return false;
				ServiceInstaller.StartService(_machinename, serviceName);
				return true;
			}
			catch
			{
				return false;
			}
		}
		/// <summary>
		/// Stops a Windows service by name
		/// </summary>
		/// <param name="serviceName"></param>
		/// <returns></returns>
		public bool StopService(string serviceName)
		{
			try
			{
			    if (serviceName == null)
					return false;
				ServiceInstaller.StopService(_machinename, serviceName);
				return true;
			}
			catch
			{
				return false;
			}
		}
		/// <summary>
		/// Removes a service
		/// </summary>
		/// <param name="serviceName"></param>
		public void RemoveService(string serviceName)
		{
			try
			{
				// The finally block sets the flag even when Uninstall throws, so the list is
				// rescanned either way, while the exception still reaches the caller.
				ServiceInstaller.Uninstall(_machinename, serviceName);
			}
			finally
			{
                _updateRequired = true;
			}
		}

		/// <summary>
		/// launches Galnotec configuration utility for service port supplied
		/// </summary>
		/// <param name="servicePort"></param>
		public void TryConfig(string  servicePort)
		{
			// The path is checked here and again in the overload; both throw FileNotFoundException
			// with the attempted path.
			string configPath = $"{InstallationDirectory}{_configExe}";
			if (File.Exists(configPath))
			{
				TryConfig(configPath,servicePort);
				return;
			}
            throw new FileNotFoundException("Failed to locate Configuration program at: " + configPath);
		}

		/// <summary>
		/// launches Galnotec configuration utility for service port supplied
		/// </summary>
		/// <param name="configPath"></param>
		/// <param name="servicePort"></param>
		public void TryConfig(string configPath, string servicePort)
		{
		    if (System.IO.File.Exists(configPath))
			{
				var procInfo = new ProcessStartInfo
				{
				    Arguments = _localHost + ":" + servicePort,
				    FileName = configPath
				};
                Process.Start(procInfo);
			    return;
			}
			throw new FileNotFoundException("Failed to locate Configuration program at:" + configPath);
		}


		public void UpdateServiceConfig(Service service)
		{
            // The list is rebuilt immediately, rather than on the next tick, so the edited path
            // and display name show at once.
            ServiceInstaller.ChangeServiceSettings(_machinename, service.ServiceName,service.ImagePath,service.DisplayName);
			LocalServices.Clear();
            foreach (var svc in GetUpdatedLocalServicesList())
			{
				LocalServices.Add(svc);
			}
		}

		/// <summary>
		/// Non-numeric ports are skipped. With existing ports 21050 and 22050 and a range of 10,
		/// the search starts at 22060; with no numeric ports it starts at lowerBound.
		/// </summary>
		public int GetNextFreePort(int lowerBound,int portrange)
		{
			var port = 0;
			int startport = lowerBound;

			var portList = (from service in LocalServices where int.TryParse(service.Port, out port) select port).ToList();

			if (portList.Count() > 0)
			{
				startport = portList.Max()+portrange;
			}
			 
			return findnextfreeblock(startport, portrange);


		}


      

	    /// <summary>
	    /// taking a startpoint, look for any connecting ports and generate an appropriate range of ports, leaving a gap if required
	    /// A port range is needed for each additional instance that may be needed for that application server instance.
	    /// (In practice, this is probably not the best fix for this issue)
	    /// Roadmap is not exactly clear on how Port ranges and tenant id's will be handled in the future.
	    /// </summary>
	    /// <param name="startport"></param>
	    /// <param name="Portsneeded"></param>
	    /// <returns></returns>
	    private int findnextfreeblock(int startport, int Portsneeded)
		{
			// Checks ports one at a time from the start. A busy port restarts the block just past
			// it. The loop ends when Portsneeded + 1 ports in a row are free. For example, with
			// start 22060, need 10 and 22063 busy, the block restarts at 22064, checks 22064–22074
			// and returns 22064. IPGlobalProperties reports the TCP connections and listeners of
			// the machine this code runs on.
			int ranges = startport;
			int loop = 0;
            IPGlobalProperties ipProperties = IPGlobalProperties.GetIPGlobalProperties();
            TcpConnectionInformation[] tcpEndPoints = ipProperties.GetActiveTcpConnections();
			
			//List of ports currently in use
            var uniquelocalports = (from tcpi in tcpEndPoints select tcpi.LocalEndPoint.Port).Concat(from l in ipProperties.GetActiveTcpListeners() select l.Port).ToList(); 
			do
			{
				if (uniquelocalports.Contains(ranges + loop))
				{
					ranges = ranges + loop + 1;
					loop = 0;
				}
				else
				{
					loop++;
				}
			} while (loop <= Portsneeded);
			return ranges;
		}

		/// <summary>
		/// Set or create key values that are not critical to registery being created.. This is because services are not contructed based on tenant ID, Hmmmm 
		/// </summary>
		/// <param name="serviceName"></param>
		/// <param name="tenantName"></param>
		/// <param name="port"></param>
		/// <param name="dbname"></param>
		private void SetServiceKeyOptionalValues(string serviceName, string tenantName, string port, string dbname)
		{
			// This is a substring match on key names, so "UCServer" also matches "UCServer2"; the
			// first hit in GetSubKeyNames order is used, and First throws when nothing matches.
			var servicekeyname = (from x in _serviceRootKey.GetSubKeyNames()
										 where x.Contains(serviceName)
									   select x).First();

			var mKey = _serviceRootKey.OpenSubKey(servicekeyname, true);
			if (mKey != null)
			{
				// All three values are written as strings. On the rescan that follows they
				// override the matching command-line arguments.
				mKey.SetValue("Port", port, RegistryValueKind.String);
				mKey.SetValue("DBName", dbname, RegistryValueKind.String);
				mKey.SetValue("TenantName", tenantName, RegistryValueKind.String);
				LocalServices.Clear();
                foreach (var service in GetUpdatedLocalServicesList())
				{
					LocalServices.Add(service);
				}

			}
		}


        public string FormatImagePath(string Path, Service s)
        {
            // Produces the image path with arguments appended, e.g. "C:\S\UCServer.exe" with port
            // 22060, database t1 and tenant north becomes "C:\S\UCServer.exe -port=22060
            // -dbname=t1 -tenantname=north". Neither the path nor the values are quoted.
            return $@"{Path} -port={s.Port} -dbname={s.DBName} -tenantname={s.TenantName}";
        }

	


		/// <summary>
		/// Red chooses the inactive bitmap, green the active one, and any other color the disabled
		/// one. Each is scaled to 20×20 with white made transparent.
		/// </summary>
		Image GetImage(Color color)
		{
		    Bitmap bmp;
			if (color == Color.Red)
			{
				bmp = new Bitmap(Properties.Resources.TenantInActive, 20, 20);
			}
			else if (color == Color.Green)
			{
                bmp = new Bitmap(Properties.Resources.TenantActive, 20, 20);
			}
			else
			{
                bmp = new Bitmap(Properties.Resources.TenantDisabled, 20, 20);
			}

            bmp.MakeTransparent(Color.White);
		    return bmp;
		}

		public static bool IsServiceInstalled(string machinename, string serviceName)
		{
			return ServiceInstaller.ServiceIsInstalled(machinename, serviceName);
		}

        internal void SaveToFile(string p)
        {
            try
            {
                // Writes one Service element per list entry with six attributes, as indented
                // UTF-8. State, version, start type and error control are not written.
                using (var writer = new System.Xml.XmlTextWriter(p, Encoding.UTF8) { Formatting = System.Xml.Formatting.Indented })
                {
                    writer.WriteStartDocument();
                    writer.WriteStartElement("Services");
                    foreach (var item in LocalServices)
                    {
                        writer.WriteStartElement("Service");
                        writer.WriteAttributeString("ServiceName", item.ServiceName);
                        writer.WriteAttributeString("TenantName", item.TenantName);
                        writer.WriteAttributeString("DisplayName", item.DisplayName);
                        writer.WriteAttributeString("ImagePath", item.ImagePath);
                        writer.WriteAttributeString("Port", item.Port);
                        writer.WriteAttributeString("DBName", item.DBName);
                        writer.WriteEndElement();
                    }
                    writer.WriteEndDocument();
                }

                
            }
            catch (Exception)
            {
                
                throw;
            }
        }

        internal void Refresh()
        {
            try
            {
                // Rerunning Initialise also recomputes InstallationDirectory, and the
                // FindLocalServices call inside it clears _updateRequired.
                Initialise();
            }
            catch (Exception)
            {
                
                throw;
            }
            

        }

        /// <summary>
        /// Stops the service, rewrites its ImagePath to the executable path plus param, then starts
        /// it again. Previous arguments are dropped, e.g. "\"C:\S\UCServer.exe\" -port=1" with
        /// "-port=2" becomes "C:\S\UCServer.exe -port=2". A missing key or any exception returns
        /// false.
        /// </summary>
        internal bool CheckandsetService(string servicename, string param)
        {
            try
            {
                var servicekey = _serviceRootKey.OpenSubKey(servicename);
                if (servicekey != null)
                {
                    string imagepath = (string) servicekey.GetValue("ImagePath");
                    string displayname = (string) servicekey.GetValue("DisplayName"); 
                    bool stopped = StopService(servicename);

                    int pos = imagepath.LastIndexOf(".exe", StringComparison.InvariantCultureIgnoreCase);
                    string path = imagepath.Substring(0, pos + 4);
                    string path2 = path.Replace("\"", "") + " " + param;

                    ServiceInstaller.ChangeServiceSettings(_machinename, servicename, path2, displayname);

                    // StartService is evaluated first, so the restart is always attempted; true
                    // comes back only when both the stop and the start reported success.
                    return StartService(servicename) && stopped;

                }


            }
            catch (Exception exception)
            {
                Console.WriteLine(exception.Message);
            }
            return false;





        }
    }

}
