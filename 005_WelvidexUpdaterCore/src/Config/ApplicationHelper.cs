namespace Welvidex.Updater.Core.Config;

internal static class ApplicationHelper
{
	/// <summary>
	/// Name of the running program, without its extension.
	/// </summary>
	public static string GetAppName()
	{
		return Path.GetFileNameWithoutExtension(Environment.ProcessPath) ?? Constants.UpdaterConstants.SERVICE_BASE_NAME;
	}
}
