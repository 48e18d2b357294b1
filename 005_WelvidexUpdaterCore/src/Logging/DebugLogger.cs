namespace Welvidex.Updater.Core.Logging;

using System.Diagnostics;

/// <summary>
/// Trace listener of the updater's log: one line per entry in Welvidex.Updater.log in the temp folder.
/// </summary>
internal class DebugLogger : TextWriterTraceListener
{
	public const string TraceSourceName = "Welvidex.Updater";

	public DebugLogger() : base(Path.Combine(Path.GetTempPath(), "Welvidex.Updater.log"))
	{
	}

	/// <summary>
	/// Writes the line through to the file, so a killed process keeps its last entries.
	/// </summary>
	public override void WriteLine(string? message)
	{
		base.WriteLine(message);
		this.Flush();
	}
}
