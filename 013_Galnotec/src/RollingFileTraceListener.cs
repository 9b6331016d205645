using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Reflection;
using System.Diagnostics;
using System.Globalization;
using System.Collections.Generic;
using System.IO.Compression;

namespace Galnotec
{
	#region Local Definitions

	internal enum MaxFilesExceededAction { None, Delete, Compress };

	internal enum RolloverPeriod { None, Hourly, Daily, Monthly, Yearly };

	// These are the well known eventCache items we created
	internal enum EventSources { System = 1, EventQueue, UCComms, CdcComms, CtiOperations,
		CdcOperations, DebugWindow, Users = 1000 };		// User start in this range

	#endregion Local Definitions

	/// <summary>
	/// Logs trace messages to file rolling based on date/time and/or file size
	/// </summary>
	public class RollingFileTraceListener : TraceListener
	{
		#region Private Member Data

		private bool logging;

		private DateTimeOffset creation;
		
		private RollingFileTraceListenerSettings settings;
		private StreamWriter logStream;
		private DriveInfo logDrive;

		/// <summary>
		/// Holds current log file. Creates log if needed.
		/// </summary>
		private StreamWriter LogFile
		{
			get
			{
				if ((logStream == null) && logging
					&& checkMaxFiles())
				{
					creation = DateTimeOffset.UtcNow;
					logStream = new StreamWriter(string.Format("{0}{1}-{2}-{3}.{4}",
						settings.location,
						settings.baseFilename,
						creation.ToString(settings.datePattern),
						getNextLogFileNumber(),
						settings.extension),
						false, Encoding.UTF8);
				}

				return logStream;
			}
		}

		#endregion Private Member Data
		
		/// <summary>
		/// Constructor
		/// </summary>
		public RollingFileTraceListener()
				: base()
  		{
 			logging = true;
  		}

		#region Override TraceListener Methods

		/// <summary>
		/// Closes the log file.
		/// </summary>
		protected override void Dispose(bool disposing) 
		{
			if (disposing)
				closeLog();
		}

		public override void Close()
		{
			Dispose(true);
		}

		/// <summary>
		/// Flush to log file.
		/// </summary>
		public override void Flush()
		{
			try
			{
				if (LogFile != null)
					LogFile.Flush();
			}
			catch (Exception f)
			{
				Console.Error.WriteLine("Can't flush");
				Console.Error.WriteLine(f);
			}
		}

		/// <summary>
		/// Trace data to the log.
		/// </summary>
		public override void TraceData(TraceEventCache eventCache, 
			string source, TraceEventType eventType, int id, 
			params object[] data)
		{
			try
			{
				StringBuilder builtData = new StringBuilder();
				if (data != null)
				{
					foreach (object o in data)
						builtData.Append(o).Append('\t');
					if ((builtData.Length > 0) && ('\t' == builtData[builtData.Length - 1]))
						builtData.Remove(builtData.Length - 1, 1);
				}

				TraceEvent(eventCache, source, eventType, id, builtData.ToString());
			}
			catch (Exception f)
			{
				Console.Error.WriteLine("Can't trace data");
				Console.Error.WriteLine(f);
			}
		}

		/// <summary>
		/// Trace data object to the log.
		/// </summary>
		public override void TraceData(TraceEventCache eventCache, 
			string source, TraceEventType eventType, int id, 
			object data)
		{
			TraceEvent(eventCache, source, eventType, id, 
				((data == null) ? "" : data.ToString()));
		}

		/// <summary>
		/// Format and trace an event to the log.
		/// </summary>
		public override void TraceEvent(TraceEventCache eventCache, 
			string source, TraceEventType eventType, int id, 
			string format, params object[] args)
		{
			if (args == null)
			{
				TraceEvent(eventCache, source, eventType, id, format);
				return;
			}
			
			TraceEvent(eventCache, source, eventType, id, 
				string.Format(CultureInfo.InvariantCulture, format, args));
		}

		/// <summary>
		/// Trace an event to the log.
		/// </summary>
		public override void TraceEvent(TraceEventCache eventCache, 
			string source, TraceEventType eventType, int id, 
			string message)
		{
			try
			{
				if ((Filter != null)
					&& (!Filter.ShouldTrace(eventCache, source, eventType, id, message, 
					null, null, null)))
					return;

				StringBuilder builtMessage = new StringBuilder();

				// Write timestamp stuff to buffer
				if ((TraceOutputOptions & TraceOptions.DateTime) 
					== TraceOptions.DateTime)
					builtMessage.Append(eventCache.DateTime.ToString("u", 
						CultureInfo.InvariantCulture) + "\t");
				if ((TraceOutputOptions & TraceOptions.Timestamp) 
					== TraceOptions.Timestamp)
					builtMessage.Append(
						eventCache.Timestamp.ToString(CultureInfo.InvariantCulture) + "\t");

				if ((TraceOutputOptions & TraceOptions.ProcessId) 
					== TraceOptions.ProcessId)
					builtMessage.Append(
						eventCache.ProcessId.ToString(CultureInfo.InvariantCulture) + "\t");

				// Part of all messages
				builtMessage.Append(source + "\t" + eventType + "\t");

				// Optional parts
				if ((TraceOutputOptions & TraceOptions.ThreadId) 
					== TraceOptions.ThreadId)
					builtMessage.Append(eventCache.ThreadId + "\t");

				// Standard DML event sources
				if (id > (int)EventSources.Users)
					builtMessage.Append("User#" + (id - (int)EventSources.Users) + "\t");
				else
				{
					EventSources e = (EventSources)id;
					builtMessage.Append(e.ToString() + "\t");
				}

				builtMessage.Append(message);
				
				if ((TraceOutputOptions & TraceOptions.Callstack) 
					== TraceOptions.Callstack)
					builtMessage.Append("\t" + eventCache.Callstack);
				
				if ((TraceOutputOptions & TraceOptions.LogicalOperationStack) 
					== TraceOptions.LogicalOperationStack)
				{
					StringBuilder tmpLogicalOperationStack = new StringBuilder();
					try
					{
						var tmpFirst = false;
						var tmpStack = eventCache.LogicalOperationStack;
						foreach (var tmpOperation in tmpStack)
						{
							tmpLogicalOperationStack.Append(tmpOperation + ", ");
							tmpFirst = true;
						}
						if (tmpFirst)
							tmpLogicalOperationStack.Remove(
								tmpLogicalOperationStack.Length - 2, 2);
					}
					catch { }
					builtMessage.Append("\t\"" + tmpLogicalOperationStack.Replace("\"", "\"\"") + 
						"\"");
				}

				// Done, do the final output
				WriteLine(builtMessage.ToString());
			}
			catch (Exception f)
			{
				Console.Error.WriteLine("Can't trace event");
				Console.Error.WriteLine(f);
			}
		}

		/// <summary>
		/// Write a message to the log.
		/// </summary>
		public override void Write(string message)
		{
			try
			{
				// Create settings if needed
				if (settings == null)
					readSettings();

				// Add to active log, creating a new one if needed
				int numOfNewBytes = Encoding.UTF8.GetByteCount(message);
				if (rolloverNeeded(numOfNewBytes))
					closeLog();

				if (enoughSpace(numOfNewBytes) && (LogFile != null))
					LogFile.Write(message);
			}
			catch (Exception e)
			{
				Console.Error.WriteLine("Can't write");
				Console.Error.WriteLine(e);
			}
		}

		/// <summary>
		/// Return true iff the log drive has enough free space for us to write 
		/// something of the given length.  We need this because the logging 
		/// file system generally having nothing to do with the file system we're 
		/// logging about, so we can get into a situation where the logger fills 
		/// its disk, causing missed messages, and causes the drive it is logging 
		/// on to fill.
		/// </summary>
		private bool enoughSpace(int numberOfNewBytes)
		{
			try
			{
				if ((settings.reserveDiskSpace < 1) || (logDrive == null))
					return true;

				long requiredFreeSpace = (settings.reserveDiskSpace * 1048576) +
					numberOfNewBytes;
				return logDrive.AvailableFreeSpace > requiredFreeSpace;
			}
			catch (Exception e)
			{
				Console.Error.WriteLine("Cannot check disk space");
				Console.Error.WriteLine(e);

				// And give up on writing to the log
				return false;
			}
		}

		/// <summary>
		/// Write a message to the log followed by a newline;
		/// </summary>
		public override void WriteLine(string message)
		{
			Write(message + Environment.NewLine);
		}

		/// <summary>
		/// Return an array of configurable attributes.
		/// </summary>
		protected override string[] GetSupportedAttributes()
		{
			try
			{
				var tmpAttributes = new List<string>();
				foreach (var tmpAttribute in typeof(RollingFileTraceListenerSettings).GetFields(BindingFlags.Instance
					| BindingFlags.NonPublic).Select(x => x.Name))
				{
					var x = tmpAttribute;
					if (!tmpAttributes.Contains(x))
						tmpAttributes.Add(x);
				}
				return tmpAttributes.ToArray();
			}
			catch (Exception e)
			{
				Console.Error.WriteLine("Can't get supported attributes");
				Console.Error.WriteLine(e);
				return base.GetSupportedAttributes();
			}
		}

		#endregion Override TraceListener Methods

		#region Local Methods

		/// <summary>
		/// Read settings from XML (or elsewhere) once and validate.
		/// </summary>
		private void readSettings()
		{
			settings = new RollingFileTraceListenerSettings();

			// Get and validate settings
			if (Attributes.ContainsKey("baseFilename"))
				settings.baseFilename = Attributes["baseFilename"];
			else
				settings.baseFilename = Path.GetFileNameWithoutExtension(
					Assembly.GetEntryAssembly().Location);

			if (Attributes.ContainsKey("datePattern"))
				settings.datePattern = Attributes["datePattern"];
			else
				settings.datePattern = "yyyy-MM-dd";

			if (Attributes.ContainsKey("extension"))
				settings.extension = Attributes["extension"];
			else
				settings.extension = "log";

			if (Attributes.ContainsKey("location"))
				settings.location = Attributes["location"];
			else
				settings.location = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location);

			if (!settings.location.EndsWith(Path.DirectorySeparatorChar.ToString()))
				settings.location += Path.DirectorySeparatorChar;

			if (!Directory.Exists(settings.location))
				Directory.CreateDirectory(settings.location);

			// Optional disk space check if we are given a value > 0 in the configuration
			if (Attributes.ContainsKey("reserveDiskSpace"))
			{
				settings.reserveDiskSpace = Convert.ToInt32(Attributes["reserveDiskSpace"]);
				logDrive = new DriveInfo(Directory.GetDirectoryRoot(settings.location));
			}
			else
				settings.reserveDiskSpace = 500;	// Mb

			if (Attributes.ContainsKey("maxFileSize"))
				settings.maxFileSize = Convert.ToInt32(Attributes["maxFileSize"]);
			else
				settings.maxFileSize = 100*1024*1024;	// 100 Mb

			if (Attributes.ContainsKey("maxFilesAction"))
				Enum.TryParse(Attributes["maxFilesAction"], out settings.maxFilesAction);
			else
				settings.maxFilesAction = MaxFilesExceededAction.Delete;

			if (Attributes.ContainsKey("maxFiles"))
				settings.maxFiles = Convert.ToInt32(Attributes["maxFiles"]);
			else
				settings.maxFiles = 20;

			if (Attributes.ContainsKey("rolloverPeriod"))
				settings.rolloverPeriod = Attributes["rolloverPeriod"];
			else
				settings.rolloverPeriod = "Daily";
		}

		/// <summary>
		/// Read the current highest valid log number.
		/// </summary>
		private int getNextLogFileNumber()
		{
			var max = 0;
			var tmpDate = creation.ToString(settings.datePattern);
			var tmpPrefix = settings.location.Length
				+ settings.baseFilename.Length + tmpDate.Length + 2;
			var tmpPattern = settings.baseFilename + "-" + tmpDate + "-*." + settings.extension;
			foreach (var tmpOldFile in Directory.EnumerateFiles(settings.location, tmpPattern))
			{
				int tmpNum;
				if (int.TryParse(tmpOldFile.Substring(tmpPrefix,
						tmpOldFile.Length - tmpPrefix - settings.extension.Length - 1),
						out tmpNum))
					if (tmpNum > max)
						max = tmpNum;
			}

			// One forward
			return max + 1;
		}

		/// <summary>
		/// Should the log roll to a new file?
		/// </summary>
		private bool rolloverNeeded(int numberOfNewBytes)
		{
			if (LogFile == null)
				return false;

			// First check call
			bool tmpRollover = false;
			var tmpCurrentTime = DateTimeOffset.UtcNow;

			// Check date
			switch (settings.rolloverPeriod.ToUpperInvariant())
			{
				case "HOURLY":
					tmpRollover = (tmpCurrentTime.Hour != creation.Hour);
					break;

				case "DAILY":
					tmpRollover = (tmpCurrentTime.Date != creation.Date);
					break;

				case "MONTHLY":
					tmpRollover = ((tmpCurrentTime.Month != creation.Month)
						|| (tmpCurrentTime.Year != creation.Year));
					break;

				case "YEARLY":
					tmpRollover = (tmpCurrentTime.Year != creation.Year);
					break;

				case "NONE":
					break;

				// User can configure any value
				default:
					int tmpSeconds;
					if (int.TryParse(settings.rolloverPeriod, out tmpSeconds))
						tmpRollover = (DateTimeOffset.UtcNow >= creation.AddSeconds(tmpSeconds));
					break;
			}
			
			// Check file size
			if ((settings.maxFileSize > 0) && 
				(LogFile.BaseStream.Length + numberOfNewBytes > settings.maxFileSize))
				tmpRollover = true;

			return tmpRollover;
		}

		/// <summary>
		/// If max file count set, enforce that now.
		/// </summary>
		private bool checkMaxFiles()
		{
			// Don't care?
			if (settings.maxFiles < 1)
				return true;

			// Any to delete?
			var tmpPattern = settings.baseFilename + "-*-*." + settings.extension;
			var numToDelete = Directory.EnumerateFiles(settings.location, tmpPattern)
				.Count() - settings.maxFiles + 1;	// Add the one we are about to create
			if (numToDelete < 1)
				return true;

			// Change policy?
			if (settings.maxFilesAction == MaxFilesExceededAction.None)
			{
				// Ugly, but only way to suppress harmless error
				logging = false;
				return false;
			}

			// Delete or compress the oldest file
			while (numToDelete > 0)
			{
				var tmpOldest = "";
				var oldestCreationTime = DateTimeOffset.MaxValue;
				foreach (var tmpLogFile in Directory.EnumerateFiles(settings.location, tmpPattern))
				{
					var tmpCreationTime = File.GetCreationTimeUtc(tmpLogFile);
					if (tmpCreationTime < oldestCreationTime)
					{
						tmpOldest = tmpLogFile;
						oldestCreationTime = tmpCreationTime;
					}
				}

				if (string.IsNullOrEmpty(tmpOldest))
					return false;

				if (MaxFilesExceededAction.Delete == settings.maxFilesAction)
				{
					// Delete
					File.Delete(tmpOldest);
				}
				else if (MaxFilesExceededAction.Compress == settings.maxFilesAction)
				{
					try
					{
						// Compress and then delete
						using (FileStream fs = new FileStream(tmpOldest + ".zip", FileMode.Create))
						{
							using (ZipArchive archive = new ZipArchive(fs, ZipArchiveMode.Create))
							{
								archive.CreateEntryFromFile(tmpOldest, Path.GetFileName(tmpOldest));
							}
						}
						File.Delete(tmpOldest);
					}
					catch (Exception e)
					{
						Console.Error.WriteLine("Couldn't compress old file");
						Console.Error.WriteLine(e);
					}
				}

				// One less to get rid of
				--numToDelete;
			}

			// Done
			return true;
		}

		/// <summary>
		/// Close the log if needed.
		/// </summary>
		private void closeLog()
		{
			if (logStream != null)
			{
				logStream.Flush();
				logStream.Close();
				logStream = null;
			}
		}

		#endregion Local Methods
	}

	internal class RollingFileTraceListenerSettings
	{
		internal string location;
		internal string baseFilename;
		internal string datePattern;
		internal string extension;
		internal string rolloverPeriod;
		internal long maxFiles;
		internal long maxFileSize;
		internal long reserveDiskSpace;
		internal MaxFilesExceededAction maxFilesAction;
	}
} // End Galnotec
