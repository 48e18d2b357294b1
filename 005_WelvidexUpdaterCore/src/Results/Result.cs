/*
 * Holds either a success value or an error, chosen by which private constructor ran. Value and
 * Error throw when read on the wrong branch. Match runs exactly one of two callbacks, so callers
 * can handle both outcomes without checking IsSuccess themselves.
 */
namespace Welvidex.Updater.Core.Results;

using System.Diagnostics.CodeAnalysis;

public readonly struct Result<T, TError> where TError : class
{
	private readonly T _value;
	private readonly TError _error;
	/// <summary>
	/// A default-initialized struct leaves this false, so it reads as a failure whose Error is
	/// null.
	/// </summary>
	private readonly bool _isSuccess;

	/// <summary>
	/// These attributes let nullable analysis know which field holds data after a call to IsSuccess
	/// or IsFailure.
	/// </summary>
	[MemberNotNullWhen(true, nameof(_value))]
	[MemberNotNullWhen(false, nameof(_error))]
	public bool IsSuccess => _isSuccess;

	[MemberNotNullWhen(false, nameof(_value))]
	[MemberNotNullWhen(true, nameof(_error))]
	public bool IsFailure => !IsSuccess;

	public T Value => IsSuccess ? _value : throw new InvalidOperationException("Cannot access value of a failed result");
	public TError Error => IsFailure ? _error : throw new InvalidOperationException("Cannot access error of a successful result");

	private Result(T value)
	{
		_value = value;
		_error = default!;
		_isSuccess = true;
	}

	private Result(TError error)
	{
		_value = default!;
		_error = error;
		_isSuccess = false;
	}

	public static Result<T, TError> Success(T value) => new(value);
	public static Result<T, TError> Failure(TError error) => new(error);

	// Implicit conversions for cleaner syntax
	public static implicit operator Result<T, TError>(T value) => Success(value);
	/// <summary>
	/// This conversion lets a method return an error object directly where a Result is expected.
	/// </summary>
	public static implicit operator Result<T, TError>(TError error) => Failure(error);

	/// <summary>
	/// The callback result becomes Match's return value.
	/// </summary>
	public TResult Match<TResult>(
		Func<T, TResult> onSuccess,
		Func<TError, TResult> onFailure)
	{
		return IsSuccess ? onSuccess(_value) : onFailure(_error);
	}

	public void Match(Action<T> onSuccess, Action<TError> onFailure)
	{
		if (IsSuccess)
		{
			onSuccess(_value);
		}
		else
		{
			onFailure(_error);
		}
	}
}
