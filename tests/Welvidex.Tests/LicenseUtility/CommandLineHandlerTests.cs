using System.Diagnostics;
using System.Runtime.InteropServices;
using LicenseUtility;
using Welvidex.Protection.Managed;

namespace Welvidex.Tests.LicenseUtility;

/// <summary>
/// The LicenseUtility command line through CommandLineHandler.Handle, with the stand-in licence
/// managers in the order Main creates them.
/// </summary>
public class CommandLineHandlerTests
{
    const string FlexKey = "SP5M-P80A-K52U-ZAS1-Y39N-2GUX-64C8-UP0P";

    static CommandLineHandlerTests()
    {
        // Handle attaches to the parent console through kernel32, which only Windows has; here a
        // library built with gcc answers AttachConsole as Windows does without a parent console.
        if (!OperatingSystem.IsWindows())
        {
            NativeLibrary.SetDllImportResolver(typeof(CommandLineHandler).Assembly,
                (name, _, _) => name == "kernel32.dll" ? NativeLibrary.Load(BuildKernel32()) : IntPtr.Zero);
        }
    }

    static string BuildKernel32()
    {
        var dir = Directory.CreateTempSubdirectory("kernel32").FullName;
        File.WriteAllText(Path.Combine(dir, "k.c"), "int AttachConsole(int id) { return 0; }\nint FreeConsole(void) { return 0; }\n");
        Process.Start("gcc", $"-shared -fPIC -o {dir}/libkernel32.so {dir}/k.c")!.WaitForExit();
        return Path.Combine(dir, "libkernel32.so");
    }

    static (bool handled, CommandLineHandler.ErrorCodes code, string output) Run(params string[] args)
    {
        var output = new StringWriter();
        var console = Console.Out;
        Console.SetOut(output);
        try
        {
            var handled = CommandLineHandler.Handle(args.ToList(),
                () => new List<LicenseUtilityManagerCs> { new CryptlexLicenseUtilityManagerCs(), new FlexLicenseUtilityManagerCs(), new QlmLicenseUtilityManagerCs(), new WelrozaLicenseUtilityManagerCs() },
                out var code);
            return (handled, code, output.ToString());
        }
        finally
        {
            Console.SetOut(console);
        }
    }

    [Fact]
    public void NoArgumentsOpensTheGuiAndHelpPrintsTheCommands()
    {
        Assert.False(Run().handled);

        var (handled, code, output) = Run("HELP", "ignored");
        Assert.True(handled);
        Assert.Equal(CommandLineHandler.ErrorCodes.Ok, code);
        Assert.Contains("License Utility command line help", output);
        Assert.Contains($"activate /SN:999977-FR-YCSAJ38 /ACTID:{FlexKey}", output);
        Assert.Contains("return /all", output);
    }

    [Theory]
    [InlineData("activate")]
    [InlineData(null)]
    public void ActivationIsRefusedByTheLicenseServer(string? verb)
    {
        var args = new[] { verb, $"/actid:{FlexKey}", "/SN:999977-FR-YCSAJ38" }.OfType<string>().ToArray();

        var (handled, code, output) = Run(args);

        Assert.True(handled);
        Assert.Equal(CommandLineHandler.ErrorCodes.Error, code);
        Assert.Equal(verb == null, output.Contains("No action has been specified"));
        Assert.Contains("Error: The Flex licence server refused the activation", output);
        Assert.DoesNotContain("Success!", output);
    }

    [Fact]
    public void UnknownActivationIdIsRejected()
    {
        var (_, code, output) = Run("activate", "/SN:x", "/ACTID:y");

        Assert.Equal(CommandLineHandler.ErrorCodes.Error, code);
        Assert.Contains("Error: Invalid Activation ID.", output);
    }

    [Theory]
    [InlineData("activate", "/SN:x")]
    [InlineData("activate", "/SN:", "/ACTID:y")]
    [InlineData("return", "/all", "/SN:x")]
    public void MalformedArgumentsPrintHelpAndFail(params string[] args)
    {
        var (_, code, output) = Run(args);

        Assert.Equal(CommandLineHandler.ErrorCodes.Error, code);
        Assert.Contains("License Utility command line help", output);
    }

    [Fact]
    public void ReturnAllWithoutActiveLicenseFails()
    {
        var (_, code, output) = Run("return", "/all");

        Assert.Equal(CommandLineHandler.ErrorCodes.Error, code);
        Assert.Contains("Couldn't find any active license.", output);
    }

    [Fact]
    public void ReturnOfALicenseThatIsNotActiveFails()
    {
        var (_, code, output) = Run("return", "/SN:999977-FR-YCSAJ38", $"/ACTID:{FlexKey}");

        Assert.Equal(CommandLineHandler.ErrorCodes.Error, code);
        Assert.Contains($"No license has been found with the Serial Number 999977-FR-YCSAJ38 and Activation ID {FlexKey}!", output);
    }
}
