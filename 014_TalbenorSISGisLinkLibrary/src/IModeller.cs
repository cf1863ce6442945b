/*
 * Declares the COM-facing command set of the modeller as a single dual interface. Its members pass
 * only strings, numbers, plain objects and out doubles, so late-bound callers that resolve by name
 * and early-bound clients can both use it. Lists, loci, filters, cursors, themes and seeds are
 * named by strings. Datasets and overlays are mostly int positions, and coordinates are separate
 * x, y, z doubles. Void members return nothing to the caller, so their effect can only be read
 * back through the returning members further down or through out parameters. Implementers must
 * also supply Dispose through IDisposable.
 */
using System;
using System.Runtime.InteropServices;

namespace Talbenor.SIS.GisLink.Library
{
    /// <summary>
    /// ComVisible(true) exposes the interface to COM whatever the assembly default is.
    /// InterfaceIsDual gives clients both an IDispatch path, bound by name at run time, and a
    /// vtable path, bound at compile time. The fixed Guid is the interface ID that compiled clients
    /// bind to.
    /// </summary>
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [Guid("7F8FC458-D7E5-4E76-8301-073A3CE13E09")]
    public interface IModeller : IDisposable
    {
        /// <summary>
        /// Vtable-bound clients depend on declaration order. The generated dispatch IDs also follow
        /// it. Inserting, removing or reordering members, or changing a signature, shifts what
        /// compiled clients call; add new members at the end or give the interface a new Guid. The
        /// list this adds to is named by a string, and no item is passed here.
        /// </summary>
        void AddToList(string list);
        /// <summary>
        /// Begin, commit and roll back a dataset transaction all take the same single int nDataset,
        /// so the caller must keep hold of that number between the calls.
        /// </summary>
        void BeginDatasetTransaction(int nDataset);
        /// <summary>
        /// Takes three x, y, z points in a row, nine doubles in all. Swapping a group still
        /// compiles, so check the argument order against the parameter names.
        /// </summary>
        void BezierTo(double x1, double y1, double z1, double x2, double y2, double z2, double x3, double y3, double z3);
        /// <summary>
        /// Unlike LineTo and MoveTo, this takes only x and y with no z, after an angle.
        /// </summary>
        void BulgeTo(double angle, double x, double y);
        /// <summary>
        /// The three Change*Filter and Change*Locus members take the name of an existing filter or
        /// locus first. Their ints (fcode, flag, geomTest, geomMode) are unchecked at this
        /// boundary, so any int compiles.
        /// </summary>
        void ChangeFeatureFilter(string filter, int fcode, int flag);
        void ChangeLocusTestMode(string locus, int geomTest, int geomMode);
        void ChangePrjUnits(string crsOut, string crsIn, int mode, double dSize);
        void ChangeValueListFilter(string filter, int flag, string listval);
        void CleanLines(string list, double tolerance, int options);
        void CloseCursor(string cursor);
        void CloseDataset(string filename);
        void CloseIndexDatasetTile(int nDataset, string tilename);
        void CloseItem();
        /// <summary>
        /// CombineFilter, CombineLists and CombineLocus share the shape (output name, first input,
        /// second input, int mode). Mode is a plain int, so an enum value such as
        /// SetCombination.Add (2) needs an explicit cast, and out-of-range numbers are not stopped
        /// here.
        /// </summary>
        void CombineFilter(string filterOutput, string filter1, string filter2, int mode);
        void CombineLists(string listOutput, string list1, string list2, int mode);
        void CombineLocus(string locusOutput, string locus1, string locus2, int mode);
        void CommitDatasetTransaction(int nDataset);
        void CompactDataset(int nDataset);
        /// <summary>
        /// ComposeEx and Compose are separate names rather than overloads. COM has no overloading,
        /// and overloaded .NET methods would be exported under decorated names.
        /// </summary>
        void ComposeEx(string name);
        void Compose();
        void ConnectGps(string port, int baudrate, int databits, int parity, int stopbits, int flags);
        void CopyFeatureCode(int fcodeTo, int fcodeFrom, string ftable);
        void CopyListItems(string list);
        /// <summary>
        /// Objects here are addressed by an int position plus an aclass string and a name string.
        /// DeleteNolObject and ShowNolObjectDialog use the same addressing.
        /// </summary>
        void CopyNolObject(int fromPos, int toPos, string aclass, string name);
        void CopyThemeComponent(int componentTo, int componentFrom, string theme);
        void CreateAreaFromLines(string list, int bDelete, int createOption);
        void CreateAspectGrid(string list, double resolution);
        void CreateAssembly(string list, double x, double y, double z, string shape, double a, double s);
        void CreateBackdropOverlay(int pos, string backdrop);
        void CreateBarTheme(int nBlocks);
        void CreateBds(string filename);
        void CreateBitmap(string filename, double x1, double y1, double x2, double y2, int bLinked, int bStretch);
        void CreateBitmapFromImage(int w, int h);
        void CreateBlock(string list, string blk, double x, double y, double z);
        void CreateBoolean(string list, int boolop);
        void CreateBoundary();
        void CreateBoxLabel(double x1, double y1, double z1, double h, string text, double x2, double y2, double z2);
        void CreateBoxText(double x, double y, double z, double h, string text);
        void CreateBufferFromItems(string list, double radius, double resolution);
        void CreateBufferLocusFromItems(string list, int bDelete, string locus, double radius, double resolution);
        void CreateCircle(double x, double y, double z, double r);
        void CreateCircleLocus(string locus, double x, double y, double radius);
        void CreateClassTreeFilter(string filter, string formula);
        /// <summary>
        /// Asymmetric pair: CreateColumn takes the column as an int nColumn, while DropColumn,
        /// CreateColumnIndex and DropColumnIndex take it as a string name.
        /// </summary>
        void CreateColumn(int nDataset, int nColumn);
        void CreateColumnIndex(int nDataset, string column);
        void CreateCombinedFilter(string filter);
        void CreateComposition(string name);
        void CreateContourTheme(double hMajor, double hMinor);
        void CreateConvexHull();
        void CreateDataSourceOverlay(int pos, string clsDataSource, string parameters);
        /// <summary>
        /// Most of the arguments are ints in a row (fmt, then the nf* fields), so a misordered call
        /// compiles and is only caught at run time, if at all.
        /// </summary>
        void CreateDbBlobOverlay(int pos, string crs, string rs, int fmt, int nfBlob, int nfId, int nfVer, int nfSr, int nfSlMin, int nfSlMax, double span);
        void CreateDbOverlay(int pos, int unused, int bTransact, string connect, string tableItem, string crs, int fmt, double span);
        void CreateDbPointOverlay(int pos, string crs, string rs, string aclass, int nfX, int nfY, int nfId, int nfSr, int nfZ, int nfUnused, double span);
        void CreateDbTableOverlay(int pos, string rs, int nfId);
        void CreateDisplacement(double x1, double y1, double z1, double x2, double y2, double z2);
        void CreateDotTheme(string formula);
        void CreateDoubleBoolean(string list1, int boolop1, string list2, int boolop2, int boolop3);
        void CreateDrapeBitmap(string name);
        void CreateEllipse(double x1, double y1, double x2, double y2);
        void CreateExtrudeTheme(string formula);
        void CreateExtrusion(double height);
        void CreateFeatureFilter(string filter, string ftable);
        void CreateFilteredOverlay(int oldPos, int newPos, string filter, string locus);
        void CreateFlowTheme();
        void CreateFormulaGrid(string formula);
        void CreateGeodeticBuffer(string list, string datum, double distance, int nPoints);
        void CreateGradientGrid(string list, double resolution);
        void CreateGraduatedTheme(string formula);
        void CreateGraticule(double x1, double y1, double x2, double y2);
        void CreateGreatCircleLine(double x1, double y1, double z1, double x2, double y2, double z2, double distance, string datum);
        void CreateGridFromQZone();
        void CreateGroup(string groupType);
        void CreateGroupFromItems(string list, int bDelete, string groupType);
        void CreateHotSpotGrid(string list, string formula, int kernel, int type, int unit2, int coincident, double bandwidth, double ox, double oy, double oz, double cx, double cy, int flags);
        void CreateIdb(string filename, string schema);
        void CreateIndexCoverage(string list, string tilename, string namer, double x1, double y1, double x2, double y2);
        void CreateIndexOverlay(int pos, string tilename, string namer, int flags);
        void CreateIndividualTheme(string formula, int nValues);
        void CreateIndividualThemeFromFeatureTable(string ftable, string codes);
        void CreateInsert(double x, double y, double z, string blk, double a, double s);
        void CreateInternalOverlay(string overlay, int pos);
        void CreateIsoRoute(double x, double y, double z, double r, double isoVal, string formula, string filter, string locusNoGo);
        /// <summary>
        /// Takes a blob string with a crs string and an int fmt. GetBlob and GetBlobExtent use the
        /// same crs and fmt pair, so a caller can keep one crs and fmt for both directions.
        /// </summary>
        void CreateItem(string blob, string crs, int fmt);
        void CreateItemFromLocus(string locus);
        void CreateKeyMap(double x1, double y1, double x2, double y2, string list, string backdrop, string view);
        void CreateLabelTheme(string formula);
        void CreateLayerFilter(string filter, string layers);
        void CreateLineText(string text);
        void CreateLinkFilter(string filter, string idlist);
        void CreateListFromOverlay(int pos, string list);
        void CreateLocusFromItem(string locus, int geomTest, int geomMode);
        void CreateMarkdown(double x1, double y1, double x2, double y2, string markdown);
        void CreateNorthPoint(double x, double y, double z, string shape, double s);
        void CreateOpenGisSqlOverlay(int pos, string connect, string ftable, string gtable);
        void CreatePhaseOverlay(int oldPos, int newPos);
        void CreatePhoto(double x1, double y1, double x2, double y2);
        void CreatePieTheme(int nSlices);
        void CreatePoint(double x, double y, double z, string shape, double a, double s);
        void CreateProcessOverlay(int oldPos, int newPos, string process);
        void CreatePropertyFilter(string filter, string formula);
        void CreateQZoneFromGrid(double v1, double v2);
        void CreateQueryOverlay(string sql, int pos);
        void CreateRangeTheme(string formula, int nRanges);
        void CreateRectLocus(string locus, double x1, double y1, double x2, double y2);
        void CreateRectangle(double x1, double y1, double x2, double y2);
        void CreateReliefTheme(string colset);
        void CreateRubberSheet(string list);
        void CreateScaleBar(double x, double y, double z, string shape, double a);
        void CreateScatterGrid(string list, string formula, int mode, double ox, double oy, double oz, double cx, double cy);
        void CreateSlopeGrid(string list, double resolution);
        void CreateSurface();
        void CreateTable(double x1, double y1, double x2, double y2, int pos, int nRows);
        void CreateText(double x, double y, double z, string text);
        void CreateThiessen(string listOutput, string list, int bClipToCurItem);
        void CreateTin(string list);
        void CreateTinEx(string list, string formula, string aclass, int nFaces);
        void CreateTinFromGrid(double tol);
        void CreateTopoTheme();
        void CreateValueListFilter(string filter, string propertyName);
        void CreateViewshed(string list, double x, double y, double z, double r, int bQZone);
        void DecomposeGeometry(string list);
        void DecomposeGrid(string list);
        /// <summary>
        /// Ten doubles follow the datum name in a fixed order. Being all doubles, mistakes in
        /// position are not caught by the compiler.
        /// </summary>
        void DefineNolDatum(string datum, double re, double rp, double dx, double dy, double dz, double ex, double ey, double ez, double m, double pm);
        void DefineNolItem(string item);
        void DefineNolItemFromLocus(string item, string locus);
        /// <summary>
        /// The @ prefix lets the C# keyword implicit serve as a parameter name; the name seen by
        /// COM and by named arguments is implicit.
        /// </summary>
        void DefineNolObject(string aclass, string aname, string @implicit);
        void DefineNolPrintTemplate(string ptemplate);
        /// <summary>
        /// The projection here is given by an int epsg code, while DefineNolPrjLatLon and
        /// DefineNolPrjTm build it from explicit parameters.
        /// </summary>
        void DefineNolPrj(string crs, int epsg);
        /// <summary>
        /// bDeg is an int, not a bool, like every b-prefixed parameter in this interface; COM
        /// callers pass a number.
        /// </summary>
        void DefineNolPrjLatLon(string crs, double lat, double lon, string datum, int bDeg);
        void DefineNolPrjTm(string crs, double lat, double lon, string datum, double f0, double cx, double cy, double cz, double tometre);
        void DefineNolShape(string shape, string list, double x, double y, double z, double s);
        void DefineNolView(string view);
        void Delete(string list);
        void DeleteComposition(string name);
        void DeleteGeomPt(int nGeom, int nPt);
        void DeleteItem();
        void DeleteNolObject(int nPos, string aclass, string name);
        void DeleteObject(string url);
        void DeleteRecordset(string rs);
        void DescribeProperty(string prop, string desc);
        void DisconnectGps();
        void DissolveItems(string list, string formula);
        void DropColumn(int nDataset, string column);
        void DropColumnIndex(int nDataset, string column);
        void EmptyGroup();
        void EmptyList(string list);
        void EnableOverlayTheme(int pos, int nTheme, int bEnable);
        /// <summary>
        /// Takes two x, y, z corners and a further double s, seven doubles in one call.
        /// </summary>
        void EnsureOpenWithin(double x1, double y1, double z1, double x2, double y2, double z2, double s);
        void ExplodeGroup(string list);
        void ExplodeOverlayTheme(int pos, int nTheme, double s);
        void ExportFeatureTable(string ftable, string filename);
        void FacetGeometry(string list, double tolerance);
        void FillGeometry();
        void FillPhotoFromComposition(string name);
        void FillSwdFromComposition(string name);
        void GeneraliseDP(string list, double tolerance);
        void GetAxesPrj(string crs);
        void GetDatasetPrj(int nDataset, string crs);
        void GetOverlayFilter(int pos, string filter);
        void GetOverlayLocus(int pos, string locus);
        void GetOverlaySchema(int pos, string schema);
        void GetOverlayTheme(int pos, string theme, int nTheme);
        void GetViewPrj(string projection);
        void ImportDataSourceOverlay(int pos, string clsDataSource, string parameters);
        void ImportDataset(string dataset, int pos);
        void ImportFeatureTable(string ftable, string filename);
        void InsertDataset(string dataset, int pos);
        void InsertFeatureCode(int fcode);
        /// <summary>
        /// This insert locates the new point by an arc length along the geometry. SetGeomPt and
        /// DeleteGeomPt instead locate a point by its int index nPt.
        /// </summary>
        void InsertGeomPt(int nGeom, double arclen, double x, double y, double z);
        void InsertOverlayTheme(int pos, string theme, int nTheme);
        void InsertSchemaColumn(string formula, int nColumn);
        void IsoRoute(string list, double x, double y, double z, double r, double isoVal, string formula, string filter, string locusNoGo);
        void JoinLines(string list, double tolerance);
        void LineTo(double x, double y, double z);
        void LoadFeatureTable(string ftable);
        void LoadSchema(string schema);
        void LoadTheme(string theme);
        void LocusIntersect(string locusOut, string locus1, string locus2);
        void MoveAxes(double x, double y, double z);
        void MoveCursorToBegin(string cursor);
        void MoveCursorToEnd(string cursor);
        void MoveList(string list, double x, double y, double z, double a, double s);
        void MoveTo(double x, double y, double z);
        /// <summary>
        /// The Nol* members address their target by an int position nPos. NolCreate and NolInsert
        /// take a filename instead, and NolInsert also takes the position to use.
        /// </summary>
        void NolClose(int nPos, int bSave);
        void NolCompact(int nPos);
        void NolCreate(string filename);
        void NolInsert(string filename, int nPos, int bReadOnly);
        void NolOwn(int nPos, int bOwn);
        void NolSave(int nPos);
        void OpenClosestItem(double x, double y, double z, double r, string stat, string filter);
        /// <summary>
        /// The bookmark is an object, so it crosses COM as a VARIANT and any value compiles. It is
        /// the only Open* member with an object parameter.
        /// </summary>
        void OpenCursorDatasetItem(int nDataset, object bookmark);
        void OpenCursorItem(string cursor);
        void OpenDatasetItem(string dataset, int id);
        void OpenExistingDatasetItem(int nDataset, int id);
        void OpenFormulaItem(int nDataset, string formula);
        void OpenItem(int id);
        void OpenList(string list, int n);
        void OpenListCursor(string cursor, string list, string fields);
        void OpenOverlayCursor(string cursor, int pos, string fields, int bForwardOnly);
        void OpenOverlayItem(int pos, int id);
        void OpenSortedCursor(string cursor, string sourceCursor, int nField, int bAscending);
        void OwnDataset(string dataset, int bOwn);
        void PauseGpsReplay();
        void PhotoGrid();
        void PlaceGroup(double x, double y, double z);
        void PlacePrintTemplate(string ptemplate, double a, double s);
        void Process(string cursor, string process);
        void ProcessItem(string process);
        void RecallNolItem(string item);
        void RecallNolView(string view);
        void RefreshDataset(int nDataset);
        void RefreshOverlayJoinTable(int pos);
        void RegisterGroupType(string clsName);
        void RemoveAtt(string mnem);
        void RemoveFeatureCode(int fcode);
        void RemoveFromList(string list);
        void RemoveListAtt(string list, string mnem);
        void RemoveOverlay(int pos);
        void RemoveOverlayTheme(int pos, int nTheme);
        void RemoveProperty(int objectType, int nObject, string propertyName);
        void RemoveSchemaColumn(int nColumn);
        void ReorderOverlay(int oldPos, int newPos);
        void ReplayGpsLog(string filename, int replayrate, int flags);
        void RollbackDatasetTransaction(int nDataset);
        void RubberSheetRaster();
        void RubberSheetVector(string list);
        void SaveBitmap(string filename, int typeBitmap);
        void SaveDataset(string dataset);
        void SetAxesAngle(double a);
        void SetAxesNormal();
        void SetAxesPrj(string crs);
        void SetCombinedFilterClause(string filter, string aclass, int flag, string clause);
        /// <summary>
        /// The Set*Property, SetSystemOption and SetSystemVariable members take an object value,
        /// which travels as a VARIANT; the implementation alone decides which types it accepts.
        /// </summary>
        void SetCommandProperty(string propertyName, object value);
        void SetCoordUnits(int ndim, int units, int places);
        void SetDatasetPrj(int nDataset, string crs);
        void SetDatasetProperty(int nDataset, string propertyName, object value);
        /// <summary>
        /// SetFlt, SetInt, SetStr and SetProperty share the address (int objectType, int nObject,
        /// string propertyName) and differ only in the value type. The matching GetFlt, GetInt,
        /// GetStr and GetProperty read the same address.
        /// </summary>
        void SetFlt(int objectType, int nObject, string propertyName, double value);
        void SetGazetteerView(string clsGazetteer, string parameters);
        void SetGeomPt(int nGeom, int nPt, double x, double y, double z);
        void SetGeomSegBulge(int nGeom, int nSeg, double bulge);
        void SetGridItemValue(double x, double y, double z, double v);
        /// <summary>
        /// objectType is a plain int, so constants such as NolAttributeId values need a cast, and
        /// no range check happens at this boundary.
        /// </summary>
        void SetInt(int objectType, int nObject, string propertyName, int value);
        void SetItemProperty(string propertyName, object value);
        /// <summary>
        /// The SetList* members address a whole list by its name and then a property name, with no
        /// item index, unlike the GetListItem* readers.
        /// </summary>
        void SetListFlt(string list, string propertyName, double value);
        void SetListFormula(string list, string propertyName, string formula);
        void SetListInt(string list, string propertyName, int value);
        void SetListProperty(string list, string propertyName, object value);
        void SetListStr(string list, string propertyName, string value);
        void SetNolProperty(int nPos, string propertyName, object value);
        void SetOverlayDataset(int pos, int nDataset);
        void SetOverlayFilter(int pos, string filter);
        void SetOverlayJoinTable(int pos, string rs, string formula, string tablecolumn, int bOneToMany);
        void SetOverlayLocus(int pos, string locus);
        void SetOverlayProperty(int pos, string propertyName, object value);
        void SetOverlaySchema(int pos, string schema);
        void SetPhotoWorldCentre(double x, double y, double z);
        void SetProfileStr(string propertyName, string value);
        void SetProperty(int objectType, int nObject, string propertyName, object value);
        void SetRubberTransform(int method);
        void SetSchemaColumnProperty(int nColumn, string propertyName, object value);
        void SetSchemaProperty(string propertyName, object value);
        void SetStr(int objectType, int nObject, string propertyName, string value);
        void SetSwdProperty(string propertyName, object value);
        void SetSystemOption(string optionName, object value);
        void SetSystemVariable(string variableName, object value);
        void SetThemeComponentProperty(int nComponent, string propertyName, object value);
        void SetThemeProperty(string propertyName, object value);
        void SetUnits(string units, int places);
        void SetViewExtent(double x1, double y1, double z1, double x2, double y2, double z2);
        void SetViewPrj(string projection);
        void SimplifyGeom();
        void SliceGeometry(string list);
        void SnipGeometry(string list, int bInside);
        void SnipTin(string list);
        void StartGpsLog(string filename);
        void StopGpsLog();
        void StopGpsReplay();
        void StoreAsArea();
        void StoreAsLine();
        void StoreFeatureTable(string ftable);
        void StoreSchema(string schema);
        void StoreTheme(string theme);
        void SubdivideTin(int nIterations);
        void TopoClean(string list, double tolerance, int options);
        /// <summary>
        /// Topology seeds are named by strings. TopoCreateEmptyNamedSeed also ties a new seed to an
        /// int nDataset, which TopoGetNamedSeedDataset returns.
        /// </summary>
        void TopoCombineNamedSeeds(string seedOutput, string seed1, string seed2, int boolop);
        void TopoConvertToArea(int bDeleteUnusedLinks);
        void TopoConvertToChain(string category);
        void TopoConvertToLine(int bDeleteUnusedLinks);
        void TopoConvertToPolygon(string category);
        void TopoCreateArea();
        void TopoCreateBoolean(string seed, string list, int boolop);
        void TopoCreateChain(string seed, string category);
        void TopoCreateEmptyNamedSeed(string seed, int nDataset);
        void TopoCreateLine();
        void TopoCreateLink();
        void TopoCreateNamedSeed(string seed);
        void TopoCreateNode(double x, double y, double z);
        void TopoCreatePoint(int idNode, int nDataset);
        void TopoCreatePolygon(string seed, string category);
        void TopoDeleteLink();
        void TopoDeleteNamedSeed(string seed);
        void TopoDeleteNode();
        void TopoDeletePoint(int bSimplifyNode);
        void TopoDeleteSeed(int bDeleteUnusedLinks);
        void TopoGrowNamedSeed(string seed, int bStart, int idLink);
        void TopoMergeNode(string list);
        void TopoMoveNode(double x, double y, double z);
        void TopoPolygonsFromLinks(string list);
        void TopoReverseSeed();
        void TopoSetChainSeedPt(double x, double y, double z);
        void TopoSetLinkPt(int nPt, double x, double y, double z);
        void TopoSetPolygonSeedPt(double x, double y, double z);
        void TraceGeom(int nGeom, double arclenStart, double arclenEnd, double offset, int bAllowSelfIntersections);
        void UpdateCursorItem(string cursor);
        void UpdateItem();
        void UpdateObject(string url, string contenttype, object content);
        void WriteObject(string url, string contenttype, object content);
        void ZoomExtent();
        void ZoomView(double f);
        /// <summary>
        /// From here to Snap a second alphabetical run of void members follows the first. New
        /// members placed after existing ones leave earlier vtable slots unchanged.
        /// </summary>
        void AllowCommands(int flag, string listcom);
        void Copy(string list, int bDelete);
        void CreateListFromSelection(string list);
        void DeselectAll();
        void DigitiserSnap(double x, double y, double z, int nButton);
        void DoCommand(string comname);
        void DrapeBitmap(string name);
        /// <summary>
        /// drawcode is an int and pen, brush, shape and font are strings, all passed positionally
        /// after the list name.
        /// </summary>
        void DrawList(int drawcode, string list, string pen, string brush, string shape, string font);
        void ExplodeShape(string list);
        void Export(string clsExport, string filename, string parameters);
        void ExportBds(string filename, int precision);
        void ExportBmp(string filename, int bMono, int w, int h);
        void ExportCursorDataset(string filename, int pos);
        void ExportEcw(string filename, int w, int h, int compression);
        void ExportGif(string filename, int w, int h);
        void ExportJpeg(string filename, int w, int h);
        void ExportList(string list, string clsExport, string filename, string parameters);
        void ExportOverlayPdf(string filename, int pos, string paperFormat, string parameters);
        void ExportPdf(string filename, string paperFormat, string parameters);
        void ExportPng(string filename, int w, int h);
        void ExportRaster(string clsExport, string filename, string parameters);
        /// <summary>
        /// w and h are ints here and in the other Export* raster members; tiffType and bNormalised
        /// are further ints, so order matters.
        /// </summary>
        void ExportTiff(string filename, int w, int h, int tiffType, int bNormalised);
        void ExportVrml(string filename);
        void ExportWmf(string filename);
        void OpenSel(int nsel);
        void Paste();
        void PasteFrom(string filename, int bLinked);
        void Publish(string clsPublish, string filename, string parameters);
        void Redraw(int redrawcode);
        void RedrawExtent(int redrawcode, double x1, double y1, double z1, double x2, double y2, double z2);
        void ScrollView(int dx, int dy);
        void SelectAll();
        void SelectItem();
        void SelectList(string list);
        void SendPrint(string driver, string device, string outputName, int forceColour, double fStretch);
        /// <summary>
        /// bSetView0 is an int flag; the eye and look points follow as two x, y, z triples.
        /// </summary>
        void Set3DView(int bSetView0, double xEye, double yEye, double zEye, double xLook, double yLook, double zLook);
        void SetAxesGrid(double x, double y, int bShowGrid, int bShowPoints, int bAllowSnaps);
        void SetDefaultPrj(string crs);
        void SetViewHome(string view);
        void ShowNolObjectDialog(int nPos, string aclass, string name, int bReadonly);
        void Snap(double x, double y, double z);
        /// <summary>
        /// The members from here to the end return values. Composite results such as extents,
        /// positions and lists of values come back as strings, and loosely typed ones as object (a
        /// VARIANT).
        /// </summary>
        string CompileExpression(string expression, string options);
        object CreateObject(string url, string contenttype, object content);
        string DefineRecordset(string rs, string connect, string tables, string columns, string aliases, string sqlwhere);
        object DescribeObject(string url);
        /// <summary>
        /// Evaluate, EvaluateFlt, EvaluateInt and EvaluateStr take the same (objectType, nObject,
        /// formula) triple and differ only in return type, so the caller picks the variant matching
        /// the expected result.
        /// </summary>
        object Evaluate(int objectType, int nObject, string formula);
        double EvaluateFlt(int objectType, int nObject, string formula);
        int EvaluateInt(int objectType, int nObject, string formula);
        string EvaluateStr(int objectType, int nObject, string formula);
        /// <summary>
        /// Both Execute and CompileExpression take string input and return a string.
        /// </summary>
        string Execute(string sql);
        /// <summary>
        /// FindDatasetOverlay and FindExternalDataset return an int. FindExternalDataset maps a
        /// dataset string to the int form that the nDataset members take.
        /// </summary>
        int FindDatasetOverlay(int nDataset, int pos, int bForwards);
        int FindExternalDataset(string dataset);
        string FindRoute(double x1, double y1, double z1, double x2, double y2, double z2, string cost, string options);
        double GetAxesAngle();
        string GetAxesFromLatLonHgt(double lat, double lon, double hgt, string datum);
        int GetAxesType();
        string GetBlob(string crs, int fmt, int precision);
        string GetBlobExtent(string blob, string crs, int fmt);
        string GetClassTreeFilterValues(string filter);
        string GetClosestPt(double x, double y, double r);
        string GetClosestVertex(double x, double y, double r);
        object GetCommandProperty(string propertyName);
        string GetCoordExtent(string coordClass, string coord);
        string GetCoordString(string coordClass, double x, double y, double z);
        int GetCoordUnits(int ndim);
        string GetCursorFieldDescription(string cursor, int nField);
        /// <summary>
        /// Cursor fields are read by cursor name plus an int nField. GetNumCursorFields gives the
        /// count that bounds nField. The Flt, Int, Str and Value readers differ only in return
        /// type.
        /// </summary>
        double GetCursorFieldFlt(string cursor, int nField);
        string GetCursorFieldFormula(string cursor, int nField);
        int GetCursorFieldInt(string cursor, int nField);
        string GetCursorFieldStatistics(string cursor, int nField);
        string GetCursorFieldStr(string cursor, int nField);
        object GetCursorFieldValue(string cursor, int nField);
        /// <summary>
        /// Both value-listing members take a separator and a nullValue string, so the caller
        /// chooses how fields are joined and how a null field is written.
        /// </summary>
        string GetCursorFieldValues(string cursor, string separator, string nullValue);
        string GetCursorValues(string cursor, int nField, int nDelta, string separator, string nullValue);
        int GetDataset();
        int GetDatasetContainer(int nDataset, int nContainer);
        string GetDatasetExtent(int nDataset);
        object GetDatasetProperty(int nDataset, string propertyName);
        string GetExtent();

        string GetFeatureFilterBranches(string filter, int fcode);
        string GetFeatureFilterCodes(string filter);
        string GetFeatureFilterTable(string filter);
        string GetFeatureTableBranches(int fcode, int bCascade);
        string GetFilterClass(string filter);
        /// <summary>
        /// The getters matching SetFlt, SetInt, SetStr and SetProperty, with the same (objectType,
        /// nObject, propertyName) address.
        /// </summary>
        double GetFlt(int objectType, int nObject, string propertyName);
        /// <summary>
        /// Geometry readers take an int nGeom, counted by GetNumGeom. Per-point and per-segment
        /// readers add nPt or nSeg, bounded by GetGeomNumPt and GetGeomNumSeg. Length-based readers
        /// take a double arclen instead.
        /// </summary>
        double GetGeomAngleFromLength(int nGeom, double arclen);
        int GetGeomDim(int nGeom);
        string GetGeomIntersections(int nGeom, string list);
        double GetGeomLength(int nGeom);
        /// <summary>
        /// Takes both a starting arc length and an x, y, z point.
        /// </summary>
        double GetGeomLengthUpto(int nGeom, double arclenStart, double x, double y, double z);
        int GetGeomNumPt(int nGeom);
        int GetGeomNumSeg(int nGeom);
        string GetGeomPosFromLength(int nGeom, double arclen);
        string GetGeomPt(int nGeom, int nPt);
        string GetGeomSegAxis(int nGeom, int nSeg);
        double GetGeomSegBulge(int nGeom, int nSeg);
        int GetGeomSegShape(int nGeom, int nSeg);
        double GetGeomSelfIntersection(int nGeom, double arclenStart);
        string GetGeomTgtFromLength(int nGeom, double arclen);
        string GetGpsPosition();
        double GetGridItemValue(double x, double y, double z);
        string GetHook();
        string GetImplicitNolObject(string aclass, string aname);
        int GetInt(int objectType, int nObject, string propertyName);
        object GetItemProperty(string propertyName);
        string GetLatLonHgtFromAxes(double x, double y, double z, string datum);
        string GetLayerFilterValues(string filter);
        string GetLinkFilterIds(string filter);
        string GetListDetails(string list);
        string GetListExtent(string list);
        /// <summary>
        /// List items are read by list name plus an int n, bounded by GetListSize. The Flt, Int,
        /// Str and Property forms differ only in return type.
        /// </summary>
        double GetListItemFlt(string list, int n, string propertyName);
        int GetListItemInt(string list, int n, string propertyName);
        object GetListItemProperty(string list, int n, string propertyName);
        string GetListItemStr(string list, int n, string propertyName);
        int GetListSize(string list);
        object GetNolProperty(int nPos, string propertyName);
        int GetNumCursorFields(string cursor);
        int GetNumGeom();
        int GetNumNol();
        object GetOverlayProperty(int pos, string propertyName);
        string GetOverlayThemeLegend(int pos, int nTheme, string crs, int fmt, int precision);
        string GetPhotoWorldPos(double paperX, double paperY);
        int GetPrjCode(string crs);
        double GetPrjScaleAtCentre(string crs);
        /// <summary>
        /// Takes a defaultValue string alongside the property name, while SetProfileStr takes the
        /// value to store.
        /// </summary>
        string GetProfileStr(string propertyName, string defaultValue);
        object GetProperty(int objectType, int nObject, string propertyName);
        string GetPropertyDescription(string prop);
        string GetPropertyFilterFormula(string filter);
        object GetSchemaColumnProperty(int nColumn, string propertyName);
        object GetSchemaProperty(string propertyName);
        string GetShapeExtent(string shape);
        string GetSpatialReference(string crs, double span);
        string GetSpatialReferenceFromExtent(double x1, double y1, double z1, double x2, double y2, double z2, string crs, double span);
        string GetStr(int objectType, int nObject, string propertyName);
        object GetSwdProperty(string propertyName);
        object GetSystemOption(string optionName);
        object GetSystemVariable(string variableName);
        object GetThemeComponentProperty(int nComponent, string propertyName);
        object GetThemeProperty(string propertyName);
        string GetValueListFilterProperty(string filter);
        string GetValueListFilterValues(string filter);
        string GetViewExtent();
        /// <summary>
        /// IsColumnIndexed and the IsGeom* and IsOverlayThemeEnabled tests return int rather than
        /// bool, in line with the int flags used for input.
        /// </summary>
        int IsColumnIndexed(int nDataset, string column);
        int IsGeomClockwise(int nGeom);
        int IsGeomClosed(int nGeom);
        int IsOverlayThemeEnabled(int pos, int nTheme);
        /// <summary>
        /// Two x, y, z points and a datum string. MeasureGreatCircle has the same parameter list;
        /// MeasureRoute adds formula, filter, locusNoGo and an int bCreateLine.
        /// </summary>
        double MeasureAzimuth(double x1, double y1, double z1, double x2, double y2, double z2, string datum);
        double MeasureGreatCircle(double x1, double y1, double z1, double x2, double y2, double z2, string datum);
        double MeasureRoute(double x1, double y1, double z1, double x2, double y2, double z2, string formula, string filter, string locusNoGo, int bCreateLine);
        /// <summary>
        /// MetreFromStr takes a string and returns a double. StrFromMetre goes from a double back
        /// to a string, with int ndim and showunits.
        /// </summary>
        double MetreFromStr(string s);
        /// <summary>
        /// Unlike MoveCursorToBegin and MoveCursorToEnd, which return nothing, this takes a
        /// relative int nDelta and returns an int.
        /// </summary>
        int MoveCursor(string cursor, int nDelta);
        string MultiRoute(string list, int nStart, int maxNum, double maxVal, double rSnap, string formula, string filter, string locusNoGo);
        string NolCatalog(string aclass, int bCurOnly);
        object QueryObject(string url, string contenttype, object content);
        object ReadObject(string url);
        string RouteMatrix(string sources, string destinations, string cost, string options);
        /// <summary>
        /// The Scan* members each return an int and take the output list name first and filter and
        /// locus strings last. ScanList takes both an output and an input list name.
        /// </summary>
        int Scan(string list, string stat, string filter, string locus);
        int ScanDataset(string list, int nDataset, string filter, string locus);
        int ScanGeometry(string list, int geomTest, int geomMode, string filter, string locus);
        int ScanList(string listOut, string listIn, string filter, string locus);
        int ScanOverlay(string list, int pos, string filter, string locus);
        int ScanPointContainers(string list, double x, double y, double z, string filter, string locus);
        string Snap2D(double x, double y, double r, int bEditOnly, string codes, string filter, string locus);
        int SplitCombinedFilter(string filter, string filter1, string filter2);
        string StrFromMetre(double metre, int ndim, int showunits);
        /// <summary>
        /// TopoEdgeFill, TopoFindRoute and TopoFloodFill return an int and take a seed name first;
        /// the routing and flooding forms also take an int nDataset.
        /// </summary>
        int TopoEdgeFill(string seed, int bForwards, string filter);
        int TopoFindRoute(string seed, int idNode1, int idNode2, int nDataset, string formula, string filter, string locusNoGo);
        int TopoFloodFill(string seed, double x, double y, double z, int nDataset, string filter);
        /// <summary>
        /// The Topo*Get and Topo*Num members return ints. The Num and Size forms give the counts
        /// that bound the n and nLoop indexes of the matching Get forms.
        /// </summary>
        int TopoGetLinkNode(int bStart);
        int TopoGetLinkNumSeed();
        int TopoGetLinkSeed(int n);
        int TopoGetNamedSeedDataset(string seed);
        int TopoGetNamedSeedLoopLink(string seed, int nLoop, int n);
        int TopoGetNamedSeedLoopSize(string seed, int nLoop);
        int TopoGetNamedSeedNumLoop(string seed);
        int TopoGetNodeLink(int n);
        int TopoGetNodeNumLink();
        int TopoIsChain(string seed);
        int TopoIsPolygon(string seed);
        int TopoShrinkNamedSeed(string seed, int bStart);
        int CanDoCommand(string comname);
        string Get3DEye();
        string Get3DLook();
        string GetDisplayExtent();
        string GetDrawExtent();
        int GetNumSel();
        int GetNumSelEx();
        /// <summary>
        /// Takes a ui string and a parameters string and returns a string; no other type crosses
        /// this member.
        /// </summary>
        string ShowUI(string ui, string parameters);
        /// <summary>
        /// The six out doubles come before the input string ext, so a caller must supply variables
        /// for all six before passing the string. The int return value is separate from them.
        /// </summary>
        int SplitExtent(out double x1, out double y1, out double z1, out double x2, out double y2, out double z2, string ext);
        /// <summary>
        /// Same pattern as SplitExtent with three out doubles x, y, z, followed by the pos string
        /// to be split.
        /// </summary>
        int SplitPos(out double x, out double y, out double z, string pos);
    }

}
