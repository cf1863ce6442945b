/*
 * Sends modelling commands to a GIS Link modeller by turning each call into a command name plus a
 * positional argument array. The name and arguments are handed to DoExecute, or to DoRequest when
 * a value is expected; both are inherited from MapEditor. In every DoRequest call here the name
 * carries a one-character suffix matching the result's handling: "#" is cast to double, "$" to
 * string, and "@" is returned as object. No DoExecute name carries a suffix. Construction is
 * internal, so only code in the same assembly can create an instance.
 */
using System;
namespace Talbenor.SIS.GisLink.Library {

	/// <summary>
	/// Represents a GIS Link modeller and handles requests and responses sent to and from it.
	/// </summary>
	public class MapModeller : MapEditor, IModeller {

		/// <summary>
		/// Adds no state of its own. The callback delegate and release mode go straight to the
		/// MapEditor constructor.
		/// </summary>
		internal MapModeller(Delegate inCallback, EReleaseMode inMode) : base(inCallback, inMode) {}

		#region public methods
		/// <summary>
		/// Builds an array sized to the argument count and fills it in declaration order. Double
		/// and int arguments are boxed into it. The receiver sees arguments only by position, so
		/// reordering the par assignments changes what each value means.
		/// </summary>
		public void CreateAspectGrid(string list, double resolution) {
			string cmd = "GisCreateAspectGrid";
			object[] par = new object[2];
			par[0] = list;
			par[1] = resolution;
			DoExecute(cmd, par);
		}
		/// <summary>
		/// hMajor goes to slot 0 and hMinor to slot 1, in signature order.
		/// </summary>
		public void CreateContourTheme(double hMajor, double hMinor) {
			string cmd = "GisCreateContourTheme";
			object[] par = new object[2];
			par[0] = hMajor;
			par[1] = hMinor;
			DoExecute(cmd, par);
		}
		public void CreateDrapeBitmap(string name) {
			string cmd = "GisCreateDrapeBitmap";
			object[] par = new object[1];
			par[0] = name;
			DoExecute(cmd, par);
		}
		public void CreateExtrudeTheme(string formula) {
			string cmd = "GisCreateExtrudeTheme";
			object[] par = new object[1];
			par[0] = formula;
			DoExecute(cmd, par);
		}
		public void CreateExtrusion(double height) {
			string cmd = "GisCreateExtrusion";
			object[] par = new object[1];
			par[0] = height;
			DoExecute(cmd, par);
		}
		/// <summary>
		/// Commands without arguments still pass an empty array rather than null.
		/// </summary>
		public void CreateFlowTheme() {
			string cmd = "GisCreateFlowTheme";
			object[] par = new object[0];
			DoExecute(cmd, par);
		}
		public void CreateFormulaGrid(string formula) {
			string cmd = "GisCreateFormulaGrid";
			object[] par = new object[1];
			par[0] = formula;
			DoExecute(cmd, par);
		}
		public void CreateGradientGrid(string list, double resolution) {
			string cmd = "GisCreateGradientGrid";
			object[] par = new object[2];
			par[0] = list;
			par[1] = resolution;
			DoExecute(cmd, par);
		}
		public void CreateGridFromQZone() {
			string cmd = "GisCreateGridFromQZone";
			object[] par = new object[0];
			DoExecute(cmd, par);
		}
		/// <summary>
		/// Thirteen arguments fill slots 0 through 12, and the array length must match. Writing to
		/// par[13] would throw IndexOutOfRangeException, and a shorter array would leave trailing
		/// slots null.
		/// </summary>
		public void CreateHotSpotGrid(string list, string formula, int kernel, int type, int unit2, int coincident, double bandwidth, double ox, double oy, double oz, double cx, double cy, int flags) {
			string cmd = "GisCreateHotSpotGrid";
			object[] par = new object[13];
			par[0] = list;
			par[1] = formula;
			par[2] = kernel;
			par[3] = type;
			par[4] = unit2;
			par[5] = coincident;
			par[6] = bandwidth;
			par[7] = ox;
			par[8] = oy;
			par[9] = oz;
			par[10] = cx;
			par[11] = cy;
			par[12] = flags;
			DoExecute(cmd, par);
		}
		public void CreateQZoneFromGrid(double v1, double v2) {
			string cmd = "GisCreateQZoneFromGrid";
			object[] par = new object[2];
			par[0] = v1;
			par[1] = v2;
			DoExecute(cmd, par);
		}
		/// <summary>
		/// Mixes strings, an int and doubles in one object array, in the order list, formula, mode,
		/// origin ox/oy/oz, then cx/cy.
		/// </summary>
		public void CreateScatterGrid(string list, string formula, int mode, double ox, double oy, double oz, double cx, double cy) {
			string cmd = "GisCreateScatterGrid";
			object[] par = new object[8];
			par[0] = list;
			par[1] = formula;
			par[2] = mode;
			par[3] = ox;
			par[4] = oy;
			par[5] = oz;
			par[6] = cx;
			par[7] = cy;
			DoExecute(cmd, par);
		}
		public void CreateSlopeGrid(string list, double resolution) {
			string cmd = "GisCreateSlopeGrid";
			object[] par = new object[2];
			par[0] = list;
			par[1] = resolution;
			DoExecute(cmd, par);
		}
		public void CreateSurface() {
			string cmd = "GisCreateSurface";
			object[] par = new object[0];
			DoExecute(cmd, par);
		}
		/// <summary>
		/// bClipToCurItem is sent as a boxed int, so the receiver gets an int value, not a bool.
		/// </summary>
		public void CreateThiessen(string listOutput, string list, int bClipToCurItem) {
			string cmd = "GisCreateThiessen";
			object[] par = new object[3];
			par[0] = listOutput;
			par[1] = list;
			par[2] = bClipToCurItem;
			DoExecute(cmd, par);
		}
		public void CreateTin(string list) {
			string cmd = "GisCreateTin";
			object[] par = new object[1];
			par[0] = list;
			DoExecute(cmd, par);
		}
		public void CreateTinEx(string list, string formula, string aclass, int nFaces) {
			string cmd = "GisCreateTinEx";
			object[] par = new object[4];
			par[0] = list;
			par[1] = formula;
			par[2] = aclass;
			par[3] = nFaces;
			DoExecute(cmd, par);
		}
		public void CreateTinFromGrid(double tol) {
			string cmd = "GisCreateTinFromGrid";
			object[] par = new object[1];
			par[0] = tol;
			DoExecute(cmd, par);
		}
		public void CreateViewshed(string list, double x, double y, double z, double r, int bQZone) {
			string cmd = "GisCreateViewshed";
			object[] par = new object[6];
			par[0] = list;
			par[1] = x;
			par[2] = y;
			par[3] = z;
			par[4] = r;
			par[5] = bQZone;
			DoExecute(cmd, par);
		}
		public void DecomposeGrid(string list) {
			string cmd = "GisDecomposeGrid";
			object[] par = new object[1];
			par[0] = list;
			DoExecute(cmd, par);
		}
		public void Process(string cursor, string process) {
			string cmd = "GisProcess";
			object[] par = new object[2];
			par[0] = cursor;
			par[1] = process;
			DoExecute(cmd, par);
		}
		/// <summary>
		/// Sends the point and then the value v last. GetGridItemValue below uses the same x, y, z
		/// order without v.
		/// </summary>
		public void SetGridItemValue(double x, double y, double z, double v) {
			string cmd = "GisSetGridItemValue";
			object[] par = new object[4];
			par[0] = x;
			par[1] = y;
			par[2] = z;
			par[3] = v;
			DoExecute(cmd, par);
		}
		public void SnipTin(string list) {
			string cmd = "GisSnipTin";
			object[] par = new object[1];
			par[0] = list;
			DoExecute(cmd, par);
		}
		public void SubdivideTin(int nIterations) {
			string cmd = "GisSubdivideTin";
			object[] par = new object[1];
			par[0] = nIterations;
			DoExecute(cmd, par);
		}
		/// <summary>
		/// The eye position takes slots 0 to 2 and the look-at point takes slots 3 to 5.
		/// </summary>
		public void SwdNewWindow3D(double xEye, double yEye, double zEye, double xLook, double yLook, double zLook) {
			string cmd = "GisSwdNewWindow3D";
			object[] par = new object[6];
			par[0] = xEye;
			par[1] = yEye;
			par[2] = zEye;
			par[3] = xLook;
			par[4] = yLook;
			par[5] = zLook;
			DoExecute(cmd, par);
		}
		public void DrapeBitmap(string name) {
			string cmd = "GisDrapeBitmap";
			object[] par = new object[1];
			par[0] = name;
			DoExecute(cmd, par);
		}
		public void ExportEcw(string filename, int w, int h, int compression) {
			string cmd = "GisExportEcw";
			object[] par = new object[4];
			par[0] = filename;
			par[1] = w;
			par[2] = h;
			par[3] = compression;
			DoExecute(cmd, par);
		}
		public void ExportVrml(string filename) {
			string cmd = "GisExportVrml";
			object[] par = new object[1];
			par[0] = filename;
			DoExecute(cmd, par);
		}
		/// <summary>
		/// Same eye and look layout as SwdNewWindow3D, shifted up one slot by the int bSetView0 at
		/// index 0.
		/// </summary>
		public void Set3DView(int bSetView0, double xEye, double yEye, double zEye, double xLook, double yLook, double zLook) {
			string cmd = "GisSet3DView";
			object[] par = new object[7];
			par[0] = bSetView0;
			par[1] = xEye;
			par[2] = yEye;
			par[3] = zEye;
			par[4] = xLook;
			par[5] = yLook;
			par[6] = zLook;
			DoExecute(cmd, par);
		}
		/// <summary>
		/// The "#" suffix requests a numeric result, and the cast unboxes it. A null reply throws
		/// NullReferenceException, and a boxed value of any type other than double throws
		/// InvalidCastException.
		/// </summary>
		public double GetGridItemValue(double x, double y, double z) {
			string cmd = "GisGetGridItemValue";
			object[] par = new object[3];
			par[0] = x;
			par[1] = y;
			par[2] = z;
			return (double)DoRequest(cmd+"#", par);
		}
		/// <summary>
		/// The "$" suffix requests a string. A null reply passes through as null, while any
		/// non-string reply throws InvalidCastException.
		/// </summary>
		public string Get3DEye() {
			string cmd = "GisGet3DEye";
			object[] par = new object[0];
			return (string)DoRequest(cmd+"$", par);
		}
		public string Get3DLook() {
			string cmd = "GisGet3DLook";
			object[] par = new object[0];
			return (string)DoRequest(cmd+"$", par);
		}
		#endregion

		#region IModeller
		/// <summary>
		/// The IModeller members MapEditor does not already provide, forwarded by name like Desktop's.
		/// </summary>
		public string CompileExpression(string expression, string options) { return (string)DoRequest("GisCompileExpression$", expression, options); }
		/// <summary>
		/// The members from here on pass arguments directly instead of building par by hand.
		/// Argument order in each call still defines the positional layout the receiver sees.
		/// </summary>
		public void CreateDbTableOverlay(int pos, string rs, int nfId) { DoExecute("GisCreateDbTableOverlay", pos, rs, nfId); }
		public void CreateMarkdown(double x1, double y1, double x2, double y2, string markdown) { DoExecute("GisCreateMarkdown", x1, y1, x2, y2, markdown); }
		public void CreateProcessOverlay(int oldPos, int newPos, string process) { DoExecute("GisCreateProcessOverlay", oldPos, newPos, process); }
		public void CreateQueryOverlay(string sql, int pos) { DoExecute("GisCreateQueryOverlay", sql, pos); }
		public void CreateTable(double x1, double y1, double x2, double y2, int pos, int nRows) { DoExecute("GisCreateTable", x1, y1, x2, y2, pos, nRows); }
		/// <summary>
		/// With "@" the reply is returned without a cast, so any type, including null, reaches the
		/// caller unchanged.
		/// </summary>
		public object DescribeObject(string url) { return DoRequest("GisDescribeObject@", url); }
		/// <summary>
		/// Sends the SQL text as the single argument and casts the "$" reply to string.
		/// </summary>
		public string Execute(string sql) { return (string)DoRequest("GisExecute$", sql); }
		public void ExplodeGroup(string list) { DoExecute("GisExplodeGroup", list); }
		public void ExportOverlayPdf(string filename, int pos, string paperFormat, string parameters) { DoExecute("GisExportOverlayPdf", filename, pos, paperFormat, parameters); }
		/// <summary>
		/// Both endpoints go first as x, y, z triples, followed by the cost and options strings.
		/// The string reply is cast as for every "$" request.
		/// </summary>
		public string FindRoute(double x1, double y1, double z1, double x2, double y2, double z2, string cost, string options) { return (string)DoRequest("GisFindRoute$", x1, y1, z1, x2, y2, z2, cost, options); }
		/// <summary>
		/// Each property getter from here sends its addressing arguments and then the property or
		/// option name. Each returns the "@" reply as object.
		/// </summary>
		public object GetCommandProperty(string propertyName) { return DoRequest("GisGetCommandProperty@", propertyName); }
		public object GetDatasetProperty(int nDataset, string propertyName) { return DoRequest("GisGetDatasetProperty@", nDataset, propertyName); }
		public object GetItemProperty(string propertyName) { return DoRequest("GisGetItemProperty@", propertyName); }
		public object GetListItemProperty(string list, int n, string propertyName) { return DoRequest("GisGetListItemProperty@", list, n, propertyName); }
		public object GetNolProperty(int nPos, string propertyName) { return DoRequest("GisGetNolProperty@", nPos, propertyName); }
		public object GetOverlayProperty(int pos, string propertyName) { return DoRequest("GisGetOverlayProperty@", pos, propertyName); }
		public object GetSchemaColumnProperty(int nColumn, string propertyName) { return DoRequest("GisGetSchemaColumnProperty@", nColumn, propertyName); }
		public object GetSchemaProperty(string propertyName) { return DoRequest("GisGetSchemaProperty@", propertyName); }
		public object GetSwdProperty(string propertyName) { return DoRequest("GisGetSwdProperty@", propertyName); }
		public object GetSystemOption(string optionName) { return DoRequest("GisGetSystemOption@", optionName); }
		public object GetSystemVariable(string variableName) { return DoRequest("GisGetSystemVariable@", variableName); }
		public object GetThemeComponentProperty(int nComponent, string propertyName) { return DoRequest("GisGetThemeComponentProperty@", nComponent, propertyName); }
		public object GetThemeProperty(string propertyName) { return DoRequest("GisGetThemeProperty@", propertyName); }
		public void ProcessItem(string process) { DoExecute("GisProcessItem", process); }
		/// <summary>
		/// Sends url, contenttype and content in that order and returns the raw reply. WriteObject
		/// below sends the same three through DoExecute and returns nothing.
		/// </summary>
		public object QueryObject(string url, string contenttype, object content) { return DoRequest("GisQueryObject@", url, contenttype, content); }
		public string RouteMatrix(string sources, string destinations, string cost, string options) { return (string)DoRequest("GisRouteMatrix$", sources, destinations, cost, options); }
		/// <summary>
		/// Each property setter from here passes the value as object after its addressing
		/// arguments, which mirrors the matching getter. A value-type value is boxed.
		/// </summary>
		public void SetCommandProperty(string propertyName, object value) { DoExecute("GisSetCommandProperty", propertyName, value); }
		public void SetDatasetProperty(int nDataset, string propertyName, object value) { DoExecute("GisSetDatasetProperty", nDataset, propertyName, value); }
		public void SetItemProperty(string propertyName, object value) { DoExecute("GisSetItemProperty", propertyName, value); }
		public void SetNolProperty(int nPos, string propertyName, object value) { DoExecute("GisSetNolProperty", nPos, propertyName, value); }
		public void SetOverlayProperty(int pos, string propertyName, object value) { DoExecute("GisSetOverlayProperty", pos, propertyName, value); }
		public void SetSchemaColumnProperty(int nColumn, string propertyName, object value) { DoExecute("GisSetSchemaColumnProperty", nColumn, propertyName, value); }
		public void SetSchemaProperty(string propertyName, object value) { DoExecute("GisSetSchemaProperty", propertyName, value); }
		public void SetSwdProperty(string propertyName, object value) { DoExecute("GisSetSwdProperty", propertyName, value); }
		public void SetSystemOption(string optionName, object value) { DoExecute("GisSetSystemOption", optionName, value); }
		public void SetSystemVariable(string variableName, object value) { DoExecute("GisSetSystemVariable", variableName, value); }
		public void SetThemeComponentProperty(int nComponent, string propertyName, object value) { DoExecute("GisSetThemeComponentProperty", nComponent, propertyName, value); }
		public void SetThemeProperty(string propertyName, object value) { DoExecute("GisSetThemeProperty", propertyName, value); }
		/// <summary>
		/// The ui name and parameters go as two strings, and the "$" reply is cast to string.
		/// </summary>
		public string ShowUI(string ui, string parameters) { return (string)DoRequest("GisShowUI$", ui, parameters); }
		public void TopoMergeNode(string list) { DoExecute("GisTopoMergeNode", list); }
		/// <summary>
		/// Uses the same argument triple as QueryObject but goes through DoExecute, so no reply
		/// reaches the caller.
		/// </summary>
		public void WriteObject(string url, string contenttype, object content) { DoExecute("GisWriteObject", url, contenttype, content); }
		#endregion
	}
}
