// Stand-in for the SIS engine, the COM object (TalbenorSISEngine: SIS, SISClass) that 019's
// route-cost worker drives without the desktop (an engine, not rebuilt). It answers like the SIS
// desktop stand-in, through a SisHost.Host and its in-memory document (stubs/SisHost/Document.cs):
// what the worker writes it reads back, Scan* ignore their filter and locus, and it routes
// nothing: MeasureRoute gives 0 and RouteMatrix an empty text, unless a test's own reply
// (Host.Answers, e.g. "GisRouteMatrix$") is set. LoadSwd reads a workspace in map.json form, with
// the document's own properties (object type 4) under "props". The licence methods, which the
// licence check calls by hidden names through dynamic, always refuse.
using System;
using System.Dynamic;
using System.IO;
using Newtonsoft.Json.Linq;
using SisHost;
using Talbenor.SIS.GisLink.Library;

namespace TalbenorSISEngine
{
    public interface SIS
    {
        void LoadSwd(string fileName);
        int GetInt(int objectType, int nObject, string propertyName);
        double GetFlt(int objectType, int nObject, string propertyName);
        string GetStr(int objectType, int nObject, string propertyName);
        void SetInt(int objectType, int nObject, string propertyName, int value);
        string GetErrorString(int error);
        void CreateClassTreeFilter(string filter, string formula);
        void CreatePropertyFilter(string filter, string formula);
        int ScanOverlay(string list, short overlay, string filter, string locus);
        int GetListSize(string list);
        void OpenList(string list, int n);
        int GetDataset();
        void EmptyList(string list);
        void Delete(string list);
        void CreateInternalOverlay(string overlay, short pos);
        void RemoveOverlay(short pos);
        double MeasureRoute(double x1, double y1, double z1, double x2, double y2, double z2, string formula, string filter, string locusNoGo, int bCreateLine);
        string RouteMatrix(string sources, string destinations, string cost, string options);
        void OpenListCursor(string cursor, string list, string fields);
        string GetCursorValues(string cursor, int nField, int nDelta, string separator, string nullValue);
        void CloseCursor(string cursor);
    }

    public class SISClass : DynamicObject, SIS
    {
        /// <summary>The document, the log of calls and a test's own replies (see stubs/SisHost/Host.cs).</summary>
        public readonly Host Host = new Host();

        private readonly Desktop desktop;

        public SISClass()
        {
            desktop = Host.NewDesktop();
        }

        /// <summary>The licence methods: no licence is held, so every check answers false.</summary>
        public override bool TryInvokeMember(InvokeMemberBinder binder, object[] args, out object result)
        {
            result = false;
            return true;
        }

        public void LoadSwd(string fileName)
        {
            Document swd = new Document(fileName, null);
            Host.Document.Overlays.Clear();
            Host.Document.Overlays.AddRange(swd.Overlays);
            foreach (var p in (JObject)JObject.Parse(File.ReadAllText(fileName))["props"] ?? new JObject())
            {
                Host.Document.SetProperty(4, 0, p.Key, (string)p.Value);
            }
        }

        public int GetInt(int objectType, int nObject, string propertyName) => desktop.GetInt(objectType, nObject, propertyName);
        public double GetFlt(int objectType, int nObject, string propertyName) => desktop.GetFlt(objectType, nObject, propertyName);
        public string GetStr(int objectType, int nObject, string propertyName) => desktop.GetStr(objectType, nObject, propertyName);
        public void SetInt(int objectType, int nObject, string propertyName, int value) => desktop.SetInt(objectType, nObject, propertyName, value);
        public string GetErrorString(int error) => string.Empty;
        public void CreateClassTreeFilter(string filter, string formula) => desktop.CreateClassTreeFilter(filter, formula);
        public void CreatePropertyFilter(string filter, string formula) => desktop.CreatePropertyFilter(filter, formula);
        public int ScanOverlay(string list, short overlay, string filter, string locus) => desktop.ScanOverlay(list, overlay, filter, locus);
        public int GetListSize(string list) => desktop.GetListSize(list);
        public void OpenList(string list, int n) => desktop.OpenList(list, n);
        public int GetDataset() => desktop.GetDataset();
        public void EmptyList(string list) => desktop.EmptyList(list);
        public void Delete(string list) => desktop.Delete(list);
        public void CreateInternalOverlay(string overlay, short pos) => desktop.CreateInternalOverlay(overlay, pos);
        public void RemoveOverlay(short pos) => desktop.RemoveOverlay(pos);
        public double MeasureRoute(double x1, double y1, double z1, double x2, double y2, double z2, string formula, string filter, string locusNoGo, int bCreateLine) =>
            desktop.MeasureRoute(x1, y1, z1, x2, y2, z2, formula, filter, locusNoGo, bCreateLine);
        public string RouteMatrix(string sources, string destinations, string cost, string options) => desktop.RouteMatrix(sources, destinations, cost, options);
        public void OpenListCursor(string cursor, string list, string fields) => desktop.OpenListCursor(cursor, list, fields);
        public string GetCursorValues(string cursor, int nField, int nDelta, string separator, string nullValue) => desktop.GetCursorValues(cursor, nField, nDelta, separator, nullValue);
        public void CloseCursor(string cursor) => desktop.CloseCursor(cursor);
    }
}
