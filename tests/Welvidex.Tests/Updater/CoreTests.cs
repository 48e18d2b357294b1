using System.Reflection;
using System.Reflection.Emit;
using System.Text;
using System.Text.Json;
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Core.Utilities;

namespace Welvidex.Tests.Updater;

public class CoreTests
{
    [Fact]
    public void VersionsParseCompareFormatAndComeFromAnAssembly()
    {
        var version = FullVersion.ParseFull("1.2.3.4");
        Assert.Equal(new FullVersion(1, 2, 3, 4), version);
        Assert.Equal("1.2.3.4", version.ToString("F", null));
        Assert.Equal("1.2.3.4", version.ToString());
        Assert.Equal("1.2.3", new PartialVersion(1, 2, 3).ToString(null, null));
        Assert.Equal(FullVersion.Parse("1.2.3", "77"), new FullVersion(1, 2, 3, 77));
        Assert.True(new FullVersion(1, 2, 3, 4) < new FullVersion(1, 2, 3, 10));
        Assert.True(new FullVersion(1, 10, 0, 1) > new FullVersion(1, 9, 9, 99));

        var assembly = AssemblyBuilder.DefineDynamicAssembly(
            new AssemblyName("VersionProbe") { Version = new Version(1, 2, 3, 4) }, AssemblyBuilderAccess.Run);
        Assert.Equal(new FullVersion(1, 2, 3, 4), VersionHelper.GetFullVersionFromAssembly(assembly));
    }

    [Fact]
    public void Versions_RejectBadInputAndBuildZero()
    {
        Assert.False(FullVersion.TryParseFull("1.2.3", out _));
        Assert.False(FullVersion.TryParseFull("1.2.x.4", out _));
        Assert.False(PartialVersion.TryParse("1.2", out _));
        Assert.Throws<ArgumentException>(() => new FullVersion(1, 2, 3, -1));
        Assert.Throws<ArgumentException>(() => new PartialVersion(1, -2, 3));
        Assert.False(new FullVersion(1, 0, 0, 0).IsValid());
        Assert.True(new FullVersion(1, 0, 0, 0).IsCompatible());
        Assert.False(FullVersion.Empty.IsCompatible());
    }

    [Theory]
    [InlineData(UpdateStrategy.Major, "1.9.0.1", true)]
    [InlineData(UpdateStrategy.Major, "2.0.0.1", false)]
    [InlineData(UpdateStrategy.MajorMinor, "1.2.9.1", true)]
    [InlineData(UpdateStrategy.MajorMinor, "1.3.0.1", false)]
    [InlineData(UpdateStrategy.MajorMinorPatch, "1.2.3.9", true)]
    [InlineData(UpdateStrategy.MajorMinorPatch, "1.2.4.1", false)]
    [InlineData(UpdateStrategy.Latest, "7.0.0.1", true)]
    [InlineData(UpdateStrategy.Latest, "1.2.3.4", false)]
    public void CompatibilityFollowsTheUpdateStrategy(UpdateStrategy strategy, string update, bool expected)
    {
        Assert.Equal(expected, VersionHelper.IsUpdateCompatible(new FullVersion(1, 2, 3, 4), FullVersion.ParseFull(update), strategy));
    }

    [Fact]
    public void Versions_HaveOneJsonShapeThatPlainSerializerOptionsRead()
    {
        var options = new JsonSerializerOptions { PropertyNameCaseInsensitive = true, PropertyNamingPolicy = JsonNamingPolicy.CamelCase };
        var json = JsonSerializer.Serialize(new FullVersion(1, 2, 3, 4), options);
        Assert.Equal("""{"build":4,"major":1,"minor":2,"patch":3}""", json);
        Assert.Equal(new FullVersion(1, 2, 3, 4), JsonSerializer.Deserialize<FullVersion>(json, options));
        Assert.Equal(new PartialVersion(1, 2, 3), JsonSerializer.Deserialize<PartialVersion>("""{"Major":1,"minor":2,"patch":3}""", options));
    }

    [Theory]
    [InlineData("https://updates.example/p/setup.msi", true)]
    [InlineData("https://cdn.updates.example/p/setup.msi", true)]
    [InlineData("http://updates.example/p/setup.msi", false)]
    [InlineData("https://updates.example.evil/p/setup.msi", false)]
    [InlineData("https://user@updates.example/p/setup.msi", false)]
    [InlineData("https://updates.example/p/%252e%252e/setup.msi", false)]
    [InlineData("https://updates.example/p/../setup.msi", false)]
    [InlineData("not a url", false)]
    public void DownloadUrlValidation(string url, bool expected)
    {
        Assert.Equal(expected, DownloadUrlValidator.IsValidDownloadUrl(url));
    }

    [Fact]
    public void DownloadUrlValidation_RefusesOverlongUrls()
    {
        Assert.False(DownloadUrlValidator.IsValidDownloadUrl("https://updates.example/" + new string('a', 2048) + ".msi", out var reason));
        Assert.Contains("2048", reason);
    }

    [Fact]
    public void FileNameFromUrlOrContentDisposition()
    {
        Assert.Equal("setup 2.msi", FileNameExtractor.ExtractFromUrl("https://updates.example/p/setup%202.msi"));
        Assert.Null(FileNameExtractor.ExtractFromUrl("https://updates.example/p/readme.txt"));
        Assert.Null(FileNameExtractor.ExtractFromUrl("https://updates.example/"));
        Assert.Equal("test.msp", FileNameExtractor.ExtractFromContentDisposition("attachment; filename=\"test.msp\""));
        Assert.Equal("file a.msp", FileNameExtractor.ExtractFromContentDisposition("attachment; filename*=utf-8''file%20a.msp"));
        Assert.Null(FileNameExtractor.ExtractFromContentDisposition("attachment; filename=\"a/../b.exe\""));
        Assert.Equal("cd.exe", FileNameExtractor.ExtractFileName("https://updates.example/get?id=1", "attachment; filename=cd.exe"));
        Assert.Equal("url.exe", FileNameExtractor.ExtractFileName("https://updates.example/url.exe", "inline"));
    }

    [Fact]
    public async Task Sha256ChecksumOfADownloadedFile()
    {
        var file = Path.GetTempFileName();
        try
        {
            await File.WriteAllTextAsync(file, "abc", new UTF8Encoding(false));
            const string Sha256OfAbc = "BA7816BF8F01CFEA414140DE5DAE2223B00361A396177A9CB410FF61F20015AD";
            Assert.Equal(Sha256OfAbc, await FileChecksumHelper.ComputeSha256ChecksumAsync(file));
            Assert.True(await FileChecksumHelper.ValidateChecksumAsync(file, Sha256OfAbc.ToLowerInvariant()));
            Assert.False(await FileChecksumHelper.ValidateChecksumAsync(file, "00"));
            Assert.Equal(string.Empty, await FileChecksumHelper.ComputeSha256ChecksumAsync(file + ".missing"));
        }
        finally
        {
            File.Delete(file);
        }
    }
}
