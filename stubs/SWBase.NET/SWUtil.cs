// Stand-in for the SWBase.NET utility library that 001_CDCOCTI uses (SWUtil): the three helpers it calls.
using System.Collections.Generic;
using System.Configuration;
using System.Linq;

namespace SWBase.NET
{
    public static class SWUtil
    {
        /// <summary>The number in s, or def when s is missing or not a whole number.</summary>
        public static int strToIntDef(string s, int def)
        {
            return int.TryParse((s ?? "").Trim(), out int i) ? i : def;
        }

        /// <summary>The appSettings value of key, or def when the key is missing.</summary>
        public static string getAppConfig(string key, string def)
        {
            return ConfigurationManager.AppSettings[key] ?? def;
        }

        /// <summary>The words of s that blanks separate.</summary>
        public static List<string> splitByBlank(string s)
        {
            return (s ?? "").Split(new[] { ' ', '\t' }, System.StringSplitOptions.RemoveEmptyEntries).ToList();
        }
    }
}
