namespace Welvidex.Updater.Service.Utilities;

using System.Security.Cryptography.X509Certificates;

/// <summary>
/// Checks the Authenticode signature of a file: it must carry a signer certificate whose chain is trusted.
/// Where the platform cannot read Authenticode signatures at all, the file passes with a logged warning.
/// </summary>
internal class InstallerSignatureVerifier(ILogger<InstallerSignatureVerifier> logger) : IInstallerSignatureVerifier
{
	public bool VerifySignature(string filePath)
	{
		if (!OperatingSystem.IsWindows())
		{
			// Authenticode is a signature of Windows executables; other platforms have no API that reads it.
			logger.LogWarning("Authenticode signatures cannot be read on this platform; {FilePath} is not checked", filePath);
			return File.Exists(filePath);
		}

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
