namespace Welvidex.Updater.Core.Models;

using Enums;

/// <summary>
/// The user's choice to defer or skip an update, or to never update a product.
/// </summary>
internal class UpdateSkipPreference
{
	public string ProductName { get; set; } = string.Empty;
	public PartialVersion CurrentVersion { get; set; } = PartialVersion.Empty;
	public FullVersion TargetVersion { get; set; } = FullVersion.Empty;
	public SkipType SkipType { get; set; }
	public DateTimeOffset? DeferUntil { get; set; }
	public DateTimeOffset CreatedAt { get; set; }
}
