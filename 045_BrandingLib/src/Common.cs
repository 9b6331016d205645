/*
 * Static module of process-wide settings packets, file names and counters, plus two helpers:
 * DealError forwards messages to UCClient.Common.DealError, which Branding uses for each reported
 * failure, and IsV3 tests the application's major version.
 */
using System;
using System.Runtime.CompilerServices;
using System.Security.Principal;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.Win32;
using UCClient;
using BrandingLib.My;

namespace BrandingLib
{
	[StandardModule]
	internal sealed class Common
	{
		public static string gMachineFile;

		public static string gUserFile;

		public static string gAppDisplayName = "Unified Communications";

		public static string gAppName = "";

		public static dbPacket xMachineSettings = new dbPacket();

		public static dbPacket xUserSettings = new dbPacket();

		public static dbPacket xCombinedSettings = new dbPacket();

		public static int gErrors = 0;

		private static WindowsIdentity _windowsIdentity;

		private static string fName = "";

		private static int iName = 1;

		private static bool _deploy;

		private static string pid = "";

		private const string sLegacyNote = "ino]}LyzABab<.>/IKV@pMN[{'J89gh£$%cCDEF0!\"defGH^&*()rstOPQ7WXY#~\\|,?Z12jklm3-_RSTUq456=+uvwx";

		private static object mrDebug = RuntimeHelpers.GetObjectValue(new object());

		public static void DealError(string sError)
		{
			UCClient.Common.DealError(sError);
		}

		[MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.NoOptimization)]
		public static bool IsV3()
		{
			return MyProject.Application.Info.Version.Major == 3;
		}
	}
}
