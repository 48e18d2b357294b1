namespace Welvidex.Updater.Core.Security;

using System.Security.Principal;

internal static class AdminHelper
{
	/// <summary>
	/// True when the process runs with Windows administrator rights; never elsewhere.
	/// </summary>
	public static bool IsAdministrator()
	{
		return OperatingSystem.IsWindows()
		       && new WindowsPrincipal(WindowsIdentity.GetCurrent()).IsInRole(WindowsBuiltInRole.Administrator);
	}
}
