using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Newtonsoft.Json.Linq;
using SisHost;

/// <summary>
/// The SIS stand-in as these tests set it up: the overlays of map.json, a default NOL, and the
/// test's own replies for what SIS itself would work out: the few formulas the add-in evaluates on
/// an item, a closest point, the import of the GeoJSON file the add-in writes, an OSRM route.
/// </summary>
static class Sis
{
    public static readonly string Map = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "map.json");
    static readonly string[] s_importFiles = { "grid.json", "points.json" };

    public static Host Start(params string[][] schema)
    {
        foreach (string f in s_importFiles)
            File.Delete(Path.Combine(Path.GetTempPath(), f));
        var host = new Host(Map);
        Document d = host.Document;
        // The default NOL holds the filters, loci, schemas and themes the add-in creates and then
        // deletes (the stand-in makes none of them), each a few times.
        var nol = new Nol { File = Path.Combine(Path.GetTempPath(), "riskModeller-" + Guid.NewGuid().ToString("N") + ".nol") };
        foreach (string[] o in new[] { new[] { "AFilter", "OverlayFilter" }, new[] { "ALocus", "OverlayLocus" }, new[] { "AFilter", "NotEmptyFilter" },
                     new[] { "AFilter", "tempFilter" }, new[] { "ALocus", "tempLocus" }, new[] { "ALocus", "snapLocus" }, new[] { "ASchema", "DataOverlaySchema" } })
            for (int i = 0; i < 4; i++)
                nol.Objects.Add(new[] { o[0], o[1], "" });
        d.Nols.Add(nol);
        d.Properties["8/0/_name$"] = "Default";
        d.Properties["2/0/_DefaultNol$"] = "Default";
        // The schema every overlay shows: pairs of formula and description.
        d.Properties["11/0/items"] = schema.Length;
        for (int i = 0; i < schema.Length; i++)
        {
            d.Properties["12/" + i + "/formula"] = schema[i][0];
            d.Properties["12/" + i + "/description"] = schema[i][1];
        }
        host.Answers["GisEvaluateFlt#"] = a => Evaluate(d, (string)a[2]);
        host.Answers["GisEvaluateStr$"] = a => Evaluate(d, (string)a[2]);
        host.Answers["GisEvaluate@"] = a => Evaluate(d, (string)a[2]);
        host.Answers["GisGetProperty@"] = a => d.GetProperty(Convert.ToInt32(a[0]), Convert.ToInt32(a[1]), ((string)a[2]).TrimEnd('@'));
        host.Answers["GisGetInt&"] = a => (int)a[0] == 4 && (string)a[2] == "_nOverlay&" ? Import(d) : d.GetProperty((int)a[0], (int)a[1], (string)a[2]);
        return host;
    }

    public static void Add(this Document d, string nolClass, string name)
    {
        for (int i = 0; i < 4; i++)
            d.Nols[0].Objects.Add(new[] { nolClass, name, "" });
    }

    /// <summary>
    /// The overlay count; when the add-in has just written a GeoJSON file to import, SIS's import
    /// of it as a new last overlay, whose position this is.
    /// </summary>
    static int Import(Document d)
    {
        int position = d.Overlays.Count;
        string file = s_importFiles.Select(f => Path.Combine(Path.GetTempPath(), f)).FirstOrDefault(File.Exists);
        if (file != null)
        {
            Overlay ov = d.AddOverlay(Path.GetFileNameWithoutExtension(file), position);
            foreach (JObject feature in JObject.Parse(File.ReadAllText(file))["features"])
            {
                JToken c = feature["geometry"]["coordinates"];
                var points = (string)feature["geometry"]["type"] == "Point" ? new[] { c } : c[0].ToArray();
                var item = new Item { Id = 1000 + d.Overlays.Sum(o => o.Items.Count), Overlay = ov, Type = (string)feature["geometry"]["type"] };
                item.Points.AddRange(points.Select(p => new[] { (double)p[0], (double)p[1], 0.0 }));
                foreach (JProperty p in feature["properties"])
                    item.Props[p.Name] = p.Value.Type == JTokenType.Integer ? (object)(int)p.Value : (string)p.Value;
                ov.Items.Add(item);
            }
        }
        return position;
    }

    /// <summary>The formulas the add-in evaluates on the open item: its centroid, whether it has a property, a property.</summary>
    static object Evaluate(Document d, string formula)
    {
        Item item = d.OpenItem;
        Match m = Regex.Match(formula, @"^iif\(exists\('_centroid(?<axis>[xy])#'\)", RegexOptions.IgnoreCase);
        if (m.Success)
            return item.Points.Average(p => m.Groups["axis"].Value == "x" ? p[0] : p[1]);
        m = Regex.Match(formula, @"^iif\(exists\('(?<name>[^']+)'\),'T','F'\)$", RegexOptions.IgnoreCase);
        if (m.Success)
            return item.Props.ContainsKey(m.Groups["name"].Value) ? "T" : "F";
        return item.Props.TryGetValue(formula, out object v) ? v : null;
    }

    /// <summary>The closest point of the open line to (x, y), as SIS's GetClosestPt gives it.</summary>
    public static string ClosestPoint(Document d, double x, double y)
    {
        var pts = d.OpenItem.Points;
        double bx = 0, by = 0, best = double.MaxValue;
        for (int i = 0; i + 1 < pts.Count; i++)
        {
            double dx = pts[i + 1][0] - pts[i][0], dy = pts[i + 1][1] - pts[i][1];
            double t = Math.Max(0, Math.Min(1, ((x - pts[i][0]) * dx + (y - pts[i][1]) * dy) / (dx * dx + dy * dy)));
            double px = pts[i][0] + t * dx, py = pts[i][1] + t * dy;
            double dist = Math.Sqrt((px - x) * (px - x) + (py - y) * (py - y));
            if (dist < best) { best = dist; bx = px; by = py; }
        }
        return string.Format(CultureInfo.InvariantCulture, "{0},{1},0", bx, by);
    }

    public static bool Called(this Host host, string start) => host.Calls.Any(c => c.StartsWith(start));
}
