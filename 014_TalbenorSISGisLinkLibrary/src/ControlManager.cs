/*
 * Exposes a large set of GIS commands as typed C# methods by turning each call into a command name
 * plus a positional argument array. Methods that return nothing pass the name and arguments to the
 * inherited DoExecute, and methods that return a value pass them to the inherited DoRequest and
 * cast its result. In every shown request name, the last character matches the cast applied: '$'
 * to string, '#' to double, '%' or '&' to int, and '@' to an uncast object. The class declares no
 * fields, so cursors, lists, filters, datasets and overlays are tied together only by the names or
 * numbers the caller passes again on later calls. No method checks or converts its arguments; they
 * are boxed in the order the parameters are declared.
 */
using System;

namespace Talbenor.SIS.GisLink.Library
{
	/// <summary>
	/// <see cref="ControlViewer"/> section includes locus/filter, callback, zoom, pan, extents, overlays, queries, selections, editing, themes and labels, projections and transformations, symbology and fonts, palette, application/UI, mapbook, etc, 
	/// <para>whereas the <see cref="ControlManager"/> section contains commands, functions, accessing datasets, geometry and list items directly, and includes datasets, NoL, raster, vectors, positioning, schema, data, file/document, properties and variables, print/publish/save, external access, etc.</para>
	/// </summary>
	public class ControlManager : ControlViewer
    {
		/// <summary>
		/// The constructor is internal, so only code in this assembly can create a manager. The
		/// callback delegate and release mode go to the ControlViewer base unchanged, and the body
		/// adds nothing, because every method below relies only on DoExecute and DoRequest from the
		/// base.
		/// </summary>
		internal ControlManager(System.Delegate inCallback, EReleaseMode inMode) : base(inCallback, inMode)
		{
		}

		/// <summary>
		/// Adjust a point xy by angle ang to generate a bulge.
		/// </summary>
		/// <param name="angle">specifies the form of the bulge, in decimal degrees</param>
		/// <param name="x">specifies the original x coordinate</param>
		/// <param name="y">specifies the original y coordinate</param>
		public void BulgeTo(double angle, double x, double y)
		{
			// The array order angle, x, y is the positional contract with the command, so
			// reordering it sends values to the wrong slots without any error here. For example,
			// BulgeTo(45.0, 10.0, 20.0) sends "GisBulgeTo" with {45.0, 10.0, 20.0}, each value
			// boxed as a double.
			DoExecute("GisBulgeTo", new object[] {angle, x, y});
		}

		/// <summary>
		/// Changes the locus dialog test type.
		/// </summary>
		/// <param name="locus">specifies the name of the locus</param>
		/// <param name="geomTest">specifies the geometry test type, as listed in <see cref="ControlViewer.GEOM_ANY"/> etc</param>
		/// <param name="geomMode">see <see cref="LocusGeometryMode"/></param>
		public void ChangeLocusTestMode(string locus, int geomTest, int geomMode)
		{
			// Uses the same locus, geomTest, geomMode order as CreateLocusFromItem, and the same
			// geomTest, geomMode pair that ScanGeometry places second and third, so values built
			// for one of these calls line up with the others.
			DoExecute("GisChangeLocusTestMode", new object[] {locus, geomTest, geomMode});
		}

		/// <summary>
		/// Applies new CRS specification to a projection.
		/// </summary>
		/// <param name="crsOut">specifies the output coordinate reference system</param>
		/// <param name="crsIn">specifies the input coordinate reference system</param>
		/// <param name="mode">see <see cref="AngleDistanceUnit"/></param>
		/// <param name="dSize">scaling factor for <paramref name="mode"/> it is <c>1.0</c> if there is no scaling</param>
		public void ChangePrjUnits(string crsOut, string crsIn, int mode, double dSize)
		{
			// The output CRS goes first and the input CRS second. Both are strings, so a caller
			// who swaps them compiles cleanly and the command receives them reversed.
			DoExecute("GisChangePrjUnits", new object[] {crsOut, crsIn, mode, dSize});
		}

		/// <summary>
		/// The filter is identified only by its name string, which links this call to
		/// CreateValueListFilter, GetValueListFilterProperty and GetValueListFilterValues, which
		/// take the same filter name.
		/// </summary>
		public void ChangeValueListFilter(string filter, int flag, string listval)
		{
			DoExecute("GisChangeValueListFilter", new object[] {filter, flag, listval});
		}

		/// <summary>
		/// Cursors exist here only as name strings. The wrapper holds no handle to release, so
		/// closing works by sending the same name used with OpenListCursor, OpenOverlayCursor or
		/// OpenSortedCursor.
		/// </summary>
		public void CloseCursor(string cursor)
		{
			DoExecute("GisCloseCursor", new object[] {cursor});
		}

		/// <summary>
		/// The dataset is identified by an int number here, while OwnDataset and SaveDataset take a
		/// dataset name string, so the two forms are not interchangeable.
		/// </summary>
		public void CloseIndexDatasetTile(int nDataset, string tilename)
		{
			DoExecute("GisCloseIndexDatasetTile", new object[] {nDataset, tilename});
		}

		/// <summary>
		/// The output filter name comes first, followed by the two source filters and the int mode.
		/// CombineLists uses the same four-slot layout for lists.
		/// </summary>
		public void CombineFilter(string filterOutput, string filter1, string filter2, int mode)
		{
			DoExecute("GisCombineFilter", new object[] {filterOutput, filter1, filter2, mode});
		}

		public void CombineLists(string listOutput, string list1, string list2, int mode)
		{
			DoExecute("GisCombineLists", new object[] {listOutput, list1, list2, mode});
		}

		/// <summary>
		/// All six serial settings are boxed as given with no range checks. For example,
		/// ConnectGps("COM1", 9600, 8, 0, 1, 0) sends exactly {"COM1", 9600, 8, 0, 1, 0}.
		/// DisconnectGps sends an empty array instead.
		/// </summary>
		public void ConnectGps(string port, int baudrate, int databits, int parity, int stopbits, int flags)
		{
			DoExecute("GisConnectGps", new object[] {port, baudrate, databits, parity, stopbits, flags});
		}

		public void CopyListItems(string list)
		{
			DoExecute("GisCopyListItems", new object[] {list});
		}

		public void CopyThemeComponent(int componentTo, int componentFrom, string theme)
		{
			DoExecute("GisCopyThemeComponent", new object[] {componentTo, componentFrom, theme});
		}

		public void CreateBds(string filename)
		{
			DoExecute("GisCreateBds", new object[] {filename});
		}

		/// <summary>
		/// The corners come as x1, y1, x2, y2, followed by two int switches. Like every method
		/// here, nothing checks that x1 is less than x2.
		/// </summary>
		public void CreateBitmap(string filename, double x1, double y1, double x2, double y2, int bLinked, int bStretch)
		{
			DoExecute("GisCreateBitmap", new object[] {filename, x1, y1, x2, y2, bLinked, bStretch});
		}

		public void CreateBitmapFromImage(int w, int h)
		{
			DoExecute("GisCreateBitmapFromImage", new object[] {w, h});
		}

		/// <summary>
		/// Each corner carries a z value, and the box text and height come between the two corners.
		/// The argument order is x1, y1, z1, h, text, x2, y2, z2, which differs from CreateBoxText,
		/// whose text comes last.
		/// </summary>
		public void CreateBoxLabel(double x1, double y1, double z1, double h, string text, double x2, double y2, double z2)
		{
			DoExecute("GisCreateBoxLabel", new object[] {x1, y1, z1, h, text, x2, y2, z2});
		}

		public void CreateBoxText(double x, double y, double z, double h, string text)
		{
			DoExecute("GisCreateBoxText", new object[] {x, y, z, h, text});
		}

		public void CreateCircle(double x, double y, double z, double r)
		{
			DoExecute("GisCreateCircle", new object[] {x, y, z, r});
		}

		public void CreateClassTreeFilter(string filter, string formula)
		{
			DoExecute("GisCreateClassTreeFilter", new object[] {filter, formula});
		}

		/// <summary>
		/// The column is given by number here, while CreateColumnIndex, DropColumn and
		/// DropColumnIndex name it with a string, so callers need the right form for each command.
		/// </summary>
		public void CreateColumn(int nDataset, int nColumn)
		{
			DoExecute("GisCreateColumn", new object[] {nDataset, nColumn});
		}

		public void CreateColumnIndex(int nDataset, string column)
		{
			DoExecute("GisCreateColumnIndex", new object[] {nDataset, column});
		}

		public void CreateCombinedFilter(string filter)
		{
			DoExecute("GisCreateCombinedFilter", new object[] {filter});
		}

		/// <summary>
		/// Eleven arguments are forwarded positionally. The nf-prefixed ints follow the recordset
		/// and format, and span comes last, so inserting a parameter anywhere shifts every later
		/// slot.
		/// </summary>
		public void CreateDbBlobOverlay(int pos, string crs, string rs, int fmt, int nfBlob, int nfId, int nfVer, int nfSr, int nfSlMin, int nfSlMax, double span)
		{
			DoExecute("GisCreateDbBlobOverlay", new object[] {pos, crs, rs, fmt, nfBlob, nfId, nfVer, nfSr, nfSlMin, nfSlMax, span});
		}

		/// <summary>
		/// Every parameter, including the one named unused, is placed in the array, so connect,
		/// tableItem, crs, fmt and span stay in their expected positions.
		/// </summary>
		public void CreateDbOverlay(int pos, int unused, int bTransact, string connect, string tableItem, string crs, int fmt, double span)
		{
			DoExecute("GisCreateDbOverlay", new object[] {pos, unused, bTransact, connect, tableItem, crs, fmt, span});
		}

		/// <summary>
		/// Like CreateDbOverlay, this keeps the nfUnused parameter in its slot, before span, so the
		/// trailing double stays in the eleventh position.
		/// </summary>
		public void CreateDbPointOverlay(int pos, string crs, string rs, string aclass, int nfX, int nfY, int nfId, int nfSr, int nfZ, int nfUnused, double span)
		{
			DoExecute("GisCreateDbPointOverlay", new object[] {pos, crs, rs, aclass, nfX, nfY, nfId, nfSr, nfZ, nfUnused, span});
		}

		public void CreateDbTableOverlay(int pos, string rs, int nfId)
		{
			DoExecute("GisCreateDbTableOverlay", new object[] {pos, rs, nfId});
		}

		/// <summary>
		/// Takes both an existing and a new overlay position. CreatePhaseOverlay uses the same
		/// oldPos, newPos pair without a filter or locus.
		/// </summary>
		public void CreateFilteredOverlay(int oldPos, int newPos, string filter, string locus)
		{
			DoExecute("GisCreateFilteredOverlay", new object[] {oldPos, newPos, filter, locus});
		}

		public void CreateGraticule(double x1, double y1, double x2, double y2)
		{
			DoExecute("GisCreateGraticule", new object[] {x1, y1, x2, y2});
		}

		public void CreateGroup(string groupType)
		{
			DoExecute("GisCreateGroup", new object[] {groupType});
		}

		/// <summary>
		/// The int flag sits between the list name and the group type. CreateGroup sends only the
		/// group type, and RegisterGroupType takes a class name string.
		/// </summary>
		public void CreateGroupFromItems(string list, int bDelete, string groupType)
		{
			DoExecute("GisCreateGroupFromItems", new object[] {list, bDelete, groupType});
		}

		public void CreateIdb(string filename, string schema)
		{
			DoExecute("GisCreateIdb", new object[] {filename, schema});
		}

		/// <summary>
		/// The list, tile name and namer strings come before the four extent values, in the order
		/// x1, y1, x2, y2.
		/// </summary>
		public void CreateIndexCoverage(string list, string tilename, string namer, double x1, double y1, double x2, double y2)
		{
			DoExecute("GisCreateIndexCoverage", new object[] {list, tilename, namer, x1, y1, x2, y2});
		}

		public void CreateInsert(double x, double y, double z, string blk, double a, double s)
		{
			DoExecute("GisCreateInsert", new object[] {x, y, z, blk, a, s});
		}

		/// <summary>
		/// The extent comes first, followed by three name strings in the order list, backdrop,
		/// view.
		/// </summary>
		public void CreateKeyMap(double x1, double y1, double x2, double y2, string list, string backdrop, string view)
		{
			DoExecute("GisCreateKeyMap", new object[] {x1, y1, x2, y2, list, backdrop, view});
		}

		public void CreateLayerFilter(string filter, string layers)
		{
			DoExecute("GisCreateLayerFilter", new object[] {filter, layers});
		}

		public void CreateLineText(string text)
		{
			DoExecute("GisCreateLineText", new object[] {text});
		}

		public void CreateLinkFilter(string filter, string idlist)
		{
			DoExecute("GisCreateLinkFilter", new object[] {filter, idlist});
		}

		public void CreateLocusFromItem(string locus, int geomTest, int geomMode)
		{
			DoExecute("GisCreateLocusFromItem", new object[] {locus, geomTest, geomMode});
		}

		public void CreateNorthPoint(double x, double y, double z, string shape, double s)
		{
			DoExecute("GisCreateNorthPoint", new object[] {x, y, z, shape, s});
		}

		/// <summary>
		/// The position is followed by a connection string and two table names, passed unchanged.
		/// </summary>
		public void CreateOpenGisSqlOverlay(int pos, string connect, string ftable, string gtable)
		{
			DoExecute("GisCreateOpenGisSqlOverlay", new object[] {pos, connect, ftable, gtable});
		}

		public void CreatePhaseOverlay(int oldPos, int newPos)
		{
			DoExecute("GisCreatePhaseOverlay", new object[] {oldPos, newPos});
		}

		public void CreatePhoto(double x1, double y1, double x2, double y2)
		{
			DoExecute("GisCreatePhoto", new object[] {x1, y1, x2, y2});
		}

		/// <summary>
		/// Unlike the other overlay creators, which put pos first, this one takes the SQL text
		/// first and the position second.
		/// </summary>
		public void CreateQueryOverlay(string sql, int pos)
		{
			DoExecute("GisCreateQueryOverlay", new object[] {sql, pos});
		}

		public void CreateScaleBar(double x, double y, double z, string shape, double a)
		{
			DoExecute("GisCreateScaleBar", new object[] {x, y, z, shape, a});
		}

		public void CreateTable(double x1, double y1, double x2, double y2, int pos, int nRows)
		{
			DoExecute("GisCreateTable", new object[] {x1, y1, x2, y2, pos, nRows});
		}

		public void CreateValueListFilter(string filter, string propertyName)
		{
			DoExecute("GisCreateValueListFilter", new object[] {filter, propertyName});
		}

		public void DecomposeGeometry(string list)
		{
			DoExecute("GisDecomposeGeometry", new object[] {list});
		}

		/// <summary>
		/// Forwards the datum name and ten doubles in a fixed order (re, rp, dx, dy, dz, ex, ey,
		/// ez, m, pm). Swapping any two compiles cleanly and changes the datum the command
		/// receives.
		/// </summary>
		public void DefineNolDatum(string datum, double re, double rp, double dx, double dy, double dz, double ex, double ey, double ez, double m, double pm)
		{
			DoExecute("GisDefineNolDatum", new object[] {datum, re, rp, dx, dy, dz, ex, ey, ez, m, pm});
		}

		public void DefineNolObject(string aclass, string aname, string @implicit)
		{
			DoExecute("GisDefineNolObject", new object[] {aclass, aname, @implicit});
		}

		public void DefineNolPrintTemplate(string ptemplate)
		{
			DoExecute("GisDefineNolPrintTemplate", new object[] {ptemplate});
		}

		/// <summary>
		/// Sends the CRS name and an int code. GetPrjCode sends a CRS name and unboxes an int
		/// result.
		/// </summary>
		public void DefineNolPrj(string crs, int epsg)
		{
			DoExecute("GisDefineNolPrj", new object[] {crs, epsg});
		}

		public void DefineNolPrjLatLon(string crs, double lat, double lon, string datum, int bDeg)
		{
			DoExecute("GisDefineNolPrjLatLon", new object[] {crs, lat, lon, datum, bDeg});
		}

		/// <summary>
		/// Nine arguments are forwarded with the datum string in the fourth slot, between lon and
		/// f0.
		/// </summary>
		public void DefineNolPrjTm(string crs, double lat, double lon, string datum, double f0, double cx, double cy, double cz, double tometre)
		{
			DoExecute("GisDefineNolPrjTm", new object[] {crs, lat, lon, datum, f0, cx, cy, cz, tometre});
		}

		public void DefineNolView(string view)
		{
			DoExecute("GisDefineNolView", new object[] {view});
		}

		/// <summary>
		/// A vertex is addressed by geometry number and point number. GetGeomNumPt returns an int
		/// count for the same geometry number, and SetGeomPt and GetGeomPt use the same nGeom, nPt
		/// pair.
		/// </summary>
		public void DeleteGeomPt(int nGeom, int nPt)
		{
			DoExecute("GisDeleteGeomPt", new object[] {nGeom, nPt});
		}

		public void DeleteNolObject(int nPos, string aclass, string name)
		{
			DoExecute("GisDeleteNolObject", new object[] {nPos, aclass, name});
		}

		public void DeleteRecordset(string rs)
		{
			DoExecute("GisDeleteRecordset", new object[] {rs});
		}

		public void DescribeProperty(string prop, string desc)
		{
			DoExecute("GisDescribeProperty", new object[] {prop, desc});
		}

		/// <summary>
		/// Parameterless commands pass a new empty array rather than null, so DoExecute always
		/// receives an array.
		/// </summary>
		public void DisconnectGps()
		{
			DoExecute("GisDisconnectGps", new object[] {});
		}

		public void DropColumn(int nDataset, string column)
		{
			DoExecute("GisDropColumn", new object[] {nDataset, column});
		}

		public void DropColumnIndex(int nDataset, string column)
		{
			DoExecute("GisDropColumnIndex", new object[] {nDataset, column});
		}

		public void EmptyGroup()
		{
			DoExecute("GisEmptyGroup", new object[] {});
		}

		public void ExplodeGroup(string list)
		{
			DoExecute("GisExplodeGroup", new object[] {list});
		}

		public void ExplodeOverlayTheme(int pos, int nTheme, double s)
		{
			DoExecute("GisExplodeOverlayTheme", new object[] {pos, nTheme, s});
		}

		/// <summary>
		/// The crs string is sent as an argument and nothing is returned. Any projection result
		/// from this command is not passed back through this method.
		/// </summary>
		public void GetDatasetPrj(int nDataset, string crs)
		{
			DoExecute("GisGetDatasetPrj", new object[] {nDataset, crs});
		}

		/// <summary>
		/// Like GetDatasetPrj, this is a void call that sends a name string alongside the overlay
		/// position. No value is returned to the caller.
		/// </summary>
		public void GetOverlayFilter(int pos, string filter)
		{
			DoExecute("GisGetOverlayFilter", new object[] {pos, filter});
		}

		public void GetOverlaySchema(int pos, string schema)
		{
			DoExecute("GisGetOverlaySchema", new object[] {pos, schema});
		}

		public void GetOverlayTheme(int pos, string theme, int nTheme)
		{
			DoExecute("GisGetOverlayTheme", new object[] {pos, theme, nTheme});
		}

		public void GetViewPrj(string projection)
		{
			DoExecute("GisGetViewPrj", new object[] {projection});
		}

		public void ImportDataset(string dataset, int pos)
		{
			DoExecute("GisImportDataset", new object[] {dataset, pos});
		}

		public void InsertSchemaColumn(string formula, int nColumn)
		{
			DoExecute("GisInsertSchemaColumn", new object[] {formula, nColumn});
		}

		public void LoadSchema(string schema)
		{
			DoExecute("GisLoadSchema", new object[] {schema});
		}

		public void MoveCursorToBegin(string cursor)
		{
			DoExecute("GisMoveCursorToBegin", new object[] {cursor});
		}

		public void MoveCursorToEnd(string cursor)
		{
			DoExecute("GisMoveCursorToEnd", new object[] {cursor});
		}

		/// <summary>
		/// Sends the list name, three offsets, then a and s in that order. CreateInsert uses a
		/// similar a, s tail after its block name.
		/// </summary>
		public void MoveList(string list, double x, double y, double z, double a, double s)
		{
			DoExecute("GisMoveList", new object[] {list, x, y, z, a, s});
		}

		public void NolCreate(string filename)
		{
			DoExecute("GisNolCreate", new object[] {filename});
		}

		/// <summary>
		/// The int own flag is boxed as given. OwnDataset sends the same kind of flag with a
		/// dataset name instead of a position.
		/// </summary>
		public void NolOwn(int nPos, int bOwn)
		{
			DoExecute("GisNolOwn", new object[] {nPos, bOwn});
		}

		public void NolSave(int nPos)
		{
			DoExecute("GisNolSave", new object[] {nPos});
		}

		/// <summary>
		/// The bookmark is typed object and boxed with no conversion, so whatever value the caller
		/// holds reaches the command as is.
		/// </summary>
		public void OpenCursorDatasetItem(int nDataset, object bookmark)
		{
			DoExecute("GisOpenCursorDatasetItem", new object[] {nDataset, bookmark});
		}

		public void OpenDatasetItem(string dataset, int id)
		{
			DoExecute("GisOpenDatasetItem", new object[] {dataset, id});
		}

		public void OpenExistingDatasetItem(int nDataset, int id)
		{
			DoExecute("GisOpenExistingDatasetItem", new object[] {nDataset, id});
		}

		/// <summary>
		/// This is one of three ways to create a named cursor, alongside OpenOverlayCursor and
		/// OpenSortedCursor. Later calls such as MoveCursor, GetCursorField* and CloseCursor refer
		/// to it only by this name.
		/// </summary>
		public void OpenListCursor(string cursor, string list, string fields)
		{
			DoExecute("GisOpenListCursor", new object[] {cursor, list, fields});
		}

		public void OpenOverlayCursor(string cursor, int pos, string fields, int bForwardOnly)
		{
			DoExecute("GisOpenOverlayCursor", new object[] {cursor, pos, fields, bForwardOnly});
		}

		public void OpenOverlayItem(int pos, int id)
		{
			DoExecute("GisOpenOverlayItem", new object[] {pos, id});
		}

		/// <summary>
		/// Takes the name of an existing cursor as its source, so the source cursor must already
		/// have been opened under that name.
		/// </summary>
		public void OpenSortedCursor(string cursor, string sourceCursor, int nField, int bAscending)
		{
			DoExecute("GisOpenSortedCursor", new object[] {cursor, sourceCursor, nField, bAscending});
		}

		public void OwnDataset(string dataset, int bOwn)
		{
			DoExecute("GisOwnDataset", new object[] {dataset, bOwn});
		}

		public void PauseGpsReplay()
		{
			DoExecute("GisPauseGpsReplay", new object[] {});
		}

		public void PhotoGrid()
		{
			DoExecute("GisPhotoGrid", new object[] {});
		}

		public void PlaceGroup(double x, double y, double z)
		{
			DoExecute("GisPlaceGroup", new object[] {x, y, z});
		}

		public void RecallNolView(string view)
		{
			DoExecute("GisRecallNolView", new object[] {view});
		}

		public void RefreshOverlayJoinTable(int pos)
		{
			DoExecute("GisRefreshOverlayJoinTable", new object[] {pos});
		}

		public void RegisterGroupType(string clsName)
		{
			DoExecute("GisRegisterGroupType", new object[] {clsName});
		}

		public void RemoveAtt(string mnem)
		{
			DoExecute("GisRemoveAtt", new object[] {mnem});
		}

		public void RemoveListAtt(string list, string mnem)
		{
			DoExecute("GisRemoveListAtt", new object[] {list, mnem});
		}

		public void RemoveSchemaColumn(int nColumn)
		{
			DoExecute("GisRemoveSchemaColumn", new object[] {nColumn});
		}

		/// <summary>
		/// The replay file, rate and flags are forwarded. PauseGpsReplay and StopGpsReplay take no
		/// arguments, so they cannot name a particular replay.
		/// </summary>
		public void ReplayGpsLog(string filename, int replayrate, int flags)
		{
			DoExecute("GisReplayGpsLog", new object[] {filename, replayrate, flags});
		}

		public void SaveBitmap(string filename, int typeBitmap)
		{
			DoExecute("GisSaveBitmap", new object[] {filename, typeBitmap});
		}

		public void SaveDataset(string dataset)
		{
			DoExecute("GisSaveDataset", new object[] {dataset});
		}

		public void SetAxesPrj(string crs)
		{
			DoExecute("GisSetAxesPrj", new object[] {crs});
		}

		/// <summary>
		/// Sends filter, class, int flag and clause text. CreateCombinedFilter takes only the
		/// filter name.
		/// </summary>
		public void SetCombinedFilterClause(string filter, string aclass, int flag, string clause)
		{
			DoExecute("GisSetCombinedFilterClause", new object[] {filter, aclass, flag, clause});
		}

		public void SetDatasetPrj(int nDataset, string crs)
		{
			DoExecute("GisSetDatasetPrj", new object[] {nDataset, crs});
		}

		/// <summary>
		/// Sends the geometry number, the point number, then x, y, z. The point is addressed the
		/// same way as in DeleteGeomPt and GetGeomPt.
		/// </summary>
		public void SetGeomPt(int nGeom, int nPt, double x, double y, double z)
		{
			DoExecute("GisSetGeomPt", new object[] {nGeom, nPt, x, y, z});
		}

		public void SetGeomSegBulge(int nGeom, int nSeg, double bulge)
		{
			DoExecute("GisSetGeomSegBulge", new object[] {nGeom, nSeg, bulge});
		}

		/// <summary>
		/// The SetList* family shares the list, propertyName, value layout. Only the declared type
		/// of value differs (double, string formula, int, object or string), and it is boxed
		/// according to that declared type.
		/// </summary>
		public void SetListFlt(string list, string propertyName, double value)
		{
			DoExecute("GisSetListFlt", new object[] {list, propertyName, value});
		}

		public void SetListFormula(string list, string propertyName, string formula)
		{
			DoExecute("GisSetListFormula", new object[] {list, propertyName, formula});
		}

		public void SetListInt(string list, string propertyName, int value)
		{
			DoExecute("GisSetListInt", new object[] {list, propertyName, value});
		}

		/// <summary>
		/// Because value is typed object, its runtime type goes through unchanged. Calling this
		/// with an int boxes an int, and with a double boxes a double.
		/// </summary>
		public void SetListProperty(string list, string propertyName, object value)
		{
			DoExecute("GisSetListProperty", new object[] {list, propertyName, value});
		}

		public void SetListStr(string list, string propertyName, string value)
		{
			DoExecute("GisSetListStr", new object[] {list, propertyName, value});
		}

		/// <summary>
		/// The join takes the overlay position, recordset, formula and table column, with the int
		/// flag last. RefreshOverlayJoinTable takes only the position.
		/// </summary>
		public void SetOverlayJoinTable(int pos, string rs, string formula, string tablecolumn, int bOneToMany)
		{
			DoExecute("GisSetOverlayJoinTable", new object[] {pos, rs, formula, tablecolumn, bOneToMany});
		}

		public void SetOverlaySchema(int pos, string schema)
		{
			DoExecute("GisSetOverlaySchema", new object[] {pos, schema});
		}

		public void SetPhotoWorldCentre(double x, double y, double z)
		{
			DoExecute("GisSetPhotoWorldCentre", new object[] {x, y, z});
		}

		/// <summary>
		/// Sends the unit name string and an int count of places.
		/// </summary>
		public void SetUnits(string units, int places)
		{
			DoExecute("GisSetUnits", new object[] {units, places});
		}

		public void StartGpsLog(string filename)
		{
			DoExecute("GisStartGpsLog", new object[] {filename});
		}

		public void StopGpsLog()
		{
			DoExecute("GisStopGpsLog", new object[] {});
		}

		public void StopGpsReplay()
		{
			DoExecute("GisStopGpsReplay", new object[] {});
		}

		public void StoreSchema(string schema)
		{
			DoExecute("GisStoreSchema", new object[] {schema});
		}

		public void UpdateCursorItem(string cursor)
		{
			DoExecute("GisUpdateCursorItem", new object[] {cursor});
		}

		/// <summary>
		/// Export, ExportRaster and Publish share the class name, filename, parameters layout.
		/// ExportList puts the list name before the same three strings.
		/// </summary>
		public void Export(string clsExport, string filename, string parameters)
		{
			DoExecute("GisExport", new object[] {clsExport, filename, parameters});
		}

		public void ExportBds(string filename, int precision)
		{
			DoExecute("GisExportBds", new object[] {filename, precision});
		}

		/// <summary>
		/// The int flag comes before the width and height. ExportGif, ExportJpeg and ExportPng omit
		/// it and send only filename, w and h.
		/// </summary>
		public void ExportBmp(string filename, int bMono, int w, int h)
		{
			DoExecute("GisExportBmp", new object[] {filename, bMono, w, h});
		}

		public void ExportCursorDataset(string filename, int pos)
		{
			DoExecute("GisExportCursorDataset", new object[] {filename, pos});
		}

		public void ExportGif(string filename, int w, int h)
		{
			DoExecute("GisExportGif", new object[] {filename, w, h});
		}

		public void ExportJpeg(string filename, int w, int h)
		{
			DoExecute("GisExportJpeg", new object[] {filename, w, h});
		}

		public void ExportList(string list, string clsExport, string filename, string parameters)
		{
			DoExecute("GisExportList", new object[] {list, clsExport, filename, parameters});
		}

		/// <summary>
		/// ExportOverlayPdf puts the overlay position after the filename, while ExportPdf goes
		/// straight to the paper format.
		/// </summary>
		public void ExportOverlayPdf(string filename, int pos, string paperFormat, string parameters)
		{
			DoExecute("GisExportOverlayPdf", new object[] {filename, pos, paperFormat, parameters});
		}

		public void ExportPdf(string filename, string paperFormat, string parameters)
		{
			DoExecute("GisExportPdf", new object[] {filename, paperFormat, parameters});
		}

		public void ExportPng(string filename, int w, int h)
		{
			DoExecute("GisExportPng", new object[] {filename, w, h});
		}

		public void ExportRaster(string clsExport, string filename, string parameters)
		{
			DoExecute("GisExportRaster", new object[] {clsExport, filename, parameters});
		}

		/// <summary>
		/// Export
		/// </summary>
		public void ExportWmf(string filename)
		{
			// Sends the filename only, with no size arguments, unlike the other raster exports
			// here.
			DoExecute("GisExportWmf", new object[] {filename});
		}

		/// <summary>
		/// Width and height are followed by two ints, tiffType and the normalised flag, in that
		/// order.
		/// </summary>
		public void ExportTiff(string filename, int w, int h, int tiffType, int bNormalised)
		{
			DoExecute("GisExportTiff", new object[] {filename, w, h, tiffType, bNormalised});
		}

		/// <summary>
		/// Publish information
		/// </summary>
		public void Publish(string clsPublish, string filename, string parameters)
		{
			DoExecute("GisPublish", new object[] {clsPublish, filename, parameters});
		}

		/// <summary>
		/// The int redraw code comes before two 3D corners, given as x1, y1, z1 followed by x2, y2,
		/// z2.
		/// </summary>
		public void RedrawExtent(int redrawcode, double x1, double y1, double z1, double x2, double y2, double z2)
		{
			DoExecute("GisRedrawExtent", new object[] {redrawcode, x1, y1, z1, x2, y2, z2});
		}

		public void ShowNolObjectDialog(int nPos, string aclass, string name, int bReadonly)
		{
			DoExecute("GisShowNolObjectDialog", new object[] {nPos, aclass, name, bReadonly});
		}

		public void Snap(double x, double y, double z)
		{
			DoExecute("GisSnap", new object[] {x, y, z});
		}

		/// <summary>
		/// Request methods unbox or cast what DoRequest returns. Casting to string yields null when
		/// the result is null. Casting to int or double throws NullReferenceException on null, and
		/// InvalidCastException when the boxed type differs exactly, for example a boxed long cast
		/// to int.
		/// </summary>
		public string DefineRecordset(string rs, string connect, string tables, string columns, string aliases, string sqlwhere)
		{
			return (string)DoRequest("GisDefineRecordset$", new object[] {rs, connect, tables, columns, aliases, sqlwhere});
		}

		/// <summary>
		/// Execute an SQL statement
		/// </summary>
		/// <param name="sql">can be any SQL statement including select, insert, update, create and drop</param>
		public string Execute(string sql)
		{
			// The SQL text goes through unchanged as the only argument, and the result is cast to
			// string.
			return (string)DoRequest("GisExecute$", new object[] {sql});
		}

		/// <summary>
		/// Both this and IsColumnIndexed end in '%' while FindExternalDataset ends in '&amp;'. All
		/// three unbox to int, so the boxed result must be exactly an int for the cast to succeed.
		/// </summary>
		public int FindDatasetOverlay(int nDataset, int pos, int bForwards)
		{
			return (int)DoRequest("GisFindDatasetOverlay%", new object[] {nDataset, pos, bForwards});
		}

		public int FindExternalDataset(string dataset)
		{
			return (int)DoRequest("GisFindExternalDataset&", new object[] {dataset});
		}

		/// <summary>
		/// Parameterless requests pass an empty array. The result must be a boxed double, because a
		/// boxed int here would throw InvalidCastException on unboxing.
		/// </summary>
		public double GetAxesAngle()
		{
			return (double)DoRequest("GisGetAxesAngle#", new object[] {});
		}

		public string GetBlobExtent(string blob, string crs, int fmt)
		{
			return (string)DoRequest("GisGetBlobExtent$", new object[] {blob, crs, fmt});
		}

		/// <summary>
		/// Get the current class list of a filter of type Class Tree
		/// </summary>
		/// <param name="filter">The name of the filter</param>
		/// <returns>contains the current class list</returns>
		public string GetClassTreeFilterValues(string filter)
		{
			return (string)DoRequest("GisGetClassTreeFilterValues$", new object[] {filter});
		}
		/// <summary>
		/// Return a string of items, block inserts and text labels, within <paramref name="r"/> of the position <paramref name="x"/>, <paramref name="y"/>, sorted to nearest
		/// </summary>
		public string GetClosestPt(double x, double y, double r)
		{
			// x, y and r are boxed as doubles in that order. GetClosestVertex and Snap2D use the
			// same leading x, y, r layout.
			return (string)DoRequest("GisGetClosestPt$", new object[] {x, y, r});
		}

		public string GetClosestVertex(double x, double y, double r)
		{
			return (string)DoRequest("GisGetClosestVertex$", new object[] {x, y, r});
		}

		public string GetCoordExtent(string coordClass, string coord)
		{
			return (string)DoRequest("GisGetCoordExtent$", new object[] {coordClass, coord});
		}

		public string GetCursorFieldDescription(string cursor, int nField)
		{
			return (string)DoRequest("GisGetCursorFieldDescription$", new object[] {cursor, nField});
		}

		public double GetCursorFieldFlt(string cursor, int nField)
		{
			return (double)DoRequest("GisGetCursorFieldFlt#", new object[] {cursor, nField});
		}

		public string GetCursorFieldFormula(string cursor, int nField)
		{
			return (string)DoRequest("GisGetCursorFieldFormula$", new object[] {cursor, nField});
		}

		public int GetCursorFieldInt(string cursor, int nField)
		{
			return (int)DoRequest("GisGetCursorFieldInt&", new object[] {cursor, nField});
		}

		public string GetCursorFieldStatistics(string cursor, int nField)
		{
			return (string)DoRequest("GisGetCursorFieldStatistics$", new object[] {cursor, nField});
		}

		public string GetCursorFieldStr(string cursor, int nField)
		{
			return (string)DoRequest("GisGetCursorFieldStr$", new object[] {cursor, nField});
		}

		/// <summary>
		/// Unlike the typed getters beside it, this returns the raw object from DoRequest without a
		/// cast, so a null or any boxed type reaches the caller without an exception.
		/// </summary>
		public object GetCursorFieldValue(string cursor, int nField)
		{
			return DoRequest("GisGetCursorFieldValue@", new object[] {cursor, nField});
		}

		/// <summary>
		/// Sends the cursor name, separator and nullValue. GetCursorValues adds a field number and
		/// nDelta before the same separator and nullValue pair.
		/// </summary>
		public string GetCursorFieldValues(string cursor, string separator, string nullValue)
		{
			return (string)DoRequest("GisGetCursorFieldValues$", new object[] {cursor, separator, nullValue});
		}

		public string GetCursorValues(string cursor, int nField, int nDelta, string separator, string nullValue)
		{
			return (string)DoRequest("GisGetCursorValues$", new object[] {cursor, nField, nDelta, separator, nullValue});
		}

		public int GetDataset()
		{
			return (int)DoRequest("GisGetDataset&", new object[] {});
		}

		/// <summary>
		/// Sends a dataset number and a container number, and unboxes the result as an int.
		/// </summary>
		public int GetDatasetContainer(int nDataset, int nContainer)
		{
			return (int)DoRequest("GisGetDatasetContainer&", new object[] {nDataset, nContainer});
		}

		public string GetDatasetExtent(int nDataset)
		{
			return (string)DoRequest("GisGetDatasetExtent$", new object[] {nDataset});
		}

		/// <summary>
		/// Get the drawn extent of a map view in print output
		/// </summary>
		/// <returns>the X, Y, and Z coordinates of a bounding box surrounding the 3D extent</returns>
		public string GetDrawExtent()
		{
			// The extent comes back as an uncast string, so callers split it themselves.
			// GetExtent, GetDatasetExtent and GetListExtent also return strings.
			return (string)DoRequest("GisGetDrawExtent$", new object[] {});
		}

		public string GetExtent()
		{
			return (string)DoRequest("GisGetExtent$", new object[] {});
		}

		public double GetGeomAngleFromLength(int nGeom, double arclen)
		{
			// Sends the geometry number and an arc length, and unboxes a double.
			// GetGeomPosFromLength and GetGeomTgtFromLength send the same pair but return strings.
			return (double)DoRequest("GisGetGeomAngleFromLength#", new object[] {nGeom, arclen});
		}

		public int GetGeomDim(int nGeom)
		{
			return (int)DoRequest("GisGetGeomDim&", new object[] {nGeom});
		}

		/// <summary>
		/// Returns a comma-separated list of intersection arcs, which are formatted as '<c>arclenFromStart,arclenFromEnd,x,y,z</c>'.
		/// </summary>
		public string GetGeomIntersections(int nGeom, string list)
		{
			// The list name is sent as a string and the combined result comes back as one string,
			// which callers split themselves.
			return (string)DoRequest("GisGetGeomIntersections$", new object[] {nGeom, list});
		}

		public double GetGeomLength(int nGeom)
		{
			return (double)DoRequest("GisGetGeomLength#", new object[] {nGeom});
		}

		public double GetGeomLengthUpto(int nGeom, double arclenStart, double x, double y, double z)
		{
			// The start arc length comes before the x, y, z point, so the geometry number, start
			// and point occupy five positional slots.
			return (double)DoRequest("GisGetGeomLengthUpto#", new object[] {nGeom, arclenStart, x, y, z});
		}

		public int GetGeomNumPt(int nGeom)
		{
			return (int)DoRequest("GisGetGeomNumPt&", new object[] {nGeom});
		}

		public int GetGeomNumSeg(int nGeom)
		{
			return (int)DoRequest("GisGetGeomNumSeg&", new object[] {nGeom});
		}

		public string GetGeomPosFromLength(int nGeom, double arclen)
		{
			return (string)DoRequest("GisGetGeomPosFromLength$", new object[] {nGeom, arclen});
		}

		public string GetGeomPt(int nGeom, int nPt)
		{
			return (string)DoRequest("GisGetGeomPt$", new object[] {nGeom, nPt});
		}

		public string GetGeomSegAxis(int nGeom, int nSeg)
		{
			return (string)DoRequest("GisGetGeomSegAxis$", new object[] {nGeom, nSeg});
		}

		public double GetGeomSegBulge(int nGeom, int nSeg)
		{
			return (double)DoRequest("GisGetGeomSegBulge#", new object[] {nGeom, nSeg});
		}

		public int GetGeomSegShape(int nGeom, int nSeg)
		{
			// The '%' request unboxes to int and takes nGeom and nSeg in the same order as
			// GetGeomSegAxis, GetGeomSegBulge and SetGeomSegBulge.
			return (int)DoRequest("GisGetGeomSegShape%", new object[] {nGeom, nSeg});
		}

		/// <summary>
		/// Returns the first intersection arc along the geometry <paramref name="nGeom"/> that starts at arclenStart, or -1.0 if there are no more intersections.
		/// </summary>
		public double GetGeomSelfIntersection(int nGeom, double arclenStart)
		{
			// The sentinel comes back as a double, so callers compare against -1.0 after the
			// unboxing cast succeeds.
			return (double)DoRequest("GisGetGeomSelfIntersection#", new object[] {nGeom, arclenStart});
		}

		public string GetGeomTgtFromLength(int nGeom, double arclen)
		{
			return (string)DoRequest("GisGetGeomTgtFromLength$", new object[] {nGeom, arclen});
		}

		public string GetGpsPosition()
		{
			return (string)DoRequest("GisGetGpsPosition$", new object[] {});
		}

		public string GetHook()
		{
			// The verbatim @ prefix has no effect here because the literal contains no backslashes
			// or quotes, so it is the same string as a plain literal.
			return (string)DoRequest(@"GisGetHook$", new object[] {});
		}

		public string GetImplicitNolObject(string aclass, string aname)
		{
			return (string)DoRequest("GisGetImplicitNolObject$", new object[] {aclass, aname});
		}

		/// <summary>
		/// Given a filter of type Layer Code Filter, returns a string of the header filter represented by that filter
		/// </summary>
		/// <param name="filter">specifies name of a filter of type Layer Code Filter</param>
		public string GetLayerFilterValues(string filter)
		{
			return (string)DoRequest("GisGetLayerFilterValues$", new object[] {filter});
		}

		public string GetLinkFilterIds(string filter)
		{
			return (string)DoRequest("GisGetLinkFilterIds$", new object[] {filter});
		}

		public string GetListDetails(string list)
		{
			return (string)DoRequest("GisGetListDetails$", new object[] {list});
		}

		public string GetListExtent(string list)
		{
			return (string)DoRequest("GisGetListExtent$", new object[] {list});
		}

		public double GetListItemFlt(string list, int n, string propertyName)
		{
			return (double)DoRequest("GisGetListItemFlt#", new object[] {list, n, propertyName});
		}

		public int GetListItemInt(string list, int n, string propertyName)
		{
			return (int)DoRequest("GisGetListItemInt&", new object[] {list, n, propertyName});
		}

		/// <summary>
		/// Like GetCursorFieldValue, this returns the object from DoRequest without a cast. The
		/// Flt, Int and Str variants beside it cast instead, and throw if the boxed type differs.
		/// </summary>
		public object GetListItemProperty(string list, int n, string propertyName)
		{
			return DoRequest("GisGetListItemProperty@", new object[] {list, n, propertyName});
		}

		public string GetListItemStr(string list, int n, string propertyName)
		{
			return (string)DoRequest("GisGetListItemStr$", new object[] {list, n, propertyName});
		}

		public int GetNumCursorFields(string cursor)
		{
			return (int)DoRequest("GisGetNumCursorFields&", new object[] {cursor});
		}

		public int GetNumGeom()
		{
			return (int)DoRequest("GisGetNumGeom&", new object[] {});
		}

		public string GetPhotoWorldPos(double paperX, double paperY)
		{
			return (string)DoRequest("GisGetPhotoWorldPos$", new object[] {paperX, paperY});
		}

		public int GetPrjCode(string crs)
		{
			return (int)DoRequest("GisGetPrjCode&", new object[] {crs});
		}

		public double GetPrjScaleAtCentre(string crs)
		{
			return (double)DoRequest("GisGetPrjScaleAtCentre#", new object[] {crs});
		}

		public string GetPropertyFilterFormula(string filter)
		{
			return (string)DoRequest("GisGetPropertyFilterFormula$", new object[] {filter});
		}

		public string GetShapeExtent(string shape)
		{
			return (string)DoRequest("GisGetShapeExtent$", new object[] {shape});
		}

		public string GetValueListFilterProperty(string filter)
		{
			return (string)DoRequest("GisGetValueListFilterProperty$", new object[] {filter});
		}

		public string GetValueListFilterValues(string filter)
		{
			return (string)DoRequest("GisGetValueListFilterValues$", new object[] {filter});
		}

		public int IsColumnIndexed(int nDataset, string column)
		{
			// Yes or no style answers such as this and IsGeomClockwise and IsGeomClosed come back
			// as int rather than bool, so callers compare the number themselves.
			return (int)DoRequest("GisIsColumnIndexed%", new object[] {nDataset, column});
		}

		public int IsGeomClockwise(int nGeom)
		{
			return (int)DoRequest("GisIsGeomClockwise%", new object[] {nGeom});
		}

		public int IsGeomClosed(int nGeom)
		{
			return (int)DoRequest("GisIsGeomClosed%", new object[] {nGeom});
		}

		/// <summary>
		/// Convert a distance in linear units defined in a string to a distance in metres
		/// </summary>
		/// <param name="s">a string containing a distance with the units as
		/// inches (in), feet (ft), metres (m), millimetres (mm), centimetres (cm), yards (yd), miles (ml), kilometres (kml), chains (ch), links (li), link/chains, rods (rd), perches (pr), poles (pl), furlongs (fur), twips (twp)</param>
		/// <returns>the distance in metres</returns>
		public double MetreFromStr(string s)
		{
			// The text, including its unit suffix, goes to the command unparsed. Only the result
			// is handled here, unboxed to double.
			return (double)DoRequest("GisMetreFromStr#", new object[] {s});
		}

		public int MoveCursor(string cursor, int nDelta)
		{
			// Sends the cursor name and an int step, and unboxes the int result. MoveCursorToBegin
			// and MoveCursorToEnd send only the name and return nothing.
			return (int)DoRequest("GisMoveCursor&", new object[] {cursor, nDelta});
		}

		public int ScanGeometry(string list, int geomTest, int geomMode, string filter, string locus)
		{
			// The order list, geomTest, geomMode, filter, locus is fixed. The locus comes last, so
			// it matches the name given to CreateLocusFromItem only by string value.
			return (int)DoRequest("GisScanGeometry&", new object[] {list, geomTest, geomMode, filter, locus});
		}

		public string Snap2D(double x, double y, double r, int bEditOnly, string codes, string filter, string locus)
		{
			// Extends the x, y, r layout with an int switch and three strings, codes, filter and
			// locus, and returns an uncast string result.
			return (string)DoRequest("GisSnap2D$", new object[] {x, y, r, bEditOnly, codes, filter, locus});
		}

		/// <summary>
		/// The distance is boxed as a double, followed by two int switches. MetreFromStr goes the
		/// other way, sending a string and unboxing a double.
		/// </summary>
		public string StrFromMetre(double metre, int ndim, int showunits)
		{
			return (string)DoRequest("GisStrFromMetre$", new object[] {metre, ndim, showunits});
		}
	}
}
