/*
 * Describes a failure as a required code and message, plus optional extra details. Two errors are
 * equal when their code and message match, and the hash and operators follow the same rule.
 */
namespace Welvidex.Updater.Core.Results;

public sealed class Error : IEquatable<Error>
{
	public string Code { get; }
	public string Message { get; }
	/// <summary>
	/// Details play no part in equality or hashing, so errors that differ only in details are
	/// equal.
	/// </summary>
	public Dictionary<string, object>? Details { get; }

	public Error(string code, string message, Dictionary<string, object>? details = null)
	{
		if (string.IsNullOrWhiteSpace(code))
		{
			throw new ArgumentException("Error code cannot be null or empty", nameof(code));
		}

		if (string.IsNullOrWhiteSpace(message))
		{
			throw new ArgumentException("Error message cannot be null or empty", nameof(message));
		}

		Code = code;
		Message = message;
		Details = details;
	}

	public bool Equals(Error? other)
	{
		if (other is null)
		{
			return false;
		}

		if (ReferenceEquals(this, other))
		{
			return true;
		}

		return Code == other.Code && Message == other.Message;
	}

	public override bool Equals(object? obj)
	{
		return Equals(obj as Error);
	}

	public override int GetHashCode()
	{
		return HashCode.Combine(Code, Message);
	}

	public override string ToString()
	{
		return $"[{Code}] {Message}";
	}

	public static bool operator ==(Error? left, Error? right)
	{
		// The static object Equals returns true when both are null, false when only one is, and
		// otherwise calls the override.
		return Equals(left, right);
	}

	public static bool operator !=(Error? left, Error? right)
	{
		return !Equals(left, right);
	}
}
