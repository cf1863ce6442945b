using System;
using System.Linq;

namespace Talbenor.SIS.GisLink.Library
{
	/// <summary>
	/// Interface with GIS Desktop.
	/// </summary>
	/// <remarks>
	/// All SIS functionality is available for programs running in GIS Desktop (also known as Explore). 
	/// Other products (Designer, Digitise, Component Server) are limited to core methods and are identified by the suffix Svr.
	/// </remarks>
	public class Desktop: SisProduct, IModeller
	{
		#region Implementation
		/// <summary>
		/// The constructor is internal, so only code in this assembly can create a Desktop. The
		/// callback and release mode go unchanged to SisProduct.
		/// </summary>
		internal Desktop(Delegate inCallback, EReleaseMode inMode)
			: base(inCallback, inMode)
		{
		}
		#endregion

		#region Constants
		/// <summary>
		/// The expression of a straight line between two points, routed by no engine.
		/// </summary>
		public const string GIS_TYPE_LINE = "straight line";
		/// <summary>
		/// Item properties naming the locus and the buffer definition made from the item.
		/// </summary>
		public const string LOC_LABEL = "_locus$";
		public const string BUFFER_DEFINITION_LABEL = "_bufferDefinition$";
		/// <summary>
		/// Document properties: the number of overlays, the current overlay, and the display mode,
		/// which reads constOVMODE_STDPHOTO while the map is shown on screen.
		/// </summary>
		public const string constOVINFO_TEVES = "_nOverlay&";
		public const string constOVSET_CURRENT = "_nDefaultOverlay&";
		public const string constOVINFO_MODE = "_mode$";
		public const string constOVMODE_STDPHOTO = "photo";
		/// <summary>
		/// Overlay properties: its name, its dataset number and its dataset class (0 for an image).
		/// </summary>
		public const string constMPINFO_TEVES = "_name$";
		public const string constMPINFO_DATASET = "_nDataset&";
		public const string constMPINFO_DATASETCLASS = "_nDatasetClass&";

		/// <summary>
		/// The text behind a string id; without the string table the id itself is the text.
		/// </summary>
		public string m(int id)
		{
			return id.ToString();
		}
		#endregion

		#region IModeller implementation
		/// <summary>
		/// Adds the current item to the list.
		/// </summary>
		public void AddToList(System.String list)
		{
			// Every command method passes its arguments to DoExecute in the order the command name
			// expects. Reordering parameters here without matching the host command would mix up
			// the values. Nothing comes back to the caller.
			DoExecute("GisAddToList", list);
		}
		/// <summary>
		/// Turns on pending mode for this dataset.
		/// </summary>
		/// <remarks>
		/// Dataset transactions are for spatial update. Any changes to the dataset may be cancelled by RollbackDatasetTransaction, or committed by CommitDatasetTransaction
		/// </remarks>
		public void BeginDatasetTransaction(System.Int32 nDataset)
		{
			// The dataset stays in pending mode until CommitDatasetTransaction or
			// RollbackDatasetTransaction is called with the same nDataset.
			DoExecute("GisBeginDatasetTransaction", nDataset);
		}
		/// <summary>
		/// Defines a Bezier curve between the two points (x3, y3, z3) and (x2, y2, z2) with control point (x1, y1, z1), extending the current line.
		/// </summary>
		/// <remarks>
		/// The type of geometry being digitised must be curve.
		/// </remarks>
		public void BezierTo(System.Double x1, System.Double y1, System.Double z1, System.Double x2, System.Double y2, System.Double z2, System.Double x3, System.Double y3, System.Double z3)
		{
			// The control point is sent first and the end point last. The order is x1..z1, x2..z2,
			// then x3..z3, matching the parameter list exactly.
			DoExecute("GisBezierTo", x1, y1, z1, x2, y2, z2, x3, y3, z3);
		}
		/// <summary>
		/// Defines an arc between the current point and the point (x,y) with the specified bulge, extending the current item which must be a line or an area.
		/// </summary>
		public void BulgeTo(System.Double angle, System.Double x, System.Double y)
		{
			// The angle goes first, before the end point, even though the summary names the point
			// first.
			DoExecute("GisBulgeTo", angle, x, y);
		}
		/// <summary>
		/// Changes the feature filter. The filter must be an existing filter already added.
		/// </summary>
		/// <remarks>
		/// Feature filters allow you to filter items by their feature code. Multiple feature filters may be built up using combined filters.
		/// </remarks>
		public void ChangeFeatureFilter(System.String filter, System.Int32 fcode, System.Int32 flag)
		{
			DoExecute("GisChangeFeatureFilter", filter, fcode, flag);
		}
		/// <summary>
		/// Changes the locus test mode of a locus test filter.
		/// </summary>
		public void ChangeLocusTestMode(System.String locus, System.Int32 geomTest, System.Int32 geomMode)
		{
			DoExecute("GisChangeLocusTestMode", locus, geomTest, geomMode);
		}
		/// <summary>
		/// Changes the projection of an item or list of items between crsOut and crsIn using the specified mode.
		/// </summary>
		public void ChangePrjUnits(System.String crsOut, System.String crsIn, System.Int32 mode, System.Double dSize)
		{
			DoExecute("GisChangePrjUnits", crsOut, crsIn, mode, dSize);
		}
		/// <summary>
		/// Changes the value list filter. The filter must be an existing value list filter.
		/// </summary>
		/// <remarks>
		/// Value list filters allow you to filter items by a specific property values.
		/// </remarks>
		public void ChangeValueListFilter(System.String filter, System.Int32 flag, System.String listval)
		{
			DoExecute("GisChangeValueListFilter", filter, flag, listval);
		}
		/// <summary>
		/// Joins together lines in the list that are collinear or meet closely at their endpoints within tolerance.  Also removes little bumps and spikes in lines, and little chords in areas.
		/// </summary>
		/// <remarks>
		/// Tolerance is the maximum distance between end points, bump widths and spike widths (in metres). Use tolerance zero to remove exactly collinear points (with no effect on the shape).
		/// <br/>
		/// Options is a sum of bit flags:
		/// <br/>
		/// 2 	Hetero Join -- Join lines of different class.
		/// <br/>
		/// 4 	Hetero Join Override -- Always set class joined line with the class of the first line.
		/// <br/>
		/// 8 	Break on F Code -- Treat lines with different F-codes as separate entities.
		/// <br/>
		/// 16 	Delete Zero Length Lines -- Delete Zero Length Lines prior to join.
		/// </remarks>
		public void CleanLines(System.String list, System.Double tolerance, System.Int32 options)
		{
			// The options are passed through as a single integer, so flags are combined by adding
			// or OR-ing them. For example, Hetero Join with Delete Zero Length Lines is 2 + 16 =
			// 18.
			DoExecute("GisCleanLines", list, tolerance, options);
		}
		/// <summary>
		/// Closes the specified cursor.
		/// </summary>
		public void CloseCursor(System.String cursor)
		{
			DoExecute("GisCloseCursor", cursor);
		}
		/// <summary>
		/// Closes a dataset.
		/// </summary>
		public void CloseDataset(System.String filename)
		{
			DoExecute("GisCloseDataset", filename);
		}
		/// <summary>
		/// For internal use only.
		/// </summary>
		public void CloseIndexDatasetTile(System.Int32 nDataset, System.String tilename)
		{
			DoExecute("GisCloseIndexDatasetTile", nDataset, tilename);
		}
		/// <summary>
		/// Closes the currently open item.
		/// </summary>
		public void CloseItem()
		{
			DoExecute("GisCloseItem");
		}
		/// <summary>
		/// Combines two filters using a set operation into a third filter.
		/// </summary>
		/// <remarks>
		/// filterOutput may be the same as filter1 or filter2.
		/// </remarks>
		public void CombineFilter(System.String filterOutput, System.String filter1, System.String filter2, System.Int32 mode)
		{
			// filterOutput comes before the two inputs. Swapping it with filter1 would overwrite
			// an input filter.
			DoExecute("GisCombineFilter", filterOutput, filter1, filter2, mode);
		}
		/// <summary>
		/// Perform a set operation on the lists and place the result in the output list. ListOutput may be the same as any or all of the input lists.
		/// </summary>
		public void CombineLists(System.String listOutput, System.String list1, System.String list2, System.Int32 mode)
		{
			// The output list is the first argument here as well, following the same order as
			// CombineFilter.
			DoExecute("GisCombineLists", listOutput, list1, list2, mode);
		}
		/// <summary>
		/// Performs a set operation on the two locus geometries provided and places the result in locusOutput.
		/// </summary>
		public void CombineLocus(System.String locusOutput, System.String locus1, System.String locus2, System.Int32 mode)
		{
			DoExecute("GisCombineLocus", locusOutput, locus1, locus2, mode);
		}
		/// <summary>
		/// Ends changes to a dataset and commits changes to the dataset.
		/// </summary>
		public void CommitDatasetTransaction(System.Int32 nDataset)
		{
			DoExecute("GisCommitDatasetTransaction", nDataset);
		}
		/// <summary>
		/// Defragments the database by recovering space not used by deleted records in the database.
		/// </summary>
		public void CompactDataset(System.Int32 nDataset)
		{
			DoExecute("GisCompactDataset", nDataset);
		}
		/// <summary>
		/// Composes or overlays the named dataset on top of the Workspace Window. 
		/// </summary>
		public void ComposeEx(System.String name)
		{
			DoExecute("GisComposeEx", name);
		}
		/// <summary>
		/// Composes the dataset overlaying it on the GIS Desktop workspace map.
		/// </summary>
		public void Compose()
		{
			DoExecute("GisCompose");
		}
		/// <summary>
		/// Connects to a GPS receiver with the specified parameters.
		/// </summary>
		public void ConnectGps(System.String port, System.Int32 baudrate, System.Int32 databits, System.Int32 parity, System.Int32 stopbits, System.Int32 flags)
		{
			DoExecute("GisConnectGps", port, baudrate, databits, parity, stopbits, flags);
		}
		/// <summary>
		/// Copies the feature table options from an existing feature code.
		/// </summary>
		public void CopyFeatureCode(System.Int32 fcodeTo, System.Int32 fcodeFrom, System.String ftable)
		{
			DoExecute("GisCopyFeatureCode", fcodeTo, fcodeFrom, ftable);
		}
		/// <summary>
		/// Copies the items in the specified list into the paste buffer.
		/// </summary>
		public void CopyListItems(System.String list)
		{
			DoExecute("GisCopyListItems", list);
		}
		/// <summary>
		/// Copies a NOL object from one position to another in the catalog.
		/// </summary>
		public void CopyNolObject(System.Int32 fromPos, System.Int32 toPos, System.String aclass, System.String name)
		{
			DoExecute("GisCopyNolObject", fromPos, toPos, aclass, name);
		}
		/// <summary>
		/// Copies the theme component properties from an existing theme component.
		/// </summary>
		public void CopyThemeComponent(System.Int32 componentTo, System.Int32 componentFrom, System.String theme)
		{
			DoExecute("GisCopyThemeComponent", componentTo, componentFrom, theme);
		}
		/// <summary>
		/// Creates areas from the singly connected rings in the specified list
		/// </summary>
		/// <remarks>
		/// If bDelete is non-zero then the input lines are deleted.
		/// </remarks>
		public void CreateAreaFromLines(System.String list, System.Int32 bDelete, System.Int32 createOption)
		{
			// bDelete is an Int32 flag rather than a bool, and it is passed on without conversion.
			DoExecute("GisCreateAreaFromLines", list, bDelete, createOption);
		}
		/// <summary>
		/// Create an aspect grid from a grid.
		/// </summary>
		public void CreateAspectGrid(System.String list, System.Double resolution)
		{
			DoExecute("GisCreateAspectGrid", list, resolution);
		}
		/// <summary>
		/// Creates an assembly item from a list of items. 
		/// </summary>
		/// <remarks>
		/// An item rotation angle a can be specified to rotate the assembly. 
		/// <br/>
		/// A scale s can also be specified.
		/// </remarks>
		public void CreateAssembly(System.String list, System.Double x, System.Double y, System.Double z, System.String shape, System.Double a, System.Double s)
		{
			DoExecute("GisCreateAssembly", list, x, y, z, shape, a, s);
		}
		/// <summary>
		/// Creates a backdrop overlay from the named backdrop dataset.
		/// </summary>
		public void CreateBackdropOverlay(System.Int32 pos, System.String backdrop)
		{
			DoExecute("GisCreateBackdropOverlay", pos, backdrop);
		}
		/// <summary>
		/// Creates a bar theme with the given number of blocks.
		/// </summary>
		public void CreateBarTheme(System.Int32 nBlocks)
		{
			DoExecute("GisCreateBarTheme", nBlocks);
		}
		/// <summary>
		/// Creates a BDS file.
		/// </summary>
		public void CreateBds(System.String filename)
		{
			DoExecute("GisCreateBds", filename);
		}
		/// <summary>
		/// Creates a bitmap item from a file on disk.
		/// </summary>
		public void CreateBitmap(System.String filename, System.Double x1, System.Double y1, System.Double x2, System.Double y2, System.Int32 bLinked, System.Int32 bStretch)
		{
			DoExecute("GisCreateBitmap", filename, x1, y1, x2, y2, bLinked, bStretch);
		}
		/// <summary>
		/// Creates a bitmap from the current image with width w and height h.
		/// </summary>
		public void CreateBitmapFromImage(System.Int32 w, System.Int32 h)
		{
			DoExecute("GisCreateBitmapFromImage", w, h);
		}
		/// <summary>
		/// Block all the items in list with the named block of the given insertion point. 
		/// </summary>
		public void CreateBlock(System.String list, System.String blk, System.Double x, System.Double y, System.Double z)
		{
			DoExecute("GisCreateBlock", list, blk, x, y, z);
		}
		/// <summary>
		/// Creates a result from the list of items using the boolean operator.
		/// </summary>
		public void CreateBoolean(System.String list, System.Int32 boolop)
		{
			DoExecute("GisCreateBoolean", list, boolop);
		}
		/// <summary>
		/// Creates a boundary from the current item.
		/// </summary>
		public void CreateBoundary()
		{
			DoExecute("GisCreateBoundary");
		}
		/// <summary>
		/// Creates a boxed labelled line.
		/// </summary>
		public void CreateBoxLabel(System.Double x1, System.Double y1, System.Double z1, System.Double h, System.String text, System.Double x2, System.Double y2, System.Double z2)
		{
			DoExecute("GisCreateBoxLabel", x1, y1, z1, h, text, x2, y2, z2);
		}
		/// <summary>
		/// Creates a boxed label at specific position.
		/// </summary>
		public void CreateBoxText(System.Double x, System.Double y, System.Double z, System.Double h, System.String text)
		{
			DoExecute("GisCreateBoxText", x, y, z, h, text);
		}
		/// <summary>
		/// Creates buffers from the items in the named list.  
		/// </summary>
		/// <remarks>
		/// radius is the distance from the input geometries in the current distance units.
		/// <br/>
		/// Resolution is the output spacing along the buffer line.
		/// </remarks>
		public void CreateBufferFromItems(System.String list, System.Double radius, System.Double resolution)
		{
			DoExecute("GisCreateBufferFromItems", list, radius, resolution);
		}
		/// <summary>
		/// Creates buffers from the items in the named list, and places the buffers into the named locus.
		/// </summary>
		/// <remarks>
		/// radius is the distance from the input geometries in the current distance units.
		/// <br/>
		/// Resolution is the output spacing along the buffer line.
		/// </remarks>
		public void CreateBufferLocusFromItems(System.String list, System.Int32 bDelete, System.String locus, System.Double radius, System.Double resolution)
		{
			DoExecute("GisCreateBufferLocusFromItems", list, bDelete, locus, radius, resolution);
		}
		/// <summary>
		/// Creates a circle of specified radius centred at x,y and z.
		/// </summary>
		public void CreateCircle(System.Double x, System.Double y, System.Double z, System.Double r)
		{
			DoExecute("GisCreateCircle", x, y, z, r);
		}
		/// <summary>
		/// Creates a circular locus test filter. Use with Scan.
		/// </summary>
		public void CreateCircleLocus(System.String locus, System.Double x, System.Double y, System.Double radius)
		{
			DoExecute("GisCreateCircleLocus", locus, x, y, radius);
		}
		/// <summary>
		/// Create a class tree filter. This may be used to filter by item class. 
		/// </summary>
		public void CreateClassTreeFilter(System.String filter, System.String formula)
		{
			DoExecute("GisCreateClassTreeFilter", filter, formula);
		}
		/// <summary>
		/// Creates a column on a table for this dataset.
		/// </summary>
		public void CreateColumn(System.Int32 nDataset, System.Int32 nColumn)
		{
			DoExecute("GisCreateColumn", nDataset, nColumn);
		}
		/// <summary>
		/// Creates an index for this column in the dataset's table.
		/// </summary>
		public void CreateColumnIndex(System.Int32 nDataset, System.String column)
		{
			DoExecute("GisCreateColumnIndex", nDataset, column);
		}
		/// <summary>
		/// Creates a combined filter. This is a filter that may contain other filters.
		/// </summary>
		public void CreateCombinedFilter(System.String filter)
		{
			DoExecute("GisCreateCombinedFilter", filter);
		}
		/// <summary>
		/// Create a composition.
		/// </summary>
		public void CreateComposition(System.String name)
		{
			DoExecute("GisCreateComposition", name);
		}
		/// <summary>
		/// Creates a contour theme with the specified major and minor intervals.
		/// </summary>
		public void CreateContourTheme(System.Double hMajor, System.Double hMinor)
		{
			DoExecute("GisCreateContourTheme", hMajor, hMinor);
		}
		/// <summary>
		/// Creates the convex hull from the current item. 
		/// </summary>
		/// <remarks>
		/// A convex hull is the smallest polygon that encloses all of the specified points (or lines, polygons, text positions, or inserts)
		/// </remarks>
		public void CreateConvexHull()
		{
			DoExecute("GisCreateConvexHull");
		}
		/// <summary>
		/// Creates an overlay connected to a data source.
		/// </summary>
		public void CreateDataSourceOverlay(System.Int32 pos, System.String clsDataSource, System.String parameters)
		{
			DoExecute("GisCreateDataSourceOverlay", pos, clsDataSource, parameters);
		}
		/// <summary>
		/// Creates an overlay connected to a database recordset that contains blob columns.
		/// </summary>
		/// <remarks>
		/// nfBlob is the BLOB column, nfId is the id, nfVer is the version, nfSr the source, nfSlMin and nfSlMax contain the scale band range of the data.
		/// <br/>
		/// Span is the longest distance across a view and is used to calculate the scale.
		/// </remarks>
		public void CreateDbBlobOverlay(System.Int32 pos, System.String crs, System.String rs, System.Int32 fmt, System.Int32 nfBlob, System.Int32 nfId, System.Int32 nfVer, System.Int32 nfSr, System.Int32 nfSlMin, System.Int32 nfSlMax, System.Double span)
		{
			DoExecute("GisCreateDbBlobOverlay", pos, crs, rs, fmt, nfBlob, nfId, nfVer, nfSr, nfSlMin, nfSlMax, span);
		}
		/// <summary>
		/// Creates an overlay connected to a database.
		/// </summary>
		/// <remarks>
		/// Set span to the longest distance across the map the user may display in this overlay.
		/// </remarks>
		public void CreateDbOverlay(System.Int32 pos, System.Int32 unused, System.Int32 bTransact, System.String connect, System.String tableItem, System.String crs, System.Int32 fmt, System.Double span)
		{
			// The unused argument still takes a place in the sequence, so it has to be supplied to
			// keep the later values aligned.
			DoExecute("GisCreateDbOverlay", pos, unused, bTransact, connect, tableItem, crs, fmt, span);
		}
		/// <summary>
		/// Creates an RDBMS point overlay (obsolete).
		/// </summary>
		/// <remarks>
		/// Use CreateDbTableOverlay.
		/// </remarks>
		public void CreateDbPointOverlay(System.Int32 pos, System.String crs, System.String rs, System.String aclass, System.Int32 nfX, System.Int32 nfY, System.Int32 nfId, System.Int32 nfSr, System.Int32 nfZ, System.Int32 nfUnused, System.Double span)
		{
			// nfUnused holds a place in the argument order. Dropping it would shift span into the
			// wrong slot.
			DoExecute("GisCreateDbPointOverlay", pos, crs, rs, aclass, nfX, nfY, nfId, nfSr, nfZ, nfUnused, span);
		}
		/// <summary>
		/// Creates an overlay connected to a database recordset.
		/// </summary>
		public void CreateDbTableOverlay(System.Int32 pos, System.String rs, System.Int32 nfId)
		{
			DoExecute("GisCreateDbTableOverlay", pos, rs, nfId);
		}
		/// <summary>
		/// Creates a displacement item between the two points.
		/// </summary>
		public void CreateDisplacement(System.Double x1, System.Double y1, System.Double z1, System.Double x2, System.Double y2, System.Double z2)
		{
			DoExecute("GisCreateDisplacement", x1, y1, z1, x2, y2, z2);
		}
		/// <summary>
		/// Create a dot density theme.
		/// </summary>
		/// <remarks>
		/// To render theme, subsequently call DefineOverlayTheme and InsertOverlayTheme
		/// </remarks>
		public void CreateDotTheme(System.String formula)
		{
			DoExecute("GisCreateDotTheme", formula);
		}
		/// <summary>
		/// Creates a new item from two lists using boolean operators boolop1, boolop2 and then boolop3.
		/// </summary>
		public void CreateDoubleBoolean(System.String list1, System.Int32 boolop1, System.String list2, System.Int32 boolop2, System.Int32 boolop3)
		{
			DoExecute("GisCreateDoubleBoolean", list1, boolop1, list2, boolop2, boolop3);
		}
		/// <summary>
		/// Creates a drape bitmap.
		/// </summary>
		public void CreateDrapeBitmap(System.String name)
		{
			DoExecute("GisCreateDrapeBitmap", name);
		}
		/// <summary>
		/// Creates an ellipse specified by the bounding rectangle.
		/// </summary>
		public void CreateEllipse(System.Double x1, System.Double y1, System.Double x2, System.Double y2)
		{
			DoExecute("GisCreateEllipse", x1, y1, x2, y2);
		}
		/// <summary>
		/// Create an extruded theme. 
		/// </summary>
		/// <remarks>
		/// Creates an extrusion theme for extruded area features.
		/// </remarks>
		public void CreateExtrudeTheme(System.String formula)
		{
			DoExecute("GisCreateExtrudeTheme", formula);
		}
		/// <summary>
		/// Creates an extrusion from the current item using the height specified.
		/// </summary>
		public void CreateExtrusion(System.Double height)
		{
			DoExecute("GisCreateExtrusion", height);
		}
		/// <summary>
		/// Creates a new feature filter on the named table.
		/// </summary>
		/// <remarks>
		/// Feature filters allow you to filter items by their feature code. Multiple feature filters may be built up using combined filters.
		/// </remarks>
		public void CreateFeatureFilter(System.String filter, System.String ftable)
		{
			DoExecute("GisCreateFeatureFilter", filter, ftable);
		}
		/// <summary>
		/// Inserts a filtered overlay using the locus and/or filter for the overlay at oldPos.
		/// </summary>
		public void CreateFilteredOverlay(System.Int32 oldPos, System.Int32 newPos, System.String filter, System.String locus)
		{
			DoExecute("GisCreateFilteredOverlay", oldPos, newPos, filter, locus);
		}
		/// <summary>
		/// Creates a flow theme.
		/// </summary>
		public void CreateFlowTheme()
		{
			DoExecute("GisCreateFlowTheme");
		}
		/// <summary>
		/// Creates a grid from a formula.
		/// </summary>
		public void CreateFormulaGrid(System.String formula)
		{
			DoExecute("GisCreateFormulaGrid", formula);
		}
		/// <summary>
		/// Creates geodetic buffers from the items in the specified list, using a named datum. Distance denotes the distance to be applied to the buffer and nPoints defines the number of points in a circle.
		/// </summary>
		public void CreateGeodeticBuffer(System.String list, System.String datum, System.Double distance, System.Int32 nPoints)
		{
			DoExecute("GisCreateGeodeticBuffer", list, datum, distance, nPoints);
		}
		/// <summary>
		/// Create a gradient grid from a grid.
		/// </summary>
		public void CreateGradientGrid(System.String list, System.Double resolution)
		{
			DoExecute("GisCreateGradientGrid", list, resolution);
		}
		/// <summary>
		/// Creates a graduated (or choropleth) theme. 
		/// </summary>
		/// <remarks>
		/// The formula must evaluate to a number (either integer or float).
		/// <br/>
		/// To render theme, subsequently call DefineOverlayTheme and InsertOverlayTheme
		/// </remarks>
		public void CreateGraduatedTheme(System.String formula)
		{
			DoExecute("GisCreateGraduatedTheme", formula);
		}
		/// <summary>
		/// Creates a graticule within the given extent.
		/// </summary>
		public void CreateGraticule(System.Double x1, System.Double y1, System.Double x2, System.Double y2)
		{
			DoExecute("GisCreateGraticule", x1, y1, x2, y2);
		}
		/// <summary>
		/// Creates a great circle line between the start and end points (x1,y1,z1) and (x2,y2,z2) at an interval of distance using the specified datum.
		/// </summary>
		public void CreateGreatCircleLine(System.Double x1, System.Double y1, System.Double z1, System.Double x2, System.Double y2, System.Double z2, System.Double distance, System.String datum)
		{
			DoExecute("GisCreateGreatCircleLine", x1, y1, z1, x2, y2, z2, distance, datum);
		}
		/// <summary>
		/// Create grid from qzone.
		/// </summary>
		public void CreateGridFromQZone()
		{
			DoExecute("GisCreateGridFromQZone");
		}
		/// <summary>
		/// Creates an item of type group containing the elements currently on the selection list. 
		/// </summary>
		public void CreateGroup(System.String groupType)
		{
			DoExecute("GisCreateGroup", groupType);
		}
		/// <summary>
		/// Creates an item of type group from the items in the named list. 
		/// </summary>
		public void CreateGroupFromItems(System.String list, System.Int32 bDelete, System.String groupType)
		{
			DoExecute("GisCreateGroupFromItems", list, bDelete, groupType);
		}
		/// <summary>
		/// Creates a hotspot (or density) grid from the list.
		/// </summary>
		public void CreateHotSpotGrid(System.String list, System.String formula, System.Int32 kernel, System.Int32 type, System.Int32 unit2, System.Int32 coincident, System.Double bandwidth, System.Double ox, System.Double oy, System.Double oz, System.Double cx, System.Double cy, System.Int32 flags)
		{
			DoExecute("GisCreateHotSpotGrid", list, formula, kernel, type, unit2, coincident, bandwidth, ox, oy, oz, cx, cy, flags);
		}
		/// <summary>
		/// Creates an IDB file with the specified schema.
		/// </summary>
		public void CreateIdb(System.String filename, System.String schema)
		{
			DoExecute("GisCreateIdb", filename, schema);
		}
		/// <summary>
		/// Creates an indexed tile coverage item.
		/// </summary>
		public void CreateIndexCoverage(System.String list, System.String tilename, System.String namer, System.Double x1, System.Double y1, System.Double x2, System.Double y2)
		{
			DoExecute("GisCreateIndexCoverage", list, tilename, namer, x1, y1, x2, y2);
		}
		/// <summary>
		/// Creates an overlay connected to a tiled dataset. 
		/// </summary>
		/// <remarks>
		/// Pos determines the location where the dataset is added, tilename is the names of the tiles, namer is a callback, and flags specify how the tiles are arranged.
		/// </remarks>
		public void CreateIndexOverlay(System.Int32 pos, System.String tilename, System.String namer, System.Int32 flags)
		{
			DoExecute("GisCreateIndexOverlay", pos, tilename, namer, flags);
		}
		/// <summary>
		/// Create an individual theme.
		/// </summary>
		/// <remarks>
		/// To render theme, subsequently call DefineOverlayTheme and InsertOverlayTheme
		/// </remarks>
		public void CreateIndividualTheme(System.String formula, System.Int32 nValues)
		{
			DoExecute("GisCreateIndividualTheme", formula, nValues);
		}
		/// <summary>
		/// Create an Individual Shading theme based upon a predefined feature table.
		/// </summary>
		/// <remarks>
		/// Use the Codes argument to specify which of the codes defined by the feature table you wish to shade.
		/// <br/>
		/// To render theme, subsequently call DefineOverlayTheme and InsertOverlayTheme
		/// </remarks>
		public void CreateIndividualThemeFromFeatureTable(System.String ftable, System.String codes)
		{
			DoExecute("GisCreateIndividualThemeFromFeatureTable", ftable, codes);
		}
		/// <summary>
		/// Inserts a block reference to the specified block definition. 
		/// </summary>
		/// <remarks>
		/// s is the scale factor, a is the angle.
		/// </remarks>
		public void CreateInsert(System.Double x, System.Double y, System.Double z, System.String blk, System.Double a, System.Double s)
		{
			DoExecute("GisCreateInsert", x, y, z, blk, a, s);
		}
		/// <summary>
		/// Creates an internal overlay at position pos.
		/// </summary>
		public void CreateInternalOverlay(System.String overlay, System.Int32 pos)
		{
			DoExecute("GisCreateInternalOverlay", overlay, pos);
		}
		/// <summary>
		/// Creates isolines from a point.
		/// </summary>
		/// <remarks>
		/// Calculates iso-routes from a point.
		/// </remarks>
		public void CreateIsoRoute(System.Double x, System.Double y, System.Double z, System.Double r, System.Double isoVal, System.String formula, System.String filter, System.String locusNoGo)
		{
			DoExecute("GisCreateIsoRoute", x, y, z, r, isoVal, formula, filter, locusNoGo);
		}
		/// <summary>
		/// Creates an item from the specified blob in the specified format.
		/// </summary>
		/// <remarks>
		/// Makes the created item the current item.
		/// </remarks>
		public void CreateItem(System.String blob, System.String crs, System.Int32 fmt)
		{
			DoExecute("GisCreateItem", blob, crs, fmt);
		}
		/// <summary>
		/// Creates an item from a locus geometry.
		/// </summary>
		/// <remarks>
		/// Makes the created item the current item.
		/// </remarks>
		public void CreateItemFromLocus(System.String locus)
		{
			DoExecute("GisCreateItemFromLocus", locus);
		}
		/// <summary>
		/// Creates a key map.
		/// </summary>
		public void CreateKeyMap(System.Double x1, System.Double y1, System.Double x2, System.Double y2, System.String list, System.String backdrop, System.String view)
		{
			DoExecute("GisCreateKeyMap", x1, y1, x2, y2, list, backdrop, view);
		}
		/// <summary>
		/// Create a label theme. 
		/// </summary>
		/// <remarks>
		/// Label themes allow you to draw text on the map using the evaluated result of a formula to calculate the text to display.
		/// <br/>
		/// To render theme, subsequently call DefineOverlayTheme and InsertOverlayTheme.
		/// </remarks>
		public void CreateLabelTheme(System.String formula)
		{
			DoExecute("GisCreateLabelTheme", formula);
		}
		/// <summary>
		/// Creates a new layer filter. Layers is a comma delimited list of layer names.
		/// </summary>
		public void CreateLayerFilter(System.String filter, System.String layers)
		{
			DoExecute("GisCreateLayerFilter", filter, layers);
		}
		/// <summary>
		/// Places a text string along the current line item.
		/// </summary>
		public void CreateLineText(System.String text)
		{
			DoExecute("GisCreateLineText", text);
		}
		/// <summary>
		/// Creates a link filter. idlist is a CSV of ids.
		/// </summary>
		public void CreateLinkFilter(System.String filter, System.String idlist)
		{
			DoExecute("GisCreateLinkFilter", filter, idlist);
		}
		/// <summary>
		/// Creates a list from an overlay.
		/// </summary>
		public void CreateListFromOverlay(System.Int32 pos, System.String list)
		{
			DoExecute("GisCreateListFromOverlay", pos, list);
		}
		/// <summary>
		/// Creates a locus filter from the current item, using the specified geometry tests and geometry test modes. 
		/// </summary>
		public void CreateLocusFromItem(System.String locus, System.Int32 geomTest, System.Int32 geomMode)
		{
			DoExecute("GisCreateLocusFromItem", locus, geomTest, geomMode);
		}
		/// <summary>
		/// Creates a markdown item.
		/// </summary>
		public void CreateMarkdown(System.Double x1, System.Double y1, System.Double x2, System.Double y2, System.String markdown)
		{
			DoExecute("GisCreateMarkdown", x1, y1, x2, y2, markdown);
		}
		/// <summary>
		/// Creates a north point at position (x,y,z) with the specified shape.
		/// </summary>
		public void CreateNorthPoint(System.Double x, System.Double y, System.Double z, System.String shape, System.Double s)
		{
			DoExecute("GisCreateNorthPoint", x, y, z, shape, s);
		}
		/// <summary>
		/// Creates an overlay connected to an OpenGIS SQL database.
		/// </summary>
		public void CreateOpenGisSqlOverlay(System.Int32 pos, System.String connect, System.String ftable, System.String gtable)
		{
			DoExecute("GisCreateOpenGisSqlOverlay", pos, connect, ftable, gtable);
		}
		/// <summary>
		/// Inserts a phase overlay for the overlay at oldPos.
		/// </summary>
		public void CreatePhaseOverlay(System.Int32 oldPos, System.Int32 newPos)
		{
			DoExecute("GisCreatePhaseOverlay", oldPos, newPos);
		}
		/// <summary>
		/// Creates a photo within the given extent. 
		/// </summary>
		public void CreatePhoto(System.Double x1, System.Double y1, System.Double x2, System.Double y2)
		{
			DoExecute("GisCreatePhoto", x1, y1, x2, y2);
		}
		/// <summary>
		/// Creates a pie theme with the given number of slices.
		/// </summary>
		public void CreatePieTheme(System.Int32 nSlices)
		{
			DoExecute("GisCreatePieTheme", nSlices);
		}
		/// <summary>
		/// Creates a point at position (x,y,z) with the specified shape, angle and scale. 
		/// </summary>
		public void CreatePoint(System.Double x, System.Double y, System.Double z, System.String shape, System.Double a, System.Double s)
		{
			DoExecute("GisCreatePoint", x, y, z, shape, a, s);
		}
		/// <summary>
		/// Inserts a process overlay for the overlay at oldPos.
		/// </summary>
		public void CreateProcessOverlay(System.Int32 oldPos, System.Int32 newPos, System.String process)
		{
			DoExecute("GisCreateProcessOverlay", oldPos, newPos, process);
		}
		/// <summary>
		/// Creates a new property filter with the specified formula. Property filters allow you to filter by property value via a formula. 
		/// </summary>
		public void CreatePropertyFilter(System.String filter, System.String formula)
		{
			DoExecute("GisCreatePropertyFilter", filter, formula);
		}
		/// <summary>
		/// Create a QZone from a grid.
		/// </summary>
		public void CreateQZoneFromGrid(System.Double v1, System.Double v2)
		{
			DoExecute("GisCreateQZoneFromGrid", v1, v2);
		}
		/// <summary>
		/// Creates an overlay from the results of a query.
		/// </summary>
		public void CreateQueryOverlay(System.String sql, System.Int32 pos)
		{
			DoExecute("GisCreateQueryOverlay", sql, pos);
		}
		/// <summary>
		/// Creates a range theme. 
		/// </summary>
		/// <remarks>
		/// To render theme, subsequently call DefineOverlayTheme and InsertOverlayTheme
		/// </remarks>
		public void CreateRangeTheme(System.String formula, System.Int32 nRanges)
		{
			DoExecute("GisCreateRangeTheme", formula, nRanges);
		}
		/// <summary>
		/// Creates a new rectangular locus test filter. 
		/// </summary>
		/// <remarks>
		/// Use with Scan.
		/// </remarks>
		public void CreateRectLocus(System.String locus, System.Double x1, System.Double y1, System.Double x2, System.Double y2)
		{
			DoExecute("GisCreateRectLocus", locus, x1, y1, x2, y2);
		}
		/// <summary>
		/// Creates a rectangle from two corners of the rectangle.
		/// </summary>
		public void CreateRectangle(System.Double x1, System.Double y1, System.Double x2, System.Double y2)
		{
			DoExecute("GisCreateRectangle", x1, y1, x2, y2);
		}
		/// <summary>
		/// Creates a relief theme using the specified colour set.
		/// </summary>
		public void CreateReliefTheme(System.String colset)
		{
			DoExecute("GisCreateReliefTheme", colset);
		}
		/// <summary>
		/// Creates a rubber sheet from the items in the list.
		/// </summary>
		public void CreateRubberSheet(System.String list)
		{
			DoExecute("GisCreateRubberSheet", list);
		}
		/// <summary>
		/// Creates a scale bar at position (x,y,z) with the specified shape and angle.
		/// </summary>
		public void CreateScaleBar(System.Double x, System.Double y, System.Double z, System.String shape, System.Double a)
		{
			DoExecute("GisCreateScaleBar", x, y, z, shape, a);
		}
		/// <summary>
		/// Create a scatter grid from a list.
		/// </summary>
		public void CreateScatterGrid(System.String list, System.String formula, System.Int32 mode, System.Double ox, System.Double oy, System.Double oz, System.Double cx, System.Double cy)
		{
			DoExecute("GisCreateScatterGrid", list, formula, mode, ox, oy, oz, cx, cy);
		}
		/// <summary>
		/// Create a slope grid from a grid.
		/// </summary>
		public void CreateSlopeGrid(System.String list, System.Double resolution)
		{
			DoExecute("GisCreateSlopeGrid", list, resolution);
		}
		/// <summary>
		/// Creates an item of type surface containing the elements on the selection list.
		/// </summary>
		public void CreateSurface()
		{
			DoExecute("GisCreateSurface");
		}
		/// <summary>
		/// Creates a table. 
		/// </summary>
		/// <remarks>
		/// After the table has been created, use SetTableCell.
		/// </remarks>
		public void CreateTable(System.Double x1, System.Double y1, System.Double x2, System.Double y2, System.Int32 pos, System.Int32 nRows)
		{
			DoExecute("GisCreateTable", x1, y1, x2, y2, pos, nRows);
		}
		/// <summary>
		/// Creates a text item with the insertion point specified (x,y,z). 
		/// </summary>
		public void CreateText(System.Double x, System.Double y, System.Double z, System.String text)
		{
			DoExecute("GisCreateText", x, y, z, text);
		}
		/// <summary>
		/// This function creates the Thiessen polygons in listOutput of the items in list. bClipToCurItem determines whether the function should clip the Thiessen polygons to the bounds of the current item.
		/// </summary>
		public void CreateThiessen(System.String listOutput, System.String list, System.Int32 bClipToCurItem)
		{
			DoExecute("GisCreateThiessen", listOutput, list, bClipToCurItem);
		}
		/// <summary>
		/// Creates a triangulated item from a list of items.
		/// </summary>
		public void CreateTin(System.String list)
		{
			DoExecute("GisCreateTin", list);
		}
		/// <summary>
		/// Creates a triangulated item from a list of items. aclass is the required item class name of the new TIN and nFaces is the maximum number of faces.
		/// </summary>
		public void CreateTinEx(System.String list, System.String formula, System.String aclass, System.Int32 nFaces)
		{
			DoExecute("GisCreateTinEx", list, formula, aclass, nFaces);
		}
		/// <summary>
		/// Create tin from grid.
		/// </summary>
		public void CreateTinFromGrid(System.Double tol)
		{
			DoExecute("GisCreateTinFromGrid", tol);
		}
		/// <summary>
		/// Creates a topology theme.
		/// </summary>
		public void CreateTopoTheme()
		{
			DoExecute("GisCreateTopoTheme");
		}
		/// <summary>
		/// Creates a new value list filter with the specified property name. Value list filters allow you to filter by property values.
		/// </summary>
		public void CreateValueListFilter(System.String filter, System.String propertyName)
		{
			DoExecute("GisCreateValueListFilter", filter, propertyName);
		}
		/// <summary>
		/// Creates a viewshed of list. x, y and z are the observer point, r is the radius to stop testing at.
		/// </summary>
		public void CreateViewshed(System.String list, System.Double x, System.Double y, System.Double z, System.Double r, System.Int32 bQZone)
		{
			DoExecute("GisCreateViewshed", list, x, y, z, r, bQZone);
		}
		/// <summary>
		/// Decomposes the geometry of the items in list.
		/// </summary>
		public void DecomposeGeometry(System.String list)
		{
			DoExecute("GisDecomposeGeometry", list);
		}
		/// <summary>
		/// Decomposes a list of grids.
		/// </summary>
		public void DecomposeGrid(System.String list)
		{
			DoExecute("GisDecomposeGrid", list);
		}
		/// <summary>
		/// Defines an additional datum to be used by subsequent NOL operations.
		/// </summary>
		public void DefineNolDatum(System.String datum, System.Double re, System.Double rp, System.Double dx, System.Double dy, System.Double dz, System.Double ex, System.Double ey, System.Double ez, System.Double m, System.Double pm)
		{
			DoExecute("GisDefineNolDatum", datum, re, rp, dx, dy, dz, ex, ey, ez, m, pm);
		}
		/// <summary>
		/// Defines an additional item to be added to the catalog.
		/// </summary>
		public void DefineNolItem(System.String item)
		{
			DoExecute("GisDefineNolItem", item);
		}
		/// <summary>
		/// Defines an item as above but with a locus.
		/// </summary>
		public void DefineNolItemFromLocus(System.String item, System.String locus)
		{
			DoExecute("GisDefineNolItemFromLocus", item, locus);
		}
		/// <summary>
		/// Defines an additional object to be added to the catalog.
		/// </summary>
		public void DefineNolObject(System.String aclass, System.String aname, System.String @implicit)
		{
			DoExecute("GisDefineNolObject", aclass, aname, @implicit);
		}
		/// <summary>
		/// Defines an additional print template to be used by subsequent NOL operations. Obsolete. 
		/// </summary>
		public void DefineNolPrintTemplate(System.String ptemplate)
		{
			DoExecute("GisDefineNolPrintTemplate", ptemplate);
		}
		/// <summary>
		/// Defines an additional projection to be added to the catalog
		/// </summary>
		public void DefineNolPrj(System.String crs, System.Int32 epsg)
		{
			DoExecute("GisDefineNolPrj", crs, epsg);
		}
		/// <summary>
		/// Defines an additional latitude/longitude projection to be added to the catalog.
		/// </summary>
		public void DefineNolPrjLatLon(System.String crs, System.Double lat, System.Double lon, System.String datum, System.Int32 bDeg)
		{
			DoExecute("GisDefineNolPrjLatLon", crs, lat, lon, datum, bDeg);
		}
		/// <summary>
		/// Defines an additional transverse mercator projection to be added to the catalog
		/// </summary>
		public void DefineNolPrjTm(System.String crs, System.Double lat, System.Double lon, System.String datum, System.Double f0, System.Double cx, System.Double cy, System.Double cz, System.Double tometre)
		{
			DoExecute("GisDefineNolPrjTm", crs, lat, lon, datum, f0, cx, cy, cz, tometre);
		}
		/// <summary>
		/// Defines an additional shape to be used by subsequent NOL operations.
		/// </summary>
		public void DefineNolShape(System.String shape, System.String list, System.Double x, System.Double y, System.Double z, System.Double s)
		{
			DoExecute("GisDefineNolShape", shape, list, x, y, z, s);
		}
		/// <summary>
		/// Defines an additional view to be added to the catalog. 
		/// </summary>
		public void DefineNolView(System.String view)
		{
			DoExecute("GisDefineNolView", view);
		}
		/// <summary>
		/// Deletes all items in the specified list.
		/// </summary>
		public void Delete(System.String list)
		{
			DoExecute("GisDelete", list);
		}
		/// <summary>
		/// Deletes the named composition.
		/// </summary>
		public void DeleteComposition(System.String name)
		{
			DoExecute("GisDeleteComposition", name);
		}
		/// <summary>
		/// Deletes a point from a geometry.
		/// </summary>
		public void DeleteGeomPt(System.Int32 nGeom, System.Int32 nPt)
		{
			DoExecute("GisDeleteGeomPt", nGeom, nPt);
		}
		/// <summary>
		/// Deletes the current item.
		/// </summary>
		public void DeleteItem()
		{
			DoExecute("GisDeleteItem");
		}
		/// <summary>
		/// Removes the specified NOL object at nPos.
		/// </summary>
		public void DeleteNolObject(System.Int32 nPos, System.String aclass, System.String name)
		{
			DoExecute("GisDeleteNolObject", nPos, aclass, name);
		}
		/// <summary>
		/// Deletes the object (e.g. a file or Esri ArcInfo coverage) with the specified url.
		/// </summary>
		public void DeleteObject(System.String url)
		{
			DoExecute("GisDeleteObject", url);
		}
		/// <summary>
		/// Removes a named recordset.
		/// </summary>
		public void DeleteRecordset(System.String rs)
		{
			DoExecute("GisDeleteRecordset", rs);
		}
		/// <summary>
		/// Describes a property.
		/// </summary>
		public void DescribeProperty(System.String prop, System.String desc)
		{
			DoExecute("GisDescribeProperty", prop, desc);
		}
		/// <summary>
		/// Disconnects from the GPS receiver.
		/// </summary>
		public void DisconnectGps()
		{
			DoExecute("GisDisconnectGps");
		}
		/// <summary>
		/// Dissolves the items in the named list, grouping them by the result of formula.
		/// </summary>
		public void DissolveItems(System.String list, System.String formula)
		{
			DoExecute("GisDissolveItems", list, formula);
		}
		/// <summary>
		/// Drops the specified column from the table.
		/// </summary>
		public void DropColumn(System.Int32 nDataset, System.String column)
		{
			DoExecute("GisDropColumn", nDataset, column);
		}
		/// <summary>
		/// Drops the index created with CreateColumnIndex.
		/// </summary>
		public void DropColumnIndex(System.Int32 nDataset, System.String column)
		{
			DoExecute("GisDropColumnIndex", nDataset, column);
		}
		/// <summary>
		/// Empties the current group. 
		/// </summary>
		public void EmptyGroup()
		{
			DoExecute("GisEmptyGroup");
		}
		/// <summary>
		/// Empties the list.
		/// </summary>
		public void EmptyList(System.String list)
		{
			DoExecute("GisEmptyList", list);
		}
		/// <summary>
		/// Sets whether an overlay theme is enabled (or not).
		/// </summary>
		public void EnableOverlayTheme(System.Int32 pos, System.Int32 nTheme, System.Int32 bEnable)
		{
			DoExecute("GisEnableOverlayTheme", pos, nTheme, bEnable);
		}
		/// <summary>
		/// Ensures the current item is open within the given extent.
		/// </summary>
		public void EnsureOpenWithin(System.Double x1, System.Double y1, System.Double z1, System.Double x2, System.Double y2, System.Double z2, System.Double s)
		{
			DoExecute("GisEnsureOpenWithin", x1, y1, z1, x2, y2, z2, s);
		}
		/// <summary>
		/// Explodes the groups in the list. 
		/// </summary>
		public void ExplodeGroup(System.String list)
		{
			DoExecute("GisExplodeGroup", list);
		}
		/// <summary>
		/// Explodes an overlay theme.
		/// </summary>
		public void ExplodeOverlayTheme(System.Int32 pos, System.Int32 nTheme, System.Double s)
		{
			DoExecute("GisExplodeOverlayTheme", pos, nTheme, s);
		}
		/// <summary>
		/// Export a feature table to a file.
		/// </summary>
		public void ExportFeatureTable(System.String ftable, System.String filename)
		{
			DoExecute("GisExportFeatureTable", ftable, filename);
		}
		/// <summary>
		/// Divides the arcs in a geometry list into facets within tolerance.
		/// </summary>
		public void FacetGeometry(System.String list, System.Double tolerance)
		{
			DoExecute("GisFacetGeometry", list, tolerance);
		}
		/// <summary>
		/// Fills the geometry.
		/// </summary>
		public void FillGeometry()
		{
			DoExecute("GisFillGeometry");
		}
		/// <summary>
		/// Fills the current photo from the named composition.
		/// </summary>
		public void FillPhotoFromComposition(System.String name)
		{
			DoExecute("GisFillPhotoFromComposition", name);
		}
		/// <summary>
		/// Fills the Workspace Window from the overlays in the named composition.
		/// </summary>
		public void FillSwdFromComposition(System.String name)
		{
			DoExecute("GisFillSwdFromComposition", name);
		}
		/// <summary>
		/// Generalise the arcs in a geometry list using Douglas-Peucker. Removes nodal points that are within a specified distance of a line between two other nodal points.
		/// </summary>
		public void GeneraliseDP(System.String list, System.Double tolerance)
		{
			DoExecute("GisGeneraliseDP", list, tolerance);
		}
		/// <summary>
		/// Gets the coordinate reference system (CRS) of the axes.
		/// </summary>
		public void GetAxesPrj(System.String crs)
		{
			// This passes crs to the host as an argument and returns nothing to the caller. Any
			// result stays on the host side.
			DoExecute("GisGetAxesPrj", crs);
		}
		/// <summary>
		/// Gets the coordinate reference system (CRS) of the dataset.
		/// </summary>
		public void GetDatasetPrj(System.Int32 nDataset, System.String crs)
		{
			// This has no return value. The caller's crs string is only sent to the host and never
			// written back.
			DoExecute("GisGetDatasetPrj", nDataset, crs);
		}
		/// <summary>
		/// Gets the filter applied to an overlay.
		/// </summary>
		public void GetOverlayFilter(System.Int32 pos, System.String filter)
		{
			DoExecute("GisGetOverlayFilter", pos, filter);
		}
		/// <summary>
		/// Gets the locus defined for an overlay.
		/// </summary>
		public void GetOverlayLocus(System.Int32 pos, System.String locus)
		{
			DoExecute("GisGetOverlayLocus", pos, locus);
		}
		/// <summary>
		/// Gets the schema of an overlay.
		/// </summary>
		public void GetOverlaySchema(System.Int32 pos, System.String schema)
		{
			DoExecute("GisGetOverlaySchema", pos, schema);
		}
		/// <summary>
		/// Gets the theme assigned to an overlay.
		/// </summary>
		public void GetOverlayTheme(System.Int32 pos, System.String theme, System.Int32 nTheme)
		{
			// This returns nothing, so theme and nTheme act only as values sent to the host.
			DoExecute("GisGetOverlayTheme", pos, theme, nTheme);
		}
		/// <summary>
		/// Gets the coordinate reference system (CRS) of the Workspace Window.
		/// </summary>
		public void GetViewPrj(System.String projection)
		{
			DoExecute("GisGetViewPrj", projection);
		}
		/// <summary>
		/// Imports a data source overlay.
		/// </summary>
		public void ImportDataSourceOverlay(System.Int32 pos, System.String clsDataSource, System.String parameters)
		{
			DoExecute("GisImportDataSourceOverlay", pos, clsDataSource, parameters);
		}
		/// <summary>
		/// Import a dataset at position pos. 
		/// </summary>
		public void ImportDataset(System.String dataset, System.Int32 pos)
		{
			DoExecute("GisImportDataset", dataset, pos);
		}
		/// <summary>
		/// Imports a feature table.
		/// </summary>
		public void ImportFeatureTable(System.String ftable, System.String filename)
		{
			DoExecute("GisImportFeatureTable", ftable, filename);
		}
		/// <summary>
		/// Inserts a new overlay for this dataset at the position pos.
		/// </summary>
		public void InsertDataset(System.String dataset, System.Int32 pos)
		{
			DoExecute("GisInsertDataset", dataset, pos);
		}
		/// <summary>
		/// Inserts a feature code.
		/// </summary>
		public void InsertFeatureCode(System.Int32 fcode)
		{
			DoExecute("GisInsertFeatureCode", fcode);
		}
		/// <summary>
		/// Inserts a point in a geometry.
		/// </summary>
		public void InsertGeomPt(System.Int32 nGeom, System.Double arclen, System.Double x, System.Double y, System.Double z)
		{
			DoExecute("GisInsertGeomPt", nGeom, arclen, x, y, z);
		}
		/// <summary>
		/// Insert an overlay theme at pos from a theme object.
		/// </summary>
		public void InsertOverlayTheme(System.Int32 pos, System.String theme, System.Int32 nTheme)
		{
			DoExecute("GisInsertOverlayTheme", pos, theme, nTheme);
		}
		/// <summary>
		/// Inserts a new column with the given formula in the schema.
		/// </summary>
		public void InsertSchemaColumn(System.String formula, System.Int32 nColumn)
		{
			DoExecute("GisInsertSchemaColumn", formula, nColumn);
		}
		/// <summary>
		/// Creates isolines from a set of points
		/// </summary>
		public void IsoRoute(System.String list, System.Double x, System.Double y, System.Double z, System.Double r, System.Double isoVal, System.String formula, System.String filter, System.String locusNoGo)
		{
			DoExecute("GisIsoRoute", list, x, y, z, r, isoVal, formula, filter, locusNoGo);
		}
		/// <summary>
		/// Joins together line items inside the list using the tolerance as the maximum distance between end points. 
		/// </summary>
		public void JoinLines(System.String list, System.Double tolerance)
		{
			DoExecute("GisJoinLines", list, tolerance);
		}
		/// <summary>
		/// Adds a straight line from current position to the new coordinate (x,y,z). 
		/// </summary>
		public void LineTo(System.Double x, System.Double y, System.Double z)
		{
			DoExecute("GisLineTo", x, y, z);
		}
		/// <summary>
		/// Loads a feature table.
		/// </summary>
		public void LoadFeatureTable(System.String ftable)
		{
			DoExecute("GisLoadFeatureTable", ftable);
		}
		/// <summary>
		/// Loads a schema.
		/// </summary>
		public void LoadSchema(System.String schema)
		{
			DoExecute("GisLoadSchema", schema);
		}
		/// <summary>
		/// Loads a theme.
		/// </summary>
		public void LoadTheme(System.String theme)
		{
			DoExecute("GisLoadTheme", theme);
		}
		/// <summary>
		/// Finds the intersection of two locus geometries.
		/// </summary>
		public void LocusIntersect(System.String locusOut, System.String locus1, System.String locus2)
		{
			DoExecute("GisLocusIntersect", locusOut, locus1, locus2);
		}
		/// <summary>
		/// Moves the axes by the given offset.
		/// </summary>
		public void MoveAxes(System.Double x, System.Double y, System.Double z)
		{
			DoExecute("GisMoveAxes", x, y, z);
		}
		/// <summary>
		/// Moves the cursor to the start.
		/// </summary>
		public void MoveCursorToBegin(System.String cursor)
		{
			DoExecute("GisMoveCursorToBegin", cursor);
		}
		/// <summary>
		/// Moves the cursor to the end.
		/// </summary>
		public void MoveCursorToEnd(System.String cursor)
		{
			DoExecute("GisMoveCursorToEnd", cursor);
		}
		/// <summary>
		/// Moves all the items in the specified list by x, y and z, rotating and then scaling the items by a and s.
		/// </summary>
		public void MoveList(System.String list, System.Double x, System.Double y, System.Double z, System.Double a, System.Double s)
		{
			DoExecute("GisMoveList", list, x, y, z, a, s);
		}
		/// <summary>
		/// Moves the current position to the new coordinate (x,y,z).
		/// </summary>
		public void MoveTo(System.Double x, System.Double y, System.Double z)
		{
			DoExecute("GisMoveTo", x, y, z);
		}
		/// <summary>
		/// Closes a NOL file.
		/// </summary>
		public void NolClose(System.Int32 nPos, System.Int32 bSave)
		{
			DoExecute("GisNolClose", nPos, bSave);
		}
		/// <summary>
		/// Defragments the NOL file by recovering space not used by deleted items in the file.
		/// </summary>
		public void NolCompact(System.Int32 nPos)
		{
			DoExecute("GisNolCompact", nPos);
		}
		/// <summary>
		/// Creates a new NOL file.
		/// </summary>
		public void NolCreate(System.String filename)
		{
			DoExecute("GisNolCreate", filename);
		}
		/// <summary>
		/// Inserts a NOL file at the position nPos.
		/// </summary>
		public void NolInsert(System.String filename, System.Int32 nPos, System.Int32 bReadOnly)
		{
			DoExecute("GisNolInsert", filename, nPos, bReadOnly);
		}
		/// <summary>
		/// Sets whether or not the process owns the NOL.
		/// </summary>
		public void NolOwn(System.Int32 nPos, System.Int32 bOwn)
		{
			DoExecute("GisNolOwn", nPos, bOwn);
		}
		/// <summary>
		/// Saves the NOL file, overwriting the current file.
		/// </summary>
		public void NolSave(System.Int32 nPos)
		{
			DoExecute("GisNolSave", nPos);
		}
		/// <summary>
		/// Opens the closest item to this position, searching to the radius r, with optional filter.
		/// </summary>
		public void OpenClosestItem(System.Double x, System.Double y, System.Double z, System.Double r, System.String stat, System.String filter)
		{
			DoExecute("GisOpenClosestItem", x, y, z, r, stat, filter);
		}
		/// <summary>
		/// Opens the item in this dataset defined by the bookmark.
		/// </summary>
		public void OpenCursorDatasetItem(System.Int32 nDataset, Object bookmark)
		{
			// bookmark is an Object and goes through without any type check.
			DoExecute("GisOpenCursorDatasetItem", nDataset, bookmark);
		}
		/// <summary>
		/// Opens the item at the current position of the specified cursor.
		/// </summary>
		public void OpenCursorItem(System.String cursor)
		{
			DoExecute("GisOpenCursorItem", cursor);
		}
		/// <summary>
		/// Opens the item in a dataset with the specified id.
		/// </summary>
		public void OpenDatasetItem(System.String dataset, System.Int32 id)
		{
			DoExecute("GisOpenDatasetItem", dataset, id);
		}
		/// <summary>
		/// Opens an existing item in a dataset with the specified id.
		/// </summary>
		public void OpenExistingDatasetItem(System.Int32 nDataset, System.Int32 id)
		{
			DoExecute("GisOpenExistingDatasetItem", nDataset, id);
		}
		/// <summary>
		/// Opens an item in a dataset defined by a formula. 
		/// </summary>
		public void OpenFormulaItem(System.Int32 nDataset, System.String formula)
		{
			DoExecute("GisOpenFormulaItem", nDataset, formula);
		}
		/// <summary>
		/// Opens an item, use GetItemId to obtain id.
		/// </summary>
		public void OpenItem(System.Int32 id)
		{
			DoExecute("GisOpenItem", id);
		}
		/// <summary>
		/// Opens the nth item in the specified list.
		/// </summary>
		public void OpenList(System.String list, System.Int32 n)
		{
			DoExecute("GisOpenList", list, n);
		}
		/// <summary>
		/// Opens a cursor on the items in a list.
		/// </summary>
		public void OpenListCursor(System.String cursor, System.String list, System.String fields)
		{
			DoExecute("GisOpenListCursor", cursor, list, fields);
		}
		/// <summary>
		/// Opens a cursor on the items in the overlay at pos. Fields is property names separated by commas. 
		/// </summary>
		public void OpenOverlayCursor(System.String cursor, System.Int32 pos, System.String fields, System.Int32 bForwardOnly)
		{
			DoExecute("GisOpenOverlayCursor", cursor, pos, fields, bForwardOnly);
		}
		/// <summary>
		/// Opens the item with the specified id in the overlay at pos.
		/// </summary>
		public void OpenOverlayItem(System.Int32 pos, System.Int32 id)
		{
			DoExecute("GisOpenOverlayItem", pos, id);
		}
		/// <summary>
		/// Opens a cursor sorted on a field of a source cursor.
		/// </summary>
		public void OpenSortedCursor(System.String cursor, System.String sourceCursor, System.Int32 nField, System.Int32 bAscending)
		{
			DoExecute("GisOpenSortedCursor", cursor, sourceCursor, nField, bAscending);
		}
		/// <summary>
		/// Sets whether or not the process owns the dataset. 
		/// </summary>
		public void OwnDataset(System.String dataset, System.Int32 bOwn)
		{
			DoExecute("GisOwnDataset", dataset, bOwn);
		}
		/// <summary>
		/// Pause GPS log playback.
		/// </summary>
		public void PauseGpsReplay()
		{
			DoExecute("GisPauseGpsReplay");
		}
		/// <summary>
		/// Adds a grid of photo control points to the photo item.
		/// </summary>
		public void PhotoGrid()
		{
			DoExecute("GisPhotoGrid");
		}
		/// <summary>
		/// Places the group at insertion point (x, y, z).
		/// </summary>
		public void PlaceGroup(System.Double x, System.Double y, System.Double z)
		{
			DoExecute("GisPlaceGroup", x, y, z);
		}
		/// <summary>
		/// Places a print template. Obsolete.
		/// </summary>
		public void PlacePrintTemplate(System.String ptemplate, System.Double a, System.Double s)
		{
			DoExecute("GisPlacePrintTemplate", ptemplate, a, s);
		}
		/// <summary>
		/// Applies a process to the items identified by cursor.
		/// </summary>
		public void Process(System.String cursor, System.String process)
		{
			DoExecute("GisProcess", cursor, process);
		}
		/// <summary>
		/// Applies a process to the current item.
		/// </summary>
		public void ProcessItem(System.String process)
		{
			DoExecute("GisProcessItem", process);
		}
		/// <summary>
		/// Recalls an item from the NOL.
		/// </summary>
		public void RecallNolItem(System.String item)
		{
			DoExecute("GisRecallNolItem", item);
		}
		/// <summary>
		/// Recalls a view from the NOL.
		/// </summary>
		public void RecallNolView(System.String view)
		{
			DoExecute("GisRecallNolView", view);
		}
		/// <summary>
		/// Refreshes a dataset.
		/// </summary>
		public void RefreshDataset(System.Int32 nDataset)
		{
			DoExecute("GisRefreshDataset", nDataset);
		}
		/// <summary>
		/// Refreshes the in memory cache of the overlay's join table.
		/// </summary>
		public void RefreshOverlayJoinTable(System.Int32 pos)
		{
			DoExecute("GisRefreshOverlayJoinTable", pos);
		}
		/// <summary>
		/// Registers a new group type.
		/// </summary>
		public void RegisterGroupType(System.String clsName)
		{
			DoExecute("GisRegisterGroupType", clsName);
		}
		/// <summary>
		/// Removes an attribute from the current item.
		/// </summary>
		public void RemoveAtt(System.String mnem)
		{
			DoExecute("GisRemoveAtt", mnem);
		}
		/// <summary>
		/// Removes a feature code.
		/// </summary>
		public void RemoveFeatureCode(System.Int32 fcode)
		{
			DoExecute("GisRemoveFeatureCode", fcode);
		}
		/// <summary>
		/// Removes the current item from the specified list.
		/// </summary>
		public void RemoveFromList(System.String list)
		{
			DoExecute("GisRemoveFromList", list);
		}
		/// <summary>
		/// Removes an attribute from all items in a list. 
		/// </summary>
		public void RemoveListAtt(System.String list, System.String mnem)
		{
			DoExecute("GisRemoveListAtt", list, mnem);
		}
		/// <summary>
		/// Removes an overlay from the Workspace Window.
		/// </summary>
		public void RemoveOverlay(System.Int32 pos)
		{
			DoExecute("GisRemoveOverlay", pos);
		}
		/// <summary>
		/// Removes a single overlay theme.
		/// </summary>
		public void RemoveOverlayTheme(System.Int32 pos, System.Int32 nTheme)
		{
			DoExecute("GisRemoveOverlayTheme", pos, nTheme);
		}
		/// <summary>
		/// Removes a property.
		/// </summary>
		public void RemoveProperty(System.Int32 objectType, System.Int32 nObject, System.String propertyName)
		{
			DoExecute("GisRemoveProperty", objectType, nObject, propertyName);
		}
		/// <summary>
		/// Removes a table column from the schema.
		/// </summary>
		public void RemoveSchemaColumn(System.Int32 nColumn)
		{
			DoExecute("GisRemoveSchemaColumn", nColumn);
		}
		/// <summary>
		/// Moves an overlay to another position in the Workspace Window.
		/// </summary>
		public void ReorderOverlay(System.Int32 oldPos, System.Int32 newPos)
		{
			DoExecute("GisReorderOverlay", oldPos, newPos);
		}
		/// <summary>
		/// Replay a gps log file.
		/// </summary>
		public void ReplayGpsLog(System.String filename, System.Int32 replayrate, System.Int32 flags)
		{
			DoExecute("GisReplayGpsLog", filename, replayrate, flags);
		}
		/// <summary>
		/// Ends changes to a dataset and rolls back changes to the dataset. 
		/// </summary>
		public void RollbackDatasetTransaction(System.Int32 nDataset)
		{
			DoExecute("GisRollbackDatasetTransaction", nDataset);
		}
		/// <summary>
		/// Performs a rubber sheet transformation on a raster. 
		/// </summary>
		public void RubberSheetRaster()
		{
			DoExecute("GisRubberSheetRaster");
		}
		/// <summary>
		/// Performs a rubber sheet transformation on items in a list.
		/// </summary>
		public void RubberSheetVector(System.String list)
		{
			DoExecute("GisRubberSheetVector", list);
		}
		/// <summary>
		/// Saves a bitmap to the specified file.
		/// </summary>
		public void SaveBitmap(System.String filename, System.Int32 typeBitmap)
		{
			DoExecute("GisSaveBitmap", filename, typeBitmap);
		}
		/// <summary>
		/// Saves a dataset.
		/// </summary>
		public void SaveDataset(System.String dataset)
		{
			DoExecute("GisSaveDataset", dataset);
		}
		/// <summary>
		/// Sets the rotation angle for the axes.
		/// </summary>
		public void SetAxesAngle(System.Double a)
		{
			DoExecute("GisSetAxesAngle", a);
		}
		/// <summary>
		/// Set the axes to normal.
		/// </summary>
		public void SetAxesNormal()
		{
			DoExecute("GisSetAxesNormal");
		}
		/// <summary>
		/// Sets the coordinate reference system (CRS) for the axes.
		/// </summary>
		public void SetAxesPrj(System.String crs)
		{
			DoExecute("GisSetAxesPrj", crs);
		}
		/// <summary>
		/// Sets a clause on a combined filter.
		/// </summary>
		public void SetCombinedFilterClause(System.String filter, System.String aclass, System.Int32 flag, System.String clause)
		{
			DoExecute("GisSetCombinedFilterClause", filter, aclass, flag, clause);
		}
		/// <summary>
		/// Sets the command property for the current command.
		/// </summary>
		public void SetCommandProperty(System.String propertyName, System.Object value)
		{
			// value is an Object and goes through as given. The host decides how to read its type.
			DoExecute("GisSetCommandProperty", propertyName, value);
		}
		/// <summary>
		/// Sets the coordinate units for ndim 0, 1 or 2. 
		/// </summary>
		/// <remarks>
		/// ndim = 0 is Axis Units, ndim = 1 is Digitising Tablet Units and ndim = 2 is Distance Units. Places is the number of decimal places to display.
		/// </remarks>
		public void SetCoordUnits(System.Int32 ndim, System.Int32 units, System.Int32 places)
		{
			DoExecute("GisSetCoordUnits", ndim, units, places);
		}
		/// <summary>
		/// Sets the projection of a dataset.
		/// </summary>
		public void SetDatasetPrj(System.Int32 nDataset, System.String crs)
		{
			DoExecute("GisSetDatasetPrj", nDataset, crs);
		}
		/// <summary>
		/// Sets a dataset property.
		/// </summary>
		public void SetDatasetProperty(System.Int32 nDataset, System.String propertyName, System.Object value)
		{
			DoExecute("GisSetDatasetProperty", nDataset, propertyName, value);
		}
		/// <summary>
		/// Set a real floating point 64-bit value.
		/// </summary>
		public void SetFlt(System.Int32 objectType, System.Int32 nObject, System.String propertyName, System.Double value)
		{
			// The value is always sent as a Double, unlike SetProperty, which passes an Object.
			DoExecute("GisSetFlt", objectType, nObject, propertyName, value);
		}
		/// <summary>
		/// Sets the gazetteer view.
		/// </summary>
		public void SetGazetteerView(System.String clsGazetteer, System.String parameters)
		{
			DoExecute("GisSetGazetteerView", clsGazetteer, parameters);
		}
		/// <summary>
		/// Sets an individual geometry point.
		/// </summary>
		public void SetGeomPt(System.Int32 nGeom, System.Int32 nPt, System.Double x, System.Double y, System.Double z)
		{
			DoExecute("GisSetGeomPt", nGeom, nPt, x, y, z);
		}
		/// <summary>
		/// Sets the bulge of a geometry segment.
		/// </summary>
		public void SetGeomSegBulge(System.Int32 nGeom, System.Int32 nSeg, System.Double bulge)
		{
			DoExecute("GisSetGeomSegBulge", nGeom, nSeg, bulge);
		}
		/// <summary>
		/// Sets the value v of a grid item at point (x, y, z).
		/// </summary>
		public void SetGridItemValue(System.Double x, System.Double y, System.Double z, System.Double v)
		{
			DoExecute("GisSetGridItemValue", x, y, z, v);
		}
		/// <summary>
		/// Set an integer value.
		/// </summary>
		public void SetInt(System.Int32 objectType, System.Int32 nObject, System.String propertyName, System.Int32 value)
		{
			// The value is always sent as an Int32. SetFlt and SetStr are the typed siblings.
			DoExecute("GisSetInt", objectType, nObject, propertyName, value);
		}
		/// <summary>
		/// Sets the current item's property.
		/// </summary>
		public void SetItemProperty(System.String propertyName, System.Object value)
		{
			DoExecute("GisSetItemProperty", propertyName, value);
		}
		/// <summary>
		/// Sets a numerical property for items in the named list.
		/// </summary>
		public void SetListFlt(System.String list, System.String propertyName, System.Double value)
		{
			DoExecute("GisSetListFlt", list, propertyName, value);
		}
		/// <summary>
		/// Sets a formula for a property for items in the named list.
		/// </summary>
		public void SetListFormula(System.String list, System.String propertyName, System.String formula)
		{
			DoExecute("GisSetListFormula", list, propertyName, formula);
		}
		/// <summary>
		/// Sets a numerical integer property for items in the named list.
		/// </summary>
		public void SetListInt(System.String list, System.String propertyName, System.Int32 value)
		{
			DoExecute("GisSetListInt", list, propertyName, value);
		}
		/// <summary>
		/// Sets a property for items in the named list.
		/// </summary>
		public void SetListProperty(System.String list, System.String propertyName, System.Object value)
		{
			DoExecute("GisSetListProperty", list, propertyName, value);
		}
		/// <summary>
		/// Sets a string property for items in the named list.
		/// </summary>
		public void SetListStr(System.String list, System.String propertyName, System.String value)
		{
			DoExecute("GisSetListStr", list, propertyName, value);
		}
		/// <summary>
		/// Sets a property on the NOL at position nPos.
		/// </summary>
		public void SetNolProperty(System.Int32 nPos, System.String propertyName, System.Object value)
		{
			DoExecute("GisSetNolProperty", nPos, propertyName, value);
		}
		/// <summary>
		/// Sets the dataset for an overlay.
		/// </summary>
		public void SetOverlayDataset(System.Int32 pos, System.Int32 nDataset)
		{
			DoExecute("GisSetOverlayDataset", pos, nDataset);
		}
		/// <summary>
		/// Assigns a filter to an overlay.
		/// </summary>
		public void SetOverlayFilter(System.Int32 pos, System.String filter)
		{
			DoExecute("GisSetOverlayFilter", pos, filter);
		}
		/// <summary>
		/// Sets the overlay's join table.
		/// </summary>
		/// <remarks>
		/// Links a recordset to the table on the overlay's dataset.
		/// </remarks>
		public void SetOverlayJoinTable(System.Int32 pos, System.String rs, System.String formula, System.String tablecolumn, System.Int32 bOneToMany)
		{
			DoExecute("GisSetOverlayJoinTable", pos, rs, formula, tablecolumn, bOneToMany);
		}
		/// <summary>
		/// Sets the overlay's locus.
		/// </summary>
		public void SetOverlayLocus(System.Int32 pos, System.String locus)
		{
			DoExecute("GisSetOverlayLocus", pos, locus);
		}
		/// <summary>
		/// Sets a property of an overlay.
		/// </summary>
		public void SetOverlayProperty(System.Int32 pos, System.String propertyName, System.Object value)
		{
			DoExecute("GisSetOverlayProperty", pos, propertyName, value);
		}
		/// <summary>
		/// Sets an overlay's schema.
		/// </summary>
		public void SetOverlaySchema(System.Int32 pos, System.String schema)
		{
			DoExecute("GisSetOverlaySchema", pos, schema);
		}
		/// <summary>
		/// Sets the centre for a photo.
		/// </summary>
		public void SetPhotoWorldCentre(System.Double x, System.Double y, System.Double z)
		{
			DoExecute("GisSetPhotoWorldCentre", x, y, z);
		}
		/// <summary>
		/// Sets a profile string in the current profile.
		/// </summary>
		public void SetProfileStr(System.String propertyName, System.String value)
		{
			DoExecute("GisSetProfileStr", propertyName, value);
		}
		/// <summary>
		/// Sets a property.
		/// </summary>
		public void SetProperty(System.Int32 objectType, System.Int32 nObject, System.String propertyName, System.Object value)
		{
			DoExecute("GisSetProperty", objectType, nObject, propertyName, value);
		}
		/// <summary>
		/// Sets the rubber transform method.
		/// </summary>
		public void SetRubberTransform(System.Int32 method)
		{
			DoExecute("GisSetRubberTransform", method);
		}
		/// <summary>
		/// Changes a property of a schema column.
		/// </summary>
		public void SetSchemaColumnProperty(System.Int32 nColumn, System.String propertyName, System.Object value)
		{
			DoExecute("GisSetSchemaColumnProperty", nColumn, propertyName, value);
		}
		/// <summary>
		/// Changes a property of the schema.
		/// </summary>
		public void SetSchemaProperty(System.String propertyName, System.Object value)
		{
			DoExecute("GisSetSchemaProperty", propertyName, value);
		}
		/// <summary>
		/// Set a string property.
		/// </summary>
		public void SetStr(System.Int32 objectType, System.Int32 nObject, System.String propertyName, System.String value)
		{
			DoExecute("GisSetStr", objectType, nObject, propertyName, value);
		}
		/// <summary>
		/// Sets a property of the Workspace Window.
		/// </summary>
		public void SetSwdProperty(System.String propertyName, System.Object value)
		{
			DoExecute("GisSetSwdProperty", propertyName, value);
		}
		/// <summary>
		/// Sets a system option.
		/// </summary>
		public void SetSystemOption(System.String optionName, System.Object value)
		{
			DoExecute("GisSetSystemOption", optionName, value);
		}
		/// <summary>
		/// Sets a variable.
		/// </summary>
		public void SetSystemVariable(System.String variableName, System.Object value)
		{
			DoExecute("GisSetSystemVariable", variableName, value);
		}
		/// <summary>
		/// Sets a property of a theme component.
		/// </summary>
		public void SetThemeComponentProperty(System.Int32 nComponent, System.String propertyName, System.Object value)
		{
			DoExecute("GisSetThemeComponentProperty", nComponent, propertyName, value);
		}
		/// <summary>
		/// Sets a property of the active theme.
		/// </summary>
		public void SetThemeProperty(System.String propertyName, System.Object value)
		{
			DoExecute("GisSetThemeProperty", propertyName, value);
		}
		/// <summary>
		/// Sets the units used for display.
		/// </summary>
		/// <remarks>
		/// Places is the number of decimal places to display to.
		/// </remarks>
		public void SetUnits(System.String units, System.Int32 places)
		{
			DoExecute("GisSetUnits", units, places);
		}
		/// <summary>
		/// Sets the view extent x1, y1, z1 to x2, y2, z2.
		/// </summary>
		public void SetViewExtent(System.Double x1, System.Double y1, System.Double z1, System.Double x2, System.Double y2, System.Double z2)
		{
			DoExecute("GisSetViewExtent", x1, y1, z1, x2, y2, z2);
		}
		/// <summary>
		/// Sets the coordinate reference system (CRS) of the Workspace Window.
		/// </summary>
		public void SetViewPrj(System.String projection)
		{
			DoExecute("GisSetViewPrj", projection);
		}
		/// <summary>
		/// Simplifies the geometry of the current item.
		/// </summary>
		public void SimplifyGeom()
		{
			DoExecute("GisSimplifyGeom");
		}
		/// <summary>
		/// Slices the geometry of the items in list.
		/// </summary>
		public void SliceGeometry(System.String list)
		{
			DoExecute("GisSliceGeometry", list);
		}
		/// <summary>
		/// Snips the geometry of the items in list, keeping the inside or the outside.
		/// </summary>
		public void SnipGeometry(System.String list, System.Int32 bInside)
		{
			DoExecute("GisSnipGeometry", list, bInside);
		}
		/// <summary>
		/// Snips a TIN.
		/// </summary>
		public void SnipTin(System.String list)
		{
			DoExecute("GisSnipTin", list);
		}
		/// <summary>
		/// Starts recording a gps log file.
		/// </summary>
		public void StartGpsLog(System.String filename)
		{
			DoExecute("GisStartGpsLog", filename);
		}
		/// <summary>
		/// Stops recording a gps log file.
		/// </summary>
		public void StopGpsLog()
		{
			DoExecute("GisStopGpsLog");
		}
		/// <summary>
		/// Stop GPS log playback.
		/// </summary>
		public void StopGpsReplay()
		{
			DoExecute("GisStopGpsReplay");
		}
		/// <summary>
		/// Stores the item currently being digitised as an area.
		/// </summary>
		public void StoreAsArea()
		{
			DoExecute("GisStoreAsArea");
		}
		/// <summary>
		/// Stores the item currently being digitised as a line.
		/// </summary>
		public void StoreAsLine()
		{
			DoExecute("GisStoreAsLine");
		}
		/// <summary>
		/// Stores a feature table.
		/// </summary>
		public void StoreFeatureTable(System.String ftable)
		{
			DoExecute("GisStoreFeatureTable", ftable);
		}
		/// <summary>
		/// Stores a schema.
		/// </summary>
		public void StoreSchema(System.String schema)
		{
			DoExecute("GisStoreSchema", schema);
		}
		/// <summary>
		/// Stores a theme.
		/// </summary>
		public void StoreTheme(System.String theme)
		{
			DoExecute("GisStoreTheme", theme);
		}
		/// <summary>
		/// Subdivides a TIN n times.
		/// </summary>
		public void SubdivideTin(System.Int32 nIterations)
		{
			DoExecute("GisSubdivideTin", nIterations);
		}
		/// <summary>
		/// Cleans the topology of the items in list within tolerance.
		/// </summary>
		public void TopoClean(System.String list, System.Double tolerance, System.Int32 options)
		{
			DoExecute("GisTopoClean", list, tolerance, options);
		}
		/// <summary>
		/// Combines two named seeds using a boolean operation.
		/// </summary>
		public void TopoCombineNamedSeeds(System.String seedOutput, System.String seed1, System.String seed2, System.Int32 boolop)
		{
			DoExecute("GisTopoCombineNamedSeeds", seedOutput, seed1, seed2, boolop);
		}
		/// <summary>
		/// Converts the seed to an area.
		/// </summary>
		public void TopoConvertToArea(System.Int32 bDeleteUnusedLinks)
		{
			DoExecute("GisTopoConvertToArea", bDeleteUnusedLinks);
		}
		/// <summary>
		/// Converts the seed to a chain of the given category.
		/// </summary>
		public void TopoConvertToChain(System.String category)
		{
			DoExecute("GisTopoConvertToChain", category);
		}
		/// <summary>
		/// Converts the seed to a line.
		/// </summary>
		public void TopoConvertToLine(System.Int32 bDeleteUnusedLinks)
		{
			DoExecute("GisTopoConvertToLine", bDeleteUnusedLinks);
		}
		/// <summary>
		/// Converts the seed to a polygon of the given category.
		/// </summary>
		public void TopoConvertToPolygon(System.String category)
		{
			DoExecute("GisTopoConvertToPolygon", category);
		}
		/// <summary>
		/// Creates an area from the seed.
		/// </summary>
		public void TopoCreateArea()
		{
			DoExecute("GisTopoCreateArea");
		}
		/// <summary>
		/// Creates a boolean of the seed and the items in list using boolop.
		/// </summary>
		public void TopoCreateBoolean(System.String seed, System.String list, System.Int32 boolop)
		{
			DoExecute("GisTopoCreateBoolean", seed, list, boolop);
		}
		/// <summary>
		/// Creates a chain from the seed.
		/// </summary>
		public void TopoCreateChain(System.String seed, System.String category)
		{
			DoExecute("GisTopoCreateChain", seed, category);
		}
		/// <summary>
		/// Creates a new empty named seed.
		/// </summary>
		public void TopoCreateEmptyNamedSeed(System.String seed, System.Int32 nDataset)
		{
			DoExecute("GisTopoCreateEmptyNamedSeed", seed, nDataset);
		}
		/// <summary>
		/// Creates a line from seed.
		/// </summary>
		public void TopoCreateLine()
		{
			DoExecute("GisTopoCreateLine");
		}
		/// <summary>
		/// Creates a link.
		/// </summary>
		public void TopoCreateLink()
		{
			DoExecute("GisTopoCreateLink");
		}
		/// <summary>
		/// Creates a named seed.
		/// </summary>
		public void TopoCreateNamedSeed(System.String seed)
		{
			DoExecute("GisTopoCreateNamedSeed", seed);
		}
		/// <summary>
		/// Creates a topological node at position (x, y, z).
		/// </summary>
		public void TopoCreateNode(System.Double x, System.Double y, System.Double z)
		{
			DoExecute("GisTopoCreateNode", x, y, z);
		}
		/// <summary>
		/// Creates a point from a topological node.
		/// </summary>
		public void TopoCreatePoint(System.Int32 idNode, System.Int32 nDataset)
		{
			DoExecute("GisTopoCreatePoint", idNode, nDataset);
		}
		/// <summary>
		/// Creates a polygon
		/// </summary>
		public void TopoCreatePolygon(System.String seed, System.String category)
		{
			DoExecute("GisTopoCreatePolygon", seed, category);
		}
		/// <summary>
		/// Deletes a link.
		/// </summary>
		public void TopoDeleteLink()
		{
			DoExecute("GisTopoDeleteLink");
		}
		/// <summary>
		/// Deletes a named seed.
		/// </summary>
		public void TopoDeleteNamedSeed(System.String seed)
		{
			DoExecute("GisTopoDeleteNamedSeed", seed);
		}
		/// <summary>
		/// Deletes a node.
		/// </summary>
		public void TopoDeleteNode()
		{
			DoExecute("GisTopoDeleteNode");
		}
		/// <summary>
		/// Deletes a point.
		/// </summary>
		/// <remarks>
		/// bSimplifyNode flag determines whether or not simple nodes are simplified out.
		/// </remarks>
		public void TopoDeletePoint(System.Int32 bSimplifyNode)
		{
			DoExecute("GisTopoDeletePoint", bSimplifyNode);
		}
		/// <summary>
		/// Deletes a topological seed. bDeleteUnusedLinks is the option flag for unused link deletion.
		/// </summary>
		public void TopoDeleteSeed(System.Int32 bDeleteUnusedLinks)
		{
			DoExecute("GisTopoDeleteSeed", bDeleteUnusedLinks);
		}
		/// <summary>
		/// Grows a named seed by the specified link.
		/// </summary>
		public void TopoGrowNamedSeed(System.String seed, System.Int32 bStart, System.Int32 idLink)
		{
			DoExecute("GisTopoGrowNamedSeed", seed, bStart, idLink);
		}
		/// <summary>
		/// Merges nodes.
		/// </summary>
		public void TopoMergeNode(System.String list)
		{
			DoExecute("GisTopoMergeNode", list);
		}
		/// <summary>
		/// Relocates a node to position (x, y, z).
		/// </summary>
		public void TopoMoveNode(System.Double x, System.Double y, System.Double z)
		{
			DoExecute("GisTopoMoveNode", x, y, z);
		}
		/// <summary>
		/// Creates polygons from links. 
		/// </summary>
		public void TopoPolygonsFromLinks(System.String list)
		{
			DoExecute("GisTopoPolygonsFromLinks", list);
		}
		/// <summary>
		/// Reverses the orientation of a seed.
		/// </summary>
		public void TopoReverseSeed()
		{
			DoExecute("GisTopoReverseSeed");
		}
		/// <summary>
		/// Sets chain seed point.
		/// </summary>
		public void TopoSetChainSeedPt(System.Double x, System.Double y, System.Double z)
		{
			DoExecute("GisTopoSetChainSeedPt", x, y, z);
		}
		/// <summary>
		/// Sets a link point.
		/// </summary>
		public void TopoSetLinkPt(System.Int32 nPt, System.Double x, System.Double y, System.Double z)
		{
			DoExecute("GisTopoSetLinkPt", nPt, x, y, z);
		}
		/// <summary>
		/// Sets the seed point of a polygon.
		/// </summary>
		public void TopoSetPolygonSeedPt(System.Double x, System.Double y, System.Double z)
		{
			DoExecute("GisTopoSetPolygonSeedPt", x, y, z);
		}
		/// <summary>
		/// Traces the geometry nGeom from arclength arclenStart to arclength arclenEnd at the given offset.
		/// </summary>
		public void TraceGeom(System.Int32 nGeom, System.Double arclenStart, System.Double arclenEnd, System.Double offset, System.Int32 bAllowSelfIntersections)
		{
			DoExecute("GisTraceGeom", nGeom, arclenStart, arclenEnd, offset, bAllowSelfIntersections);
		}
		/// <summary>
		/// Updates the current item in the cursor specified.
		/// </summary>
		public void UpdateCursorItem(System.String cursor)
		{
			DoExecute("GisUpdateCursorItem", cursor);
		}
		/// <summary>
		/// Updates the current item.
		/// </summary>
		public void UpdateItem()
		{
			DoExecute("GisUpdateItem");
		}
		/// <summary>
		/// Updates the object (e.g. a file or Esri ArcInfo coverage) at the specified url with the content.
		/// </summary>
		public void UpdateObject(System.String url, System.String contenttype, System.Object content)
		{
			DoExecute("GisUpdateObject", url, contenttype, content);
		}
		/// <summary>
		/// Writes the content to the object (e.g. a file or Esri ArcInfo coverage) at the specified url.
		/// </summary>
		public void WriteObject(System.String url, System.String contenttype, System.Object content)
		{
			DoExecute("GisWriteObject", url, contenttype, content);
		}
		/// <summary>
		/// Zooms to the extent of the data.  
		/// </summary>
		public void ZoomExtent()
		{
			DoExecute("GisZoomExtent");
		}
		/// <summary>
		/// Zooms the view by the factor f.
		/// </summary>
		public void ZoomView(System.Double f)
		{
			DoExecute("GisZoomView", f);
		}
		/// <summary>
		/// Activates window.
		/// </summary>
		public void ActivateWnd(System.Int32 number)
		{
			DoExecute("GisActivateWnd", number);
		}
		/// <summary>
		/// Exits GIS Desktop.
		/// </summary>
		public void Exit(System.Int32 savecode)
		{
			DoExecute("GisExit", savecode);
		}
		/// <summary>
		/// Closes a project.
		/// </summary>
		public void ProjectClose(System.Int32 savecode)
		{
			DoExecute("GisProjectClose", savecode);
		}
		/// <summary>
		/// Opens a project.
		/// </summary>
		public void ProjectOpen(System.String folder, System.Int32 savecode)
		{
			DoExecute("GisProjectOpen", folder, savecode);
		}
		/// <summary>
		/// Closes the Workspace Window.
		/// </summary>
		public void SwdClose(System.Int32 savecode)
		{
			DoExecute("GisSwdClose", savecode);
		}
		/// <summary>
		/// Creates a new (empty) Workspace Window.
		/// </summary>
		public void SwdNew()
		{
			DoExecute("GisSwdNew");
		}
		/// <summary>
		/// Opens a new Workspace Window.
		/// </summary>
		public void SwdNewWindow(System.Double x1, System.Double y1, System.Double z1, System.Double x2, System.Double y2, System.Double z2)
		{
			DoExecute("GisSwdNewWindow", x1, y1, z1, x2, y2, z2);
		}
		/// <summary>
		/// Opens a new 3D Workspace Window.
		/// </summary>
		public void SwdNewWindow3D(System.Double xEye, System.Double yEye, System.Double zEye, System.Double xLook, System.Double yLook, System.Double zLook)
		{
			DoExecute("GisSwdNewWindow3D", xEye, yEye, zEye, xLook, yLook, zLook);
		}
		/// <summary>
		/// Opens a new table in a Workspace Window.
		/// </summary>
		public void SwdNewWindowTable()
		{
			DoExecute("GisSwdNewWindowTable");
		}
		/// <summary>
		/// Opens an existing Workspace Window file (.SWD).
		/// </summary>
		public void SwdOpen(System.String filename, System.Int32 unused)
		{
			// The unused argument is still sent to the host to keep the call shape.
			DoExecute("GisSwdOpen", filename, unused);
		}
		/// <summary>
		/// Saves the Workspace Window.
		/// </summary>
		public void SwdSave()
		{
			DoExecute("GisSwdSave");
		}
		/// <summary>
		/// Saves the Workspace Window as a new file.
		/// </summary>
		public void SwdSaveAs(System.String filename)
		{
			DoExecute("GisSwdSaveAs", filename);
		}
		/// <summary>
		/// Updates the Workspace Window.
		/// </summary>
		public void UpdateWorkspaceWindow()
		{
			DoExecute("GisUpdateWorkspaceWindow");
		}
		/// <summary>
		/// Disables commands apart from the commands specified in the command list.
		/// </summary>
		/// <remarks>
		/// listcom is a comma delimited list of command names.
		/// </remarks>
		public void AllowCommands(System.Int32 flag, System.String listcom)
		{
			DoExecute("GisAllowCommands", flag, listcom);
		}
		/// <summary>
		/// Calls a command.
		/// </summary>
		public void CallCommand(System.String comname)
		{
			DoExecute("GisCallCommand", comname);
		}
		/// <summary>
		/// Copies the items in the specified list into the paste buffer.
		/// </summary>
		public void Copy(System.String list, System.Int32 bDelete)
		{
			DoExecute("GisCopy", list, bDelete);
		}
		/// <summary>
		/// Creates a list of all of the currently selected items.
		/// </summary>
		public void CreateListFromSelection(System.String list)
		{
			DoExecute("GisCreateListFromSelection", list);
		}
		/// <summary>
		/// Empties the selection list.
		/// </summary>
		public void DeselectAll()
		{
			DoExecute("GisDeselectAll");
		}
		/// <summary>
		/// Snaps a point x,y,z as if the digitiser button nButton was pressed.
		/// </summary>
		public void DigitiserSnap(System.Double x, System.Double y, System.Double z, System.Int32 nButton)
		{
			DoExecute("GisDigitiserSnap", x, y, z, nButton);
		}
		/// <summary>
		/// Runs a command.
		/// </summary>
		public void DoCommand(System.String comname)
		{
			DoExecute("GisDoCommand", comname);
		}
		/// <summary>
		/// Drapes a bitmap.
		/// </summary>
		public void DrapeBitmap(System.String name)
		{
			DoExecute("GisDrapeBitmap", name);
		}
		/// <summary>
		/// Draws a list with the given pen, brush, shape and font.
		/// </summary>
		public void DrawList(System.Int32 drawcode, System.String list, System.String pen, System.String brush, System.String shape, System.String font)
		{
			DoExecute("GisDrawList", drawcode, list, pen, brush, shape, font);
		}
		/// <summary>
		/// Explodes the shapes of the items in list.
		/// </summary>
		public void ExplodeShape(System.String list)
		{
			DoExecute("GisExplodeShape", list);
		}
		/// <summary>
		/// Exports to the specified file using the specified export class.
		/// </summary>
		public void Export(System.String clsExport, System.String filename, System.String parameters)
		{
			DoExecute("GisExport", clsExport, filename, parameters);
		}
		/// <summary>
		/// Export to a BDS file.
		/// </summary>
		public void ExportBds(System.String filename, System.Int32 precision)
		{
			DoExecute("GisExportBds", filename, precision);
		}
		/// <summary>
		/// Exports a BMP file.
		/// </summary>
		public void ExportBmp(System.String filename, System.Int32 bMono, System.Int32 w, System.Int32 h)
		{
			DoExecute("GisExportBmp", filename, bMono, w, h);
		}
		/// <summary>
		/// Exports the cursor dataset.
		/// </summary>
		public void ExportCursorDataset(System.String filename, System.Int32 pos)
		{
			DoExecute("GisExportCursorDataset", filename, pos);
		}
		/// <summary>
		/// Exports an ECW raster image to the specified size.
		/// </summary>
		public void ExportEcw(System.String filename, System.Int32 w, System.Int32 h, System.Int32 compression)
		{
			DoExecute("GisExportEcw", filename, w, h, compression);
		}
		/// <summary>
		/// Exports a GIF to a given size.
		/// </summary>
		public void ExportGif(System.String filename, System.Int32 w, System.Int32 h)
		{
			DoExecute("GisExportGif", filename, w, h);
		}
		/// <summary>
		/// Exports a JPEG to a given size.
		/// </summary>
		public void ExportJpeg(System.String filename, System.Int32 w, System.Int32 h)
		{
			DoExecute("GisExportJpeg", filename, w, h);
		}
		/// <summary>
		/// Exports the items in list using the specified export class.
		/// </summary>
		public void ExportList(System.String list, System.String clsExport, System.String filename, System.String parameters)
		{
			DoExecute("GisExportList", list, clsExport, filename, parameters);
		}
		/// <summary>
		/// Exports an overlay to a pdf file.
		/// </summary>
		public void ExportOverlayPdf(System.String filename, System.Int32 pos, System.String paperFormat, System.String parameters)
		{
			DoExecute("GisExportOverlayPdf", filename, pos, paperFormat, parameters);
		}
		/// <summary>
		/// Exports the current view to a pdf file.
		/// </summary>
		public void ExportPdf(System.String filename, System.String paperFormat, System.String parameters)
		{
			DoExecute("GisExportPdf", filename, paperFormat, parameters);
		}
		/// <summary>
		/// Exports a PNG to a given size.
		/// </summary>
		public void ExportPng(System.String filename, System.Int32 w, System.Int32 h)
		{
			DoExecute("GisExportPng", filename, w, h);
		}
		/// <summary>
		/// Exports a raster using the specified export class.
		/// </summary>
		public void ExportRaster(System.String clsExport, System.String filename, System.String parameters)
		{
			DoExecute("GisExportRaster", clsExport, filename, parameters);
		}
		/// <summary>
		/// Exports a TIFF file to the specified size. 
		/// </summary>
		public void ExportTiff(System.String filename, System.Int32 w, System.Int32 h, System.Int32 tiffType, System.Int32 bNormalised)
		{
			DoExecute("GisExportTiff", filename, w, h, tiffType, bNormalised);
		}
		/// <summary>
		/// Exports a VRML file.
		/// </summary>
		public void ExportVrml(System.String filename)
		{
			DoExecute("GisExportVrml", filename);
		}
		/// <summary>
		/// Exports a Windows MetaFile (WMF). 
		/// </summary>
		public void ExportWmf(System.String filename)
		{
			DoExecute("GisExportWmf", filename);
		}
		/// <summary>
		/// Displays the specified message.
		/// </summary>
		public void Message(System.String message)
		{
			DoExecute("GisMessage", message);
		}
		/// <summary>
		/// Opens the nth selected item.
		/// </summary>
		public void OpenSel(System.Int32 nsel)
		{
			DoExecute("GisOpenSel", nsel);
		}
		/// <summary>
		/// Pastes previously copied items.
		/// </summary>
		public void Paste()
		{
			DoExecute("GisPaste");
		}
		/// <summary>
		/// Pastes from a file.
		/// </summary>
		public void PasteFrom(System.String filename, System.Int32 bLinked)
		{
			DoExecute("GisPasteFrom", filename, bLinked);
		}
		/// <summary>
		/// Displays a prompt.
		/// </summary>
		public void Prompt(System.String prompt)
		{
			DoExecute("GisPrompt", prompt);
		}
		/// <summary>
		/// Publishes a file using the specified publish class.
		/// </summary>
		public void Publish(System.String clsPublish, System.String filename, System.String parameters)
		{
			DoExecute("GisPublish", clsPublish, filename, parameters);
		}
		/// <summary>
		/// Redraws the workspace in the specified redraw mode.
		/// </summary>
		public void Redraw(System.Int32 redrawcode)
		{
			DoExecute("GisRedraw", redrawcode);
		}
		/// <summary>
		/// Redraws the given extent in the specified redraw mode.
		/// </summary>
		public void RedrawExtent(System.Int32 redrawcode, System.Double x1, System.Double y1, System.Double z1, System.Double x2, System.Double y2, System.Double z2)
		{
			DoExecute("GisRedrawExtent", redrawcode, x1, y1, z1, x2, y2, z2);
		}
		/// <summary>
		/// Scrolls the view by dx and dy.
		/// </summary>
		public void ScrollView(System.Int32 dx, System.Int32 dy)
		{
			DoExecute("GisScrollView", dx, dy);
		}
		/// <summary>
		/// Selects all items.
		/// </summary>
		public void SelectAll()
		{
			DoExecute("GisSelectAll");
		}
		/// <summary>
		/// Selects the current item.
		/// </summary>
		public void SelectItem()
		{
			DoExecute("GisSelectItem");
		}
		/// <summary>
		/// Selects the items on the named list.
		/// </summary>
		public void SelectList(System.String list)
		{
			DoExecute("GisSelectList", list);
		}
		/// <summary>
		/// Prints the current map to the specified driver and device.
		/// </summary>
		public void SendPrint(System.String driver, System.String device, System.String outputName, System.Int32 forceColour, System.Double fStretch)
		{
			DoExecute("GisSendPrint", driver, device, outputName, forceColour, fStretch);
		}
		/// <summary>
		/// Sets the 3D eye and look positions for viewing.
		/// </summary>
		public void Set3DView(System.Int32 bSetView0, System.Double xEye, System.Double yEye, System.Double zEye, System.Double xLook, System.Double yLook, System.Double zLook)
		{
			DoExecute("GisSet3DView", bSetView0, xEye, yEye, zEye, xLook, yLook, zLook);
		}
		/// <summary>
		/// Controls the visibility of the grid and axes.
		/// </summary>
		public void SetAxesGrid(System.Double x, System.Double y, System.Int32 bShowGrid, System.Int32 bShowPoints, System.Int32 bAllowSnaps)
		{
			DoExecute("GisSetAxesGrid", x, y, bShowGrid, bShowPoints, bAllowSnaps);
		}
		/// <summary>
		/// Sets the default CRS.
		/// </summary>
		public void SetDefaultPrj(System.String crs)
		{
			DoExecute("GisSetDefaultPrj", crs);
		}
		/// <summary>
		/// Sets the home view of the workspace.
		/// </summary>
		public void SetViewHome(System.String view)
		{
			DoExecute("GisSetViewHome", view);
		}
		/// <summary>
		/// Shows the dialog for a NOL object at position nPos.
		/// </summary>
		public void ShowNolObjectDialog(System.Int32 nPos, System.String aclass, System.String name, System.Int32 bReadonly)
		{
			DoExecute("GisShowNolObjectDialog", nPos, aclass, name, bReadonly);
		}
		/// <summary>
		/// Snaps to the point x, y, z.
		/// </summary>
		public void Snap(System.Double x, System.Double y, System.Double z)
		{
			DoExecute("GisSnap", x, y, z);
		}
		/// <summary>
		/// Switches to the specified command.
		/// </summary>
		public void SwitchCommand(System.String comname)
		{
			DoExecute("GisSwitchCommand", comname);
		}
		/// <summary>
		/// Brings the specified window to the foreground.
		/// </summary>
		public void SetForegroundWindow(System.IntPtr hWndForm)
		{
			// This call does not go through DoExecute. It hands the window handle straight to the
			// base class helper.
			DoSetForegroundWindow(hWndForm);
		}
		/// <summary>
		/// Compiles an expression with the specified options.
		/// </summary>
		public string CompileExpression(System.String expression, System.String options)
		{
			// The last character of a request name matches the cast on the result. "$" is cast to
			// string, "@" is returned as object, "#" to double, and "&" or "%" to int. The cast to
			// string yields null if the host returns null, and throws InvalidCastException for any
			// other non-string value.
			return (string) DoRequest("GisCompileExpression$", expression, options);
		}
		/// <summary>
		/// Creates an object at a URL (e.g. a file or Esri ArcInfo coverage) of the specified type with the specified content.
		/// </summary>
		public System.Object CreateObject(System.String url, System.String contenttype, System.Object content)
		{
			// An "@" request returns the host's object uncast, so the caller has to check its
			// runtime type.
			return DoRequest("GisCreateObject@", url, contenttype, content);
		}
		/// <summary>
		/// Defines a named recordset.
		/// </summary>
		public string DefineRecordset(System.String rs, System.String connect, System.String tables, System.String columns, System.String aliases, System.String sqlwhere)
		{
			return (string) DoRequest("GisDefineRecordset$", rs, connect, tables, columns, aliases, sqlwhere);
		}
		/// <summary>
		/// Gets the description of an object (e.g. a file or Esri ArcInfo coverage)
		/// </summary>
		public System.Object DescribeObject(System.String url)
		{
			return DoRequest("GisDescribeObject@", url);
		}
		/// <summary>
		/// Evaluates the value of a formula in the context of an object.
		/// </summary>
		public System.Object Evaluate(System.Int32 objectType, System.Int32 nObject, System.String formula)
		{
			return DoRequest("GisEvaluate@", objectType, nObject, formula);
		}
		/// <summary>
		/// Returns the evaluated value of a formula as a real number in the context of an object.
		/// </summary>
		public double EvaluateFlt(System.Int32 objectType, System.Int32 nObject, System.String formula)
		{
			// Casting an object to double unboxes it. This throws InvalidCastException unless the
			// host boxed exactly a Double, so a boxed Int32 or Single fails, and a null result
			// throws NullReferenceException.
			return (double) DoRequest("GisEvaluateFlt#", objectType, nObject, formula);
		}
		/// <summary>
		/// Returns the evaluated value of a formula as an integer in the context of an object.
		/// </summary>
		public int EvaluateInt(System.Int32 objectType, System.Int32 nObject, System.String formula)
		{
			// Casting to int unboxes the result and needs a boxed Int32 exactly. A boxed Int16,
			// Int64 or Double throws InvalidCastException, and null throws NullReferenceException.
			return (int) DoRequest("GisEvaluateInt&", objectType, nObject, formula);
		}
		/// <summary>
		/// Returns the evaluated value of a formula as a string in the context of an object.
		/// </summary>
		public string EvaluateStr(System.Int32 objectType, System.Int32 nObject, System.String formula)
		{
			return (string) DoRequest("GisEvaluateStr$", objectType, nObject, formula);
		}
		/// <summary>
		/// Executes an SQL statement.
		/// </summary>
		public string Execute(System.String sql)
		{
			return (string) DoRequest("GisExecute$", sql);
		}
		/// <summary>
		/// Finds an overlay of a dataset, searching from pos.
		/// </summary>
		public int FindDatasetOverlay(System.Int32 nDataset, System.Int32 pos, System.Int32 bForwards)
		{
			// This request ends in "%" while FindExternalDataset ends in "&". Both are unboxed to
			// int, so both need the host to return a boxed Int32.
			return (int) DoRequest("GisFindDatasetOverlay%", nDataset, pos, bForwards);
		}
		/// <summary>
		/// Finds an external dataset by name.
		/// </summary>
		public int FindExternalDataset(System.String dataset)
		{
			return (int) DoRequest("GisFindExternalDataset&", dataset);
		}
		/// <summary>
		/// Finds the best route between two points.
		/// </summary>
		public string FindRoute(System.Double x1, System.Double y1, System.Double z1, System.Double x2, System.Double y2, System.Double z2, System.String cost, System.String options)
		{
			return (string) DoRequest("GisFindRoute$", x1, y1, z1, x2, y2, z2, cost, options);
		}
		/// <summary>
		/// Returns the rotation angle for the axes.
		/// </summary>
		public double GetAxesAngle()
		{
			// A request with no arguments still needs the "#" suffix so that the result comes back
			// as a double that can be unboxed.
			return (double) DoRequest("GisGetAxesAngle#");
		}
		/// <summary>
		/// Gets the axes position from a latitude, longitude and height.
		/// </summary>
		public string GetAxesFromLatLonHgt(System.Double lat, System.Double lon, System.Double hgt, System.String datum)
		{
			return (string) DoRequest("GisGetAxesFromLatLonHgt$", lat, lon, hgt, datum);
		}
		/// <summary>
		/// Returns the type of the axes.
		/// </summary>
		public int GetAxesType()
		{
			// The "%" suffix here is still unboxed as Int32. A narrower boxed integer from the
			// host would throw.
			return (int) DoRequest("GisGetAxesType%");
		}
		/// <summary>
		/// Gets the blob of the current item.
		/// </summary>
		public string GetBlob(System.String crs, System.Int32 fmt, System.Int32 precision)
		{
			return (string) DoRequest("GisGetBlob$", crs, fmt, precision);
		}
		/// <summary>
		/// Gets the extent of a blob.
		/// </summary>
		public string GetBlobExtent(System.String blob, System.String crs, System.Int32 fmt)
		{
			return (string) DoRequest("GisGetBlobExtent$", blob, crs, fmt);
		}
		/// <summary>
		/// Returns the values represented by the class tree filter as a CSV string.
		/// </summary>
		public string GetClassTreeFilterValues(System.String filter)
		{
			return (string) DoRequest("GisGetClassTreeFilterValues$", filter);
		}
		/// <summary>
		/// Gets the closest point to the given position.
		/// </summary>
		public string GetClosestPt(System.Double x, System.Double y, System.Double r)
		{
			return (string) DoRequest("GisGetClosestPt$", x, y, r);
		}
		/// <summary>
		/// Gets the closest vertex to the given position.
		/// </summary>
		public string GetClosestVertex(System.Double x, System.Double y, System.Double r)
		{
			return (string) DoRequest("GisGetClosestVertex$", x, y, r);
		}
		/// <summary>
		/// Returns a command property.
		/// </summary>
		public System.Object GetCommandProperty(System.String propertyName)
		{
			return DoRequest("GisGetCommandProperty@", propertyName);
		}
		/// <summary>
		/// Gets the coordinate extent.
		/// </summary>
		public string GetCoordExtent(System.String coordClass, System.String coord)
		{
			return (string) DoRequest("GisGetCoordExtent$", coordClass, coord);
		}
		/// <summary>
		/// Gets a string representation of the coordinates x, y, z in the units indicated by the coordClass.
		/// </summary>
		public string GetCoordString(System.String coordClass, System.Double x, System.Double y, System.Double z)
		{
			return (string) DoRequest("GisGetCoordString$", coordClass, x, y, z);
		}
		/// <summary>
		/// Gets the units for the specified coordinate type.
		/// </summary>
		/// <remarks>
		/// For ndim = 0, coordinates are expressed in axes units. For ndim = 1 , coordinates are expressed in tablet coordinates. For ndim = 2 , coordinates are expressed in distance units.
		/// </remarks>
		public int GetCoordUnits(System.Int32 ndim)
		{
			return (int) DoRequest("GisGetCoordUnits%", ndim);
		}
		/// <summary>
		/// Gets the description of the specified cursor field.
		/// </summary>
		public string GetCursorFieldDescription(System.String cursor, System.Int32 nField)
		{
			return (string) DoRequest("GisGetCursorFieldDescription$", cursor, nField);
		}
		/// <summary>
		/// Gets the float value of the specified cursor field nField.
		/// </summary>
		public double GetCursorFieldFlt(System.String cursor, System.Int32 nField)
		{
			return (double) DoRequest("GisGetCursorFieldFlt#", cursor, nField);
		}
		/// <summary>
		/// Gets the formula of the cursor field nField.
		/// </summary>
		public string GetCursorFieldFormula(System.String cursor, System.Int32 nField)
		{
			return (string) DoRequest("GisGetCursorFieldFormula$", cursor, nField);
		}
		/// <summary>
		/// Gets the integer value of the specified cursor field nField.
		/// </summary>
		public int GetCursorFieldInt(System.String cursor, System.Int32 nField)
		{
			return (int) DoRequest("GisGetCursorFieldInt&", cursor, nField);
		}
		/// <summary>
		/// Gets the statistics of the cursor field nField.
		/// </summary>
		public string GetCursorFieldStatistics(System.String cursor, System.Int32 nField)
		{
			return (string) DoRequest("GisGetCursorFieldStatistics$", cursor, nField);
		}
		/// <summary>
		/// Gets the string value of the specified cursor field nField.
		/// </summary>
		public string GetCursorFieldStr(System.String cursor, System.Int32 nField)
		{
			return (string) DoRequest("GisGetCursorFieldStr$", cursor, nField);
		}
		/// <summary>
		/// Gets the value of the cursor field.
		/// </summary>
		public System.Object GetCursorFieldValue(System.String cursor, System.Int32 nField)
		{
			// This returns the raw field value as object. Use the Flt, Int or Str variants to get
			// a typed result.
			return DoRequest("GisGetCursorFieldValue@", cursor, nField);
		}
		/// <summary>
		/// Gets the values of all fields of the specified cursor, separated by separator.
		/// </summary>
		public string GetCursorFieldValues(System.String cursor, System.String separator, System.String nullValue)
		{
			return (string) DoRequest("GisGetCursorFieldValues$", cursor, separator, nullValue);
		}
		/// <summary>
		/// Gets the values of the specified cursor field over the cursor, delimited by separator. 
		/// </summary>
		public string GetCursorValues(System.String cursor, System.Int32 nField, System.Int32 nDelta, System.String separator, System.String nullValue)
		{
			return (string) DoRequest("GisGetCursorValues$", cursor, nField, nDelta, separator, nullValue);
		}
		/// <summary>
		/// Gets the current dataset.
		/// </summary>
		public int GetDataset()
		{
			return (int) DoRequest("GisGetDataset&");
		}
		/// <summary>
		/// Gets the container of a dataset.
		/// </summary>
		public int GetDatasetContainer(System.Int32 nDataset, System.Int32 nContainer)
		{
			return (int) DoRequest("GisGetDatasetContainer&", nDataset, nContainer);
		}
		/// <summary>
		/// Gets the extent of the specified dataset.
		/// </summary>
		public string GetDatasetExtent(System.Int32 nDataset)
		{
			return (string) DoRequest("GisGetDatasetExtent$", nDataset);
		}
		/// <summary>
		/// Gets a dataset property.
		/// </summary>
		public System.Object GetDatasetProperty(System.Int32 nDataset, System.String propertyName)
		{
			return DoRequest("GisGetDatasetProperty@", nDataset, propertyName);
		}
		/// <summary>
		/// Gets the extent of the current item.
		/// </summary>
		public string GetExtent()
		{
			return (string) DoRequest("GisGetExtent$");
		}
		/// <summary>
		/// Gets the branches defined by the specified feature filter.
		/// </summary>
		public string GetFeatureFilterBranches(System.String filter, System.Int32 fcode)
		{
			return (string) DoRequest("GisGetFeatureFilterBranches$", filter, fcode);
		}
		/// <summary>
		/// Gets the codes defined by the specified feature filter.
		/// </summary>
		public string GetFeatureFilterCodes(System.String filter)
		{
			return (string) DoRequest("GisGetFeatureFilterCodes$", filter);
		}
		/// <summary>
		/// Gets the feature table for a feature filter.
		/// </summary>
		public string GetFeatureFilterTable(System.String filter)
		{
			return (string) DoRequest("GisGetFeatureFilterTable$", filter);
		}
		/// <summary>
		/// Gets the child branches of the feature code fcode in the feature table. 
		/// </summary>
		public string GetFeatureTableBranches(System.Int32 fcode, System.Int32 bCascade)
		{
			return (string) DoRequest("GisGetFeatureTableBranches$", fcode, bCascade);
		}
		/// <summary>
		/// Gets the class of a filter.
		/// </summary>
		public string GetFilterClass(System.String filter)
		{
			return (string) DoRequest("GisGetFilterClass$", filter);
		}
		/// <summary>
		/// Gets a real floating point 64-bit value.
		/// </summary>
		public double GetFlt(System.Int32 objectType, System.Int32 nObject, System.String propertyName)
		{
			return (double) DoRequest("GisGetFlt#", objectType, nObject, propertyName);
		}
		/// <summary>
		/// Gets the angle at the given arclength along the geometry.
		/// </summary>
		public double GetGeomAngleFromLength(System.Int32 nGeom, System.Double arclen)
		{
			return (double) DoRequest("GisGetGeomAngleFromLength#", nGeom, arclen);
		}
		/// <summary>
		/// Gets the number of dimensions of geometry.
		/// </summary>
		public int GetGeomDim(System.Int32 nGeom)
		{
			return (int) DoRequest("GisGetGeomDim&", nGeom);
		}
		/// <summary>
		/// Gets the intersections between the geometry and items in the specified list.
		/// </summary>
		public string GetGeomIntersections(System.Int32 nGeom, System.String list)
		{
			return (string) DoRequest("GisGetGeomIntersections$", nGeom, list);
		}
		/// <summary>
		/// Returns the length of the geometry. 
		/// </summary>
		public double GetGeomLength(System.Int32 nGeom)
		{
			return (double) DoRequest("GisGetGeomLength#", nGeom);
		}
		/// <summary>
		/// Gets the length of the geometry up to the point nearest to the coordinates.
		/// </summary>
		public double GetGeomLengthUpto(System.Int32 nGeom, System.Double arclenStart, System.Double x, System.Double y, System.Double z)
		{
			return (double) DoRequest("GisGetGeomLengthUpto#", nGeom, arclenStart, x, y, z);
		}
		/// <summary>
		/// Gets the number of points in geometry.
		/// </summary>
		public int GetGeomNumPt(System.Int32 nGeom)
		{
			return (int) DoRequest("GisGetGeomNumPt&", nGeom);
		}
		/// <summary>
		/// Gets the number of segments in a geometry.
		/// </summary>
		public int GetGeomNumSeg(System.Int32 nGeom)
		{
			return (int) DoRequest("GisGetGeomNumSeg&", nGeom);
		}
		/// <summary>
		/// Gets the position given the arclength.
		/// </summary>
		public string GetGeomPosFromLength(System.Int32 nGeom, System.Double arclen)
		{
			return (string) DoRequest("GisGetGeomPosFromLength$", nGeom, arclen);
		}
		/// <summary>
		/// Gets a point from geometry nGeom.
		/// </summary>
		public string GetGeomPt(System.Int32 nGeom, System.Int32 nPt)
		{
			return (string) DoRequest("GisGetGeomPt$", nGeom, nPt);
		}
		/// <summary>
		/// Gets the axis for a segment in a geometry.
		/// </summary>
		public string GetGeomSegAxis(System.Int32 nGeom, System.Int32 nSeg)
		{
			return (string) DoRequest("GisGetGeomSegAxis$", nGeom, nSeg);
		}
		/// <summary>
		/// Gets the bulge of a segment of the specified geometry.
		/// </summary>
		public double GetGeomSegBulge(System.Int32 nGeom, System.Int32 nSeg)
		{
			return (double) DoRequest("GisGetGeomSegBulge#", nGeom, nSeg);
		}
		/// <summary>
		/// Gets the shape of the specified geometry segment.
		/// </summary>
		public int GetGeomSegShape(System.Int32 nGeom, System.Int32 nSeg)
		{
			return (int) DoRequest("GisGetGeomSegShape%", nGeom, nSeg);
		}
		/// <summary>
		/// Gets the self-intersection of the geometry from the given arclength.
		/// </summary>
		public double GetGeomSelfIntersection(System.Int32 nGeom, System.Double arclenStart)
		{
			return (double) DoRequest("GisGetGeomSelfIntersection#", nGeom, arclenStart);
		}
		/// <summary>
		/// Gets a unit vector tangent to the specified geometry at the given arclength along the geometry.
		/// </summary>
		public string GetGeomTgtFromLength(System.Int32 nGeom, System.Double arclen)
		{
			return (string) DoRequest("GisGetGeomTgtFromLength$", nGeom, arclen);
		}
		/// <summary>
		/// Gets the GPS position.
		/// </summary>
		public string GetGpsPosition()
		{
			return (string) DoRequest("GisGetGpsPosition$");
		}
		/// <summary>
		/// Gets the value of a grid item at point (x, y, z).
		/// </summary>
		public double GetGridItemValue(System.Double x, System.Double y, System.Double z)
		{
			return (double) DoRequest("GisGetGridItemValue#", x, y, z);
		}
		/// <summary>
		/// Gets the hook.
		/// </summary>
		public string GetHook()
		{
			return (string) DoRequest("GisGetHook$");
		}
		/// <summary>
		/// Gets the specified implicit NOL object.
		/// </summary>
		public string GetImplicitNolObject(System.String aclass, System.String aname)
		{
			return (string) DoRequest("GisGetImplicitNolObject$", aclass, aname);
		}
		/// <summary>
		/// Gets an integer value.
		/// </summary>
		public int GetInt(System.Int32 objectType, System.Int32 nObject, System.String propertyName)
		{
			return (int) DoRequest("GisGetInt&", objectType, nObject, propertyName);
		}
		/// <summary>
		/// Gets the current item's property.
		/// </summary>
		public System.Object GetItemProperty(System.String propertyName)
		{
			return DoRequest("GisGetItemProperty@", propertyName);
		}
		/// <summary>
		/// Gets the latitude, longitude and height from an axes position.
		/// </summary>
		public string GetLatLonHgtFromAxes(System.Double x, System.Double y, System.Double z, System.String datum)
		{
			return (string) DoRequest("GisGetLatLonHgtFromAxes$", x, y, z, datum);
		}
		/// <summary>
		/// Returns the values represented by the layer filter as a CSV string.
		/// </summary>
		public string GetLayerFilterValues(System.String filter)
		{
			return (string) DoRequest("GisGetLayerFilterValues$", filter);
		}
		/// <summary>
		/// Returns the ids represented by the link filter as a CSV string.
		/// </summary>
		public string GetLinkFilterIds(System.String filter)
		{
			return (string) DoRequest("GisGetLinkFilterIds$", filter);
		}
		/// <summary>
		/// Gets the details of the list.
		/// </summary>
		public string GetListDetails(System.String list)
		{
			return (string) DoRequest("GisGetListDetails$", list);
		}
		/// <summary>
		/// Gets the extent (bounding rectangle) of the list.
		/// </summary>
		public string GetListExtent(System.String list)
		{
			return (string) DoRequest("GisGetListExtent$", list);
		}
		/// <summary>
		/// Gets the float property of the nth item of the specified list.
		/// </summary>
		public double GetListItemFlt(System.String list, System.Int32 n, System.String propertyName)
		{
			return (double) DoRequest("GisGetListItemFlt#", list, n, propertyName);
		}
		/// <summary>
		/// Gets the integer property of the nth item of the specified list.
		/// </summary>
		public int GetListItemInt(System.String list, System.Int32 n, System.String propertyName)
		{
			return (int) DoRequest("GisGetListItemInt&", list, n, propertyName);
		}
		/// <summary>
		/// Gets the property of the nth item of the specified list.
		/// </summary>
		public System.Object GetListItemProperty(System.String list, System.Int32 n, System.String propertyName)
		{
			return DoRequest("GisGetListItemProperty@", list, n, propertyName);
		}
		/// <summary>
		/// Gets the string property of the nth item of the specified list.
		/// </summary>
		public string GetListItemStr(System.String list, System.Int32 n, System.String propertyName)
		{
			return (string) DoRequest("GisGetListItemStr$", list, n, propertyName);
		}
		/// <summary>
		/// Gets the number of items in the list.
		/// </summary>
		public int GetListSize(System.String list)
		{
			return (int) DoRequest("GisGetListSize&", list);
		}
		/// <summary>
		/// Get a property on the NOL at position nPos.
		/// </summary>
		public System.Object GetNolProperty(System.Int32 nPos, System.String propertyName)
		{
			return DoRequest("GisGetNolProperty@", nPos, propertyName);
		}
		/// <summary>
		/// Gets the number of fields in the cursor.
		/// </summary>
		public int GetNumCursorFields(System.String cursor)
		{
			return (int) DoRequest("GisGetNumCursorFields&", cursor);
		}
		/// <summary>
		/// Gets the number of geometries.
		/// </summary>
		public int GetNumGeom()
		{
			return (int) DoRequest("GisGetNumGeom&");
		}
		/// <summary>
		/// Gets the number of NOLs.
		/// </summary>
		public int GetNumNol()
		{
			// The count is unboxed as Int32, so a null result throws instead of giving 0.
			return (int) DoRequest("GisGetNumNol%");
		}
		/// <summary>
		/// Gets a property of an overlay.
		/// </summary>
		public System.Object GetOverlayProperty(System.Int32 pos, System.String propertyName)
		{
			return DoRequest("GisGetOverlayProperty@", pos, propertyName);
		}
		/// <summary>
		/// Get the legend for an overlay theme in projection crs and format fmt with a printing precision.
		/// </summary>
		public string GetOverlayThemeLegend(System.Int32 pos, System.Int32 nTheme, System.String crs, System.Int32 fmt, System.Int32 precision)
		{
			return (string) DoRequest("GisGetOverlayThemeLegend$", pos, nTheme, crs, fmt, precision);
		}
		/// <summary>
		/// Returns the world position of the photo position paperX, paperY. 
		/// </summary>
		public string GetPhotoWorldPos(System.Double paperX, System.Double paperY)
		{
			return (string) DoRequest("GisGetPhotoWorldPos$", paperX, paperY);
		}
		/// <summary>
		/// Gets the code number for a CRS.
		/// </summary>
		public int GetPrjCode(System.String crs)
		{
			return (int) DoRequest("GisGetPrjCode&", crs);
		}
		/// <summary>
		/// Gets the scale of a CRS at its centre.
		/// </summary>
		public double GetPrjScaleAtCentre(System.String crs)
		{
			return (double) DoRequest("GisGetPrjScaleAtCentre#", crs);
		}
		/// <summary>
		/// Gets the profile string, using the specified default value if the specified property is not found.
		/// </summary>
		public string GetProfileStr(System.String propertyName, System.String defaultValue)
		{
			return (string) DoRequest("GisGetProfileStr$", propertyName, defaultValue);
		}
		/// <summary>
		/// Gets a property.
		/// </summary>
		public System.Object GetProperty(System.Int32 objectType, System.Int32 nObject, System.String propertyName)
		{
			return DoRequest("GisGetProperty@", objectType, nObject, propertyName);
		}
		/// <summary>
		/// Gets the description of the specified property.
		/// </summary>
		public string GetPropertyDescription(System.String prop)
		{
			return (string) DoRequest("GisGetPropertyDescription$", prop);
		}
		/// <summary>
		/// Gets the property filter's formula.
		/// </summary>
		public string GetPropertyFilterFormula(System.String filter)
		{
			return (string) DoRequest("GisGetPropertyFilterFormula$", filter);
		}
		/// <summary>
		/// Gets a schema column's property.
		/// </summary>
		public System.Object GetSchemaColumnProperty(System.Int32 nColumn, System.String propertyName)
		{
			return DoRequest("GisGetSchemaColumnProperty@", nColumn, propertyName);
		}
		/// <summary>
		/// Gets the schema's property.
		/// </summary>
		public System.Object GetSchemaProperty(System.String propertyName)
		{
			return DoRequest("GisGetSchemaProperty@", propertyName);
		}
		/// <summary>
		/// Gets the extent of the specified shape.
		/// </summary>
		public string GetShapeExtent(System.String shape)
		{
			return (string) DoRequest("GisGetShapeExtent$", shape);
		}
		/// <summary>
		/// Gets the spatial reference for a CRS.
		/// </summary>
		public string GetSpatialReference(System.String crs, System.Double span)
		{
			return (string) DoRequest("GisGetSpatialReference$", crs, span);
		}
		/// <summary>
		/// Gets the spatial reference for an extent in a CRS.
		/// </summary>
		public string GetSpatialReferenceFromExtent(System.Double x1, System.Double y1, System.Double z1, System.Double x2, System.Double y2, System.Double z2, System.String crs, System.Double span)
		{
			return (string) DoRequest("GisGetSpatialReferenceFromExtent$", x1, y1, z1, x2, y2, z2, crs, span);
		}
		/// <summary>
		/// Gets a string.
		/// </summary>
		public string GetStr(System.Int32 objectType, System.Int32 nObject, System.String propertyName)
		{
			return (string) DoRequest("GisGetStr$", objectType, nObject, propertyName);
		}
		/// <summary>
		/// Gets a property of the Workspace Window.
		/// </summary>
		public System.Object GetSwdProperty(System.String propertyName)
		{
			return DoRequest("GisGetSwdProperty@", propertyName);
		}
		/// <summary>
		/// Gets a system option.
		/// </summary>
		public System.Object GetSystemOption(System.String optionName)
		{
			return DoRequest("GisGetSystemOption@", optionName);
		}
		/// <summary>
		/// Gets a variable.
		/// </summary>
		public System.Object GetSystemVariable(System.String variableName)
		{
			return DoRequest("GisGetSystemVariable@", variableName);
		}
		/// <summary>
		/// Gets a property of a theme component.
		/// </summary>
		public System.Object GetThemeComponentProperty(System.Int32 nComponent, System.String propertyName)
		{
			return DoRequest("GisGetThemeComponentProperty@", nComponent, propertyName);
		}
		/// <summary>
		/// Gets a property of the active theme.
		/// </summary>
		public System.Object GetThemeProperty(System.String propertyName)
		{
			return DoRequest("GisGetThemeProperty@", propertyName);
		}
		/// <summary>
		/// Returns the property of a value list filter.
		/// </summary>
		public string GetValueListFilterProperty(System.String filter)
		{
			return (string) DoRequest("GisGetValueListFilterProperty$", filter);
		}
		/// <summary>
		/// Returns the values represented by the value list filter as a CSV string.
		/// </summary>
		public string GetValueListFilterValues(System.String filter)
		{
			return (string) DoRequest("GisGetValueListFilterValues$", filter);
		}
		/// <summary>
		/// Gets the extent of the current view. 
		/// </summary>
		public string GetViewExtent()
		{
			return (string) DoRequest("GisGetViewExtent$");
		}
		/// <summary>
		/// Determines whether or not a column is indexed in a table.
		/// </summary>
		public int IsColumnIndexed(System.Int32 nDataset, System.String column)
		{
			// The result is an int flag rather than a bool. Nonzero is the host's answer, and it
			// is passed on unchanged.
			return (int) DoRequest("GisIsColumnIndexed%", nDataset, column);
		}
		/// <summary>
		/// Determines whether or not the geometry is clockwise.
		/// </summary>
		public int IsGeomClockwise(System.Int32 nGeom)
		{
			return (int) DoRequest("GisIsGeomClockwise%", nGeom);
		}
		/// <summary>
		/// Determines whether or not the geometry is closed.
		/// </summary>
		public int IsGeomClosed(System.Int32 nGeom)
		{
			return (int) DoRequest("GisIsGeomClosed%", nGeom);
		}
		/// <summary>
		/// Determines whether an overlay theme is enabled (or not).
		/// </summary>
		public int IsOverlayThemeEnabled(System.Int32 pos, System.Int32 nTheme)
		{
			return (int) DoRequest("GisIsOverlayThemeEnabled%", pos, nTheme);
		}
		/// <summary>
		/// Measures the geodetic azimuth between two points
		/// </summary>
		public double MeasureAzimuth(System.Double x1, System.Double y1, System.Double z1, System.Double x2, System.Double y2, System.Double z2, System.String datum)
		{
			return (double) DoRequest("GisMeasureAzimuth#", x1, y1, z1, x2, y2, z2, datum);
		}
		/// <summary>
		/// Measures the great circle distance between two points.
		/// </summary>
		public double MeasureGreatCircle(System.Double x1, System.Double y1, System.Double z1, System.Double x2, System.Double y2, System.Double z2, System.String datum)
		{
			return (double) DoRequest("GisMeasureGreatCircle#", x1, y1, z1, x2, y2, z2, datum);
		}
		/// <summary>
		/// Measures the route between two points.
		/// </summary>
		public double MeasureRoute(System.Double x1, System.Double y1, System.Double z1, System.Double x2, System.Double y2, System.Double z2, System.String formula, System.String filter, System.String locusNoGo, System.Int32 bCreateLine)
		{
			// bCreateLine comes last, after the three string arguments, and the measured route
			// comes back as a double.
			return (double) DoRequest("GisMeasureRoute#", x1, y1, z1, x2, y2, z2, formula, filter, locusNoGo, bCreateLine);
		}
		/// <summary>
		/// Converts a string representation of a distance to metres.
		/// </summary>
		public double MetreFromStr(System.String s)
		{
			return (double) DoRequest("GisMetreFromStr#", s);
		}
		/// <summary>
		/// Moves the cursor nDelta positions.
		/// </summary>
		public int MoveCursor(System.String cursor, System.Int32 nDelta)
		{
			// The int returned is whatever the host reports for the move, passed back unchanged.
			return (int) DoRequest("GisMoveCursor&", cursor, nDelta);
		}
		/// <summary>
		/// Calculates routes from the items in list.
		/// </summary>
		public string MultiRoute(System.String list, System.Int32 nStart, System.Int32 maxNum, System.Double maxVal, System.Double rSnap, System.String formula, System.String filter, System.String locusNoGo)
		{
			return (string) DoRequest("GisMultiRoute$", list, nStart, maxNum, maxVal, rSnap, formula, filter, locusNoGo);
		}
		/// <summary>
		/// Returns a listing of the objects in the catalog.
		/// </summary>
		public string NolCatalog(System.String aclass, System.Int32 bCurOnly)
		{
			return (string) DoRequest("GisNolCatalog$", aclass, bCurOnly);
		}
		/// <summary>
		/// Queries the object (e.g. a file or Esri ArcInfo coverage) at the specified URL.
		/// </summary>
		public System.Object QueryObject(System.String url, System.String contenttype, System.Object content)
		{
			return DoRequest("GisQueryObject@", url, contenttype, content);
		}
		/// <summary>
		/// Gets the content of an object (e.g. a file or Esri ArcInfo coverage) at the specified URL.
		/// </summary>
		public System.Object ReadObject(System.String url)
		{
			return DoRequest("GisReadObject@", url);
		}
		/// <summary>
		/// Calculates a matrix of routes.
		/// </summary>
		public string RouteMatrix(System.String sources, System.String destinations, System.String cost, System.String options)
		{
			return (string) DoRequest("GisRouteMatrix$", sources, destinations, cost, options);
		}
		/// <summary>
		/// Returns the number of items that fit the specified criteria.
		/// </summary>
		public int Scan(System.String list, System.String stat, System.String filter, System.String locus)
		{
			// The return value is the count that the host gives for the scan into list. A null
			// result throws when unboxed.
			return (int) DoRequest("GisScan&", list, stat, filter, locus);
		}
		/// <summary>
		/// Scans the items in a dataset using the filter and locus.
		/// </summary>
		public int ScanDataset(System.String list, System.Int32 nDataset, System.String filter, System.String locus)
		{
			return (int) DoRequest("GisScanDataset&", list, nDataset, filter, locus);
		}
		/// <summary>
		/// Scans the geometry using the specified tests and modes.
		/// </summary>
		public int ScanGeometry(System.String list, System.Int32 geomTest, System.Int32 geomMode, System.String filter, System.String locus)
		{
			return (int) DoRequest("GisScanGeometry&", list, geomTest, geomMode, filter, locus);
		}
		/// <summary>
		/// Scans the items in the specified list using the filter and locus.
		/// </summary>
		public int ScanList(System.String listOut, System.String listIn, System.String filter, System.String locus)
		{
			return (int) DoRequest("GisScanList&", listOut, listIn, filter, locus);
		}
		/// <summary>
		/// Scans the items in an overlay using the filter and locus.
		/// </summary>
		public int ScanOverlay(System.String list, System.Int32 pos, System.String filter, System.String locus)
		{
			return (int) DoRequest("GisScanOverlay&", list, pos, filter, locus);
		}
		/// <summary>
		/// Scans the point containers (grids and TINs) that contain the given position.
		/// </summary>
		public int ScanPointContainers(System.String list, System.Double x, System.Double y, System.Double z, System.String filter, System.String locus)
		{
			return (int) DoRequest("GisScanPointContainers&", list, x, y, z, filter, locus);
		}
		/// <summary>
		/// Snaps to the position (x, y) within radius r.
		/// </summary>
		public string Snap2D(System.Double x, System.Double y, System.Double r, System.Int32 bEditOnly, System.String codes, System.String filter, System.String locus)
		{
			return (string) DoRequest("GisSnap2D$", x, y, r, bEditOnly, codes, filter, locus);
		}
		/// <summary>
		/// Splits a combined filter.
		/// </summary>
		public int SplitCombinedFilter(System.String filter, System.String filter1, System.String filter2)
		{
			// filter is the input, and filter1 and filter2 come after it. This is the reverse of
			// CombineFilter, where the output comes first.
			return (int) DoRequest("GisSplitCombinedFilter&", filter, filter1, filter2);
		}
		/// <summary>
		/// Converts a distance in metres to its string representation.
		/// </summary>
		public string StrFromMetre(System.Double metre, System.Int32 ndim, System.Int32 showunits)
		{
			return (string) DoRequest("GisStrFromMetre$", metre, ndim, showunits);
		}
		/// <summary>
		/// Edge fills a seed.
		/// </summary>
		public int TopoEdgeFill(System.String seed, System.Int32 bForwards, System.String filter)
		{
			// The "%" suffix means the host result is unboxed as Int32.
			return (int) DoRequest("GisTopoEdgeFill%", seed, bForwards, filter);
		}
		/// <summary>
		/// Finds the best route between two nodes.
		/// </summary>
		public int TopoFindRoute(System.String seed, System.Int32 idNode1, System.Int32 idNode2, System.Int32 nDataset, System.String formula, System.String filter, System.String locusNoGo)
		{
			return (int) DoRequest("GisTopoFindRoute%", seed, idNode1, idNode2, nDataset, formula, filter, locusNoGo);
		}
		/// <summary>
		/// Flood fills from the position into a named seed.
		/// </summary>
		public int TopoFloodFill(System.String seed, System.Double x, System.Double y, System.Double z, System.Int32 nDataset, System.String filter)
		{
			return (int) DoRequest("GisTopoFloodFill%", seed, x, y, z, nDataset, filter);
		}
		/// <summary>
		/// Gets the node id of the current link.
		/// </summary>
		public int TopoGetLinkNode(System.Int32 bStart)
		{
			return (int) DoRequest("GisTopoGetLinkNode&", bStart);
		}
		/// <summary>
		/// Gets the number of seeds in a link.
		/// </summary>
		public int TopoGetLinkNumSeed()
		{
			return (int) DoRequest("GisTopoGetLinkNumSeed%");
		}
		/// <summary>
		/// Gets the id of a seed within a link.
		/// </summary>
		public int TopoGetLinkSeed(System.Int32 n)
		{
			return (int) DoRequest("GisTopoGetLinkSeed&", n);
		}
		/// <summary>
		/// Gets the dataset of a named seed.
		/// </summary>
		public int TopoGetNamedSeedDataset(System.String seed)
		{
			return (int) DoRequest("GisTopoGetNamedSeedDataset&", seed);
		}
		/// <summary>
		/// Gets an id of a link in a seed loop.
		/// </summary>
		public int TopoGetNamedSeedLoopLink(System.String seed, System.Int32 nLoop, System.Int32 n)
		{
			return (int) DoRequest("GisTopoGetNamedSeedLoopLink&", seed, nLoop, n);
		}
		/// <summary>
		/// Gets the size of a seed loop.
		/// </summary>
		public int TopoGetNamedSeedLoopSize(System.String seed, System.Int32 nLoop)
		{
			return (int) DoRequest("GisTopoGetNamedSeedLoopSize%", seed, nLoop);
		}
		/// <summary>
		/// Gets the number of loops in a seed.
		/// </summary>
		public int TopoGetNamedSeedNumLoop(System.String seed)
		{
			return (int) DoRequest("GisTopoGetNamedSeedNumLoop%", seed);
		}
		/// <summary>
		/// Gets the id of a link at the current node.
		/// </summary>
		public int TopoGetNodeLink(System.Int32 n)
		{
			return (int) DoRequest("GisTopoGetNodeLink&", n);
		}
		/// <summary>
		/// Gets the number of links at the current node.
		/// </summary>
		public int TopoGetNodeNumLink()
		{
			return (int) DoRequest("GisTopoGetNodeNumLink%");
		}
		/// <summary>
		/// Determines whether or not a seed is a chain.
		/// </summary>
		public int TopoIsChain(System.String seed)
		{
			return (int) DoRequest("GisTopoIsChain%", seed);
		}
		/// <summary>
		/// Determines whether or not a seed is a polygon.
		/// </summary>
		public int TopoIsPolygon(System.String seed)
		{
			return (int) DoRequest("GisTopoIsPolygon%", seed);
		}
		/// <summary>
		/// Shrinks a named seed.
		/// </summary>
		public int TopoShrinkNamedSeed(System.String seed, System.Int32 bStart)
		{
			return (int) DoRequest("GisTopoShrinkNamedSeed&", seed, bStart);
		}
		/// <summary>
		/// Gets the number of Workspace Windows (SWDs).
		/// </summary>
		public int GetNumSwd()
		{
			return (int) DoRequest("GisGetNumSwd%");
		}
		/// <summary>
		/// Gets the number of open windows.
		/// </summary>
		public int GetNumWnd()
		{
			return (int) DoRequest("GisGetNumWnd%");
		}
		/// <summary>
		/// Determines whether or not a command can be run.
		/// </summary>
		public int CanDoCommand(System.String comname)
		{
			return (int) DoRequest("GisCanDoCommand%", comname);
		}
		/// <summary>
		/// Gets the 3D eye position.
		/// </summary>
		public string Get3DEye()
		{
			return (string) DoRequest("GisGet3DEye$");
		}
		/// <summary>
		/// Gets the 3D look position.
		/// </summary>
		public string Get3DLook()
		{
			return (string) DoRequest("GisGet3DLook$");
		}
		/// <summary>
		/// Gets the display extent for the current Workspace Window.
		/// </summary>
		public string GetDisplayExtent()
		{
			return (string) DoRequest("GisGetDisplayExtent$");
		}
		/// <summary>
		/// Gets the drawn extent for the current map display.
		/// </summary>
		public string GetDrawExtent()
		{
			return (string) DoRequest("GisGetDrawExtent$");
		}
		/// <summary>
		/// Gets the number of selected items.
		/// </summary>
		public int GetNumSel()
		{
			return (int) DoRequest("GisGetNumSel%");
		}
		/// <summary>
		/// Gets the number of selected items (extended).
		/// </summary>
		public int GetNumSelEx()
		{
			return (int) DoRequest("GisGetNumSelEx&");
		}
		/// <summary>
		/// Shows a UI page.
		/// </summary>
		public string ShowUI(System.String ui, System.String parameters)
		{
			return (string) DoRequest("GisShowUI$", ui, parameters);
		}
		/// <summary>
		/// Gets the current world position.
		/// </summary>
		public int GetPos(out System.Double x, out System.Double y, out System.Double z)
		{
			// The position comes back through out parameters from the base class. The int return
			// value is passed through unchanged.
			return DoGetPos(out x, out y, out z);
		}
		/// <summary>
		/// Gets the current world position (extended).
		/// </summary>
		public int GetPosEx(out System.Double x, out System.Double y, out System.Double z)
		{
			// This is the same as GetPos but goes through DoGetPosEx. The out values are assigned
			// by the base class.
			return DoGetPosEx(out x, out y, out z);
		}
		/// <summary>
		/// Splits the packed extent into values xmin, ymin, zmin, xmax, ymax and zmax.
		/// </summary>
		public int SplitExtent(out System.Double x1, out System.Double y1, out System.Double z1, out System.Double x2, out System.Double y2, out System.Double z2, System.String ext)
		{
			// The packed extent string comes last, after the six out parameters. The int result
			// from DoSplitExtent is returned as is.
			return DoSplitExtent(out x1, out y1, out z1, out x2, out y2, out z2, ext);
		}
		/// <summary>
		/// Splits the packed position into its x, y and z coordinates.
		/// </summary>
		public int SplitPos(out System.Double x, out System.Double y, out System.Double z, System.String pos)
		{
			// The packed position string follows the three out parameters, and the int result is
			// passed through.
			return DoSplitPos(out x, out y, out z, pos);
		}
		#endregion
	}
}
