namespace Welvidex.Updater.Service.Utilities;

/// <summary>
/// Where a registration's anchor may live: a local file, or a file share on this machine. A path on another host is
/// not trusted.
/// </summary>
internal static class UrlValidator
{
	public static bool IsAllowedSource(string? source)
	{
		if (string.IsNullOrWhiteSpace(source) || !Uri.TryCreate(Path.GetFullPath(source), UriKind.Absolute, out var uri))
		{
			return false;
		}

		return uri.IsFile && (string.IsNullOrEmpty(uri.Host) || uri.IsLoopback);
	}
}
