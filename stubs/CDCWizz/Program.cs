// Stand-in for the CTI Data Connector set-up wizard (CDCWizz.exe, started by 002_CDCTerminate /wizz with "/T"): it
// sets nothing up and starts the client again from the LaunchCDC value that CDCTerminate wrote.
using System;
using System.Diagnostics;
using Microsoft.Win32;

namespace CDCWizz
{
    static class Program
    {
        static void Main(string[] args)
        {
            string basePath = (string)Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Mirage\\Profiles", "CDC", null);
            string launch = basePath == null ? null : (string)Registry.GetValue("HKEY_CURRENT_USER\\" + basePath, "LaunchCDC", null);
            Console.WriteLine("CDCWizz stand-in " + string.Join(" ", args) + ": LaunchCDC=" + launch);
            if (!string.IsNullOrEmpty(launch)) Process.Start(launch);
        }
    }
}
