namespace Welvidex.Updater.Core.Exceptions;

using Enums;
using Models;

/// <summary>
/// What went wrong while installing an update.
/// </summary>
internal class UpdateErrorInfo
{
	public string ProductName { get; set; } = string.Empty;
	public FullVersion? FromVersion { get; set; }
	public FullVersion? ToVersion { get; set; }
	public UpdateStatus ErrorStatus { get; set; }
	public string? ErrorMessage { get; set; }
	public string? StackTrace { get; set; }
}

/// <summary>
/// An update installation that failed, with its status and details.
/// </summary>
internal class UpdateInstallationException : Exception
{
	public UpdateInstallationException(UpdateStatus status, UpdateErrorInfo errorInfo) : base(errorInfo.ErrorMessage)
	{
		Status = status;
		ErrorInfo = errorInfo;
	}

	public UpdateInstallationException(UpdateStatus status, Exception inner, UpdateErrorInfo errorInfo) : base(errorInfo.ErrorMessage, inner)
	{
		Status = status;
		ErrorInfo = errorInfo;
	}

	public UpdateStatus Status { get; }
	public UpdateErrorInfo ErrorInfo { get; }
}
