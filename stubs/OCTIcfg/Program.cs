// Stand-in for the connector's configuration tool (OCTI\OCTIcfg.exe, run by 002_CDCTerminate): "/init" creates the
// connector's settings key HKCU\<CDC base>\OCTI when it is missing; without it, it lists the values there.
using System;
using Microsoft.Win32;

namespace OCTIcfg
{
    static class Program
    {
        static void Main(string[] args)
        {
            string basePath = (string)Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Mirage\\Profiles", "CDC", null);
            if (string.IsNullOrEmpty(basePath))
            {
                Console.WriteLine("OCTIcfg stand-in: no CDC profile");
                return;
            }
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(basePath + "\\OCTI"))
            {
                if (args.Length > 0 && args[0].Equals("/init", StringComparison.OrdinalIgnoreCase))
                {
                    Console.WriteLine("OCTIcfg stand-in: settings key ready");
                    return;
                }
                foreach (string name in key.GetValueNames()) Console.WriteLine(name + "=" + key.GetValue(name));
            }
        }
    }
}
