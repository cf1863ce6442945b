// Stand-in for the SIS GIS desktop (a host program, not rebuilt): the small in-memory document
// that SisHost answers the add-ins' calls from, so that what an add-in writes it reads back. It
// evaluates no formula (Scan* ignore their filter and locus), routes, renders and exports nothing.
//
// map.json, the optional second argument of SisHost.exe, fills the document with overlays:
//   { "overlays": [
//       { "name": "Roads", "props": { "Owner": "county" },
//         "items": [ { "type": "line", "points": [[0,0],[100,0,5]], "props": { "Name": "A1", "Speed": 30 } },
//                    { "type": "point", "points": [[50,20]], "props": { "Name": "School" } } ] } ] }
// An item's type is "point" or "line", a point is [x,y] or [x,y,z], a property value is a string,
// an integer or a number. Object types in Get/Set: 0 the open item, 4 the document, 5 overlay n,
// 8 NOL n; any other type and name is kept as it is written.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Talbenor.SIS.GisLink.Library;

namespace SisHost
{
    public sealed class Item
    {
        public int Id;
        public Overlay Overlay;
        public string Type;
        public List<double[]> Points = new List<double[]>();
        public Dictionary<string, object> Props = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
    }

    public sealed class Overlay
    {
        public string Name;
        public int Dataset;
        public List<Item> Items = new List<Item>();
        public Dictionary<string, object> Props = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
    }

    /// <summary>A named object library: a file of objects, each a class, a name and a definition.</summary>
    public sealed class Nol
    {
        public string File;
        public List<string[]> Objects = new List<string[]>();
    }

    sealed class Cursor
    {
        public List<Item> Rows;
        public string[] Fields;
        public int Pos;
    }

    public sealed class Document
    {
        public readonly List<Overlay> Overlays = new List<Overlay>();
        public readonly Dictionary<string, List<Item>> Lists = new Dictionary<string, List<Item>>(StringComparer.OrdinalIgnoreCase);
        public readonly List<Item> Selection = new List<Item>();
        public readonly List<Nol> Nols = new List<Nol>();
        public readonly Dictionary<string, string> Profile = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        /// <summary>Properties of the other object types, by "type/index/name".</summary>
        public readonly Dictionary<string, object> Properties = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        /// <summary>Positions that GetPos/GetPosEx hand out in turn; when none is left they end as cancelled (0).</summary>
        public readonly Queue<double[]> Picks = new Queue<double[]>();
        public Item OpenItem;
        public int CurrentOverlay;

        readonly Dictionary<string, Cursor> m_cursors = new Dictionary<string, Cursor>(StringComparer.OrdinalIgnoreCase);
        readonly string m_profileFile;
        List<double[]> m_geometry = new List<double[]>();
        int m_nextId = 1, m_nextDataset = 1;

        public Document(string mapJson, string profileFile)
        {
            m_profileFile = profileFile;
            if (profileFile != null && File.Exists(profileFile))
                foreach (var kv in JsonConvert.DeserializeObject<Dictionary<string, string>>(File.ReadAllText(profileFile)))
                    Profile[kv.Key] = kv.Value;
            if (mapJson == null)
                return;
            foreach (JObject o in (JArray)JObject.Parse(File.ReadAllText(mapJson))["overlays"])
            {
                Overlay ov = AddOverlay((string)o["name"], Overlays.Count);
                Read((JObject)o["props"], ov.Props);
                foreach (JObject i in (JArray)o["items"] ?? new JArray())
                {
                    Item item = NewItem(ov, (string)i["type"], ((JArray)i["points"]).Select(p => p.Select(c => (double)c).Concat(new[] { 0.0 }).Take(3).ToArray()));
                    Read((JObject)i["props"], item.Props);
                }
            }
        }

        static void Read(JObject props, Dictionary<string, object> into)
        {
            foreach (var p in props ?? new JObject())
                into[p.Key] = p.Value.Type == JTokenType.Integer ? (object)(int)p.Value : p.Value.Type == JTokenType.Float ? (object)(double)p.Value : (string)p.Value;
        }

        public Overlay AddOverlay(string name, int pos)
        {
            var ov = new Overlay { Name = name, Dataset = m_nextDataset++ };
            Overlays.Insert(Math.Max(0, Math.Min(pos, Overlays.Count)), ov);
            return ov;
        }

        Item NewItem(Overlay ov, string type, IEnumerable<double[]> points)
        {
            var item = new Item { Id = m_nextId++, Overlay = ov, Type = type };
            item.Points.AddRange(points);
            ov.Items.Add(item);
            return item;
        }

        static GisLinkException Error(int code, string message) => new GisLinkException(code, message);

        Overlay GetOverlay(object pos)
        {
            int n = Convert.ToInt32(pos);
            if (n < 0 || n >= Overlays.Count)
                throw Error(Errors.SIS_ERROR_INVALID_OVERLAY, "No overlay " + n);
            return Overlays[n];
        }

        List<Item> GetList(object name)
        {
            if (!Lists.TryGetValue((string)name, out List<Item> list))
                throw Error(Errors.SIS_ERROR_LIST_NOT_FOUND, "No list " + name);
            return list;
        }

        static T At<T>(List<T> items, object n)
        {
            int i = Convert.ToInt32(n);
            if (i < 0 || i >= items.Count)
                throw Error(Errors.SIS_ERROR_BAD_INDEX, "No item " + i);
            return items[i];
        }

        Item Open => OpenItem ?? throw Error(Errors.SIS_ERROR_NO_ITEM_OPEN, "No item open");

        Nol GetNol(object pos)
        {
            int n = Convert.ToInt32(pos);
            if (n < 0 || n >= Nols.Count)
                throw Error(Errors.SIS_ERROR_NOL_NOT_FOUND, "No NOL " + n);
            return Nols[n];
        }

        Cursor GetCursor(object name)
        {
            if (!m_cursors.TryGetValue((string)name, out Cursor c))
                throw Error(Errors.SIS_ERROR_CURSOR_NOT_FOUND, "No cursor " + name);
            return c;
        }

        static string Key(object type, object n, object name) => type + "/" + n + "/" + name;

        public static string Text(object value) =>
            value == null ? "" : value is double d ? d.ToString("R", CultureInfo.InvariantCulture) : Convert.ToString(value, CultureInfo.InvariantCulture);

        static object ItemProp(Item item, string name)
        {
            switch (name)
            {
                case "_id&": return item.Id;
                case "_ox#": return item.Points.Count > 0 ? item.Points[0][0] : 0.0;
                case "_oy#": return item.Points.Count > 0 ? item.Points[0][1] : 0.0;
                case "_oz#": return item.Points.Count > 0 ? item.Points[0][2] : 0.0;
            }
            return item.Props.TryGetValue(name, out object v) ? v : null;
        }

        public object GetProperty(int type, int n, string name)
        {
            switch (type)
            {
                case 0:
                    return ItemProp(Open, name);
                case 4:
                    if (name == Desktop.constOVINFO_TEVES) return Overlays.Count;
                    if (name == Desktop.constOVSET_CURRENT) return CurrentOverlay;
                    break;
                case 5:
                    Overlay ov = GetOverlay(n);
                    if (name == Desktop.constMPINFO_TEVES) return ov.Name;
                    if (name == Desktop.constMPINFO_DATASET) return ov.Dataset;
                    if (name == Desktop.constMPINFO_DATASETCLASS) return 1;
                    return ov.Props.TryGetValue(name, out object v) ? v : null;
                case 8:
                    Nol nol = GetNol(n);
                    if (name == "$lfile" || name == "SIS EXTERNAL CATALOG NAME") return nol.File;
                    if (name == "SIS EXTERNAL NOL KEYS") return string.Join("\t", nol.Objects.Select(o => o[1]));
                    break;
            }
            return Properties.TryGetValue(Key(type, n, name), out object value) ? value : null;
        }

        public void SetProperty(int type, int n, string name, object value)
        {
            if (type == 0)
                Open.Props[name] = value;
            else if (type == 4 && name == Desktop.constOVSET_CURRENT)
                CurrentOverlay = Convert.ToInt32(value);
            else if (type == 5)
                GetOverlay(n).Props[name] = value;
            else
                Properties[Key(type, n, name)] = value;
        }

        /// <summary>The next argument of a GetPos/GetPosEx: 3 (a position, under "_ArgPos$") while picks are queued, else 0.</summary>
        public int NextArg()
        {
            if (Picks.Count == 0)
                return 0;
            Properties[Key(2, 0, "_ArgPos$")] = string.Join(",", Picks.Dequeue().Select(c => Text(c)));
            return 3;
        }

        void SaveProfile()
        {
            if (m_profileFile == null)
                return;
            Directory.CreateDirectory(Path.GetDirectoryName(m_profileFile));
            File.WriteAllText(m_profileFile, JsonConvert.SerializeObject(Profile, Formatting.Indented));
        }

        static void SaveNol(Nol nol) => File.WriteAllText(nol.File, JsonConvert.SerializeObject(nol.Objects));

        string[] FindNolObject(Nol nol, object aclass, object name) =>
            nol.Objects.FirstOrDefault(o => string.Equals(o[0], (string)aclass, StringComparison.OrdinalIgnoreCase) && string.Equals(o[1], (string)name, StringComparison.OrdinalIgnoreCase));

        void DefineNolObject(Nol nol, string aclass, string name, string definition)
        {
            nol.Objects.Remove(FindNolObject(nol, aclass, name));
            nol.Objects.Add(new[] { aclass, name, definition });
        }

        int FillList(object name, IEnumerable<Item> items)
        {
            Lists[(string)name] = items.ToList();
            return Lists[(string)name].Count;
        }

        /// <summary>A cursor's field list: names split on commas or tabs.</summary>
        static string[] Fields(object list) => ((string)list).Split(',', '\t').Select(f => f.Trim()).Where(f => f != "").ToArray();

        object CursorValue(Cursor c, Item row, int field) => field < c.Fields.Length ? ItemProp(row, c.Fields[field]) : null;

        /// <summary>
        /// Answers one command (its name without the reply marker); a command it does not know
        /// gets null, which the host turns into the empty value of the marker's type.
        /// </summary>
        public object Answer(string command, object[] a)
        {
            switch (command)
            {
                // profile
                case "GisGetProfileStr": return Profile.TryGetValue((string)a[0], out string s) ? s : a[1];
                case "GisSetProfileStr": Profile[(string)a[0]] = (string)a[1]; SaveProfile(); return null;

                // properties
                case "GisGetStr": case "GisGetInt": case "GisGetFlt": case "GisGetProperty":
                    return GetProperty(Convert.ToInt32(a[0]), Convert.ToInt32(a[1]), (string)a[2]);
                case "GisSetStr": case "GisSetInt": case "GisSetFlt": case "GisSetProperty":
                    SetProperty(Convert.ToInt32(a[0]), Convert.ToInt32(a[1]), (string)a[2], a[3]); return null;
                case "GisRemoveProperty":
                    if (Convert.ToInt32(a[0]) == 0) Open.Props.Remove((string)a[2]); else Properties.Remove(Key(a[0], a[1], a[2]));
                    return null;

                // overlays and items
                case "GisCreateInternalOverlay": AddOverlay((string)a[0], Convert.ToInt32(a[1])); return null;
                case "GisRemoveOverlay": Overlays.Remove(GetOverlay(a[0])); return null;
                case "GisGetDataset": return Open.Overlay.Dataset;
                case "GisOpenItem": OpenItem = Overlays.SelectMany(o => o.Items).FirstOrDefault(i => i.Id == Convert.ToInt32(a[0])) ?? throw Error(Errors.SIS_ERROR_ITEM_NOT_FOUND, "No item " + a[0]); return null;
                case "GisOpenList": OpenItem = At(GetList(a[0]), a[1]); return null;
                case "GisOpenSel": OpenItem = At(Selection, a[0]); return null;
                case "GisCloseItem": OpenItem = null; return null;
                case "GisCreatePoint": OpenItem = NewItem(GetOverlay(CurrentOverlay), "point", new[] { new[] { (double)a[0], (double)a[1], (double)a[2] } }); return null;
                case "GisCreateText": OpenItem = NewItem(GetOverlay(CurrentOverlay), "text", new[] { new[] { (double)a[0], (double)a[1], (double)a[2] } }); OpenItem.Props["_text$"] = a[3]; return null;
                case "GisCreateRectangle": OpenItem = NewItem(GetOverlay(CurrentOverlay), "area", new[] { new[] { (double)a[0], (double)a[1], 0.0 }, new[] { (double)a[2], (double)a[1], 0.0 }, new[] { (double)a[2], (double)a[3], 0.0 }, new[] { (double)a[0], (double)a[3], 0.0 }, new[] { (double)a[0], (double)a[1], 0.0 } }); return null;
                case "GisMoveTo": m_geometry = new List<double[]>(); goto case "GisLineTo";
                case "GisLineTo": m_geometry.Add(new[] { (double)a[0], (double)a[1], (double)a[2] }); return null;
                case "GisStoreAsLine": OpenItem = NewItem(GetOverlay(CurrentOverlay), "line", m_geometry); return null;
                case "GisStoreAsArea": OpenItem = NewItem(GetOverlay(CurrentOverlay), "area", m_geometry); return null;
                case "GisDeleteItem": Open.Overlay.Items.Remove(OpenItem); OpenItem = null; return null;
                case "GisDelete": foreach (Item i in GetList(a[0])) i.Overlay.Items.Remove(i); return null;
                case "GisGetNumGeom": return Open.Points.Count > 0 ? 1 : 0;
                case "GisGetGeomNumPt": return Open.Points.Count;
                case "GisGetGeomPt": return string.Join(",", At(Open.Points, a[1]).Select(c => Text(c)));

                // lists and the selection
                case "GisEmptyList": Lists[(string)a[0]] = new List<Item>(); return null;
                case "GisAddToList": if (!Lists.ContainsKey((string)a[0])) Lists[(string)a[0]] = new List<Item>(); Lists[(string)a[0]].Add(Open); return null;
                case "GisCreateListFromOverlay": FillList(a[1], GetOverlay(a[0]).Items); return null;
                case "GisCreateListFromSelection": FillList(a[0], Selection); return null;
                case "GisGetListSize": return GetList(a[0]).Count;
                case "GisGetListExtent":
                {
                    // The bounding box of the list's items: "x1,y1,z1,x2,y2,z2".
                    List<double[]> points = GetList(a[0]).SelectMany(i => i.Points).ToList();
                    int[] xyz = { 0, 1, 2 };
                    return points.Count == 0 ? "" : string.Join(",", xyz.Select(c => points.Min(p => p[c])).Concat(xyz.Select(c => points.Max(p => p[c]))).Select(v => Text(v)));
                }
                case "GisCopyListItems":
                    // Each item is copied into the default overlay; the list then holds the copies.
                    Lists[(string)a[0]] = GetList(a[0]).Select(i =>
                    {
                        Item copy = NewItem(GetOverlay(CurrentOverlay), i.Type, i.Points.Select(p => (double[])p.Clone()));
                        foreach (var p in i.Props) copy.Props[p.Key] = p.Value;
                        return copy;
                    }).ToList();
                    return null;
                case "GisCombineLists":
                {
                    // The modes the callers use: 1 the items in both lists, 2 in either, 4 in the first only.
                    List<Item> one = GetList(a[1]), two = GetList(a[2]);
                    switch (Convert.ToInt32(a[3]))
                    {
                        case 1: FillList(a[0], one.Intersect(two)); break;
                        case 2: FillList(a[0], one.Union(two)); break;
                        case 4: FillList(a[0], one.Except(two)); break;
                    }
                    return null;
                }
                case "GisScan": case "GisScanGeometry": return FillList(a[0], Overlays.SelectMany(o => o.Items));
                case "GisScanOverlay": return FillList(a[0], GetOverlay(a[1]).Items);
                case "GisScanDataset": return FillList(a[0], Overlays.Where(o => o.Dataset == Convert.ToInt32(a[1])).SelectMany(o => o.Items));
                case "GisScanList": return FillList(a[0], GetList(a[1]));
                case "GisGetListItemStr": case "GisGetListItemInt": case "GisGetListItemFlt": case "GisGetListItemProperty":
                    return ItemProp(At(GetList(a[0]), a[1]), (string)a[2]);
                case "GisSetListStr": case "GisSetListInt": case "GisSetListFlt": case "GisSetListProperty":
                    foreach (Item i in GetList(a[0])) i.Props[(string)a[1]] = a[2];
                    return null;
                case "GisSelectItem": if (!Selection.Contains(Open)) Selection.Add(OpenItem); return null;
                case "GisSelectList": Selection.AddRange(GetList(a[0]).Except(Selection).ToList()); return null;
                case "GisDeselectAll": Selection.Clear(); return null;
                case "GisGetNumSel": case "GisGetNumSelEx": return Selection.Count;

                // cursors
                case "GisOpenListCursor": m_cursors[(string)a[0]] = new Cursor { Rows = GetList(a[1]).ToList(), Fields = Fields(a[2]) }; return null;
                case "GisOpenOverlayCursor": m_cursors[(string)a[0]] = new Cursor { Rows = GetOverlay(a[1]).Items.ToList(), Fields = Fields(a[2]) }; return null;
                case "GisCloseCursor": m_cursors.Remove((string)a[0]); return null;
                case "GisMoveCursorToBegin": GetCursor(a[0]).Pos = 0; return null;
                case "GisMoveCursor":
                {
                    Cursor c = GetCursor(a[0]);
                    int to = Math.Max(0, Math.Min(c.Rows.Count, c.Pos + Convert.ToInt32(a[1])));
                    int moved = Math.Abs(to - c.Pos);
                    c.Pos = to;
                    return moved;
                }
                case "GisGetNumCursorFields": return GetCursor(a[0]).Fields.Length;
                case "GisOpenCursorItem": { Cursor c = GetCursor(a[0]); OpenItem = At(c.Rows, c.Pos); return null; }
                case "GisGetCursorFieldStr": case "GisGetCursorFieldInt": case "GisGetCursorFieldFlt": case "GisGetCursorFieldValue":
                { Cursor c = GetCursor(a[0]); return CursorValue(c, At(c.Rows, c.Pos), Convert.ToInt32(a[1])); }
                case "GisGetCursorFieldValues":
                {
                    Cursor c = GetCursor(a[0]);
                    Item row = At(c.Rows, c.Pos);
                    return string.Join((string)a[1], c.Fields.Select((f, n) => CursorValue(c, row, n) == null ? (string)a[2] : Text(CursorValue(c, row, n))));
                }
                case "GisGetCursorValues":
                {
                    // The values of field nField from the current row on, nDelta rows of them (0: all).
                    Cursor c = GetCursor(a[0]);
                    int count = Convert.ToInt32(a[2]);
                    var rows = c.Rows.Skip(c.Pos).Take(count > 0 ? count : c.Rows.Count);
                    return string.Join((string)a[3], rows.Select(r => CursorValue(c, r, Convert.ToInt32(a[1])) == null ? (string)a[4] : Text(CursorValue(c, r, Convert.ToInt32(a[1])))));
                }

                // named object libraries
                case "GisGetNumNol": return Nols.Count;
                case "GisNolCreate": SaveNol(new Nol { File = (string)a[0] }); return null;
                case "GisNolInsert":
                {
                    var nol = new Nol { File = (string)a[0] };
                    if (!File.Exists(nol.File))
                        throw Error(Errors.SIS_ERROR_FILE_ACCESS, "No NOL file " + nol.File);
                    nol.Objects = JsonConvert.DeserializeObject<List<string[]>>(File.ReadAllText(nol.File)) ?? new List<string[]>();
                    Nols.Insert(Math.Max(0, Math.Min(Convert.ToInt32(a[1]), Nols.Count)), nol);
                    return null;
                }
                case "GisNolClose": { Nol nol = GetNol(a[0]); if (Convert.ToInt32(a[1]) != 0) SaveNol(nol); Nols.Remove(nol); return null; }
                case "GisNolSave": SaveNol(GetNol(a[0])); return null;
                case "GisNolCatalog":
                {
                    // bCurOnly: only the current NOL (the one named by "$ncid", else the first).
                    var nols = Convert.ToInt32(a[1]) != 0 ? new[] { CurrentNol() } : Nols.ToArray();
                    return string.Join("\t", nols.SelectMany(n => n.Objects).Where(o => string.Equals(o[0], (string)a[0], StringComparison.OrdinalIgnoreCase)).Select(o => o[1]).Distinct());
                }
                case "GisDefineNolObject": DefineNolObject(CurrentNol(), (string)a[0], (string)a[1], (string)a[2]); return null;
                case "GisGetImplicitNolObject":
                    return Nols.Select(n => FindNolObject(n, a[0], a[1])).FirstOrDefault(o => o != null)?[2]
                        ?? throw Error(Errors.SIS_ERROR_NOL_OBJECT_NOT_FOUND, "No NOL object " + a[0] + " " + a[1]);
                case "GisDeleteNolObject":
                {
                    Nol nol = GetNol(a[0]);
                    string[] o = FindNolObject(nol, a[1], a[2]) ?? throw Error(Errors.SIS_ERROR_NOL_OBJECT_NOT_FOUND, "No NOL object " + a[1] + " " + a[2]);
                    nol.Objects.Remove(o);
                    return null;
                }
                case "GisCopyNolObject":
                {
                    string[] o = FindNolObject(GetNol(a[0]), a[2], a[3]) ?? throw Error(Errors.SIS_ERROR_NOL_OBJECT_NOT_FOUND, "No NOL object " + a[2] + " " + a[3]);
                    DefineNolObject(GetNol(a[1]), o[0], o[1], o[2]);
                    return null;
                }
            }
            return null;
        }

        /// <summary>The NOL that DefineNolObject writes to: the one whose file "$ncid" names, else the first.</summary>
        Nol CurrentNol()
        {
            string ncid = Text(GetProperty(2, 0, "$ncid"));
            return Nols.FirstOrDefault(n => string.Equals(n.File, ncid, StringComparison.OrdinalIgnoreCase)) ?? GetNol(0);
        }
    }
}
