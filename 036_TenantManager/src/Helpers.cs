/*
 * Utility helpers: an administrator-role check, file-version formatting used by the service
 * dialog, quote-aware command-line splitting, a network-rooted folder picker, and a BindingList
 * that sorts on a property when a bound grid asks. The two version methods chain: the path variant
 * reads the file's version string and hands it to the formatter.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Collections.Generic;
using System.Linq;
using System.Security.Principal;
using System.Reflection;
using System.Diagnostics;
using System.IO;

namespace TenantManager
{
    public static class Helpers
    {
        public static bool ApplicationIsRunningAsAdmin()
        {
            WindowsIdentity identity = WindowsIdentity.GetCurrent();
            if (identity == null) return false;
            WindowsPrincipal principal = new WindowsPrincipal(identity);
            return principal.IsInRole(WindowsBuiltInRole.Administrator);
        }

        public static string GalnotecFileVersion(string fileVersion)
        {
            string[] VersionSubstring = fileVersion.Split('.');

            if (VersionSubstring.Count() == 4)
            {
                return string.Format($"{VersionSubstring[0]}.{VersionSubstring[1]}.{VersionSubstring[2]} ({VersionSubstring[3]})");
            }
            return fileVersion;
        }

        /// <summary>
        /// Returns "" when the file is missing or has no version, which the service dialog treats
        /// as no server chosen.
        /// </summary>
        public static string GalnotecFileVersionFromPath(string path)
        {
            // Short circuit on invalid file name
            if (!File.Exists(path)) return "";

            // Else check version
            FileVersionInfo fileInfo = FileVersionInfo.GetVersionInfo(path);
            string fileVersion = fileInfo.FileVersion ?? "";

            return GalnotecFileVersion(fileVersion);

        }

        public static string[] ParseArguments(string commandLine)
        {
            // Each space outside double quotes becomes '\n' before splitting, so `a "b c" d` gives
            // `a`, `"b c"` and `d`; the quotes stay in the parts, and repeated spaces give empty
            // entries.
            char[] parmChars = commandLine.ToCharArray();
            bool bInQuotes = false;
            for (int i = 0; i < parmChars.Length; i++)
            {
                if (parmChars[i] == '"')
                    bInQuotes = !bInQuotes;
                if (!bInQuotes && parmChars[i] == ' ')
                    parmChars[i] = '\n';
            }
            // Empty input yields null rather than an empty array.
            if (parmChars.Length == 0) return null;

            return (new string(parmChars)).Split('\n');
        }

        public static string SelectServer()
        {
            FolderBrowserDialog fbd = new FolderBrowserDialog();
            fbd.Description = "Select a Tenant Farm machine to connect too";
            fbd.ShowNewFolderButton = false;

            Type t = fbd.GetType();
            // Reads the dialog's non-public rootFolder field by reflection and sets it before the
            // dialog is shown.
            FieldInfo fi = t.GetField("rootFolder", BindingFlags.NonPublic | BindingFlags.Instance);

            fi.SetValue(fbd, 18); // 18 is the magic number for CSIDL_NETWORK

            if (fbd.ShowDialog() == DialogResult.OK)
            {
                return fbd.SelectedPath.ToString();
            }

            return "";   
        }

        public class SortableBindingList<T> : BindingList<T>
        {
            protected override bool SupportsSortingCore
            {
                get { return true; }
            }

            // implement sort in IBindingList
            protected override void ApplySortCore(PropertyDescriptor prop, ListSortDirection direction)
            {
                // The sign multiplies every comparison result, so one comparer serves both
                // directions.
                int modifier = direction == ListSortDirection.Ascending ? 1 : -1;
                // checks
                if(prop.PropertyType.GetInterface("IComparable") == null) return;

                List<T> list = this.Items.ToList();
                list.Sort((p, q) =>
                {
                    IComparable p1 = prop.GetValue(p) as IComparable;
                    IComparable q1 = prop.GetValue(q) as IComparable;
             
                    // Null values sort before non-null ones when ascending.
                    if (p1 == null && q1 != null)
                        return -1 * modifier;
                    if (p1 != null && q1 == null)
                        return modifier;
                    if (p1 == null && q1 == null)
                        return 0;
             
                    return p1.CompareTo(q1) * modifier;
                } );

                // The sorted copy replaces the items, and ResetBindings tells bound controls to
                // refresh.
                this.Items.Clear();
                foreach (T item in list) this.Items.Add(item);
                this.ResetBindings();
            }
        }
    }
}
