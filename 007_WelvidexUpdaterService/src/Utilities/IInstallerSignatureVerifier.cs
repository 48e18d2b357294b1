/*
 * Declares a check that reports, as a boolean, whether the file at a path passes signature
 * verification.
 */
namespace Welvidex.Updater.Service.Utilities;

using System.Diagnostics.CodeAnalysis;
using System.Runtime.Versioning;
using System.Security.Cryptography.X509Certificates;

interface IInstallerSignatureVerifier
{
    bool VerifySignature(string filePath);
}
