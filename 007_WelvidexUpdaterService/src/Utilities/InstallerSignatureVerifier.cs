namespace Welvidex.Updater.Service.Utilities;

using System.Security.Cryptography.X509Certificates;

/// <summary>
/// Checks the Authenticode signature of an installer: the file must carry a signer certificate whose chain is trusted.
/// Where the platform cannot read Authenticode signatures the check fails (returns false).
/// </summary>
internal class InstallerSignatureVerifier(ILogger<InstallerSignatureVerifier> logger) : IInstallerSignatureVerifier
{
	public bool VerifySignature(string filePath)
	{
		try
		{
#pragma warning disable SYSLIB0057 // the signer certificate of an Authenticode-signed file has no loader equivalent
			using var signer = new X509Certificate2(X509Certificate.CreateFromSignedFile(filePath));
#pragma warning restore SYSLIB0057
			return signer.Verify();
		}
		catch (Exception ex)
		{
			logger.LogWarning(ex, "Signature check failed for {FilePath}", filePath);
			return false;
		}
	}
}
