/*
 * Command results: zero is success; each nonzero value names one failure kind.
 */
namespace Welvidex.Updater.Cli;

internal enum ExitCode
{
    Success = 0,
    InvalidArguments = 1,
    OperationFailed = 2,
    UnknownCommand = 3,
}
