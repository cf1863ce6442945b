// Example host of the web-map site stand-in: it serves the site around this program's folder (its
// web.config, the map page Default.aspx (at /), ConstraintService.asmx, app_data/, the plug-in's css/, img/ and
// js/, and in bin/ this program and the plug-in) with ASP.NET, through
// System.Web's ApplicationHost behind an HttpListener on 127.0.0.1, since Debian's xsp4 crashes on
// this Mono. On its first start it makes the configuration database app_data/ConstraintService.db
// from the scripts app_data/ConstraintService.sql and app_data/ConstraintService.Example.sql.
//   mono bin/WebMapSite.exe [port]      (8090 by default)
using System;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;
using System.Web;
using System.Web.Hosting;

namespace WebMapSite
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            int port = args.Length > 0 ? int.Parse(args[0]) : 8090;
            string site = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ".."));
            // Relative paths in the configuration (the report templates) are read from the site's folder.
            Directory.SetCurrentDirectory(site);
            CreateConfigDatabase(Path.Combine(site, "app_data"));

            var host = (SiteHost)ApplicationHost.CreateApplicationHost(typeof(SiteHost), "/", site);
            host.Listen(port);
            Console.WriteLine($"Web map site listening on http://127.0.0.1:{port}/");
            Thread.Sleep(Timeout.Infinite);
        }

        private static void CreateConfigDatabase(string appData)
        {
            string file = Path.Combine(appData, "ConstraintService.db");
            if (File.Exists(file))
                return;
            using (var connection = new SQLiteConnection($"Data Source={file}"))
            {
                connection.Open();
                foreach (string script in new[] { "ConstraintService.sql", "ConstraintService.Example.sql" })
                {
                    using (var command = new SQLiteCommand(File.ReadAllText(Path.Combine(appData, script)), connection))
                        command.ExecuteNonQuery();
                }
            }
        }
    }

    /// <summary>Lives in the site's application domain and hands each request to ASP.NET.</summary>
    public class SiteHost : MarshalByRefObject
    {
        public override object InitializeLifetimeService() => null;

        public void Listen(int port)
        {
            // |DataDirectory| in the connection strings: the site's app_data (ASP.NET's App_Data,
            // named as the plug-in names it, on a file system that minds case).
            AppDomain.CurrentDomain.SetData("DataDirectory", Path.Combine(HttpRuntime.AppDomainAppPath, "app_data"));
            var listener = new HttpListener();
            listener.Prefixes.Add($"http://127.0.0.1:{port}/");
            listener.Start();
            new Thread(() =>
            {
                while (true)
                {
                    HttpListenerContext context = listener.GetContext();
                    ThreadPool.QueueUserWorkItem(_ => HttpRuntime.ProcessRequest(new ListenerWorkerRequest(context)));
                }
            }) { IsBackground = true }.Start();
        }
    }

    /// <summary>One request of the HttpListener, as ASP.NET reads and answers it.</summary>
    public class ListenerWorkerRequest : SimpleWorkerRequest
    {
        private readonly HttpListenerContext m_context;
        private readonly byte[] m_body;
        private readonly string m_filePath;
        private readonly string m_pathInfo = "";

        public ListenerWorkerRequest(HttpListenerContext context)
            : base(context.Request.Url.AbsolutePath == "/" ? "Default.aspx" : context.Request.Url.AbsolutePath.TrimStart('/'), context.Request.Url.Query.TrimStart('?'), TextWriter.Null)
        {
            m_context = context;
            // The file is the first part of the path that names one (ConstraintService.asmx of
            // ConstraintService.asmx/Method, css/site.css), the rest is its path info; / is the map page.
            string path = context.Request.Url.AbsolutePath == "/" ? "/Default.aspx" : context.Request.Url.AbsolutePath;
            m_filePath = path;
            for (int i = path.IndexOf('/', 1); i > 0; i = path.IndexOf('/', i + 1))
            {
                if (File.Exists(Path.Combine(HttpRuntime.AppDomainAppPath, path.Substring(1, i - 1))))
                {
                    m_filePath = path.Substring(0, i);
                    m_pathInfo = path.Substring(i);
                    break;
                }
            }
            using (var body = new MemoryStream())
            {
                context.Request.InputStream.CopyTo(body);
                m_body = body.ToArray();
            }
        }

        public override string GetFilePath() => m_filePath;
        public override string GetPathInfo() => m_pathInfo;
        public override string GetUriPath() => m_filePath + m_pathInfo;
        public override string GetFilePathTranslated() => Path.Combine(HttpRuntime.AppDomainAppPath, m_filePath.TrimStart('/'));
        public override string GetHttpVerbName() => m_context.Request.HttpMethod;
        // HTTP/1.0 to ASP.NET, so that a response flushed before its end is not framed in chunks
        // in its body: HttpListener frames what it sends on.
        public override string GetHttpVersion() => "HTTP/1.0";
        public override string GetRemoteAddress() => m_context.Request.RemoteEndPoint.Address.ToString();
        public override int GetRemotePort() => m_context.Request.RemoteEndPoint.Port;
        public override string GetLocalAddress() => m_context.Request.LocalEndPoint.Address.ToString();
        public override int GetLocalPort() => m_context.Request.LocalEndPoint.Port;
        public override string GetKnownRequestHeader(int index) => m_context.Request.Headers[GetKnownRequestHeaderName(index)];
        public override string GetUnknownRequestHeader(string name) => m_context.Request.Headers[name];
        public override string[][] GetUnknownRequestHeaders() =>
            m_context.Request.Headers.AllKeys.Where(k => GetKnownRequestHeaderIndex(k) < 0).Select(k => new[] { k, m_context.Request.Headers[k] }).ToArray();
        public override byte[] GetPreloadedEntityBody() => m_body;
        public override bool IsEntireEntityBodyIsPreloaded() => true;

        public override void SendStatus(int statusCode, string statusDescription)
        {
            m_context.Response.StatusCode = statusCode;
            m_context.Response.StatusDescription = statusDescription;
        }

        public override void SendKnownResponseHeader(int index, string value) => SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value);

        public override void SendUnknownResponseHeader(string name, string value)
        {
            if (name.Equals("Content-Length", StringComparison.OrdinalIgnoreCase))
                m_context.Response.ContentLength64 = long.Parse(value);
            else if (name.Equals("Content-Type", StringComparison.OrdinalIgnoreCase))
                m_context.Response.ContentType = value;
            else if (!name.Equals("Transfer-Encoding", StringComparison.OrdinalIgnoreCase) && !name.Equals("Keep-Alive", StringComparison.OrdinalIgnoreCase))
                m_context.Response.AppendHeader(name, value);
        }

        public override void SendResponseFromMemory(byte[] data, int length) => m_context.Response.OutputStream.Write(data, 0, length);

        public override void SendResponseFromFile(string filename, long offset, long length)
        {
            using (var file = File.OpenRead(filename))
            {
                file.Seek(offset, SeekOrigin.Begin);
                var buffer = new byte[length];
                int read = file.Read(buffer, 0, buffer.Length);
                SendResponseFromMemory(buffer, read);
            }
        }

        public override void FlushResponse(bool finalFlush) => m_context.Response.OutputStream.Flush();

        public override void EndOfRequest() => m_context.Response.Close();
    }
}
