/*
 * Builds a TraceSource with one RollingFileTraceListener, set up through the same Attributes
 * entries a configuration file would give. The tests write events and check the file names, the
 * tab-separated line layout, rolling by size and by time, and what happens past maxFiles. Each
 * test class instance uses its own temporary folder, deleted in Dispose.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using Xunit;

namespace Galnotec.Tests
{
	/// <summary>The rolling trace log, registered on a TraceSource as a program registers it, in a folder of its own.</summary>
	public class RollingTests : IDisposable
	{
		private readonly string folder = Path.Combine(Path.GetTempPath(), "galnotec-" + Guid.NewGuid().ToString("N"));

		private TraceSource Source(string maxFileSize, string rolloverPeriod, string maxFiles, string maxFilesAction = "Delete")
		{
			// TraceSource flushes its listeners after each event when Trace.AutoFlush is set, so
			// the files are complete before they are read.
			Trace.AutoFlush = true;
			// ProcessId makes each line start with the process id, as the assertion on the first
			// line expects.
			var log = new RollingFileTraceListener { TraceOutputOptions = TraceOptions.ProcessId };
			log.Attributes["location"] = folder;
			log.Attributes["baseFilename"] = "test";
			log.Attributes["maxFileSize"] = maxFileSize;
			log.Attributes["rolloverPeriod"] = rolloverPeriod;
			log.Attributes["maxFiles"] = maxFiles;
			log.Attributes["maxFilesAction"] = maxFilesAction;
			var source = new TraceSource("Test", SourceLevels.All);
			source.Listeners.Clear();
			source.Listeners.Add(log);
			return source;
		}

		/// <summary>
		/// Sorting by length and then by name keeps numeric order, so "-10.log" follows "-9.log".
		/// </summary>
		private string[] Files(string pattern = "test-*.log") =>
			Directory.GetFiles(folder, pattern).Select(Path.GetFileName).OrderBy(f => f.Length).ThenBy(f => f).ToArray();

		[Fact]
		public void WritesTraceLinesAndRollsBySizeAndByTime()
		{
			// With a 150-byte limit, the 100-character line starts file 2. The 1.1 s sleep makes
			// "later" start file 3, and maxFiles "0" keeps all three files.
			var source = Source("150", "1", "0");
			source.TraceEvent(TraceEventType.Warning, 1, "first {0}", 1);
			source.TraceEvent(TraceEventType.Information, 1005, "second");
			source.TraceEvent(TraceEventType.Information, 1, new string('x', 100));
			Thread.Sleep(1100);
			source.TraceEvent(TraceEventType.Information, 1, "later");
			source.Close();

			var date = DateTimeOffset.UtcNow.ToString("yyyy-MM-dd");
			Assert.Equal(new[] { $"test-{date}-1.log", $"test-{date}-2.log", $"test-{date}-3.log" }, Files());
			var first = File.ReadAllLines(Path.Combine(folder, Files()[0]));
			Assert.Equal(Process.GetCurrentProcess().Id + "\tTest\tWarning\tSystem\tfirst 1", first[0]);
			// The fourth field is expected to render event id 1005 as "User#5".
			Assert.Equal("User#5\tsecond", first[1].Split(new[] { '\t' }, 4)[3]);
			Assert.Contains("later", File.ReadAllText(Path.Combine(folder, Files()[2])));
		}

		[Fact]
		public void PastMaxFilesTheOldestIsDeletedOrCompressedOrLoggingStops()
		{
			// Two 80-character lines don't fit in 150 bytes, so each event gets its own file. With
			// four files and a limit of 2, only files 3 and 4 remain.
			var source = Source("150", "None", "2");
			for (int i = 0; i < 4; i++)
				source.TraceEvent(TraceEventType.Information, 1, new string('d', 80));
			source.Close();
			Assert.Equal(2, Files().Length);
			Assert.EndsWith("-4.log", Files()[1]);

			// The fifth event in the same folder rolls again, and the oldest file is compressed to
			// a single .zip.
			source = Source("150", "None", "2", "Compress");
			source.TraceEvent(TraceEventType.Information, 1, new string('c', 80));
			source.Close();
			Assert.Single(Files("test-*.log.zip"));

			// The folder already holds more files than maxFiles 1 allows, and with action None the
			// event is written nowhere.
			source = Source("150", "None", "1", "None");
			source.TraceEvent(TraceEventType.Information, 1, "dropped");
			source.Close();
			Assert.DoesNotContain(Directory.GetFiles(folder), f => File.ReadAllText(f).Contains("dropped"));
		}

		public void Dispose()
		{
			if (Directory.Exists(folder))
				Directory.Delete(folder, true);
		}
	}
}
