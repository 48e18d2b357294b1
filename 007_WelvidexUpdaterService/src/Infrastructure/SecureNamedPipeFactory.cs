using System.IO.Pipes;
using System.Security.AccessControl;
using System.Security.Principal;

namespace Welvidex.Updater.Service.Infrastructure;

/// <summary>
/// Builds <see cref="NamedPipeServerStream"/> instances whose DACL prevents remote (SMB) callers
/// from connecting, ensuring that every client reaching this pipe is a locally-logged-on user.  On
/// Unix platforms falls back to a plain server stream because
/// there is no remote-pipe concept to guard against.
/// </summary>
internal static class SecureNamedPipeFactory
{
	/// <summary>
	/// Creates a server stream secured against remote callers using the supplied
	/// <paramref name="pipeName"/>.
	/// </summary>
	/// <param name="pipeName">Name of the pipe endpoint to create.</param>
	/// <param name="direction">Direction the pipe will be used for.</param>
	/// <param name="maxNumberOfServerInstances">Maximum number of concurrent server instances.</param>
	/// <param name="transmissionMode">Message transmission mode.</param>
	/// <param name="options">Pipe options; must include <see cref="PipeOptions.Asynchronous"/> when
	/// the caller expects to use the pipe from a thread other than the one that created it.</param>
	/// <returns>A configured <see cref="NamedPipeServerStream"/>.</returns>
	public static NamedPipeServerStream CreateSecureServerPipe(
		string pipeName,
		PipeDirection direction,
		int maxNumberOfServerInstances,
		PipeTransmissionMode transmissionMode,
		PipeOptions options)
	{
		if (!OperatingSystem.IsWindows())
		{
			return new NamedPipeServerStream(pipeName, direction, maxNumberOfServerInstances, transmissionMode, options);
		}

		PipeSecurity security = new PipeSecurity();
		SecurityIdentifier owner = WindowsIdentity.GetCurrent().Owner!;
		if (ReferenceEquals(owner, null))
		{
			throw new InvalidOperationException("Unable to determine service identity for pipe creation.");
		}

		security.AddAccessRule(new PipeAccessRule(
			owner,
			PipeAccessRights.ReadData | PipeAccessRights.WriteData | PipeAccessRights.CreateNewInstance
			| PipeAccessRights.ReadExtendedAttributes | PipeAccessRights.WriteExtendedAttributes
			| PipeAccessRights.ReadAttributes | PipeAccessRights.WriteAttributes
			| PipeAccessRights.ReadPermissions | PipeAccessRights.Synchronize,
			AccessControlType.Allow));

		SecurityIdentifier network = new SecurityIdentifier(WellKnownSidType.NetworkSid, null);
		security.AddAccessRule(new PipeAccessRule(network, PipeAccessRights.FullControl, AccessControlType.Deny));

		SecurityIdentifier anonymous = new SecurityIdentifier(WellKnownSidType.AnonymousSid, null);
		security.AddAccessRule(new PipeAccessRule(anonymous, PipeAccessRights.FullControl, AccessControlType.Deny));

		return NamedPipeServerStreamAcl.Create(
			pipeName,
			direction,
			maxNumberOfServerInstances,
			transmissionMode,
			options,
			4096,
			4096,
			security,
			HandleInheritability.None);
	}
}
