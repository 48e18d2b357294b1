namespace Welvidex.Updater.Service.Models;

/// <summary>
/// Error body of the update web API (RFC 7807 problem details).
/// </summary>
internal class ProblemDetailsResponse
{
    public string? Type { get; set; }

    public string? Title { get; set; }

    public int? Status { get; set; }

    public string? Detail { get; set; }
}
