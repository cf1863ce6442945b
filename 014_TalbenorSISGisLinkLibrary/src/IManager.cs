/*
 * Declares the full command set of a GIS Link manager as one interface, with no code of its own.
 * Members fall into void commands and queries that return a double, int, string or object.
 * Positions and indexes such as overlay pos, nDataset, nGeom, nColumn and nPos are ints. Lists,
 * cursors, filters, themes, schemas, recordsets and projections are named by strings. Extents,
 * points and similar compound results come back as strings. SplitExtent and SplitPos are the only
 * members that hand numbers back through out parameters.
 */
using System;
namespace Talbenor.SIS.GisLink.Library {

	/// <summary>
	/// Because it extends IDisposable, any implementation must provide Dispose. Code holding an
	/// IManager should dispose it when finished, for example with a using statement.
	/// </summary>
	public interface IManager : IDisposable {
		/// <summary>
		/// Lists are identified only by a string name. No member here returns a list handle, so
		/// every list operation must be given the same name the list was created under.
		/// </summary>
		void AddToList( string list);
		/// <summary>
		/// BulgeTo puts the angle first and takes only x and y. LineTo and MoveTo take x, y and z,
		/// so the three are not interchangeable by position.
		/// </summary>
		void BulgeTo( double angle,  double x,  double y);
		void ChangeFeatureFilter( string filter,  int fcode,  int flag);
		void ChangeLocusTestMode( string locus,  int geomTest,  int geomMode);
		/// <summary>
		/// The output projection comes before the input one. Swapping the two strings still
		/// compiles, because both are plain strings.
		/// </summary>
		void ChangePrjUnits( string prjOut,  string prjIn,  int mode,  double dSize);
		void ChangeValueListFilter( string filter,  int flag,  string listval);
		/// <summary>
		/// Every cursor member takes the cursor as a string name, including the open, move, read,
		/// update and close calls.
		/// </summary>
		void CloseCursor( string cursor);
		void CloseDataset( string filename);
		void CloseIndexDatasetTile( int nDataset,  string tilename);
		void CloseItem();
		/// <summary>
		/// The output name comes first, then the two inputs, then an int mode. CombineLists below
		/// follows the same order.
		/// </summary>
		void CombineFilter( string filterOutput,  string filter1,  string filter2,  int mode);
		void CombineLists( string listOutput,  string list1,  string list2,  int mode);
		void CompactDataset( int nDataset);
		void ComposeEx( string name);
		void Compose();
		void ConnectGps( string port,  int baudrate,  int databits,  int parity,  int stopbits,  int flags);
		void CopyListItems( string list);
		void CopyThemeComponent( int componentTo,  int componentFrom,  string theme);
		void CreateAreaFromLines( string list,  int bDelete,  int createOption);
		void CreateBackdropOverlay( int pos,  string backdrop);
		void CreateBarTheme( int nBlocks);
		void CreateBds( string filename);
		/// <summary>
		/// The area is given as two corners (x1, y1) and (x2, y2), followed by two int flags rather
		/// than bools.
		/// </summary>
		void CreateBitmap( string filename,  double x1,  double y1,  double x2,  double y2,  int bLinked,  int bStretch);
		/// <summary>
		/// The first corner and the height come before the text, and the second corner comes after
		/// it. A positional call has to keep that split.
		/// </summary>
		void CreateBoxLabel( double x1,  double y1,  double z1,  double h,  string text,  double x2,  double y2,  double z2);
		void CreateBoxText( double x,  double y,  double z,  double h,  string text);
		void CreateCircle( double x,  double y,  double z,  double r);
		void CreateClassTreeFilter( string filter,  string formula);
		void CreateColumn( int nDataset,  int nColumn);
		void CreateColumnIndex( int nDataset,  string column);
		void CreateCombinedFilter( string filter);
		void CreateComposition( string name);
		void CreateDataSourceOverlay( int pos,  string clsDataSource,  string parameters);
		/// <summary>
		/// The blob overlay takes eleven positional arguments, most of them ints prefixed nf, with
		/// the double span last. C# named arguments help keep the int fields in their right places.
		/// </summary>
		void CreateDbBlobOverlay( int pos,  string prj,  string rs,  int fmt,  int nfBlob,  int nfId,  int nfVer,  int nfSr,  int nfSlMin,  int nfSlMax,  double span);
		void CreateDbOverlay( int pos,  int unused,  int bTransact,  string connect,  string tableItem,  string prj,  int fmt,  double span);
		void CreateDbPointOverlay( int pos,  string prj,  string rs,  string aclass,  int nfX,  int nfY,  int nfId,  int nfSr,  int nfZ,  int nfUnused,  double span);
		void CreateDotTheme( string formula);
		void CreateEllipse( double x1,  double y1,  double x2,  double y2);
		void CreateFeatureFilter( string filter,  string ftable);
		/// <summary>
		/// The overlay members that read from one position and produce another take oldPos first
		/// and newPos second. This holds here and in CreatePhaseOverlay and ReorderOverlay.
		/// </summary>
		void CreateFilteredOverlay( int oldPos,  int newPos,  string filter,  string locus);
		void CreateGraduatedTheme( string formula);
		void CreateGraticule( double x1,  double y1,  double x2,  double y2);
		void CreateGroup( string groupType);
		void CreateGroupFromItems( string list,  int bDelete,  string groupType);
		void CreateIdb( string filename,  string schema);
		void CreateIndexCoverage( string list,  string tilename,  string namer,  double x1,  double y1,  double x2,  double y2);
		void CreateIndexOverlay( int pos,  string tilename,  string namer,  int flags);
		void CreateIndividualTheme( string formula,  int nValues);
		void CreateIndividualThemeFromFeatureTable( string ftable,  string codes);
		void CreateInsert( double x,  double y,  double z,  string blk,  double a,  double s);
		void CreateInternalOverlay( string overlay,  int pos);
		void CreateItem( string blob,  string prj,  int fmt);
		void CreateKeyMap( double x1,  double y1,  double x2,  double y2,  string list,  string backdrop,  string view);
		void CreateLabelTheme( string formula);
		void CreateLayerFilter( string filter,  string layers);
		void CreateLineText( string text);
		void CreateLinkFilter( string filter,  string idlist);
		void CreateListFromOverlay( int pos,  string list);
		void CreateLocusFromItem( string locus,  int geomTest,  int geomMode);
		void CreateNorthPoint( double x,  double y,  double z,  string shape,  double s);
		void CreateOpenGisSqlOverlay( int pos,  string connect,  string ftable,  string gtable);
		void CreatePhaseOverlay( int oldPos,  int newPos);
		void CreatePhoto( double x1,  double y1,  double x2,  double y2);
		void CreatePieTheme( int nSlices);
		void CreatePoint( double x,  double y,  double z,  string shape,  double a,  double s);
		void CreatePropertyFilter( string filter,  string formula);
		void CreateRangeTheme( string formula,  int nRanges);
		void CreateRectangle( double x1,  double y1,  double x2,  double y2);
		void CreateReliefTheme( string colset);
		void CreateScaleBar( double x,  double y,  double z,  string shape,  double a);
		void CreateText( double x,  double y,  double z,  string text);
		void CreateValueListFilter( string filter,  string propertyName);
		void DecomposeGeometry( string list);
		/// <summary>
		/// After the name come ten doubles of one type. A positional call that shifts one value
		/// still compiles, so named arguments are the only compile-time guard on the order.
		/// </summary>
		void DefineNolDatum( string datum,  double re,  double rp,  double dx,  double dy,  double dz,  double ex,  double ey,  double ez,  double m,  double pm);
		void DefineNolObject( string aclass,  string aname,  string @implicit);
		void DefineNolPrintTemplate( string ptemplate);
		void DefineNolPrj( string projection,  int epsg);
		void DefineNolPrjLatLon( string prj,  double lat,  double lon,  string datum,  int bDeg);
		/// <summary>
		/// Like DefineNolPrjLatLon, this puts lat, lon and datum after the projection name. The
		/// transverse parameters f0, cx, cy, cz and tometre follow as doubles.
		/// </summary>
		void DefineNolPrjTm( string prj,  double lat,  double lon,  string datum,  double f0,  double cx,  double cy,  double cz,  double tometre);
		void DefineNolView( string view);
		void Delete( string list);
		void DeleteComposition( string name);
		void DeleteGeomPt( int nGeom,  int nPt);
		void DeleteItem();
		void DeleteObject( string url);
		void DeleteRecordset( string rs);
		void DescribeProperty( string prop,  string desc);
		void DisconnectGps();
		void DropColumn( int nDataset,  string column);
		void DropColumnIndex( int nDataset,  string column);
		void EmptyGroup();
		void EmptyList( string list);
		void EnableOverlayTheme( int pos,  int nTheme,  int bEnable);
		/// <summary>
		/// Takes a full 3D box, both corners with z, plus one extra double s.
		/// </summary>
		void EnsureOpenWithin( double x1,  double y1,  double z1,  double x2,  double y2,  double z2,  double s);
		void ExplodeOverlayTheme( int pos,  int nTheme,  double s);
		void FillPhotoFromComposition( string name);
		void FillSwdFromComposition( string name);
		void GetAxesPrj( string projection);
		void GetDatasetPrj( int nDataset,  string projection);
		void GetOverlayFilter( int pos,  string filter);
		void GetOverlaySchema( int pos,  string schema);
		void GetOverlayTheme( int pos,  string theme,  int nTheme);
		void GetViewPrj( string projection);
		void ImportDataSourceOverlay( int pos,  string clsDataSource,  string parameters);
		void ImportDataset( string dataset,  int pos);
		void InsertDataset( string dataset,  int pos);
		void InsertOverlayTheme( int pos,  string theme,  int nTheme);
		void InsertSchemaColumn( string formula,  int nColumn);
		void LineTo( double x,  double y,  double z);
		void LoadFeatureTable( string ftable);
		void LoadSchema( string schema);
		void LoadTheme( string theme);
		void MoveCursorToBegin( string cursor);
		void MoveCursorToEnd( string cursor);
		void MoveList( string list,  double x,  double y,  double z,  double a,  double s);
		void MoveTo( double x,  double y,  double z);
		/// <summary>
		/// The Nol members address an entry by its int nPos. NolCreate is the exception and takes a
		/// filename.
		/// </summary>
		void NolClose( int nPos,  int bSave);
		void NolCompact( int nPos);
		void NolCreate( string filename);
		void NolInsert( string filename,  int nPos,  int bReadOnly);
		void NolOwn( int nPos,  int bOwn);
		void NolSave( int nPos);
		void OpenClosestItem( double x,  double y,  double z,  double r,  string stat,  string filter);
		/// <summary>
		/// The bookmark is typed object, so a value-type bookmark is boxed when passed.
		/// </summary>
		void OpenCursorDatasetItem( int nDataset,  object bookmark);
		void OpenCursorItem( string cursor);
		void OpenDatasetItem( string dataset,  int id);
		void OpenExistingDatasetItem( int nDataset,  int id);
		void OpenFormulaItem( int nDataset,  string formula);
		void OpenItem( int id);
		void OpenList( string list,  int n);
		void OpenListCursor( string cursor,  string list,  string fields);
		void OpenOverlayCursor( string cursor,  int pos,  string fields,  int bForwardOnly);
		void OpenOverlayItem( int pos,  int id);
		void OpenSortedCursor( string cursor,  string sourceCursor,  int nField,  int bAscending);
		void OwnDataset( string dataset,  int bOwn);
		void PauseGpsReplay();
		void PhotoGrid();
		void PlaceGroup( double x,  double y,  double z);
		void PlacePrintTemplate( string ptemplate,  double a,  double s);
		void RecallNolView( string view);
		void RefreshDataset( int nDataset);
		void RefreshOverlayJoinTable( int pos);
		void RegisterGroupType( string clsName);
		void RemoveAtt( string mnem);
		void RemoveFromList( string list);
		void RemoveListAtt( string list,  string mnem);
		void RemoveOverlay( int pos);
		void RemoveOverlayTheme( int pos,  int nTheme);
		void RemoveSchemaColumn( int nColumn);
		void ReorderOverlay( int oldPos,  int newPos);
		void ReplayGpsLog( string filename,  int replayrate,  int flags);
		void SaveBitmap( string filename,  int typeBitmap);
		void SaveDataset( string dataset);
		void SetAxesPrj( string projection);
		void SetCombinedFilterClause( string filter,  string aclass,  int flag,  string clause);
		void SetCoordUnits( int ndim,  int units,  int places);
		void SetDatasetPrj( int nDataset,  string projection);
		/// <summary>
		/// SetFlt, SetInt, SetStr and SetProperty share the objectType, nObject, propertyName
		/// triple and differ only in the value's type. GetFlt, GetInt, GetStr and GetProperty read
		/// through the same triple.
		/// </summary>
		void SetFlt( int objectType,  int nObject,  string propertyName,  double value);
		void SetGazetteerView( string clsGazetteer,  string parameters);
		void SetGeomPt( int nGeom,  int nPt,  double x,  double y,  double z);
		void SetGeomSegBulge( int nGeom,  int nSeg,  double bulge);
		void SetInt( int objectType,  int nObject,  string propertyName,  int value);
		void SetListFlt( string list,  string propertyName,  double value);
		void SetListFormula( string list,  string propertyName,  string formula);
		void SetListInt( string list,  string propertyName,  int value);
		/// <summary>
		/// The list setters mirror the object setters, with the list name in place of objectType
		/// and nObject. SetListProperty is the untyped one and takes Object.
		/// </summary>
		void SetListProperty( string list,  string propertyName, Object value);
		void SetListStr( string list,  string propertyName,  string value);
		void SetOverlayDataset( int pos,  int nDataset);
		void SetOverlayFilter( int pos,  string filter);
		void SetOverlayJoinTable( int pos,  string rs,  string formula,  string tablecolumn,  int bOneToMany);
		void SetOverlaySchema( int pos,  string schema);
		void SetPhotoWorldCentre( double x,  double y,  double z);
		void SetProfileStr( string propertyName,  string value);
		void SetProperty( int objectType,  int nObject,  string propertyName, Object value);
		void SetStr( int objectType,  int nObject,  string propertyName,  string value);
		void SetUnits( string units,  int places);
		/// <summary>
		/// The view extent is set from six doubles, but GetViewExtent returns it as a single
		/// string.
		/// </summary>
		void SetViewExtent( double x1,  double y1,  double z1,  double x2,  double y2,  double z2);
		void SetViewPrj( string projection);
		void StartGpsLog( string filename);
		void StopGpsLog();
		void StopGpsReplay();
		void StoreAsArea();
		void StoreAsLine();
		void StoreSchema( string schema);
		void StoreTheme( string theme);
		void UpdateCursorItem( string cursor);
		void UpdateItem();
		void UpdateObject( string url,  string contenttype, Object content);
		void ZoomExtent();
		void ZoomView( double f);
		void AllowCommands( int flag,  string listcom);
		void Copy( string list,  int bDelete);
		void CreateListFromSelection( string list);
		void DeselectAll();
		void DoCommand( string comname);
		/// <summary>
		/// The pen, brush, shape and font are all passed by string name, alongside an int drawcode.
		/// </summary>
		void DrawList( int drawcode,  string list,  string pen,  string brush,  string shape,  string font);
		void Export( string clsExport,  string filename,  string parameters);
		void ExportBds( string filename,  int precision);
		void ExportBmp( string filename,  int bMono,  int w,  int h);
		void ExportCursorDataset( string filename,  int pos);
		void ExportGif( string filename,  int w,  int h);
		void ExportJpeg( string filename,  int w,  int h);
		void ExportList( string list,  string clsExport,  string filename,  string parameters);
		void ExportPdf( string filename,  string paperFormat,  string parameters);
		void ExportPng( string filename,  int w,  int h);
		void ExportRaster( string clsExport,  string filename,  string parameters);
		void ExportTiff( string filename,  int w,  int h,  int tiffType,  int bNormalised);
		void ExportWmf( string filename);
		void OpenSel( int nsel);
		void Paste();
		void PasteFrom( string filename,  int bLinked);
		void Publish( string clsPublish,  string filename,  string parameters);
		void Redraw( int redrawcode);
		void RedrawExtent( int redrawcode,  double x1,  double y1,  double z1,  double x2,  double y2,  double z2);
		void ScrollView( int dx,  int dy);
		void SelectAll();
		void SelectItem();
		void SelectList( string list);
		/// <summary>
		/// Three strings identify driver, device and output, followed by an int colour flag and a
		/// double stretch factor.
		/// </summary>
		void SendPrint( string driver,  string device,  string outputName,  int forceColour,  double fStretch);
		void SetDefaultPrj( string projection);
		void SetViewHome( string view);
		void ShowNolObjectDialog( int nPos,  string aclass,  string name,  int bReadonly);
		/// <summary>
		/// Snap returns nothing. Snap2D takes only x and y plus a radius and filters, and returns a
		/// string.
		/// </summary>
		void Snap(double x, double y, double z);
		/// <summary>
		/// CreateObject takes the same url, contenttype and content triple as UpdateObject, but
		/// returns an object where UpdateObject returns void.
		/// </summary>
		object CreateObject( string url,  string contenttype, Object content);
		/// <summary>
		/// Unlike the other define and create members, DefineRecordset returns a string. Its inputs
		/// are six strings, from the recordset name through the SQL where text.
		/// </summary>
		string DefineRecordset( string rs,  string connect,  string tables,  string columns,  string aliases,  string sqlwhere);
		/// <summary>
		/// The four Evaluate members share the objectType, nObject, formula arguments and differ
		/// only in return type: object, double, int or string.
		/// </summary>
		object Evaluate( int objectType,  int nObject,  string formula);
		double EvaluateFlt( int objectType,  int nObject,  string formula);
		int EvaluateInt( int objectType,  int nObject,  string formula);
		string EvaluateStr( int objectType,  int nObject,  string formula);
		/// <summary>
		/// The direction of the search is an int bForwards, not a bool.
		/// </summary>
		int FindDatasetOverlay( int nDataset,  int pos,  int bForwards);
		int FindExternalDataset( string dataset);
		double GetAxesAngle();
		string GetAxesFromLatLonHgt( double lat,  double lon,  double hgt,  string datum);
		int GetAxesType();
		string GetBlobExtent( string blob,  string prj,  int fmt);
		string GetClassTreeFilterValues( string filter);
		string GetClosestPt( double x,  double y,  double r);
		string GetClosestVertex( double x,  double y,  double r);
		string GetCoordExtent( string coordClass,  string coord);
		string GetCoordString( string coordClass,  double x,  double y,  double z);
		int GetCoordUnits( int ndim);
		string GetCursorFieldDescription( string cursor,  int nField);
		double GetCursorFieldFlt( string cursor,  int nField);
		string GetCursorFieldFormula( string cursor,  int nField);
		int GetCursorFieldInt( string cursor,  int nField);
		string GetCursorFieldStatistics( string cursor,  int nField);
		string GetCursorFieldStr( string cursor,  int nField);
		Object GetCursorFieldValue( string cursor,  int nField);
		string GetCursorFieldValues( string cursor,  string separator,  string nullValue);
		string GetCursorValues( string cursor,  int nField,  int nDelta,  string separator,  string nullValue);
		int GetDataset();
		int GetDatasetContainer( int nDataset,  int nContainer);
		string GetDatasetExtent( int nDataset);
		string GetExtent();
		string GetFeatureFilterBranches( string filter,  int fcode);
		string GetFeatureFilterCodes( string filter);
		string GetFeatureFilterTable( string filter);
		double GetFlt( int objectType,  int nObject,  string propertyName);
		/// <summary>
		/// Geometry members address a geometry by int nGeom. Lengths, angles and bulges come back
		/// as doubles, while positions, points, axes and tangents come back as strings.
		/// </summary>
		double GetGeomAngleFromLength( int nGeom,  double arclen);
		int GetGeomDim( int nGeom);
		string GetGeomIntersections( int nGeom,  string list);
		double GetGeomLength( int nGeom);
		/// <summary>
		/// Combines a start arc length with a target point (x, y, z) and returns a double.
		/// </summary>
		double GetGeomLengthUpto( int nGeom,  double arclenStart,  double x,  double y,  double z);
		int GetGeomNumPt( int nGeom);
		int GetGeomNumSeg( int nGeom);
		string GetGeomPosFromLength( int nGeom,  double arclen);
		string GetGeomPt( int nGeom,  int nPt);
		string GetGeomSegAxis( int nGeom,  int nSeg);
		double GetGeomSegBulge( int nGeom,  int nSeg);
		int GetGeomSegShape( int nGeom,  int nSeg);
		double GetGeomSelfIntersection( int nGeom,  double arclenStart);
		string GetGeomTgtFromLength( int nGeom,  double arclen);
		string GetGpsPosition();
		string GetHook();
		string GetImplicitNolObject( string aclass,  string aname);
		int GetInt( int objectType,  int nObject,  string propertyName);
		string GetLatLonHgtFromAxes( double x,  double y,  double z,  string datum);
		string GetLayerFilterValues( string filter);
		string GetLinkFilterIds( string filter);
		string GetListDetails( string list);
		string GetListExtent( string list);
		double GetListItemFlt( string list,  int n,  string propertyName);
		int GetListItemInt( string list,  int n,  string propertyName);
		string GetListItemStr( string list,  int n,  string propertyName);
		/// <summary>
		/// GetListSize returns an int. GetListItemFlt, GetListItemInt and GetListItemStr take an
		/// int n plus a property name.
		/// </summary>
		int GetListSize( string list);
		int GetNumCursorFields( string cursor);
		int GetNumGeom();
		int GetNumNol();
		string GetOverlayThemeLegend( int pos,  int nTheme,  string projection,  int fmt,  int precision);
		string GetPhotoWorldPos( double paperX,  double paperY);
		int GetPrjCode( string prj);
		double GetPrjScaleAtCentre( string prj);
		string GetProfileStr( string propertyName,  string defaultValue);
		Object GetProperty( int objectType,  int nObject,  string propertyName);
		string GetPropertyDescription( string prop);
		string GetPropertyFilterFormula( string filter);
		string GetShapeExtent( string shape);
		string GetStr( int objectType,  int nObject,  string propertyName);
		string GetValueListFilterProperty( string filter);
		string GetValueListFilterValues( string filter);
		string GetViewExtent();
		/// <summary>
		/// The Is members return int rather than bool, so callers must compare the result
		/// themselves.
		/// </summary>
		int IsColumnIndexed( int nDataset,  string column);
		int IsGeomClockwise( int nGeom);
		int IsGeomClosed( int nGeom);
		int IsOverlayThemeEnabled( int pos,  int nTheme);
		/// <summary>
		/// MetreFromStr parses a string to a double. StrFromMetre goes the other way and also takes
		/// ndim and a showunits flag.
		/// </summary>
		double MetreFromStr( string s);
		/// <summary>
		/// Unlike the MoveCursorToBegin and MoveCursorToEnd calls, which return void, MoveCursor
		/// takes a signed step nDelta and returns an int.
		/// </summary>
		int MoveCursor( string cursor,  int nDelta);
		string NolCatalog( string aclass,  int bCurOnly);
		Object ReadObject( string url);
		/// <summary>
		/// Every Scan member returns an int and ends with the same filter and locus strings. They
		/// differ in the source: a stat string, a dataset index, a geometry test, an input list or
		/// an overlay position.
		/// </summary>
		int Scan( string list,  string stat,  string filter,  string locus);
		int ScanDataset( string list,  int nDataset,  string filter,  string locus);
		int ScanGeometry( string list,  int geomTest,  int geomMode,  string filter,  string locus);
		int ScanList( string listOut,  string listIn,  string filter,  string locus);
		int ScanOverlay( string list,  int pos,  string filter,  string locus);
		string Snap2D( double x,  double y,  double r,  int bEditOnly,  string codes,  string filter,  string locus);
		int SplitCombinedFilter( string filter,  string filter1,  string filter2);
		string StrFromMetre( double metre,  int ndim,  int showunits);
		int CanDoCommand( string comname);
		string GetDisplayExtent();
		string GetDrawExtent();
		int GetNumSel();
		int GetNumSelEx();
		/// <summary>
		/// Parses the string ext into six doubles through out parameters and returns an int. The
		/// implementation must assign all six before returning, and callers need not initialise
		/// them.
		/// </summary>
		int SplitExtent( out double x1,  out double y1,  out double z1,  out double x2,  out double y2,  out double z2,  string ext);
		/// <summary>
		/// Does the same for a single position, filling x, y and z from the string pos and
		/// returning an int.
		/// </summary>
		int SplitPos( out double x,  out double y,  out double z,  string pos);
	}
}
