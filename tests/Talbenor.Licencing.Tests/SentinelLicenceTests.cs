/*
 * Checks SentinelLicence and TalbenorLicChecker against a server list naming this machine and
 * against licence files placed in controlled folders. Server-list cases run in this domain and
 * expect every feature to be refused with VLS_NO_SUCH_FEATURE, with repeat requests served from a
 * cache until ClearLicenceCache. Licence-file cases each build a temporary folder with copied
 * assemblies, optional empty Talbenor.lservrc files and a private registry path. Each then runs
 * Probe in a new AppDomain there and compares the result-code text or exception message it
 * returns.
 */
using System;
using System.IO;
using Microsoft.Win32;
using Talbenor.Licencing;
using Xunit;

/// <summary>One class, so its tests that set process-wide environment variables run one at a time.</summary>
public class SentinelLicenceTests
{
    const LicCheckResultEnum NotFound = LicCheckResultEnum.eLicCheckResulFailLicNotFound;

    [Fact]
    public void ServerListCheckIsRefused()
    {
        var features = new[] { new FeatureLicence("SIS|OCX|Mdl|ADBASE", "9.0"), new FeatureLicence("SIS|AVLS", "9.0") };
        // Results are written into the FeatureLicence objects passed in, so the array is read back
        // after the call.
        SentinelLicence.IsLicenced(features, "localhost~~no-net");
        foreach (var feature in features)
        {
            Assert.Equal(NotFound, feature.LicCheckResult);
            Assert.Equal((uint)LicConst.VLS_NO_SUCH_FEATURE, feature.ErrorCode);
        }
        Assert.Throws<ArgumentException>(() => SentinelLicence.IsLicenced(new[] { new FeatureLicence("SIS|AVLS", null) }, "localhost"));
    }

    [Fact]
    public void CachedResultIsServedUntilTheCacheIsCleared()
    {
        // The first call caches this feature and version; on the second call the array slot is
        // replaced by the cached object rather than filled in.
        SentinelLicence.IsLicenced(new[] { new FeatureLicence("SIS|GL|Cache", "9.0") }, "localhost");
        var asked = new FeatureLicence("SIS|GL|Cache", "9.0");
        var features = new[] { asked };
        SentinelLicence.IsLicenced(features, "localhost");
        Assert.NotSame(asked, features[0]); // the cached copy
        Assert.Equal(NotFound, features[0].LicCheckResult);

        new SentinelLicence().ClearLicenceCache();
        features = new[] { asked };
        SentinelLicence.IsLicenced(features, "localhost");
        Assert.Same(asked, features[0]); // checked again
        Assert.Equal(NotFound, asked.LicCheckResult);
    }

    [Fact] // Through the licence file beside the assembly: its answer is final
    public void LocalLicenceFileIsRefused()
    {
        Assert.Equal(Refused, CheckInFreshDomain(localFile: true, sisFolder: false, serverList: null));
    }

    [Fact] // The SIS folder's file, then the network fallback
    public void SisFolderRefusalFallsBackToTheServerList()
    {
        Assert.Equal(Refused, CheckInFreshDomain(localFile: false, sisFolder: true, serverList: "localhost"));
        // Without a server list the same refusal becomes an exception, and Probe returns its
        // message instead of a code pair.
        string message = CheckInFreshDomain(localFile: false, sisFolder: true, serverList: null);
        Assert.StartsWith("The licence check using the licence file \"", message);
        Assert.EndsWith("Talbenor.lservrc\" was unsuccessful, and the TALBENOR_LICENCE_SERVER_LIST environment variable was not set, so cannot fall-back to network licensing.", message);
    }

    [Fact] // With no licence file and no server to fall back to
    public void NoLicenceFileNorServerThrowsItsExplanation()
    {
        const string noFile = "No local licence file was found (in this application folder), and the ";
        Assert.Equal(noFile + "TALBENOR_LICENCE_SERVER_LIST environment variable was not set, so cannot use either local or network licensing.",
            CheckInFreshDomain(localFile: false, sisFolder: false, serverList: null));
        Assert.Equal(noFile + "value of the TALBENOR_LICENCE_SERVER_LIST environment variable was 'no-net', so cannot use either local or network licensing.",
            CheckInFreshDomain(localFile: false, sisFolder: false, serverList: "no-net"));
    }

    /// <summary>
    /// This is Probe's text for a not-found result with VLS_NO_SUCH_FEATURE; the domain cases
    /// compare strings, which cross the AppDomain boundary as values.
    /// </summary>
    static readonly string Refused = Probe.Describe(NotFound, LicConst.VLS_NO_SUCH_FEATURE);

    /// <summary>
    /// SentinelLicence looks for its licence files once per AppDomain, so each case runs in a new
    /// domain whose Talbenor.Licencing.dll sits in a folder of its own, with a registry of its own.
    /// </summary>
    static string CheckInFreshDomain(bool localFile, bool sisFolder, string serverList)
    {
        string bin = AppDomain.CurrentDomain.BaseDirectory;
        string dir = Path.Combine(Path.GetTempPath(), "talbenor-lic-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        // Probe's assembly and the licensing libraries are copied so the new domain loads them
        // from its own base folder, which is also where the local licence file is looked for.
        foreach (string file in new[] { "Talbenor.Licencing.dll", "Talbenor.Licencing.Tests.dll", "liblsapiw64.so" })
            File.Copy(Path.Combine(bin, file), Path.Combine(dir, file));
        if (localFile)
            File.WriteAllText(Path.Combine(dir, "Talbenor.lservrc"), "");
        string sisPath = null;
        if (sisFolder)
        {
            sisPath = Directory.CreateDirectory(Path.Combine(dir, "SIS Desktop 9")).FullName;
            File.WriteAllText(Path.Combine(sisPath, "Talbenor.lservrc"), "");
        }
        // Mono's registry is redirected into the temp folder, so the install path Probe writes is
        // deleted with it; environment variables are per process, so the new domain sees both.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(dir, "registry"));
        Environment.SetEnvironmentVariable("TALBENOR_LICENCE_SERVER_LIST", serverList);
        AppDomain domain = AppDomain.CreateDomain(dir, null, new AppDomainSetup { ApplicationBase = dir });
        try
        {
            var probe = (Probe)domain.CreateInstanceAndUnwrap(typeof(Probe).Assembly.FullName, typeof(Probe).FullName);
            return probe.Check(sisPath);
        }
        finally
        {
            // The domain is unloaded before its folder is deleted, and both variables are cleared
            // so later tests see neither.
            AppDomain.Unload(domain);
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", null);
            Environment.SetEnvironmentVariable("TALBENOR_LICENCE_SERVER_LIST", null);
            Directory.Delete(dir, true);
        }
    }
}

/// <summary>Runs 001's check in the other domain, as the program calls it.</summary>
public class Probe : MarshalByRefObject
{
    /// <summary>
    /// Runs inside the new domain: a given folder becomes the default value of the install-path
    /// key, and then one feature is checked with IsLicensed. The result and error code come back as
    /// text, or the exception message if the check throws.
    /// </summary>
    public string Check(string sisFolder)
    {
        if (sisFolder != null)
            Registry.SetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Talbenor\SisDesktop\9.0\InstallPath", "", sisFolder);
        var feature = new FeatureLicence("SIS|OCX|Mdl|ADBASE", "9.0");
        try
        {
            return Describe(TalbenorLicChecker.IsLicensed(feature, true), feature.ErrorCode);
        }
        catch (Exception ex)
        {
            return ex.Message;
        }
    }

    public static string Describe(LicCheckResultEnum result, long errorCode)
    {
        // The enum goes out as its number, so result r with code c reads "r/c".
        return (int)result + "/" + errorCode;
    }
}
