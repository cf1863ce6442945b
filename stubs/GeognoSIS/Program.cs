// Stand-in for the GeognoSIS map server (a SIS engine behind a REST interface) that FindIT calls:
// sessions opened on a workspace file, the overlays of their map, overlay properties read and
// patched, and the features of an overlay filtered by ST_Intersects with a GeoJSON geometry.
// A workspace here is a JSON file: {"crs": "EPSG:n", "overlays": [FeatureCollection + "name" and
// "properties" (SIS property names: $ text, & integer, # float)]}. Nothing is drawn or reprojected.
//   mono GeognoSIS.exe [port]      listens on http://127.0.0.1:port/ (8091 by default)
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using NetTopologySuite.Features;
using NetTopologySuite.Geometries;
using NetTopologySuite.IO;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace GeognoSIS
{
    /// <summary>One overlay of a session's map: its properties and its features.</summary>
    internal class Overlay
    {
        public JObject Properties;
        public FeatureCollection Features;
    }

    /// <summary>An open session: the map loaded from its workspace.</summary>
    internal class Session
    {
        public string Crs;
        public List<Overlay> Overlays;
    }

    internal class ServerError : Exception
    {
        public HttpStatusCode Status;

        public ServerError(HttpStatusCode status, string message) : base(message)
        {
            Status = status;
        }
    }

    public static class Program
    {
        private static readonly Dictionary<string, Session> Sessions = new Dictionary<string, Session>(StringComparer.OrdinalIgnoreCase);

        private static readonly Regex IntersectsFilter =
            new Regex(@"^\s*ST_Intersects\(\s*geometry\s*,\s*ST_GeomFromGeoJSON\('(?<geojson>(?:[^']|'')*)'\s*,\s*""(?<crs>[^""]*)""\s*\)\s*\)\s*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);

        public static void Main(string[] args)
        {
            int port = args.Length > 0 ? int.Parse(args[0]) : 8091;
            var listener = new HttpListener();
            listener.Prefixes.Add($"http://127.0.0.1:{port}/");
            listener.Start();
            Console.WriteLine($"GeognoSIS stand-in listening on http://127.0.0.1:{port}/");
            while (true)
            {
                HttpListenerContext context = listener.GetContext();
                Answer(context);
            }
        }

        private static void Answer(HttpListenerContext context)
        {
            HttpStatusCode status = HttpStatusCode.OK;
            string body;
            try
            {
                body = Route(context.Request, ref status);
            }
            catch (ServerError e)
            {
                status = e.Status;
                body = new JObject { ["Error"] = e.Message }.ToString(Formatting.None);
            }
            catch (Exception e)
            {
                status = HttpStatusCode.InternalServerError;
                body = new JObject { ["Error"] = e.Message }.ToString(Formatting.None);
            }
            byte[] bytes = Encoding.UTF8.GetBytes(body);
            context.Response.StatusCode = (int)status;
            context.Response.ContentType = "application/json; charset=utf-8";
            context.Response.ContentLength64 = bytes.Length;
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            context.Response.Close();
        }

        /// <summary>Answers one request; paths are matched without regard to case or doubled slashes.</summary>
        private static string Route(HttpListenerRequest request, ref HttpStatusCode status)
        {
            string[] path = request.Url.AbsolutePath.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries);
            string method = request.HttpMethod.ToUpperInvariant();
            string Segment(int i) => i < path.Length ? path[i].ToLowerInvariant() : null;

            if (method == "POST" && path.Length == 1 && Segment(0) == "sessions.json")
            {
                status = HttpStatusCode.Created;
                return new JObject { ["Data"] = $"sessions/{OpenSession(request.QueryString["swd"])}.json" }.ToString(Formatting.None);
            }
            if (path.Length < 3 || Segment(0) != "sessions")
                throw new ServerError(HttpStatusCode.NotFound, "No such resource.");

            Session session = GetSession(path[1]);
            if (method == "GET" && path.Length == 3 && Segment(2) == "map.json")
                return new JObject { ["Data"] = new JObject { ["Crs"] = session.Crs, ["OverlayCount"] = session.Overlays.Count } }.ToString(Formatting.None);
            if (method == "GET" && path.Length == 4 && Segment(2) == "map" && Segment(3) == "overlays.json")
            {
                int n = int.TryParse(request.QueryString["n"], out int count) ? count : session.Overlays.Count;
                return new JObject { ["Data"] = new JArray(Enumerable.Range(0, Math.Min(n, session.Overlays.Count)).Select(i => $"Overlays/{i}.json")) }.ToString(Formatting.None);
            }
            if (path.Length == 6 && Segment(2) == "map" && Segment(3) == "overlays" && int.TryParse(path[4], out int index))
            {
                if (index < 0 || index >= session.Overlays.Count)
                    throw new ServerError(HttpStatusCode.NotFound, $"No overlay {index}.");
                Overlay overlay = session.Overlays[index];
                if (Segment(5) == "properties.json" && (method == "GET" || method == "PATCH"))
                {
                    if (method == "PATCH")
                        PatchProperties(overlay, ReadBody(request));
                    return new JObject { ["Data"] = new JObject { ["PropertyMap"] = overlay.Properties } }.ToString(Formatting.None);
                }
                if (Segment(5) == "features.geojson" && method == "GET")
                    return new GeoJsonWriter().Write(SelectFeatures(session, overlay, request.QueryString));
            }
            throw new ServerError(HttpStatusCode.NotFound, "No such resource.");
        }

        /// <summary>Loads the workspace file swd (relative to this program's folder) into a new session.</summary>
        private static string OpenSession(string swd)
        {
            if (string.IsNullOrEmpty(swd))
                throw new ServerError(HttpStatusCode.BadRequest, "No swd given.");
            string file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, swd);
            if (!File.Exists(file))
                throw new ServerError(HttpStatusCode.NotFound, $"No workspace {swd}.");

            JObject workspace = JObject.Parse(File.ReadAllText(file));
            var session = new Session
            {
                Crs = (string)workspace["crs"],
                Overlays = workspace["overlays"].Select(o => new Overlay
                {
                    Properties = new JObject(new JProperty("_name$", (string)o["name"]), new JProperty("_status&", 0),
                        ((JObject)o["properties"] ?? new JObject()).Properties()),
                    Features = new GeoJsonReader().Read<FeatureCollection>(o.ToString(Formatting.None))
                }).ToList()
            };
            string id = Guid.NewGuid().ToString("N");
            lock (Sessions)
                Sessions[id] = session;
            return id;
        }

        private static Session GetSession(string id)
        {
            lock (Sessions)
                return Sessions.TryGetValue(id, out Session session) ? session : throw new ServerError(HttpStatusCode.NotFound, $"No session {id}.");
        }

        /// <summary>Sets the properties of {"PropertyMap": {...}} on the overlay.</summary>
        private static void PatchProperties(Overlay overlay, string body)
        {
            JObject map = JObject.Parse(body)["PropertyMap"] as JObject ?? throw new ServerError(HttpStatusCode.BadRequest, "No PropertyMap given.");
            foreach (JProperty property in map.Properties())
                overlay.Properties[property.Name] = property.Value;
        }

        /// <summary>
        /// The overlay's features that intersect the filter's geometry and the BBOX, from start, at
        /// most n of them.
        /// </summary>
        private static FeatureCollection SelectFeatures(Session session, Overlay overlay, System.Collections.Specialized.NameValueCollection query)
        {
            Match filter = IntersectsFilter.Match(query["f"] ?? "");
            if (!filter.Success)
                throw new ServerError(HttpStatusCode.BadRequest, "The filter must be ST_Intersects(geometry, ST_GeomFromGeoJSON('...', \"crs\")).");
            foreach (string crs in new[] { filter.Groups["crs"].Value, query["CRS"] })
            {
                if (!string.IsNullOrEmpty(crs) && !string.Equals(crs, session.Crs, StringComparison.OrdinalIgnoreCase))
                    throw new ServerError(HttpStatusCode.BadRequest, $"The map is in {session.Crs}, not {crs}.");
            }
            Geometry area = new GeoJsonReader().Read<Geometry>(filter.Groups["geojson"].Value.Replace("''", "'"));

            Envelope bbox = null;
            if (!string.IsNullOrEmpty(query["BBOX"]))
            {
                double[] c = query["BBOX"].Split(',').Select(v => double.Parse(v, System.Globalization.CultureInfo.InvariantCulture)).ToArray();
                bbox = new Envelope(c[0], c[2], c[1], c[3]);
            }
            int start = int.TryParse(query["start"], out int s) ? s : 0;
            int n = int.TryParse(query["n"], out int m) ? m : int.MaxValue;

            var result = new FeatureCollection();
            foreach (IFeature feature in overlay.Features
                .Where(f => (bbox == null || bbox.Intersects(f.Geometry.EnvelopeInternal)) && f.Geometry.Intersects(area))
                .Skip(start).Take(n))
                result.Add(feature);
            return result;
        }

        private static string ReadBody(HttpListenerRequest request)
        {
            using (var reader = new StreamReader(request.InputStream, request.ContentEncoding))
                return reader.ReadToEnd();
        }
    }
}
