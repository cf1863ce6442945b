/*
 * Exposes a set of GIS commands as typed .NET methods by turning each call into a command name
 * plus its arguments and handing both to inherited dispatch methods. Methods with no result pass a
 * plain name such as "GisCreateTin" to DoExecute. Methods with a result pass a name ending in a
 * suffix character to DoRequest and cast the returned object. In this code "$" always pairs with
 * string, "#" with double, "&" and "%" with int, and "@" with an uncast object. Neither class
 * holds fields, so calls share no state on this side and no call order is checked here.
 */
using System;
namespace Talbenor.SIS.GisLink.Library
{
/// <summary>
/// Adds modelling, topology, routing and measurement calls on top of ControlManager. Every member
/// is a one-line forward, so the exact command string and the argument order are the whole of each
/// method's contract on this side.
/// </summary>
public class ControlModeller: ControlManager, IModeller
{
    /// <summary>
    /// Internal, so only code in this assembly can construct it. The callback and release mode go
    /// to the base constructor unchanged, and nothing else is initialised here.
    /// </summary>
    internal ControlModeller(Delegate inCallback, EReleaseMode inMode): base(inCallback, inMode)
    {
    }
    /// <summary>
    /// Begin, Commit and Rollback each forward only the dataset number. This class does not record
    /// whether a transaction is open, so matching a begin with one commit or rollback is left to
    /// the caller and the callee.
    /// </summary>
    public void BeginDatasetTransaction(int nDataset)
    {
        DoExecute("GisBeginDatasetTransaction", nDataset);
    }
    /// <summary>
    /// Sends three x, y, z triples as nine separate values in the order x1 through z3. The callee
    /// sees them only by position, so swapping two parameters here would send coordinates into the
    /// wrong slots with no error on this side.
    /// </summary>
    public void BezierTo(double x1, double y1, double z1, double x2, double y2, 
        double z2, double x3, double y3, double z3)
    {
        DoExecute("GisBezierTo", x1, y1, z1, x2, y2, z2, x3, y3, z3);
    }
    public void CleanLines(string list, double tolerance, int options)
    {
        DoExecute("GisCleanLines", list, tolerance, options);
    }
    /// <summary>
    /// The output name comes first, before the two inputs. LocusIntersect, TopoCombineNamedSeeds
    /// and CreateThiessen also put their output name in front.
    /// </summary>
    public void CombineLocus(string locusOutput, string locus1, string locus2, int mode)
    {
        DoExecute("GisCombineLocus", locusOutput, locus1, locus2, mode);
    }
    public void CommitDatasetTransaction(int nDataset)
    {
        DoExecute("GisCommitDatasetTransaction", nDataset);
    }
    /// <summary>
    /// fcodeTo precedes fcodeFrom here. CopyNolObject below uses the opposite order, with fromPos
    /// before toPos, so the two copy calls differ in argument order.
    /// </summary>
    public void CopyFeatureCode(int fcodeTo, int fcodeFrom, string ftable)
    {
        DoExecute("GisCopyFeatureCode", fcodeTo, fcodeFrom, ftable);
    }
    public void CopyNolObject(int fromPos, int toPos, string aclass, string name)
    {
        DoExecute("GisCopyNolObject", fromPos, toPos, aclass, name);
    }
    public void CreateAspectGrid(string list, double resolution)
    {
        DoExecute("GisCreateAspectGrid", list, resolution);
    }
    public void CreateAssembly(string list, double x, double y, double z, string shape, 
        double a, double s)
    {
        DoExecute("GisCreateAssembly", list, x, y, z, shape, a, s);
    }
    public void CreateBlock(string list, string blk, double x, double y, double z)
    {
        DoExecute("GisCreateBlock", list, blk, x, y, z);
    }
    public void CreateBoolean(string list, int boolop)
    {
        DoExecute("GisCreateBoolean", list, boolop);
    }
    /// <summary>
    /// Takes no arguments, so only the command name is sent. Nothing in this call says what the
    /// command operates on; that is left to the callee.
    /// </summary>
    public void CreateBoundary()
    {
        DoExecute("GisCreateBoundary");
    }
    public void CreateBufferFromItems(string list, double radius, double resolution)
    {
        DoExecute("GisCreateBufferFromItems", list, radius, resolution);
    }
    /// <summary>
    /// bDelete is an int, not a bool, and is forwarded unchanged. The same holds for every
    /// b-prefixed parameter in this class: callers pass an int, and no bool-to-int conversion
    /// happens here.
    /// </summary>
    public void CreateBufferLocusFromItems(string list, int bDelete, string locus, 
        double radius, double resolution)
    {
        DoExecute("GisCreateBufferLocusFromItems", list, bDelete, locus, radius, resolution);
    }
    public void CreateCircleLocus(string locus, double x, double y, double radius)
    {
        DoExecute("GisCreateCircleLocus", locus, x, y, radius);
    }
    public void CreateContourTheme(double hMajor, double hMinor)
    {
        DoExecute("GisCreateContourTheme", hMajor, hMinor);
    }
    public void CreateConvexHull()
    {
        DoExecute("GisCreateConvexHull");
    }
    public void CreateDisplacement(double x1, double y1, double z1, double x2, double y2, 
        double z2)
    {
        DoExecute("GisCreateDisplacement", x1, y1, z1, x2, y2, z2);
    }
    public void CreateDoubleBoolean(string list1, int boolop1, string list2, int boolop2, 
        int boolop3)
    {
        DoExecute("GisCreateDoubleBoolean", list1, boolop1, list2, boolop2, boolop3);
    }
    public void CreateDrapeBitmap(string name)
    {
        DoExecute("GisCreateDrapeBitmap", name);
    }
    public void CreateExtrudeTheme(string formula)
    {
        DoExecute("GisCreateExtrudeTheme", formula);
    }
    public void CreateExtrusion(double height)
    {
        DoExecute("GisCreateExtrusion", height);
    }
    public void CreateFlowTheme()
    {
        DoExecute("GisCreateFlowTheme");
    }
    public void CreateFormulaGrid(string formula)
    {
        DoExecute("GisCreateFormulaGrid", formula);
    }
    public void CreateGeodeticBuffer(string list, string datum, double distance, int nPoints)
    {
        DoExecute("GisCreateGeodeticBuffer", list, datum, distance, nPoints);
    }
    public void CreateGradientGrid(string list, double resolution)
    {
        DoExecute("GisCreateGradientGrid", list, resolution);
    }
    public void CreateGreatCircleLine(double x1, double y1, double z1, double x2, double y2,
        double z2, double distance, string datum)
    {
        DoExecute("GisCreateGreatCircleLine", x1, y1, z1, x2, y2, z2, distance, datum);
    }
    public void CreateGridFromQZone()
    {
        DoExecute("GisCreateGridFromQZone");
    }
    /// <summary>
    /// Thirteen values go across in this exact order. The ox, oy, oz group and the cx, cy pair
    /// travel as plain doubles with no grouping, so this parameter list is the only record of the
    /// positions the callee receives.
    /// </summary>
    public void CreateHotSpotGrid(string list, string formula, int kernel, int type, 
        int unit2, int coincident, double bandwidth, double ox, double oy, double oz, 
        double cx, double cy, int flags)
    {
        DoExecute("GisCreateHotSpotGrid", list, formula, kernel, type, unit2, coincident, 
            bandwidth, ox, oy, oz, cx, cy, flags);
    }
    /// <summary>
    /// IsoRoute below sends the same eight values in the same order, with a list argument added in
    /// front.
    /// </summary>
    public void CreateIsoRoute(double x, double y, double z, double r, double isoVal, 
        string formula, string filter, string locusNoGo)
    {
        DoExecute("GisCreateIsoRoute", x, y, z, r, isoVal, formula, filter, locusNoGo);
    }
    public void CreateItemFromLocus(string locus)
    {
        DoExecute("GisCreateItemFromLocus", locus);
    }
    public void CreateProcessOverlay(int oldPos, int newPos, string process)
    {
        DoExecute("GisCreateProcessOverlay", oldPos, newPos, process);
    }
    public void CreateQZoneFromGrid(double v1, double v2)
    {
        DoExecute("GisCreateQZoneFromGrid", v1, v2);
    }
    public void CreateRectLocus(string locus, double x1, double y1, double x2, double y2)
    {
        DoExecute("GisCreateRectLocus", locus, x1, y1, x2, y2);
    }
    public void CreateRubberSheet(string list)
    {
        DoExecute("GisCreateRubberSheet", list);
    }
    public void CreateScatterGrid(string list, string formula, int mode, double ox, 
        double oy, double oz, double cx, double cy)
    {
        DoExecute("GisCreateScatterGrid", list, formula, mode, ox, oy, oz, cx, cy);
    }
    public void CreateSlopeGrid(string list, double resolution)
    {
        DoExecute("GisCreateSlopeGrid", list, resolution);
    }
    public void CreateSurface()
    {
        DoExecute("GisCreateSurface");
    }
    public void CreateThiessen(string listOutput, string list, int bClipToCurItem)
    {
        DoExecute("GisCreateThiessen", listOutput, list, bClipToCurItem);
    }
    public void CreateTin(string list)
    {
        DoExecute("GisCreateTin", list);
    }
    public void CreateTinEx(string list, string formula, string aclass, int nFaces)
    {
        DoExecute("GisCreateTinEx", list, formula, aclass, nFaces);
    }
    public void CreateTinFromGrid(double tol)
    {
        DoExecute("GisCreateTinFromGrid", tol);
    }
    public void CreateTopoTheme()
    {
        DoExecute("GisCreateTopoTheme");
    }
    public void CreateViewshed(string list, double x, double y, double z, double r, 
        int bQZone)
    {
        DoExecute("GisCreateViewshed", list, x, y, z, r, bQZone);
    }
    public void DecomposeGrid(string list)
    {
        DoExecute("GisDecomposeGrid", list);
    }
    public void DefineNolItem(string item)
    {
        DoExecute("GisDefineNolItem", item);
    }
    public void DefineNolItemFromLocus(string item, string locus)
    {
        DoExecute("GisDefineNolItemFromLocus", item, locus);
    }
    public void DefineNolShape(string shape, string list, double x, double y, double z, 
        double s)
    {
        DoExecute("GisDefineNolShape", shape, list, x, y, z, s);
    }
    public void DissolveItems(string list, string formula)
    {
        DoExecute("GisDissolveItems", list, formula);
    }
    /// <summary>
    /// ExportFeatureTable and ImportFeatureTable share the same (ftable, filename) argument order.
    /// </summary>
    public void ExportFeatureTable(string ftable, string filename)
    {
        DoExecute("GisExportFeatureTable", ftable, filename);
    }
    public void FacetGeometry(string list, double tolerance)
    {
        DoExecute("GisFacetGeometry", list, tolerance);
    }
    public void FillGeometry()
    {
        DoExecute("GisFillGeometry");
    }
    public void GeneraliseDP(string list, double tolerance)
    {
        DoExecute("GisGeneraliseDP", list, tolerance);
    }
    /// <summary>
    /// Despite its name, this method goes through DoExecute and returns void, so the caller gets
    /// nothing back from it. The locus argument is only a name passed in.
    /// </summary>
    public void GetOverlayLocus(int pos, string locus)
    {
        DoExecute("GisGetOverlayLocus", pos, locus);
    }
    public void ImportFeatureTable(string ftable, string filename)
    {
        DoExecute("GisImportFeatureTable", ftable, filename);
    }
    public void InsertFeatureCode(int fcode)
    {
        DoExecute("GisInsertFeatureCode", fcode);
    }
    public void InsertGeomPt(int nGeom, double arclen, double x, double y, double z)
    {
        DoExecute("GisInsertGeomPt", nGeom, arclen, x, y, z);
    }
    public void IsoRoute(string list, double x, double y, double z, double r, double isoVal,
        string formula, string filter, string locusNoGo)
    {
        DoExecute("GisIsoRoute", list, x, y, z, r, isoVal, formula, filter, locusNoGo);
    }
    public void JoinLines(string list, double tolerance)
    {
        DoExecute("GisJoinLines", list, tolerance);
    }
    public void LocusIntersect(string locusOut, string locus1, string locus2)
    {
        DoExecute("GisLocusIntersect", locusOut, locus1, locus2);
    }
    public void MoveAxes(double x, double y, double z)
    {
        DoExecute("GisMoveAxes", x, y, z);
    }
    public void Process(string cursor, string process)
    {
        DoExecute("GisProcess", cursor, process);
    }
    public void ProcessItem(string process)
    {
        DoExecute("GisProcessItem", process);
    }
    public void RecallNolItem(string item)
    {
        DoExecute("GisRecallNolItem", item);
    }
    public void RemoveFeatureCode(int fcode)
    {
        DoExecute("GisRemoveFeatureCode", fcode);
    }
    public void RemoveProperty(int objectType, int nObject, string propertyName)
    {
        DoExecute("GisRemoveProperty", objectType, nObject, propertyName);
    }
    public void RollbackDatasetTransaction(int nDataset)
    {
        DoExecute("GisRollbackDatasetTransaction", nDataset);
    }
    public void RubberSheetRaster()
    {
        DoExecute("GisRubberSheetRaster");
    }
    public void RubberSheetVector(string list)
    {
        DoExecute("GisRubberSheetVector", list);
    }
    public void SetAxesAngle(double a)
    {
        DoExecute("GisSetAxesAngle", a);
    }
    public void SetAxesNormal()
    {
        DoExecute("GisSetAxesNormal");
    }
    /// <summary>
    /// GetGridItemValue further down sends the same x, y, z and reads its result through the "#"
    /// request as a double.
    /// </summary>
    public void SetGridItemValue(double x, double y, double z, double v)
    {
        DoExecute("GisSetGridItemValue", x, y, z, v);
    }
    public void SetRubberTransform(int method)
    {
        DoExecute("GisSetRubberTransform", method);
    }
    public void SimplifyGeom()
    {
        DoExecute("GisSimplifyGeom");
    }
    public void SliceGeometry(string list)
    {
        DoExecute("GisSliceGeometry", list);
    }
    public void SnipGeometry(string list, int bInside)
    {
        DoExecute("GisSnipGeometry", list, bInside);
    }
    public void SnipTin(string list)
    {
        DoExecute("GisSnipTin", list);
    }
    public void StoreFeatureTable(string ftable)
    {
        DoExecute("GisStoreFeatureTable", ftable);
    }
    public void SubdivideTin(int nIterations)
    {
        DoExecute("GisSubdivideTin", nIterations);
    }
    public void TopoClean(string list, double tolerance, int options)
    {
        DoExecute("GisTopoClean", list, tolerance, options);
    }
    public void TopoCombineNamedSeeds(string seedOutput, string seed1, string seed2, 
        int boolop)
    {
        DoExecute("GisTopoCombineNamedSeeds", seedOutput, seed1, seed2, boolop);
    }
    /// <summary>
    /// TopoConvertToArea and TopoConvertToLine take an int flag, while TopoConvertToChain and
    /// TopoConvertToPolygon take a category string. Otherwise all four are the same single-argument
    /// forward.
    /// </summary>
    public void TopoConvertToArea(int bDeleteUnusedLinks)
    {
        DoExecute("GisTopoConvertToArea", bDeleteUnusedLinks);
    }
    public void TopoConvertToChain(string category)
    {
        DoExecute("GisTopoConvertToChain", category);
    }
    public void TopoConvertToLine(int bDeleteUnusedLinks)
    {
        DoExecute("GisTopoConvertToLine", bDeleteUnusedLinks);
    }
    public void TopoConvertToPolygon(string category)
    {
        DoExecute("GisTopoConvertToPolygon", category);
    }
    public void TopoCreateArea()
    {
        DoExecute("GisTopoCreateArea");
    }
    public void TopoCreateBoolean(string seed, string list, int boolop)
    {
        DoExecute("GisTopoCreateBoolean", seed, list, boolop);
    }
    public void TopoCreateChain(string seed, string category)
    {
        DoExecute("GisTopoCreateChain", seed, category);
    }
    /// <summary>
    /// This is the only seed-naming create call here that also sends a dataset number.
    /// TopoCreateNamedSeed sends just the name, and TopoCreateChain and TopoCreatePolygon send the
    /// seed and a category.
    /// </summary>
    public void TopoCreateEmptyNamedSeed(string seed, int nDataset)
    {
        DoExecute("GisTopoCreateEmptyNamedSeed", seed, nDataset);
    }
    public void TopoCreateLine()
    {
        DoExecute("GisTopoCreateLine");
    }
    public void TopoCreateLink()
    {
        DoExecute("GisTopoCreateLink");
    }
    public void TopoCreateNamedSeed(string seed)
    {
        DoExecute("GisTopoCreateNamedSeed", seed);
    }
    public void TopoCreateNode(double x, double y, double z)
    {
        DoExecute("GisTopoCreateNode", x, y, z);
    }
    public void TopoCreatePoint(int idNode, int nDataset)
    {
        DoExecute("GisTopoCreatePoint", idNode, nDataset);
    }
    public void TopoCreatePolygon(string seed, string category)
    {
        DoExecute("GisTopoCreatePolygon", seed, category);
    }
    public void TopoDeleteLink()
    {
        DoExecute("GisTopoDeleteLink");
    }
    public void TopoDeleteNamedSeed(string seed)
    {
        DoExecute("GisTopoDeleteNamedSeed", seed);
    }
    public void TopoDeleteNode()
    {
        DoExecute("GisTopoDeleteNode");
    }
    public void TopoDeletePoint(int bSimplifyNode)
    {
        DoExecute("GisTopoDeletePoint", bSimplifyNode);
    }
    public void TopoDeleteSeed(int bDeleteUnusedLinks)
    {
        DoExecute("GisTopoDeleteSeed", bDeleteUnusedLinks);
    }
    public void TopoGrowNamedSeed(string seed, int bStart, int idLink)
    {
        DoExecute("GisTopoGrowNamedSeed", seed, bStart, idLink);
    }
    public void TopoMergeNode(string list)
    {
        DoExecute("GisTopoMergeNode", list);
    }
    public void TopoMoveNode(double x, double y, double z)
    {
        DoExecute("GisTopoMoveNode", x, y, z);
    }
    public void TopoPolygonsFromLinks(string list)
    {
        DoExecute("GisTopoPolygonsFromLinks", list);
    }
    public void TopoReverseSeed()
    {
        DoExecute("GisTopoReverseSeed");
    }
    public void TopoSetChainSeedPt(double x, double y, double z)
    {
        DoExecute("GisTopoSetChainSeedPt", x, y, z);
    }
    /// <summary>
    /// nPt is forwarded with no range check. The index base it uses and the effect of an
    /// out-of-range value are decided by the callee.
    /// </summary>
    public void TopoSetLinkPt(int nPt, double x, double y, double z)
    {
        DoExecute("GisTopoSetLinkPt", nPt, x, y, z);
    }
    public void TopoSetPolygonSeedPt(double x, double y, double z)
    {
        DoExecute("GisTopoSetPolygonSeedPt", x, y, z);
    }
    /// <summary>
    /// Sends the geometry number, the start and end arc lengths, the offset and then the flag.
    /// InsertGeomPt likewise targets a geometry by nGeom plus an arc length.
    /// </summary>
    public void TraceGeom(int nGeom, double arclenStart, double arclenEnd, double offset,
        int bAllowSelfIntersections)
    {
        DoExecute("GisTraceGeom", nGeom, arclenStart, arclenEnd, offset, 
            bAllowSelfIntersections);
    }
    public void DigitiserSnap(double x, double y, double z, int nButton)
    {
        DoExecute("GisDigitiserSnap", x, y, z, nButton);
    }
    public void DrapeBitmap(string name)
    {
        DoExecute("GisDrapeBitmap", name);
    }
    public void ExplodeShape(string list)
    {
        DoExecute("GisExplodeShape", list);
    }
    public void ExportEcw(string filename, int w, int h, int compression)
    {
        DoExecute("GisExportEcw", filename, w, h, compression);
    }
    public void ExportVrml(string filename)
    {
        DoExecute("GisExportVrml", filename);
    }
    /// <summary>
    /// bSetView0 comes first, ahead of the eye and look points. Get3DEye and Get3DLook near the end
    /// of the class return string results rather than separate doubles.
    /// </summary>
    public void Set3DView(int bSetView0, double xEye, double yEye, double zEye, double xLook,
        double yLook, double zLook)
    {
        DoExecute("GisSet3DView", bSetView0, xEye, yEye, zEye, xLook, yLook, zLook);
    }
    public void SetAxesGrid(double x, double y, int bShowGrid, int bShowPoints, 
        int bAllowSnaps)
    {
        DoExecute("GisSetAxesGrid", x, y, bShowGrid, bShowPoints, bAllowSnaps);
    }
    /// <summary>
    /// From here on, each method returns a value: the command name carries a suffix and the object
    /// from DoRequest is cast. A cast to string passes null through as null, but a result of
    /// another runtime type throws InvalidCastException.
    /// </summary>
    public string FindRoute(double x1, double y1, double z1, double x2, double y2, 
        double z2, string cost, string options)
    {
        return (string)DoRequest("GisFindRoute$", x1, y1, z1, x2, y2, z2, cost, 
            options);
    }
    public string GetBlob(string crs, int fmt, int precision)
    {
        return (string)DoRequest("GisGetBlob$", crs, fmt, precision);
    }
    public string GetFeatureTableBranches(int fcode, int bCascade)
    {
        return (string)DoRequest("GisGetFeatureTableBranches$", fcode, bCascade);
    }
    public string GetFilterClass(string filter)
    {
        return (string)DoRequest("GisGetFilterClass$", filter);
    }
    /// <summary>
    /// The "#" result is unboxed with (double). This succeeds only if DoRequest returns a boxed
    /// double; a boxed int or float, or null, throws instead of converting.
    /// </summary>
    public double GetGridItemValue(double x, double y, double z)
    {
        return (double)DoRequest("GisGetGridItemValue#", x, y, z);
    }
    public string GetSpatialReference(string crs, double span)
    {
        return (string)DoRequest("GisGetSpatialReference$", crs, span);
    }
    public string GetSpatialReferenceFromExtent(double x1, double y1, double z1, 
        double x2, double y2, double z2, string crs, double span)
    {
        return (string)DoRequest("GisGetSpatialReferenceFromExtent$", x1, y1, z1, x2, y2, 
            z2, crs, span);
    }
    public double MeasureAzimuth(double x1, double y1, double z1, double x2, double y2, 
        double z2, string datum)
    {
        return (double)DoRequest("GisMeasureAzimuth#", x1, y1, z1, x2, y2, z2, datum);
    }
    public double MeasureGreatCircle(double x1, double y1, double z1, double x2, 
        double y2, double z2, string datum)
    {
        return (double)DoRequest("GisMeasureGreatCircle#", x1, y1, z1, x2, y2, z2, 
            datum);
    }
    /// <summary>
    /// bCreateLine goes last. Whatever the callee does with it, this method hands back only the
    /// double from the "#" request.
    /// </summary>
    public double MeasureRoute(double x1, double y1, double z1, double x2, double y2, 
        double z2, string formula, string filter, string locusNoGo, int bCreateLine)
    {
        return (double)DoRequest("GisMeasureRoute#", x1, y1, z1, x2, y2, z2, formula, 
            filter, locusNoGo, bCreateLine);
    }
    public string MultiRoute(string list, int nStart, int maxNum, double maxVal, 
        double rSnap, string formula, string filter, string locusNoGo)
    {
        return (string)DoRequest("GisMultiRoute$", list, nStart, maxNum, maxVal, rSnap, 
            formula, filter, locusNoGo);
    }
    /// <summary>
    /// String is System.String, the same type as string elsewhere. The using directive covers this
    /// parameter and the Delegate parameters of the constructors.
    /// </summary>
    public string RouteMatrix(string sources, string destinations, string cost, String options)
    {
        return (string)DoRequest("GisRouteMatrix$", sources, destinations, cost, options);
    }
    /// <summary>
    /// Names ending in "&amp;" and in "%" are both unboxed with (int) in this class, so each needs
    /// a boxed int from DoRequest. A null or a boxed long would throw at the cast.
    /// </summary>
    public int ScanPointContainers(string list, double x, double y, double z, 
        string filter, string locus)
    {
        return (int)DoRequest("GisScanPointContainers&", list, x, y, z, filter, locus);
    }
    /// <summary>
    /// TopoEdgeFill, TopoFindRoute and TopoFloodFill all send the seed name first and return an
    /// int. That int is passed straight back without any check here.
    /// </summary>
    public int TopoEdgeFill(string seed, int bForwards, string filter)
    {
        return (int)DoRequest("GisTopoEdgeFill%", seed, bForwards, filter);
    }
    public int TopoFindRoute(string seed, int idNode1, int idNode2, int nDataset, 
        string formula, string filter, string locusNoGo)
    {
        return (int)DoRequest("GisTopoFindRoute%", seed, idNode1, idNode2, nDataset, 
            formula, filter, locusNoGo);
    }
    public int TopoFloodFill(string seed, double x, double y, double z, int nDataset, 
        string filter)
    {
        return (int)DoRequest("GisTopoFloodFill%", seed, x, y, z, nDataset, filter);
    }
    public int TopoGetLinkNode(int bStart)
    {
        return (int)DoRequest("GisTopoGetLinkNode&", bStart);
    }
    public int TopoGetLinkNumSeed()
    {
        return (int)DoRequest("GisTopoGetLinkNumSeed%");
    }
    public int TopoGetLinkSeed(int n)
    {
        return (int)DoRequest("GisTopoGetLinkSeed&", n);
    }
    public int TopoGetNamedSeedDataset(string seed)
    {
        return (int)DoRequest("GisTopoGetNamedSeedDataset&", seed);
    }
    /// <summary>
    /// TopoGetNamedSeedLoopLink takes a seed, a loop index and a position. TopoGetNamedSeedLoopSize
    /// takes a seed and a loop index, and TopoGetNamedSeedNumLoop only the seed. None of these
    /// indices is range-checked on this side.
    /// </summary>
    public int TopoGetNamedSeedLoopLink(string seed, int nLoop, int n)
    {
        return (int)DoRequest("GisTopoGetNamedSeedLoopLink&", seed, nLoop, n);
    }
    public int TopoGetNamedSeedLoopSize(string seed, int nLoop)
    {
        return (int)DoRequest("GisTopoGetNamedSeedLoopSize%", seed, nLoop);
    }
    public int TopoGetNamedSeedNumLoop(string seed)
    {
        return (int)DoRequest("GisTopoGetNamedSeedNumLoop%", seed);
    }
    /// <summary>
    /// TopoGetNodeLink takes an index n and TopoGetNodeNumLink takes none; TopoGetLinkSeed and
    /// TopoGetLinkNumSeed follow the same pattern. The wrapper does not bound n or tie the paired
    /// calls together.
    /// </summary>
    public int TopoGetNodeLink(int n)
    {
        return (int)DoRequest("GisTopoGetNodeLink&", n);
    }
    public int TopoGetNodeNumLink()
    {
        return (int)DoRequest("GisTopoGetNodeNumLink%");
    }
    public int TopoIsChain(string seed)
    {
        return (int)DoRequest("GisTopoIsChain%", seed);
    }
    public int TopoIsPolygon(string seed)
    {
        return (int)DoRequest("GisTopoIsPolygon%", seed);
    }
    public int TopoShrinkNamedSeed(string seed, int bStart)
    {
        return (int)DoRequest("GisTopoShrinkNamedSeed&", seed, bStart);
    }
    /// <summary>
    /// No arguments are sent, and the string result is returned as is. The string cast passes a
    /// null result through unchanged.
    /// </summary>
    public string Get3DEye()
    {
        return (string)DoRequest("GisGet3DEye$");
    }
    public string Get3DLook()
    {
        return (string)DoRequest("GisGet3DLook$");
    }
}
/// <summary>
/// Derives from SisProduct rather than ControlManager. It carries generic property, option,
/// variable and command calls, addressed by object type, object number and property name.
/// </summary>
public class ControlUnlicensed: SisProduct
{
    /// <summary>
    /// Internal like ControlModeller's constructor: only this assembly can construct it, and the
    /// callback and mode are forwarded to the base unchanged.
    /// </summary>
    internal ControlUnlicensed(Delegate inCallback, EReleaseMode inMode): base(inCallback, 
        inMode)
    {
    }
    /// <summary>
    /// SetFlt, SetInt and SetStr fix the value type in the C# signature. SetProperty accepts any
    /// object and forwards it as is, so the callee receives whatever runtime type the caller
    /// passed.
    /// </summary>
    public void SetFlt(int objectType, int nObject, string propertyName, double value)
    {
        DoExecute("GisSetFlt", objectType, nObject, propertyName, value);
    }
    public void SetInt(int objectType, int nObject, string propertyName, int value)
    {
        DoExecute("GisSetInt", objectType, nObject, propertyName, value);
    }
    /// <summary>
    /// Unlike the other setters, this takes no object type or object number, only a property name
    /// and a value.
    /// </summary>
    public void SetProfileStr(string propertyName, string value)
    {
        DoExecute("GisSetProfileStr", propertyName, value);
    }
    public void SetProperty(int objectType, int nObject, string propertyName, 
        object value)
    {
        DoExecute("GisSetProperty", objectType, nObject, propertyName, value);
    }
    public void SetStr(int objectType, int nObject, string propertyName, string value)
    {
        DoExecute("GisSetStr", objectType, nObject, propertyName, value);
    }
    /// <summary>
    /// SetSystemOption and SetSystemVariable forward object values with no type check.
    /// GetSystemOption and GetSystemVariable below return their "@" results uncast, so callers must
    /// cast to the type they expect.
    /// </summary>
    public void SetSystemOption(string optionName, object value)
    {
        DoExecute("GisSetSystemOption", optionName, value);
    }
    public void SetSystemVariable(string variableName, object value)
    {
        DoExecute("GisSetSystemVariable", variableName, value);
    }
    /// <summary>
    /// Sends the command name with no check. CanDoCommand near the end returns an int for the same
    /// kind of name, but nothing here requires calling it first.
    /// </summary>
    public void DoCommand(string comname)
    {
        DoExecute("GisDoCommand", comname);
    }
    /// <summary>
    /// GetInt unboxes its result with (int), so a null result throws here. GetProperty returns the
    /// object from DoRequest without a cast, so the same null would reach its caller unchanged.
    /// </summary>
    public int GetInt(int objectType, int nObject, string propertyName)
    {
        return (int)DoRequest("GisGetInt&", objectType, nObject, propertyName);
    }
    public object GetProperty(int objectType, int nObject, string propertyName)
    {
        return DoRequest("GisGetProperty@", objectType, nObject, propertyName);
    }
    public object GetSystemOption(string optionName)
    {
        return DoRequest("GisGetSystemOption@", optionName);
    }
    public object GetSystemVariable(string variableName)
    {
        return DoRequest("GisGetSystemVariable@", variableName);
    }
    public int CanDoCommand(string comname)
    {
        return (int)DoRequest("GisCanDoCommand%", comname);
    }
}
}
