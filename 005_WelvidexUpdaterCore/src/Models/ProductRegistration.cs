namespace Welvidex.Updater.Core.Models;

using Enums;

/// <summary>
/// A product registered with the updater service: sent by the client API, stored by the service.
/// </summary>
internal class ProductRegistration
{
	public string Name { get; set; } = string.Empty;
	public string DisplayName { get; set; } = string.Empty;
	public FullVersion Version { get; set; } = FullVersion.Empty;
	public string AnchorFilePath { get; set; } = string.Empty;
	public string AnchorFileChecksum { get; set; } = string.Empty;
	public DateTimeOffset RegisteredAt { get; set; }
	public DateTimeOffset LastChecked { get; set; } = DateTimeOffset.MinValue;
	public DateTimeOffset LastFailedCheck { get; set; } = DateTimeOffset.MinValue;
	public UpdateStrategy UpdateStrategy { get; set; }
	public bool IsComponent { get; set; }
	public string? LiveFeedUrl { get; set; }
	public string? AnchorPath { get; set; }

	public ProductRegistration Clone() => (ProductRegistration)this.MemberwiseClone();
}
