/*
 * Exposes a viewer control's commands as typed C# methods, each one a thin wrapper over helpers
 * inherited from ControlUnlicensed. Methods returning void pass a command name string and their
 * arguments, in declared order, to DoExecute. Methods returning a value pass the name plus a
 * one-character suffix to DoRequest and cast the object it returns to the declared type. The two
 * split methods hand their out parameters to base helpers. The class keeps no fields of its own,
 * so any state or call-order rules between commands live below these wrappers.
 */
using Talbenor.SIS.GisLink.Library;

namespace Talbenor.SIS.GisLink.Library
{
	/// <summary>
	/// Adds no fields, so every instance's behaviour comes from the base class plus the command
	/// name each method chooses. Every command name starts with "Gis" followed by the method name,
	/// so adding a wrapper means repeating that pattern exactly.
	/// </summary>
	public class ControlViewer : ControlUnlicensed
	{
		/// <summary>
		/// Internal, so code outside this assembly cannot construct a viewer directly; the callback
		/// and release mode go unchanged to the base constructor and are not kept here.
		/// </summary>
		internal ControlViewer(System.Delegate inCallback, EReleaseMode inMode)
			: base(inCallback, inMode)
		{
		}

		/// <summary>
		/// List arguments are names passed as strings; this wrapper does no checking, so an empty
		/// or null name reaches DoExecute as given.
		/// </summary>
		public void AddToList(System.String list)
		{
			DoExecute("GisAddToList", list);
		}

		/// <summary>
		/// The order of the forwarded arguments is the contract with the command: filter, then
		/// fcode, then flag. Swapping parameters here silently changes what the command receives,
		/// because DoExecute sees only positions and values.
		/// </summary>
		public void ChangeFeatureFilter(System.String filter, System.Int32 fcode, System.Int32 flag)
		{
			DoExecute("GisChangeFeatureFilter", filter, fcode, flag);
		}

		public void CloseDataset(System.String filename)
		{
			DoExecute("GisCloseDataset", filename);
		}

		public void CloseItem()
		{
			DoExecute("GisCloseItem");
		}

		public void CompactDataset(System.Int32 nDataset)
		{
			DoExecute("GisCompactDataset", nDataset);
		}

		public void ComposeEx(System.String name)
		{
			DoExecute("GisComposeEx", name);
		}

		public void Compose()
		{
			DoExecute("GisCompose");
		}

		/// <summary>
		/// bDelete is an Int32, not a bool, and is forwarded as whatever integer the caller gives,
		/// with no normalising to 0 or 1. The other b-prefixed parameters in this class follow the
		/// same rule.
		/// </summary>
		public void CreateAreaFromLines(System.String list, System.Int32 bDelete, System.Int32 createOption)
		{
			DoExecute("GisCreateAreaFromLines", list, bDelete, createOption);
		}

		public void CreateBackdropOverlay(System.Int32 pos, System.String backdrop)
		{
			DoExecute("GisCreateBackdropOverlay", pos, backdrop);
		}

		public void CreateBarTheme(System.Int32 nBlocks)
		{
			DoExecute("GisCreateBarTheme", nBlocks);
		}

		public void CreateComposition(System.String name)
		{
			DoExecute("GisCreateComposition", name);
		}

		public void CreateDataSourceOverlay(System.Int32 pos, System.String clsDataSource, System.String parameters)
		{
			DoExecute("GisCreateDataSourceOverlay", pos, clsDataSource, parameters);
		}

		public void CreateDotTheme(System.String formula)
		{
			DoExecute("GisCreateDotTheme", formula);
		}

		/// <summary>
		/// The ellipse corners go as x1, y1, x2, y2, with no z. SetViewExtent and EnsureOpenWithin
		/// instead interleave a z after each x/y pair, so the same argument order cannot be reused
		/// between these methods.
		/// </summary>
		public void CreateEllipse(System.Double x1, System.Double y1, System.Double x2, System.Double y2)
		{
			DoExecute("GisCreateEllipse", x1, y1, x2, y2);
		}

		public void CreateFeatureFilter(System.String filter, System.String ftable)
		{
			DoExecute("GisCreateFeatureFilter", filter, ftable);
		}

		public void CreateGraduatedTheme(System.String formula)
		{
			DoExecute("GisCreateGraduatedTheme", formula);
		}

		public void CreateIndexOverlay(System.Int32 pos, System.String tilename, System.String namer, System.Int32 flags)
		{
			DoExecute("GisCreateIndexOverlay", pos, tilename, namer, flags);
		}

		public void CreateIndividualTheme(System.String formula, System.Int32 nValues)
		{
			DoExecute("GisCreateIndividualTheme", formula, nValues);
		}

		public void CreateIndividualThemeFromFeatureTable(System.String ftable, System.String codes)
		{
			DoExecute("GisCreateIndividualThemeFromFeatureTable", ftable, codes);
		}

		public void CreateInternalOverlay(System.String overlay, System.Int32 pos)
		{
			DoExecute("GisCreateInternalOverlay", overlay, pos);
		}

		public void CreateItem(System.String blob, System.String crs, System.Int32 fmt)
		{
			DoExecute("GisCreateItem", blob, crs, fmt);
		}

		public void CreateLabelTheme(System.String formula)
		{
			DoExecute("GisCreateLabelTheme", formula);
		}

		public void CreateListFromOverlay(System.Int32 pos, System.String list)
		{
			DoExecute("GisCreateListFromOverlay", pos, list);
		}

		public void CreateMarkdown(System.Double x1, System.Double y1, System.Double x2, System.Double y2, System.String markdown)
		{
			DoExecute("GisCreateMarkdown", x1, y1, x2, y2, markdown);
		}

		public void CreatePieTheme(System.Int32 nSlices)
		{
			DoExecute("GisCreatePieTheme", nSlices);
		}

		/// <summary>
		/// Six values go in this order: position x, y, z, then shape, then a and s. A wrong order
		/// still compiles when the swapped parameters share a type, so check the order when adding
		/// or changing a call.
		/// </summary>
		public void CreatePoint(System.Double x, System.Double y, System.Double z, System.String shape, System.Double a, System.Double s)
		{
			DoExecute("GisCreatePoint", x, y, z, shape, a, s);
		}

		public void CreatePropertyFilter(System.String filter, System.String formula)
		{
			DoExecute("GisCreatePropertyFilter", filter, formula);
		}

		public void CreateRangeTheme(System.String formula, System.Int32 nRanges)
		{
			DoExecute("GisCreateRangeTheme", formula, nRanges);
		}

		public void CreateRectangle(System.Double x1, System.Double y1, System.Double x2, System.Double y2)
		{
			DoExecute("GisCreateRectangle", x1, y1, x2, y2);
		}

		public void CreateReliefTheme(System.String colset)
		{
			DoExecute("GisCreateReliefTheme", colset);
		}

		public void CreateText(System.Double x, System.Double y, System.Double z, System.String text)
		{
			DoExecute("GisCreateText", x, y, z, text);
		}

		public void Delete(System.String list)
		{
			DoExecute("GisDelete", list);
		}

		public void DeleteComposition(System.String name)
		{
			DoExecute("GisDeleteComposition", name);
		}

		public void DeleteItem()
		{
			DoExecute("GisDeleteItem");
		}

		public void DeleteObject(System.String url)
		{
			DoExecute("GisDeleteObject", url);
		}

		public void EmptyList(System.String list)
		{
			DoExecute("GisEmptyList", list);
		}

		/// <summary>
		/// pos picks the overlay and nTheme the theme within it; IsOverlayThemeEnabled takes the
		/// same pair and reads back as an Int32 what bEnable sets here.
		/// </summary>
		public void EnableOverlayTheme(System.Int32 pos, System.Int32 nTheme, System.Int32 bEnable)
		{
			DoExecute("GisEnableOverlayTheme", pos, nTheme, bEnable);
		}

		/// <summary>
		/// Seven doubles: two corners given as x, y, z each, then s last. This is the same corner
		/// order that SetViewExtent uses.
		/// </summary>
		public void EnsureOpenWithin(System.Double x1, System.Double y1, System.Double z1, System.Double x2, System.Double y2, System.Double z2, System.Double s)
		{
			DoExecute("GisEnsureOpenWithin", x1, y1, z1, x2, y2, z2, s);
		}

		public void FillPhotoFromComposition(System.String name)
		{
			DoExecute("GisFillPhotoFromComposition", name);
		}

		public void FillSwdFromComposition(System.String name)
		{
			DoExecute("GisFillSwdFromComposition", name);
		}

		public void GetAxesPrj(System.String crs)
		{
			DoExecute("GisGetAxesPrj", crs);
		}

		public void ImportDataSourceOverlay(System.Int32 pos, System.String clsDataSource, System.String parameters)
		{
			DoExecute("GisImportDataSourceOverlay", pos, clsDataSource, parameters);
		}

		public void InsertDataset(System.String dataset, System.Int32 pos)
		{
			DoExecute("GisInsertDataset", dataset, pos);
		}

		public void InsertOverlayTheme(System.Int32 pos, System.String theme, System.Int32 nTheme)
		{
			DoExecute("GisInsertOverlayTheme", pos, theme, nTheme);
		}

		/// <summary>
		/// LineTo and MoveTo share the same x, y, z signature and differ only in the command name
		/// sent.
		/// </summary>
		public void LineTo(System.Double x, System.Double y, System.Double z)
		{
			DoExecute("GisLineTo", x, y, z);
		}

		public void LoadFeatureTable(System.String ftable)
		{
			DoExecute("GisLoadFeatureTable", ftable);
		}

		public void LoadTheme(System.String theme)
		{
			DoExecute("GisLoadTheme", theme);
		}

		public void MoveTo(System.Double x, System.Double y, System.Double z)
		{
			DoExecute("GisMoveTo", x, y, z);
		}

		/// <summary>
		/// NolClose, NolCompact, NolInsert and SetNolProperty all address their target by the Int32
		/// position nPos, and GetNumNol returns a count of the same kind.
		/// </summary>
		public void NolClose(System.Int32 nPos, System.Int32 bSave)
		{
			DoExecute("GisNolClose", nPos, bSave);
		}

		public void NolCompact(System.Int32 nPos)
		{
			DoExecute("GisNolCompact", nPos);
		}

		public void NolInsert(System.String filename, System.Int32 nPos, System.Int32 bReadOnly)
		{
			DoExecute("GisNolInsert", filename, nPos, bReadOnly);
		}

		public void OpenClosestItem(System.Double x, System.Double y, System.Double z, System.Double r, System.String stat, System.String filter)
		{
			DoExecute("GisOpenClosestItem", x, y, z, r, stat, filter);
		}

		public void OpenCursorItem(System.String cursor)
		{
			DoExecute("GisOpenCursorItem", cursor);
		}

		public void OpenFormulaItem(System.Int32 nDataset, System.String formula)
		{
			DoExecute("GisOpenFormulaItem", nDataset, formula);
		}

		public void OpenItem(System.Int32 id)
		{
			DoExecute("GisOpenItem", id);
		}

		public void OpenList(System.String list, System.Int32 n)
		{
			DoExecute("GisOpenList", list, n);
		}

		public void PlacePrintTemplate(System.String ptemplate, System.Double a, System.Double s)
		{
			DoExecute("GisPlacePrintTemplate", ptemplate, a, s);
		}

		public void RefreshDataset(System.Int32 nDataset)
		{
			DoExecute("GisRefreshDataset", nDataset);
		}

		public void RemoveFromList(System.String list)
		{
			DoExecute("GisRemoveFromList", list);
		}

		public void RemoveOverlay(System.Int32 pos)
		{
			DoExecute("GisRemoveOverlay", pos);
		}

		public void RemoveOverlayTheme(System.Int32 pos, System.Int32 nTheme)
		{
			DoExecute("GisRemoveOverlayTheme", pos, nTheme);
		}

		public void ReorderOverlay(System.Int32 oldPos, System.Int32 newPos)
		{
			DoExecute("GisReorderOverlay", oldPos, newPos);
		}

		/// <summary>
		/// value is typed Object and forwarded without conversion. A value type such as an Int32 or
		/// Double is boxed at the call, and the command receives whatever runtime type the caller
		/// chose.
		/// </summary>
		public void SetCommandProperty(System.String propertyName, System.Object value)
		{
			DoExecute("GisSetCommandProperty", propertyName, value);
		}

		public void SetCoordUnits(System.Int32 ndim, System.Int32 units, System.Int32 places)
		{
			DoExecute("GisSetCoordUnits", ndim, units, places);
		}

		public void SetDatasetProperty(System.Int32 nDataset, System.String propertyName, System.Object value)
		{
			DoExecute("GisSetDatasetProperty", nDataset, propertyName, value);
		}

		public void SetGazetteerView(System.String clsGazetteer, System.String parameters)
		{
			DoExecute("GisSetGazetteerView", clsGazetteer, parameters);
		}

		public void SetItemProperty(System.String propertyName, System.Object value)
		{
			DoExecute("GisSetItemProperty", propertyName, value);
		}

		public void SetNolProperty(System.Int32 nPos, System.String propertyName, System.Object value)
		{
			DoExecute("GisSetNolProperty", nPos, propertyName, value);
		}

		public void SetOverlayDataset(System.Int32 pos, System.Int32 nDataset)
		{
			DoExecute("GisSetOverlayDataset", pos, nDataset);
		}

		public void SetOverlayFilter(System.Int32 pos, System.String filter)
		{
			DoExecute("GisSetOverlayFilter", pos, filter);
		}

		public void SetOverlayLocus(System.Int32 pos, System.String locus)
		{
			DoExecute("GisSetOverlayLocus", pos, locus);
		}

		public void SetOverlayProperty(System.Int32 pos, System.String propertyName, System.Object value)
		{
			DoExecute("GisSetOverlayProperty", pos, propertyName, value);
		}

		public void SetSchemaColumnProperty(System.Int32 nColumn, System.String propertyName, System.Object value)
		{
			DoExecute("GisSetSchemaColumnProperty", nColumn, propertyName, value);
		}

		public void SetSchemaProperty(System.String propertyName, System.Object value)
		{
			DoExecute("GisSetSchemaProperty", propertyName, value);
		}

		public void SetSwdProperty(System.String propertyName, System.Object value)
		{
			DoExecute("GisSetSwdProperty", propertyName, value);
		}

		public void SetThemeComponentProperty(System.Int32 nComponent, System.String propertyName, System.Object value)
		{
			DoExecute("GisSetThemeComponentProperty", nComponent, propertyName, value);
		}

		public void SetThemeProperty(System.String propertyName, System.Object value)
		{
			DoExecute("GisSetThemeProperty", propertyName, value);
		}

		/// <summary>
		/// Corners go as x1, y1, z1, x2, y2, z2, the same order that SplitExtent fills from a
		/// string. GetViewExtent returns the extent as a string, which SplitExtent can break back
		/// into six doubles.
		/// </summary>
		public void SetViewExtent(System.Double x1, System.Double y1, System.Double z1, System.Double x2, System.Double y2, System.Double z2)
		{
			DoExecute("GisSetViewExtent", x1, y1, z1, x2, y2, z2);
		}

		public void SetViewPrj(System.String projection)
		{
			DoExecute("GisSetViewPrj", projection);
		}

		public void StoreAsArea()
		{
			DoExecute("GisStoreAsArea");
		}

		public void StoreAsLine()
		{
			DoExecute("GisStoreAsLine");
		}

		public void StoreTheme(System.String theme)
		{
			DoExecute("GisStoreTheme", theme);
		}

		public void UpdateItem()
		{
			DoExecute("GisUpdateItem");
		}

		/// <summary>
		/// UpdateObject and WriteObject send the same url, contenttype and content triple as
		/// CreateObject and QueryObject, but through DoExecute, so nothing comes back to the
		/// caller.
		/// </summary>
		public void UpdateObject(System.String url, System.String contenttype, System.Object content)
		{
			DoExecute("GisUpdateObject", url, contenttype, content);
		}

		public void WriteObject(System.String url, System.String contenttype, System.Object content)
		{
			DoExecute("GisWriteObject", url, contenttype, content);
		}

		public void ZoomExtent()
		{
			DoExecute("GisZoomExtent");
		}

		public void ZoomView(System.Double f)
		{
			DoExecute("GisZoomView", f);
		}

		/// <summary>
		/// flag is an Int32 and listcom a string; both are forwarded unchanged in that order.
		/// </summary>
		public void AllowCommands(System.Int32 flag, System.String listcom)
		{
			DoExecute("GisAllowCommands", flag, listcom);
		}

		public void Copy(System.String list, System.Int32 bDelete)
		{
			DoExecute("GisCopy", list, bDelete);
		}

		public void CreateListFromSelection(System.String list)
		{
			DoExecute("GisCreateListFromSelection", list);
		}

		public void DeselectAll()
		{
			DoExecute("GisDeselectAll");
		}

		/// <summary>
		/// drawcode comes first, then the list name, then four style strings. All six are strings
		/// except drawcode, so getting their order wrong still compiles.
		/// </summary>
		public void DrawList(System.Int32 drawcode, System.String list, System.String pen, System.String brush, System.String shape, System.String font)
		{
			DoExecute("GisDrawList", drawcode, list, pen, brush, shape, font);
		}

		public void OpenSel(System.Int32 nsel)
		{
			DoExecute("GisOpenSel", nsel);
		}

		public void Paste()
		{
			DoExecute("GisPaste");
		}

		public void PasteFrom(System.String filename, System.Int32 bLinked)
		{
			DoExecute("GisPasteFrom", filename, bLinked);
		}

		public void Redraw(System.Int32 redrawcode)
		{
			DoExecute("GisRedraw", redrawcode);
		}

		/// <summary>
		/// The scroll offsets are Int32 while ZoomView takes a Double factor. Passing a fractional
		/// value to this method means rounding it in the caller.
		/// </summary>
		public void ScrollView(System.Int32 dx, System.Int32 dy)
		{
			DoExecute("GisScrollView", dx, dy);
		}

		public void SelectAll()
		{
			DoExecute("GisSelectAll");
		}

		public void SelectItem()
		{
			DoExecute("GisSelectItem");
		}

		public void SelectList(System.String list)
		{
			DoExecute("GisSelectList", list);
		}

		/// <summary>
		/// forceColour is an Int32 flag and fStretch a Double; both are forwarded after the three
		/// strings in declared order.
		/// </summary>
		public void SendPrint(System.String driver, System.String device, System.String outputName, System.Int32 forceColour, System.Double fStretch)
		{
			DoExecute("GisSendPrint", driver, device, outputName, forceColour, fStretch);
		}

		public void SetDefaultPrj(System.String crs)
		{
			DoExecute("GisSetDefaultPrj", crs);
		}

		public void SetViewHome(System.String view)
		{
			DoExecute("GisSetViewHome", view);
		}

		/// <summary>
		/// The value-returning methods start here. Each one appends a suffix to the command name
		/// and casts DoRequest's result to match it: '$' with String, '#' with Double, '%' and
		/// '&amp;' with Int32, and '@' with no cast. A String cast lets null through but throws
		/// InvalidCastException for any other non-string object.
		/// </summary>
		public System.String CompileExpression(System.String expression, System.String options)
		{
			return (System.String)DoRequest("GisCompileExpression$", expression, options);
		}

		/// <summary>
		/// The '@' methods return DoRequest's object uncast. Callers must test its runtime type
		/// themselves, since this method neither converts nor validates it.
		/// </summary>
		public System.Object CreateObject(System.String url, System.String contenttype, System.Object content)
		{
			return DoRequest("GisCreateObject@", url, contenttype, content);
		}

		public System.Object DescribeObject(System.String url)
		{
			return DoRequest("GisDescribeObject@", url);
		}

		public System.Object Evaluate(System.Int32 objectType, System.Int32 nObject, System.String formula)
		{
			return DoRequest("GisEvaluate@", objectType, nObject, formula);
		}

		/// <summary>
		/// This is an unboxing cast, not a numeric conversion. If DoRequest returns a boxed Double
		/// 2.5, the result is 2.5. A boxed Int32 5 throws InvalidCastException instead of becoming
		/// 5.0, and null throws NullReferenceException.
		/// </summary>
		public System.Double EvaluateFlt(System.Int32 objectType, System.Int32 nObject, System.String formula)
		{
			return (System.Double)DoRequest("GisEvaluateFlt#", objectType, nObject, formula);
		}

		/// <summary>
		/// '&amp;' pairs with an unboxing cast to Int32. A boxed Int32 3 returns 3, while a boxed
		/// Double 3.0 or a boxed Int64 throws rather than converting.
		/// </summary>
		public System.Int32 EvaluateInt(System.Int32 objectType, System.Int32 nObject, System.String formula)
		{
			return (System.Int32)DoRequest("GisEvaluateInt&", objectType, nObject, formula);
		}

		public System.String EvaluateStr(System.Int32 objectType, System.Int32 nObject, System.String formula)
		{
			return (System.String)DoRequest("GisEvaluateStr$", objectType, nObject, formula);
		}

		public System.String GetAxesFromLatLonHgt(System.Double lat, System.Double lon, System.Double hgt, System.String datum)
		{
			return (System.String)DoRequest("GisGetAxesFromLatLonHgt$", lat, lon, hgt, datum);
		}

		/// <summary>
		/// '%' is also cast to Int32, with the same unboxing rules as '&amp;'. Which suffix a
		/// command uses is fixed per name here: GetNumSel uses '%' and GetNumSelEx uses '&amp;'.
		/// </summary>
		public System.Int32 GetAxesType()
		{
			return (System.Int32)DoRequest("GisGetAxesType%");
		}

		public System.Object GetCommandProperty(System.String propertyName)
		{
			return DoRequest("GisGetCommandProperty@", propertyName);
		}

		public System.String GetCoordString(System.String coordClass, System.Double x, System.Double y, System.Double z)
		{
			return (System.String)DoRequest("GisGetCoordString$", coordClass, x, y, z);
		}

		public System.Int32 GetCoordUnits(System.Int32 ndim)
		{
			return (System.Int32)DoRequest("GisGetCoordUnits%", ndim);
		}

		public System.Object GetDatasetProperty(System.Int32 nDataset, System.String propertyName)
		{
			return DoRequest("GisGetDatasetProperty@", nDataset, propertyName);
		}

		public System.String GetFeatureFilterBranches(System.String filter, System.Int32 fcode)
		{
			return (System.String)DoRequest("GisGetFeatureFilterBranches$", filter, fcode);
		}

		public System.String GetFeatureFilterCodes(System.String filter)
		{
			return (System.String)DoRequest("GisGetFeatureFilterCodes$", filter);
		}

		public System.String GetFeatureFilterTable(System.String filter)
		{
			return (System.String)DoRequest("GisGetFeatureFilterTable$", filter);
		}

		public System.Double GetFlt(System.Int32 objectType, System.Int32 nObject, System.String propertyName)
		{
			return (System.Double)DoRequest("GisGetFlt#", objectType, nObject, propertyName);
		}

		public System.Object GetItemProperty(System.String propertyName)
		{
			return DoRequest("GisGetItemProperty@", propertyName);
		}

		public System.String GetLatLonHgtFromAxes(System.Double x, System.Double y, System.Double z, System.String datum)
		{
			return (System.String)DoRequest("GisGetLatLonHgtFromAxes$", x, y, z, datum);
		}

		/// <summary>
		/// Returns the count as an Int32 through the '&amp;' request; it throws if the result is
		/// not a boxed Int32.
		/// </summary>
		public System.Int32 GetListSize(System.String list)
		{
			return (System.Int32)DoRequest("GisGetListSize&", list);
		}

		public System.Object GetNolProperty(System.Int32 nPos, System.String propertyName)
		{
			return DoRequest("GisGetNolProperty@", nPos, propertyName);
		}

		public System.Int32 GetNumNol()
		{
			return (System.Int32)DoRequest("GisGetNumNol%");
		}

		public System.Object GetOverlayProperty(System.Int32 pos, System.String propertyName)
		{
			return DoRequest("GisGetOverlayProperty@", pos, propertyName);
		}

		public System.String GetOverlayThemeLegend(System.Int32 pos, System.Int32 nTheme, System.String crs, System.Int32 fmt, System.Int32 precision)
		{
			return (System.String)DoRequest("GisGetOverlayThemeLegend$", pos, nTheme, crs, fmt, precision);
		}

		public System.String GetProfileStr(System.String propertyName, System.String defaultValue)
		{
			return (System.String)DoRequest("GisGetProfileStr$", propertyName, defaultValue);
		}

		public System.String GetPropertyDescription(System.String prop)
		{
			return (System.String)DoRequest("GisGetPropertyDescription$", prop);
		}

		public System.Object GetSchemaColumnProperty(System.Int32 nColumn, System.String propertyName)
		{
			return DoRequest("GisGetSchemaColumnProperty@", nColumn, propertyName);
		}

		public System.Object GetSchemaProperty(System.String propertyName)
		{
			return DoRequest("GisGetSchemaProperty@", propertyName);
		}

		public System.String GetStr(System.Int32 objectType, System.Int32 nObject, System.String propertyName)
		{
			return (System.String)DoRequest("GisGetStr$", objectType, nObject, propertyName);
		}

		public System.Object GetSwdProperty(System.String propertyName)
		{
			return DoRequest("GisGetSwdProperty@", propertyName);
		}

		public System.Object GetThemeComponentProperty(System.Int32 nComponent, System.String propertyName)
		{
			return DoRequest("GisGetThemeComponentProperty@", nComponent, propertyName);
		}

		public System.Object GetThemeProperty(System.String propertyName)
		{
			return DoRequest("GisGetThemeProperty@", propertyName);
		}

		/// <summary>
		/// The extent comes back as one string, and SplitExtent is the class's way to turn it into
		/// six doubles.
		/// </summary>
		public System.String GetViewExtent()
		{
			return (System.String)DoRequest("GisGetViewExtent$");
		}

		public System.Int32 IsOverlayThemeEnabled(System.Int32 pos, System.Int32 nTheme)
		{
			return (System.Int32)DoRequest("GisIsOverlayThemeEnabled%", pos, nTheme);
		}

		public System.String NolCatalog(System.String aclass, System.Int32 bCurOnly)
		{
			return (System.String)DoRequest("GisNolCatalog$", aclass, bCurOnly);
		}

		public System.Object QueryObject(System.String url, System.String contenttype, System.Object content)
		{
			return DoRequest("GisQueryObject@", url, contenttype, content);
		}

		public System.Object ReadObject(System.String url)
		{
			return DoRequest("GisReadObject@", url);
		}

		/// <summary>
		/// The Scan family returns an Int32 through '&amp;'. It takes an output list name, a source
		/// (a stat string, a dataset number, an input list or an overlay position), then a filter
		/// and a locus, always in that order.
		/// </summary>
		public System.Int32 Scan(System.String list, System.String stat, System.String filter, System.String locus)
		{
			return (System.Int32)DoRequest("GisScan&", list, stat, filter, locus);
		}

		public System.Int32 ScanDataset(System.String list, System.Int32 nDataset, System.String filter, System.String locus)
		{
			return (System.Int32)DoRequest("GisScanDataset&", list, nDataset, filter, locus);
		}

		public System.Int32 ScanList(System.String listOut, System.String listIn, System.String filter, System.String locus)
		{
			return (System.Int32)DoRequest("GisScanList&", listOut, listIn, filter, locus);
		}

		public System.Int32 ScanOverlay(System.String list, System.Int32 pos, System.String filter, System.String locus)
		{
			return (System.Int32)DoRequest("GisScanOverlay&", list, pos, filter, locus);
		}

		/// <summary>
		/// filter1 and filter2 are plain string parameters passed by value, so any result reaches
		/// the caller only through the returned Int32.
		/// </summary>
		public System.Int32 SplitCombinedFilter(System.String filter, System.String filter1, System.String filter2)
		{
			return (System.Int32)DoRequest("GisSplitCombinedFilter&", filter, filter1, filter2);
		}

		public System.String GetDisplayExtent()
		{
			return (System.String)DoRequest("GisGetDisplayExtent$");
		}

		public System.Int32 GetNumSel()
		{
			return (System.Int32)DoRequest("GisGetNumSel%");
		}

		/// <summary>
		/// Differs from GetNumSel only in the command name and in using '&amp;' instead of '%';
		/// both cast to Int32.
		/// </summary>
		public System.Int32 GetNumSelEx()
		{
			return (System.Int32)DoRequest("GisGetNumSelEx&");
		}

		/// <summary>
		/// Both arguments are strings forwarded as given. The reply is cast to String, so a null
		/// reply returns null rather than throwing.
		/// </summary>
		public System.String ShowUI(System.String ui, System.String parameters)
		{
			return (System.String)DoRequest("GisShowUI$", ui, parameters);
		}

		/// <summary>
		/// The six outs are passed straight through to DoSplitExtent, which must assign them all
		/// before it returns normally, as C# requires of out parameters. The Int32 it returns is
		/// passed back unchanged. They come out in the x1, y1, z1, x2, y2, z2 order that
		/// SetViewExtent takes.
		/// </summary>
		public System.Int32 SplitExtent(out System.Double x1, out System.Double y1, out System.Double z1, out System.Double x2, out System.Double y2, out System.Double z2, System.String ext)
		{
			return DoSplitExtent(out x1, out y1, out z1, out x2, out y2, out z2, ext);
		}

		/// <summary>
		/// Same pattern as SplitExtent but for a single position string: x, y and z are filled by
		/// DoSplitPos, and its Int32 result is returned as is.
		/// </summary>
		public System.Int32 SplitPos(out System.Double x, out System.Double y, out System.Double z, System.String pos)
		{
			return DoSplitPos(out x, out y, out z, pos);
		}
	}
}
