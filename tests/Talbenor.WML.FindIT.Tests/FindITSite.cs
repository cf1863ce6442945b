/*
 * Runs a map server and a temporary copy of the example web site as separate programs under mono,
 * each on its own free loopback port. The server starts first, and the site's configuration script
 * is rewritten to point at it before the site starts. Post and Get talk to the site over HTTP and
 * return error responses as well as successes. Dispose kills both programs and deletes the copy.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using Newtonsoft.Json.Linq;

/// <summary>
/// The GeognoSIS stand-in and a copy of the example site (bin/WebMapSite, its configuration
/// pointed at that GeognoSIS), each started as its users start it, on a free port of 127.0.0.1.
/// </summary>
public sealed class FindITSite : IDisposable
{
    /// <summary>
    /// The folder above the test output folder, in which the map server and site folders are looked
    /// up.
    /// </summary>
    static readonly string Bin = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ".."));
    readonly Process m_geognosis;
    readonly Process m_site;

    public string Folder { get; }
    public string GeognosisUrl { get; }
    public string SiteUrl { get; }
    public string ConfigDb => $"Data Source={Path.Combine(Folder, "app_data", "ConstraintService.db")}";

    public FindITSite()
    {
        int geognosisPort = FreePort();
        GeognosisUrl = $"http://127.0.0.1:{geognosisPort}/";
        m_geognosis = Start(Path.Combine(Bin, "GeognoSIS", "GeognoSIS.exe"), geognosisPort);

        // A GUID in the name makes the folder new for every run, which Copy needs because
        // File.Copy throws on an existing target.
        Folder = Path.Combine(Path.GetTempPath(), "findit-site-" + Guid.NewGuid().ToString("N"));
        Copy(Path.Combine(Bin, "WebMapSite"), Folder);
        // The shipped configuration database is removed and the example script's server address is
        // replaced with this run's URL. The tests later read this run's URL back from the
        // database, so the site must build that database from the edited script.
        File.Delete(Path.Combine(Folder, "app_data", "ConstraintService.db"));
        string example = Path.Combine(Folder, "app_data", "ConstraintService.Example.sql");
        File.WriteAllText(example, File.ReadAllText(example).Replace("http://127.0.0.1:8091/", GeognosisUrl));
        int sitePort = FreePort();
        SiteUrl = $"http://127.0.0.1:{sitePort}/";
        m_site = Start(Path.Combine(Folder, "bin", "WebMapSite.exe"), sitePort);
    }

    /// <summary>Calls a JSON web method of the site's ConstraintService.asmx.</summary>
    public (HttpStatusCode Status, JObject Body) Post(string method, object args)
    {
        var request = (HttpWebRequest)WebRequest.Create(SiteUrl + "ConstraintService.asmx/" + method);
        request.Method = "POST";
        request.ContentType = "application/json; charset=utf-8";
        // The arguments go as one JSON object whose property names are the web method's parameter
        // names.
        byte[] body = Encoding.UTF8.GetBytes(JObject.FromObject(args).ToString());
        using (Stream stream = request.GetRequestStream())
            stream.Write(body, 0, body.Length);
        HttpWebResponse response;
        try
        {
            // An error status makes GetResponse throw a WebException; its response is read the
            // same way, so tests can assert on 500 replies and their bodies.
            response = (HttpWebResponse)request.GetResponse();
        }
        catch (WebException e) when (e.Response != null)
        {
            response = (HttpWebResponse)e.Response;
        }
        using (response)
        using (var reader = new StreamReader(response.GetResponseStream()))
            return (response.StatusCode, JObject.Parse(reader.ReadToEnd()));
    }

    /// <summary>A page or file of the site, and its status.</summary>
    public (HttpStatusCode Status, string Body) Get(string path)
    {
        var request = (HttpWebRequest)WebRequest.Create(SiteUrl + path);
        HttpWebResponse response;
        try
        {
            response = (HttpWebResponse)request.GetResponse();
        }
        catch (WebException e) when (e.Response != null)
        {
            response = (HttpWebResponse)e.Response;
        }
        using (response)
        using (var reader = new StreamReader(response.GetResponseStream()))
            return (response.StatusCode, reader.ReadToEnd());
    }

    static Process Start(string program, int port)
    {
        var process = Process.Start(new ProcessStartInfo("mono", $"--debug \"{program}\" {port}")
        {
            UseShellExecute = false,
            RedirectStandardOutput = true,
            RedirectStandardError = true
        });
        // Standard error is read and discarded, so the child never blocks on a full pipe.
        process.ErrorDataReceived += (s, e) => { };
        process.BeginErrorReadLine();
        // Each program writes one line once it listens.
        Task<string> started = process.StandardOutput.ReadLineAsync();
        // Waits up to 60 seconds for the first output line; a null line means output closed before
        // any line came, so the program has ended.
        if (!started.Wait(TimeSpan.FromSeconds(60)) || started.Result == null)
            throw new InvalidOperationException($"{program} did not start.");
        return process;
    }

    static int FreePort()
    {
        // Binding port 0 makes the system pick an unused port, which is read back and released for
        // the program to bind.
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        int port = ((IPEndPoint)listener.LocalEndpoint).Port;
        listener.Stop();
        return port;
    }

    static void Copy(string from, string to)
    {
        Directory.CreateDirectory(to);
        foreach (string file in Directory.GetFiles(from))
            File.Copy(file, Path.Combine(to, Path.GetFileName(file)));
        foreach (string folder in Directory.GetDirectories(from))
            Copy(folder, Path.Combine(to, Path.GetFileName(folder)));
    }

    public void Dispose()
    {
        // The site is stopped before the server it talks to, and each gets up to ten seconds to
        // exit before the folder is deleted.
        foreach (Process process in new[] { m_site, m_geognosis })
        {
            process.Kill();
            process.WaitForExit(10000);
        }
        Directory.Delete(Folder, true);
    }
}
