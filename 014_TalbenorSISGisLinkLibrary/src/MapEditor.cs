namespace Talbenor.SIS.GisLink.Library
{
	/// <summary>
	/// Allows control of an instance of the Talbenor SIS GeoGraphics Server (a server 'map').
	/// The map manager may retrieve, edit, or control this server in various ways using this class.
	/// </summary>
	/// <remarks>
	/// To run properly, the GisLink DLL requires the Talbenor SIS GeoGraphics Server to be installed 
	/// on the client computer.
	/// The control is a library only and cannot run on its own. It requires a program to use it,
	/// such as a VB Dll, VBA or Excel macro.
	/// </remarks>
	public class MapEditor : MapManager
	{
		/// <summary>
		/// Initialises a new instance of the MapEditor class.
		/// </summary>
		/// <param name="inCallback">A delegate that allows the registration of map events and notifications.</param>
		/// <param name="inMode">Forces the GIS server to start on connection</param>
		internal MapEditor(System.Delegate inCallback, EReleaseMode inMode):base(inCallback, inMode)
		{
		}

		/// <summary>
		/// Starts a transaction for the specified dataset.
		/// </summary>
		/// <param name="nDataset">Dataset number</param>
		public void BeginDatasetTransaction(int nDataset)
		{
			// Commands sent with DoExecute return nothing. Only the request methods further down,
			// which use DoRequest, read a result back. The transaction calls take the dataset
			// number on its own, so Begin, Commit and Rollback must all be given the same
			// nDataset.
			string strCommand="GisBeginDatasetTransaction";
			// Arguments are passed boxed in an object array. The element order is the command's
			// positional parameter order, not the C# parameter names.
			object[] vargs= {nDataset};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Adds a bezier curve to current geometry.
		/// </summary>
		public void BezierTo(double x1, double y1, double z1, double x2, double y2, double z2, double x3, double y3, double z3)
		{
			string strCommand="GisBezierTo";
			// Nine values, one x,y,z triple per control point in order. Dropping or swapping one
			// shifts every following coordinate.
			object[] vargs= {x1, y1, z1, x2, y2, z2, x3, y3, z3};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Cleans lines so that they all snap to each other.
		/// </summary>
		/// <param name="list">Item list</param>
		/// <param name="tolerance">Snap tolerance</param>
		/// <param name="options">Options to control how lines are snapped and forced to coincide.</param>
		public void CleanLines(string list, double tolerance, int options)
		{
			string strCommand="GisCleanLines";
			// The tolerance is passed as a double and the options as an int. Their boxed types go
			// to the server as they are, so changing a parameter's C# type changes what is sent.
			object[] vargs= {list, tolerance, options};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Combines two loci together and puts the result in another.
		/// </summary>
		public void CombineLocus(string locusOutput, string locus1, string locus2, 
			int mode)
		{
			string strCommand="GisCombineLocus";
			// The output locus comes first and the two inputs follow. That is the reverse of the
			// natural "a op b gives c" reading, so keep this order when editing.
			object[] vargs= {locusOutput, locus1, locus2, mode};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Commits the transaction on the specified dataset.
		/// </summary>
		/// <param name="nDataset">Dataset number</param>
		public void CommitDatasetTransaction(int nDataset)
		{
			string strCommand="GisCommitDatasetTransaction";
			// Commit is given the same dataset number that was passed to BeginDatasetTransaction.
			object[] vargs= {nDataset};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Copies a feature code into another feature table.
		/// </summary>
		/// <param name="fcodeTo">The feature code to which you want to copy</param>
		/// <param name="fcodeFrom">The feature code from which you want to copy</param>
		/// <param name="ftable">The feature table in which the source feature number is located</param>
		public void CopyFeatureCode(int fcodeTo, int fcodeFrom, string ftable)
		{
			string strCommand="GisCopyFeatureCode";
			// The target code comes before the source code here, so swapping the two copies in the
			// wrong direction.
			object[] vargs= {fcodeTo, fcodeFrom, ftable};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Copies a NOL tree object into another position in the tree.
		/// The object can also be renamed.
		/// </summary>
		/// <param name="fromPos">The position in the NOL tree of the object that you want to copy</param>
		///<param name="toPos">The position in the NOL tree of the parent you want as the parent of the new object</param>
		///<param name="aclass">The class name of the new object</param>
		///<param name="name">The name of the new object</param>
		public void CopyNolObject(int fromPos, int toPos, string aclass, string name)
		{
			string strCommand="GisCopyNolObject";
			// The source position comes first, then the new parent position, then the new object's
			// class and name.
			object[] vargs= {fromPos, toPos, aclass, name};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates a new Named Object List (NOL) composite shape.
		/// The composite shape is then called.
		/// </summary>
		/// <param name="list">Item list</param>
		/// <param name="x">X coordinate of origin of the new shape</param>
		/// <param name="y">Y coordinate of origin of the new shape</param>
		/// <param name="z">Z coordinate of origin of the new shape</param>
		/// <param name="shape">The new shape that you want to define.</param>
		/// <param name="a">Angle of new shape.</param>
		/// <param name="s">Scale of new shape</param>
		public void CreateAssembly(string list, double x, double y, double z, string shape, 
			double a, double s)
		{
			string strCommand="GisCreateAssembly";
			// The shape name sits between the origin and the angle and scale, not at the end.
			object[] vargs= {list, x, y, z, shape, a, s};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates a bitmap of the current coordinate plane.
		/// The bitmap is an Image object stored in memory.
		/// </summary>
		/// <param name="w">Bitmap Width.</param>
		/// <param name="h">Bitmap height.</param>
		public void CreateBitmapFromImage(int w, int h)
		{
			string strCommand="GisCreateBitmapFromImage";
			object[] vargs= {w, h};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates an item that is an instance of the specified NOL shape.
		/// Items from the same shape share vertices.
		/// </summary>
		/// <param name="list">Item list</param>
		/// <param name="blk">The shape that you want to define for the item</param>
		/// <param name="x">X coordinate where you want to create the new item</param>
		/// <param name="y">Y coordinate where you want to create the new item</param>
		/// <param name="z">Z coordinate where you want to create the new item</param>
		public void CreateBlock(string list, string blk, double x, double y, double z)
		{
			string strCommand="GisCreateBlock";
			object[] vargs= {list, blk, x, y, z};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates a new item that is the result of a boolean (union, intersection, difference) 
		/// operation between the selected item(s) of a specified feature type.
		/// A list of selected item of the specified feature type is retrieved.
		/// </summary>
		/// <param name="list">Item list</param>
		/// <param name="boolop">Boolean operator: 0=UNION, 1=INTERSECT, 2=DIFFERENCE</param>
		public void CreateBoolean(string list, int boolop)
		{
			string strCommand="GisCreateBoolean";
			// boolop is 0, 1 or 2 as documented. Other values go to the server unchecked.
			object[] vargs= {list, boolop};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates a topological boundary around an item of type 'area'.
		/// This is useful for quickly creating a boundary from an existing filled rectangle, for example.
		/// </summary>
		public void CreateBoundary()
		{
			string strCommand="GisCreateBoundary";
			// An empty array is still passed for commands that take no arguments, so DoExecute
			// always receives a non-null argument list.
			object[] vargs= {};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates a blob from current item list or locus.
		/// </summary>
		/// <param name="list">Item list</param>
		/// <param name="radius">Radius</param>
		/// <param name="resolution">Resolution</param>
		public void CreateBufferFromItems(string list, double radius, double resolution)
		{
			string strCommand="GisCreateBufferFromItems";
			object[] vargs= {list, radius, resolution};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates a blob from item list or locus. Specialcase of CreateBuffer().
		/// </summary>
		/// <param name="list">Item list</param>
		/// <param name="bDelete">1 to delete original</param>
		/// <param name="locus">A locus</param>
		/// <param name="radius">Radius</param>
		/// <param name="resolution">Resolution</param>
		public void CreateBufferLocusFromItems(string list, int bDelete, string locus, 
			double radius, double resolution)
		{
			string strCommand="GisCreateBufferLocusFromItems";
			// bDelete is an int flag, 1 to delete, sent between the list and the locus.
			object[] vargs= {list, bDelete, locus, radius, resolution};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates a circular locus.
		/// </summary>
		/// <param name="locus">A locus</param>
		/// <param name="x">Circle centre x.</param>
		/// <param name="y">Circle centre y.</param>
		/// <param name="radius">Circle radius.</param>
		public void CreateCircleLocus(string locus, double x, double y, double radius)
		{
			string strCommand="GisCreateCircleLocus";
			object[] vargs= {locus, x, y, radius};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates a convex Hull for selected kart items of type 'area'.
		/// </summary>
		public void CreateConvexHull()
		{
			string strCommand="GisCreateConvexHull";
			object[] vargs= {};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Used with Rubber Sheeting to create vectors.
		/// </summary>
		/// <param name="x1">Source x coordinate.</param>
		/// <param name="y1">Source y coordinate.</param>
		/// <param name="z1">Source z coordinate.</param>
		///<param name="x2">Destination x coordinate.</param>
		/// <param name="y2">Destination y coordinate.</param>
		/// <param name="z2">Destination z coordinate.</param>
		public void CreateDisplacement(double x1, double y1, double z1, double x2, 
			double y2, double z2)
		{
			// The source triple comes first, then the destination triple. Reversing them inverts
			// the displacement vector.
			string strCommand="GisCreateDisplacement";
			object[] vargs= {x1, y1, z1, x2, y2, z2};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates a new item that is the result of a boolean (union, intersection, difference) 
		/// operation between the selected items of a specified feature type.
		/// A list of selected item is retrieved. One function creates two boolean ops
		/// so boolop1= first, boolop2= second, boolop3 is object between 1 and 2.
		/// </summary>
		/// <param name="list1">Item list of items of feature type.</param>
		/// <param name="boolop1">Boolean operator:0=Union, 1=Intersect, 2=Difference.</param>
		///<param name="list2">Item list of items of selected type.</param>
		/// <param name="boolop2">Boolean operator: 0=Union, 1=Intersection, 2=Difference.</param>
		/// <param name="boolop3">Boolean operator between the 2 items lists.</param>
		public void CreateDoubleBoolean(string list1, int boolop1, string list2, 
			int boolop2, int boolop3)
		{
			string strCommand="GisCreateDoubleBoolean";
			// Each list is followed by its own operator, and boolop3, which combines the two
			// results, comes last.
			object[] vargs= {list1, boolop1, list2, boolop2, boolop3};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates a geodetic buffer from item list.
		/// </summary>
		/// <param name="list">Item list.</param>
		/// <param name="datum">Datum name.</param>
		/// <param name="distance">Buffer distance.</param>
		/// <param name="nPoints">Number of points for resolution.</param>
		public void CreateGeodeticBuffer(string list, string datum, double distance, int nPoints)
		{
			string strCommand="GisCreateGeodeticBuffer";
			// nPoints is an int, while distance is a double and goes before it.
			object[] vargs= {list, datum, distance, nPoints};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates a great circle line.
		/// </summary>
		/// <param name="x1">Start x coordinate.</param>
		/// <param name="y1">Start y coordinate.</param>
		/// <param name="z1">Start z coordinate.</param>
		/// <param name="x2">End x coordinate.</param>
		/// <param name="y2">End y coordinate.</param>
		/// <param name="z2">End z coordinate.</param>
		/// <param name="distance">Distance between the start and end points in metres.</param>
		/// <param name="datum">Datum name.</param>
		public void CreateGreatCircleLine(double x1, double y1, double z1, double x2, 
			double y2, double z2, double distance, string datum)
		{
			string strCommand="GisCreateGreatCircleLine";
			// Both endpoints go before the distance and the datum name.
			object[] vargs= {x1, y1, z1, x2, y2, z2, distance, datum};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates an Iso Route.
		/// dijkstra's algorithm: Starts from a given node and spreads out to find all nodes within  
		/// a maximum radius.
		/// </summary>
		/// <param name="x">Start point x.</param>
		/// <param name="y">Start point y.</param>
		/// <param name="z">Start point z.</param>
		///<param name="r">Search radius.</param>
		/// <param name="isoVal">Iso value.</param>
		/// <param name="formula">Formula string for factoring in cost of path (e.g. link.length * 2)</param>
		/// <param name="filter">Filter string to restrict which links are considered valid.</param>
		/// <param name="locusNoGo">Name of a locus of 'no go' areas.</param>
		public void CreateIsoRoute(double x, double y, double z, double r, double isoVal, 
			string formula, string filter, string locusNoGo)
		{
			string strCommand="GisCreateIsoRoute";
			// Start triple, radius, iso value, then the formula, filter and no-go locus strings,
			// in the same order as IsoRoute and MeasureRoute.
			object[] vargs= {x, y, z, r, isoVal, formula, filter, locusNoGo};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates an item(s) of type feature code etc. that is an exact copy of the current locus.
		/// </summary>
		/// <param name="locus">A locus</param>
		public void CreateItemFromLocus(string locus)
		{
			string strCommand="GisCreateItemFromLocus";
			object[] vargs= {locus};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates a rectangular locus.
		/// </summary>
		/// <param name="locus">A locus name.</param>
		/// <param name="x1">x coordinate of lower left corner.</param>
		/// <param name="y1">y coordinate of lower left corner.</param>
		/// <param name="x2">x coordinate of upper right corner.</param>
		/// <param name="y2">y coordinate of upper right corner.</param>
		public void CreateRectLocus(string locus, double x1, double y1, double x2, double y2)
		{
			string strCommand="GisCreateRectLocus";
			// The lower-left corner comes before the upper-right.
			object[] vargs= {locus, x1, y1, x2, y2};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates a Rubber Sheeted Item between items.
		/// </summary>
		/// <param name="list">String containing item list.</param>
		public void CreateRubberSheet(string list)
		{
			string strCommand="GisCreateRubberSheet";
			object[] vargs= {list};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Converts the selected topology themes to items.
		/// Note that this function is the opposite of the GisTopoConvertToArea, GisTopoConvertToLine and Gis-
		/// TopoConvertToChain functions.
		/// </summary>
		public void CreateTopoTheme()
		{
			string strCommand="GisCreateTopoTheme";
			object[] vargs= {};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Saves a new Named Object List (NOL) Composite Shape .
		/// </summary>
		/// <param name="item">The shape that you want to save</param>
		public void DefineNolItem(string item)
		{
			string strCommand="GisDefineNolItem";
			object[] vargs= {item};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Saves a new Named Object List (NOL) Composite Shape from a locus.
		/// </summary>
		/// <param name="item">The shape that you want to save</param>
		/// <param name="locus">The name of the locus from which you want to create the shape</param>
		public void DefineNolItemFromLocus(string item, string locus)
		{
			string strCommand="GisDefineNolItemFromLocus";
			// The shape name comes first and the source locus second.
			object[] vargs= {item, locus};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Saves a new Named Object List (NOL) shape (with vertices).
		/// </summary>
		/// <param name="shape">The new shape</param>
		/// <param name="list">The item list from which the program will base the shape</param>
		/// <param name="x">The x coordinate of the origin of the shape</param>
		/// <param name="y">The y coordinate of the origin of the shape</param>
		/// <param name="z">The z coordinate of the origin of the shape</param>
		/// <param name="s">The scale</param>
		public void DefineNolShape(string shape, string list, double x, double y, double z, 
			double s)
		{
			string strCommand="GisDefineNolShape";
			// The scale follows the origin triple. There is no angle parameter, unlike
			// CreateAssembly.
			object[] vargs= {shape, list, x, y, z, s};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Deletes a Named Object List (NOL) object from the Feature Table.
		/// </summary>
		/// <param name="nPos">Position in the tree.</param>
		/// <param name="aclass">The 'class' name of the object (object type).</param>
		///<param name="name">The actual name of the object.</param>
		public void DeleteNolObject(int nPos, string aclass, string name)
		{
			string strCommand="GisDeleteNolObject";
			// The tree position, class and name together identify the object to delete.
			object[] vargs= {nPos, aclass, name};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Merges all items of the selected feature type that satisfy the formula into one item.
		/// </summary>
		/// <param name="list">Item list.</param>
		/// <param name="formula">Code formula.</param>
		public void DissolveItems(string list, string formula)
		{
			string strCommand="GisDissolveItems";
			object[] vargs= {list, formula};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Exports a feature table to a directory.
		/// </summary>
		/// <param name="ftable">Feature table, e.g. 'stat.fset'.</param>
		/// <param name="filename">The location where you want to create the new file.</param>
		public void ExportFeatureTable(string ftable, string filename)
		{
			string strCommand="GisExportFeatureTable";
			object[] vargs= {ftable, filename};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Facets all selected items.
		/// </summary>
		/// <param name="list">Item List.</param>
		/// <param name="tolerance">Tolerance.</param>
		public void FacetGeometry(string list, double tolerance)
		{
			string strCommand="GisFacetGeometry";
			object[] vargs= {list, tolerance};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Fills the currently selected Polygon with the colour or pattern setting for this feature code.
		/// The current feature code must be of type 'area'.
		/// </summary>
		public void FillGeometry()
		{
			string strCommand="GisFillGeometry";
			object[] vargs= {};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Generalises all selected items using Douglas-Peucker algorithm.
		/// </summary>
		/// <param name="list">Item List.</param>
		/// <param name="tolerance">Tolerance.</param>
		public void GeneraliseDP(string list, double tolerance)
		{
			string strCommand="GisGeneraliseDP";
			object[] vargs= {list, tolerance};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Gets an overlay loci from a position in the list.
		/// </summary>
		/// <param name="pos">Position in the list of overlay locus arrays.</param>
		/// <param name="locus">Name of locus.</param>
		public void GetOverlayLocus(int pos, string locus)
		{
			string strCommand="GisGetOverlayLocus";
			object[] vargs= {pos, locus};
			// Despite its name this uses DoExecute and returns nothing. The locus name is passed
			// as an argument.
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Imports a feature table from a directory.
		/// </summary>
		/// <param name="ftable">Feature table, e.g. 'stat.fset'.</param>
		/// <param name="filename">The location of the file to import.</param>
		public void ImportFeatureTable(string ftable, string filename)
		{
			string strCommand="GisImportFeatureTable";
			object[] vargs= {ftable, filename};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Inserts the feature code for easy access in digitizing.
		/// </summary>
		/// <param name="fcode">The feature code that you want to insert</param>
		public void InsertFeatureCode(int fcode)
		{
			string strCommand="GisInsertFeatureCode";
			object[] vargs= {fcode};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Inserts a geometry vertex.
		/// A vertex is inserted into the geometry at the specified position along its arc length.
		/// </summary>
		/// <param name="nGeom">Geometry position</param>
		/// <param name="arclen">Arc length</param>
		/// <param name="x">X coordinate</param>
		/// <param name="y">Y coordinate</param>
		/// <param name="z">Z coordinate</param>
		public void InsertGeomPt(int nGeom, double arclen, double x, double y, double z)
		{
			string strCommand="GisInsertGeomPt";
			// The arc length comes before the coordinates of the new vertex.
			object[] vargs= {nGeom, arclen, x, y, z};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates an Iso Route from selected item(s) of type 'chain'
		/// Dijkstra's algorithm
		/// </summary>
		/// <param name="list">Item list.</param>
		/// <param name="x">Start point x.</param>
		/// <param name="y">Start point y.</param>
		/// <param name="z">Start point z.</param>
		/// <param name="r">Search radius.</param>
		/// <param name="isoVal">Iso value</param>
		/// <param name="formula">Formula string for factoring in cost of path (e.g. link.length * 2)</param>
		/// <param name="filter">Filter string to restrict which links are considered valid.</param>
		/// <param name="locusNoGo">Name of a locus of 'no go' areas.</param>
		public void IsoRoute(string list, double x, double y, double z, double r, 
			double isoVal, string formula, string filter, string locusNoGo)
		{
			string strCommand="GisIsoRoute";
			// The same order as CreateIsoRoute with the item list added in front.
			object[] vargs= {list, x, y, z, r, isoVal, formula, filter, locusNoGo};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Joins all items together where they come within a specified tolerance of each other.
		/// The physical key attributes are taken from the first item listed in the item list.
		/// </summary>
		/// <param name="list">Item List.</param>
		/// <param name="tolerance">Join tolerance.</param>
		public void JoinLines(string list, double tolerance)
		{
			string strCommand="GisJoinLines";
			object[] vargs= {list, tolerance};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates a new locus that is the intersection of two loci.
		/// (Only the area that is common to both loci remains).
		/// </summary>
		/// <param name="locusOut">Name of a locus that will contain the intersection.</param>
		/// <param name="locus1">The first locus.</param>
		/// <param name="locus2">The second locus.</param>
		public void LocusIntersect(string locusOut, string locus1, string locus2)
		{
			string strCommand="GisLocusIntersect";
			// The output locus comes first, as in CombineLocus.
			object[] vargs= {locusOut, locus1, locus2};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Moves the rotation axes to a new origin.
		/// </summary>
		/// <param name="x">X coordinate of the new origin.</param>
		/// <param name="y">Y coordinate of the new origin.</param>
		/// <param name="z">Z coordinate of the new origin.</param>
		public void MoveAxes(double x, double y, double z)
		{
			string strCommand="GisMoveAxes";
			object[] vargs= {x, y, z};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Recalls a Named Object List (NOL) Composite Shape Object and all of its stored properties.
		/// </summary>
		/// <param name="item">The shape that you want to recall</param>
		public void RecallNolItem(string item)
		{
			string strCommand="GisRecallNolItem";
			object[] vargs= {item};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Removes the specified feature code for easy access.
		/// </summary>
		/// <param name="fcode">The feature code that you want to remove</param>
		public void RemoveFeatureCode(int fcode)
		{
			string strCommand="GisRemoveFeatureCode";
			object[] vargs= {fcode};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Removes a property from the specified Fence, Item or from the "Background" object.
		/// </summary>
		/// <param name="objectType">0 for fence, 1 for item, 2 for background.</param>
		/// <param name="nObject">Item serial number. Only needed for items.</param>
		/// <param name="propertyName">Property to be deleted.</param>
		public void RemoveProperty(int objectType, int nObject, string propertyName)
		{
			string strCommand="GisRemoveProperty";
			// nObject is still sent for fence and background, where objectType is 0 or 2, so pass
			// a placeholder int.
			object[] vargs= {objectType, nObject, propertyName};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Rolls back a transaction on the specified dataset.
		/// </summary>
		/// <param name="nDataset">Dataset number</param>
		public void RollbackDatasetTransaction(int nDataset)
		{
			string strCommand="GisRollbackDatasetTransaction";
			// Rollback is given the same dataset number that was passed to
			// BeginDatasetTransaction.
			object[] vargs= {nDataset};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Rubber Sheets rasters.
		/// </summary>
		public void RubberSheetRaster()
		{
			string strCommand="GisRubberSheetRaster";
			object[] vargs= {};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Rubber sheets vectors and linear referencing items (e.g. 'anno', 'chain' etc.).
		/// The specified items are not themselves included.
		/// </summary>
		/// <param name="list">The item list</param>
		public void RubberSheetVector(string list)
		{
			string strCommand="GisRubberSheetVector";
			object[] vargs= {list};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Sets the rotation axes angle.
		/// </summary>
		/// <param name="a">The angle, in degrees.</param>
		public void SetAxesAngle(double a)
		{
			string strCommand="GisSetAxesAngle";
			object[] vargs= {a};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Sets the rotation axes back to their original normal settings.
		/// </summary>
		public void SetAxesNormal()
		{
			string strCommand="GisSetAxesNormal";
			object[] vargs= {};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Sets an overlay loci.
		/// </summary>
		/// <param name="pos">Position in the list of overlay locus arrays.</param>
		/// <param name="locus">Name of locus.</param>
		public void SetOverlayLocus(int pos, string locus)
		{
			string strCommand="GisSetOverlayLocus";
			object[] vargs= {pos, locus};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Sets the Rubber sheeting transform method, i.e.Polynomial ,LWP, g3 etc.
		/// </summary>
		/// <param name="method">Method</param>
		public void SetRubberTransform(int method)
		{
			string strCommand="GisSetRubberTransform";
			object[] vargs= {method};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Simplifies geometry.
		/// </summary>
		public void SimplifyGeom()
		{
			string strCommand="GisSimplifyGeom";
			object[] vargs= {};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Slices geometry of selected items with cutter from last line created .
		/// </summary>
		/// <param name="list">Item list.</param>
		public void SliceGeometry(string list)
		{
			string strCommand="GisSliceGeometry";
			object[] vargs= {list};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Cuts selected items inside or outside a polygon.
		/// </summary>
		/// <param name="list">Item list</param>
		/// <param name="bInside">1 for inside, 0 for outside</param>
		public void SnipGeometry(string list, int bInside)
		{
			string strCommand="GisSnipGeometry";
			// bInside is an int, 1 for inside and 0 for outside.
			object[] vargs= {list, bInside};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Stores the specified feature table.
		/// </summary>
		/// <param name="ftable">Feature table, e.g. 'stat.fset'</param>
		public void StoreFeatureTable(string ftable)
		{
			string strCommand="GisStoreFeatureTable";
			object[] vargs= {ftable};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Cleans the selected items in a topology.
		/// This function jogs (i.e. snaps together) links and nodes in a topology within a certain tolerance 
		/// predefined by the topology rules. For example, if the rules state that all Lines may only end on 
		/// Nodes, any Lines that overlap slightly, (i.e. within the tolerance) are nudged to snap to the Node.
		/// </summary>
		/// <param name="list">Item List.</param>
		/// <param name="tolerance">Tolerance.</param>
		/// <param name="options">Options to control jogging.</param>
		public void TopoClean(string list, double tolerance, int options)
		{
			string strCommand="GisTopoClean";
			object[] vargs= {list, tolerance, options};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Performs a Boolean Operation on two Named Seeds creating a new Named Seed.
		/// </summary>
		/// <param name="seedOutput">The name of the new Named Seed.</param>
		///<param name="seed1">The name of the first Named Seed.</param>
		/// <param name="seed2">The name of the second Named Seed.</param>
		/// <param name="boolop">The Boolean Operation.(0=Union, 1=Intersection and 2 = Difference).</param>
		public void TopoCombineNamedSeeds(string seedOutput, string seed1, string seed2, 
			int boolop)
		{
			string strCommand="GisTopoCombineNamedSeeds";
			// The output seed comes first, then the two inputs and the operator, matching
			// CombineLocus.
			object[] vargs= {seedOutput, seed1, seed2, boolop};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Converts all selected topology themes to items of type "area".
		/// </summary>
		/// <param name="bDeleteUnusedLinks">1 to delete unused links.</param>
		public void TopoConvertToArea(int bDeleteUnusedLinks)
		{
			string strCommand="GisTopoConvertToArea";
			object[] vargs= {bDeleteUnusedLinks};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Converts all selected topology themes to items of type "chain".
		/// </summary>
		/// <param name="category">Category.</param>
		public void TopoConvertToChain(string category)
		{
			string strCommand="GisTopoConvertToChain";
			object[] vargs= {category};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Converts all selected topology themes to items of type "line".
		/// </summary>
		/// <param name="bDeleteUnusedLinks">1 to delete unused links.</param>
		public void TopoConvertToLine(int bDeleteUnusedLinks)
		{
			string strCommand="GisTopoConvertToLine";
			object[] vargs= {bDeleteUnusedLinks};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Converts all selected topology themes to items of type "polygon".
		/// </summary>
		/// <param name="category">Category (top-level NOL object name).</param>
		public void TopoConvertToPolygon(string category)
		{
			string strCommand="GisTopoConvertToPolygon";
			object[] vargs= {category};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates a new topological area from the items selected.
		/// Note that the category of the seed must be "area".
		/// </summary>
		public void TopoCreateArea()
		{
			string strCommand="GisTopoCreateArea";
			object[] vargs= {};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates a boolean operation between an energised topological seed and an item list.
		/// The new item replaces the seed.
		/// </summary>
		/// <param name="seed">An energised topological seed.</param>
		/// <param name="list">Item List.</param>
		/// <param name="boolop">Boolean Opration: 0=Union, 1=Intersect, 2=Difference</param>
		public void TopoCreateBoolean(string seed, string list, int boolop)
		{
			string strCommand="GisTopoCreateBoolean";
			object[] vargs= {seed, list, boolop};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates a topological chain seed from selected item(s).
		/// </summary>
		/// <param name="seed">An energised topological seed.</param>
		/// <param name="category">Category (top-level NOL object name).</param>
		public void TopoCreateChain(string seed, string category)
		{
			string strCommand="GisTopoCreateChain";
			object[] vargs= {seed, category};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates an empty Named Seed in the named dataset.
		/// </summary>
		/// <param name="seed">The new seed.</param>
		/// <param name="nDataset">The dataset where you want to place the empty seed.</param>
		public void TopoCreateEmptyNamedSeed(string seed, int nDataset)
		{
			string strCommand="GisTopoCreateEmptyNamedSeed";
			// The seed name comes before the dataset number.
			object[] vargs= {seed, nDataset};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates a new topological line from the items selected.
		/// Note that the category of the seed must be 'line'.
		/// </summary>
		public void TopoCreateLine()
		{
			string strCommand="GisTopoCreateLine";
			object[] vargs= {};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates new Links from the selected topological seed(s).
		/// </summary>
		public void TopoCreateLink()
		{
			string strCommand="GisTopoCreateLink";
			object[] vargs= {};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates a Named Seed from the current topological network.
		/// When named, a seed keeps its position within the topological network (i.e. is 'anchored' there).
		/// This means that the energised topological theme will not move if another topological theme
		/// is then moved.
		/// </summary>
		/// <param name="seed">The seed you want to go into that position.</param>
		public void TopoCreateNamedSeed(string seed)
		{
			string strCommand="GisTopoCreateNamedSeed";
			object[] vargs= {seed};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates a new topological Node at the specified position.
		/// </summary>
		/// <param name="x">x coordinate.</param>
		/// <param name="y">y coordinate.</param>
		/// <param name="z">z coordinate.</param>
		public void TopoCreateNode(double x, double y, double z)
		{
			string strCommand="GisTopoCreateNode";
			object[] vargs= {x, y, z};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates a Point from the network manager.
		/// </summary>
		/// <param name="idNode">Point's idNode.</param>
		/// <param name="nDataset">Dataset number.</param>
		public void TopoCreatePoint(int idNode, int nDataset)
		{
			string strCommand="GisTopoCreatePoint";
			// The node id comes before the dataset number.
			object[] vargs= {idNode, nDataset};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Creates a topological polygon seed from selected item(s).
		/// </summary>
		/// <param name="seed">An energised topological seed.</param>
		/// <param name="category">Category (top-level NOL object name).</param>
		public void TopoCreatePolygon(string seed, string category)
		{
			string strCommand="GisTopoCreatePolygon";
			object[] vargs= {seed, category};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Deletes a topological Link from the topology of the selected item of type link.
		/// </summary>
		public void TopoDeleteLink()
		{
			string strCommand="GisTopoDeleteLink";
			object[] vargs= {};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Deletes a Named Seed.
		/// </summary>
		/// <param name="seed">The seed to be deleted</param>
		public void TopoDeleteNamedSeed(string seed)
		{
			string strCommand="GisTopoDeleteNamedSeed";
			object[] vargs= {seed};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Deletes a topological Node.
		/// </summary>
		public void TopoDeleteNode()
		{
			string strCommand="GisTopoDeleteNode";
			object[] vargs= {};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Deletes a topological Point.
		/// </summary>
		/// <param name="bSimplifyNode">1 to simplify the node or 0 to leave the node as is.</param>
		public void TopoDeletePoint(int bSimplifyNode)
		{
			string strCommand="GisTopoDeletePoint";
			object[] vargs= {bSimplifyNode};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Deletes topological seed(s) from the currently selected topological feature type.
		/// Know this, is the opposite of functions to create items around the topology, for example 
		/// TopoCreateChain and TopoCreatePolygon.
		/// </summary>
		/// <param name="bDeleteUnusedLinks">1 to delete unused links.</param>
		public void TopoDeleteSeed(int bDeleteUnusedLinks)
		{
			string strCommand="GisTopoDeleteSeed";
			object[] vargs= {bDeleteUnusedLinks};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Grows a named seed left or right.
		/// </summary>
		/// <param name="seed">An unenergised topological seed.</param>
		/// <param name="bStart">1 to grow from the  start or 0 for the end.</param>
		/// <param name="idLink">The link to expand.</param>
		public void TopoGrowNamedSeed(string seed, int bStart, int idLink)
		{
			string strCommand="GisTopoGrowNamedSeed";
			// bStart is 1 for the start or 0 for the end, and idLink comes last.
			object[] vargs= {seed, bStart, idLink};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Moves a topological node to the new coordinates.
		/// </summary>
		/// <param name="x">x coordinate.</param>
		/// <param name="y">y coordinate.</param>
		/// <param name="z">z coordinate.</param>
		public void TopoMoveNode(double x, double y, double z)
		{
			string strCommand="GisTopoMoveNode";
			object[] vargs= {x, y, z};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Builds topological polygons from the links of the specified items.
		/// </summary>
		/// <param name="list">Item List.</param>
		public void TopoPolygonsFromLinks(string list)
		{
			string strCommand="GisTopoPolygonsFromLinks";
			object[] vargs= {list};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Reverses the current topological seed.
		/// </summary>
		public void TopoReverseSeed()
		{
			string strCommand="GisTopoReverseSeed";
			object[] vargs= {};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Sets a new seed point for a chain. Useful for filling.
		/// </summary>
		/// <param name="x">New point x coordinate.</param>
		///<param name="y">New point y coordinate.</param>
		///<param name="z">New point z coordinate.</param>
		public void TopoSetChainSeedPt(double x, double y, double z)
		{
			string strCommand="GisTopoSetChainSeedPt";
			object[] vargs= {x, y, z};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Sets a topological link.
		/// </summary>
		/// <param name="nPt">The point to move.</param>
		/// <param name="x">New position x coordinate.</param>
		/// <param name="y">New position y coordinate.</param>
		/// <param name="z">New position z coordinate.</param>
		public void TopoSetLinkPt(int nPt, double x, double y, double z)
		{
			string strCommand="GisTopoSetLinkPt";
			// The point index comes before the new coordinates.
			object[] vargs= {nPt, x, y, z};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Sets a new seed point for a polygon.
		/// </summary>
		/// <param name="x">New point x coordinate.</param>
		/// <param name="y">New point y coordinate.</param>
		/// <param name="z">New point z coordinate.</param>
		public void TopoSetPolygonSeedPt(double x, double y, double z)
		{
			string strCommand="GisTopoSetPolygonSeedPt";
			object[] vargs= {x, y, z};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Traces the geometry of currently selected item around the tip
		/// of the current line to create a single geometry. The primary GB topo theme is also split at 
		/// the nearest point to the tip of the Roller Tool.
		/// </summary>
		/// <param name="nGeom">Geometry position</param>
		/// <param name="arclenStart">Arc length start</param>
		/// <param name="arclenEnd">Arc length end</param>
		/// <param name="offset">Offset</param>
		/// <param name="bAllowSelfIntersections">1 to allow self intersections</param>
		public void TraceGeom(int nGeom, double arclenStart, double arclenEnd, double offset, 
			int bAllowSelfIntersections)
		{
			string strCommand="GisTraceGeom";
			// The start arc length comes before the end arc length, then the offset and the flag.
			object[] vargs= {nGeom, arclenStart, arclenEnd, offset, bAllowSelfIntersections};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Simulates a digitiser snap at the specified position.
		/// </summary>
		/// <param name="x">x coordinate.</param>
		/// <param name="y">y coordinate.</param>
		/// <param name="z">z coordinate.</param>
		/// <param name="nButton">Windows mouse button number.</param>
		public void DigitiserSnap(double x, double y, double z, int nButton)
		{
			string strCommand="GisDigitiserSnap";
			// nButton goes after the coordinate triple.
			object[] vargs= {x, y, z, nButton};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Explodes shape.
		/// </summary>
		/// <param name="list">Item List.</param>
		public void ExplodeShape(string list)
		{
			string strCommand="GisExplodeShape";
			object[] vargs= {list};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Sets the rotation axes to display and/or snap to a grid.
		/// </summary>
		/// <param name="x">Grid spacing in the x direction</param>
		/// <param name="y">Grid spacing in the y direction</param>
		///<param name="bShowGrid">TRUE=grid lines displayed, FALSE=not displayed</param>
		/// <param name="bShowPoints">TRUE= lines displayed at interval of bShowGrid,
		/// FALSE=not displayed</param>
		///<param name="bAllowSnaps">TRUE= the axes will snap, FALSE= they will not snap</param>
		public void SetAxesGrid(double x, double y, int bShowGrid, int bShowPoints, 
			int bAllowSnaps)
		{
			string strCommand="GisSetAxesGrid";
			// The three display and snap flags are ints, not bools, sent in the order grid,
			// points, snaps.
			object[] vargs= {x, y, bShowGrid, bShowPoints, bAllowSnaps};
			DoExecute(strCommand,vargs);
		}

		/// <summary>
		/// Gets the current coordinate plane as a string containing a BLOB.
		/// </summary>
		/// <param name="projection">Projection name.</param>
		/// <param name="fmt">AutoCAD version.</param>
		/// <param name="precision">Number of decimal places.</param>
		/// <returns>A string blob.</returns>
		public string GetBlob(string projection, int fmt, int precision)
		{
			// The trailing "$" on the command name goes with the string cast below. Every request
			// in this class that ends in "$" is cast to string, so keep the two in step when
			// renaming or adding commands.
			string strCommand="GisGetBlob$";
			object[] vargs= {projection, fmt, precision};
			object vResult=DoRequest(strCommand,vargs);
			// A reference cast: a null result comes back as null, and a non-string result throws
			// InvalidCastException rather than being converted.
			return (string) vResult;
		}

		/// <summary>
		/// Finds all fcodes that are Descendants of an existing fcode or part of a feature table.
		/// </summary>
		/// <param name="fcode">Feature code.</param>
		/// <param name="bCascade">0 or 1.</param>
		/// <returns>A string containing branches in the tree.</returns>
		public string GetFeatureTableBranches(int fcode, int bCascade)
		{
			string strCommand="GisGetFeatureTableBranches$";
			// bCascade is sent as an int, 0 or 1.
			object[] vargs= {fcode, bCascade};
			object vResult=DoRequest(strCommand,vargs);
			return (string) vResult;
		}

		/// <summary>
		/// Determines the Filter class from a filter string.
		/// </summary>
		/// <param name="filter">FilterString.</param>
		/// <returns>A Filter string.</returns>
		public string GetFilterClass(string filter)
		{
			string strCommand="GisGetFilterClass$";
			object[] vargs= {filter};
			object vResult=DoRequest(strCommand,vargs);
			return (string) vResult;
		}

		/// <summary>
		/// Gets the Spatial Reference for a projection and span.
		/// </summary>
		/// <param name="projection">projection</param>
		/// <param name="span">span</param>
		/// <returns>A Spatial Reference string.</returns>
		public string GetSpatialReference(string projection, double span)
		{
			string strCommand="GisGetSpatialReference$";
			// span is a double and follows the projection name.
			object[] vargs= {projection, span};
			object vResult=DoRequest(strCommand,vargs);
			return (string) vResult;
		}

		/// <summary>
		/// Retrieves the suggested spatial reference for the specified projection and extent.
		/// </summary>
		/// <param name="x1">x coordinate of first extent corner.</param>
		/// <param name="y1">y coordinate of first extent corner.</param>
		/// <param name="z1">z coordinate of first extent corner.</param>
		/// <param name="x2">x coordinate of second extent corner.</param>
		/// <param name="y2">y coordinate of second extent corner.</param>
		/// <param name="z2">z coordinate of second extent corner.</param>
		/// <param name="projection">Projection name.</param>
		/// <param name="span">Map units.</param>
		/// <returns>Suggested Spatial Reference string.</returns>
		public string GetSpatialReferenceFromExtent(double x1, double y1, double z1, double x2, 
			double y2, double z2, string projection, double span)
		{
			string strCommand="GisGetSpatialReferenceFromExtent$";
			// Two corner triples, then the projection and span, which is the same tail as
			// GetSpatialReference.
			object[] vargs= {x1, y1, z1, x2, y2, z2, projection, span};
			object vResult=DoRequest(strCommand,vargs);
			return (string) vResult;
		}

		/// <summary>
		/// Returns the azimuth to the second point, measured clockwise from +ve Y-axis in degrees.
		/// </summary>
		/// <param name="x1">Start x coordinate.</param>
		/// <param name="y1">Start y coordinate.</param>
		/// <param name="z1">Start z coordinate.</param>
		/// <param name="x2">End x coordinate.</param>
		/// <param name="y2">End y coordinate.</param>
		/// <param name="z2">End z coordinate.</param>
		/// <param name="datum">Datum name.</param>
		/// <returns>Azimuth</returns>
		public double MeasureAzimuth(double x1, double y1, double z1, double x2, double y2, 
			double z2, string datum)
		{
			// The trailing "#" goes with the double cast below. Every "#" request in this class is
			// returned as a double.
			string strCommand="GisMeasureAzimuth#";
			object[] vargs= {x1, y1, z1, x2, y2, z2, datum};
			object vResult=DoRequest(strCommand,vargs);
			// Unboxing needs the boxed value to be exactly a double. A boxed float, int or decimal
			// throws InvalidCastException, and a null result throws NullReferenceException.
			return (double) vResult;
		}

		/// <summary>
		/// Returns the length of the geodetic line between two points.
		/// Subtends the shortest distance between the two points at the centre of the sphere.
		/// </summary>
		/// <param name="x1">Start x coordinate.</param>
		/// <param name="y1">Start y coordinate.</param>
		/// <param name="z1">Start z coordinate.</param>
		/// <param name="x2">End x coordinate.</param>
		///<param name="y2">End y coordinate.</param>
		/// <param name="z2">End z coordinate.</param>
		/// <param name="datum">Datum name.</param>
		/// <returns>Distance between the points as defined by the datum model.</returns>
		public double MeasureGreatCircle(double x1, double y1, double z1, double x2, double y2, 
			double z2, string datum)
		{
			string strCommand="GisMeasureGreatCircle#";
			// The same argument layout and double result as MeasureAzimuth.
			object[] vargs= {x1, y1, z1, x2, y2, z2, datum};
			object vResult=DoRequest(strCommand,vargs);
			return (double) vResult;
		}

		/// <summary>
		/// Returns the length of the shortest route (in two points) down a network.
		/// </summary>
		/// <param name="x1">First point x coordinate.</param>
		/// <param name="y1">First point y coordinate.</param>
		/// <param name="z1">First point z coordinate.</param>
		/// <param name="x2">Second point x coordinate.</param>
		/// <param name="y2">Second point y coordinate.</param>
		/// <param name="z2">Second point z coordinate.</param>
		/// <param name="formula">Formula string for factoring in cost of path (e.g. link.length * 2).</param>
		/// <param name="filter">Filter string to restrict which links are considered valid.</param>
		/// <param name="locusNoGo">Name of a locus of 'no go' areas.</param>
		/// <param name="bCreateLine">1 to create a line.</param>
		/// <returns>Length.</returns>
		public double MeasureRoute(double x1, double y1, double z1, double x2, double y2, 
			double z2, string formula, string filter, string locusNoGo, int bCreateLine)
		{
			// The array order must match the command's parameter order, so bCreateLine goes last,
			// after the three strings. Reordering the method's parameters without reordering this
			// array would silently swap values.
			string strCommand="GisMeasureRoute#";
			object[] vargs= {x1, y1, z1, x2, y2, z2, formula, filter, locusNoGo, bCreateLine};
			object vResult=DoRequest(strCommand,vargs);
			// The same unboxing rule as MeasureAzimuth: the result must be a boxed double.
			return (double) vResult;
		}

		/// <summary>
		/// Generates a list of multi networks.
		/// </summary>
		/// <param name="list">Item list.</param>
		/// <param name="nStart">Number to start counting from.</param>
		/// <param name="maxNum">Maximum number of items.</param>
		/// <param name="maxVal">Maximum value of items.</param>
		/// <param name="rSnap">Snap radius in metres for joining to nodes.</param>
		/// <param name="formula">Formula string for factoring in cost of path (e.g. link.length * 2).</param>
		/// <param name="filter">Filter string to restrict which links are considered valid.</param>
		/// <param name="locusNoGo">Name of a locus of 'no go' areas.</param>
		/// <returns>A string containing multi networks</returns>
		public string MultiRoute(string list, int nStart, int maxNum, double maxVal, 
			double rSnap, string formula, string filter, string locusNoGo)
		{
			// The argument order is list, start, counts, snap radius, then the three path strings,
			// matching the IsoRoute family with the extra count fields in front.
			string strCommand="GisMultiRoute$";
			object[] vargs= {list, nStart, maxNum, maxVal, rSnap, formula, filter, locusNoGo};
			object vResult=DoRequest(strCommand,vargs);
			return (string) vResult;
		}

		/// <summary>
		/// Returns the number of items containing a point in the specified list.
		/// </summary>
		/// <param name="list">Item List.</param>
		/// <param name="x">Point x coordinate.</param>
		/// <param name="y">Point y coordinate.</param>
		/// <param name="z">Point z coordinate.</param>
		///<param name="filter">Filter String.</param>
		/// <param name="locus">Locus Name.</param>
		/// <returns>Number of items.</returns>
		public int ScanPointContainers(string list, double x, double y, double z, 
			string filter, string locus)
		{
			// Both "&" and "%" requests in this class are unboxed as int. The suffix has to stay
			// exactly as written, because it is part of the command string sent to the server.
			string strCommand="GisScanPointContainers&";
			object[] vargs= {list, x, y, z, filter, locus};
			object vResult=DoRequest(strCommand,vargs);
			// Unboxing needs an exact boxed int. A boxed short or long throws
			// InvalidCastException, and a null result throws NullReferenceException.
			return (int) vResult;
		}

		/// <summary>
		/// Determines the number of linked endpoints for a topological link.
		/// </summary>
		/// <param name="seed">An unenergised topological seed.</param>
		/// <param name="bForwards">1 to start filling from the start of the seeded link.</param>
		/// <param name="filter">Filter String.</param>
		/// <returns>Number of linked endpoints</returns>
		public int TopoEdgeFill(string seed, int bForwards, string filter)
		{
			// A "%" request, returned as int like the "&" ones.
			string strCommand="GisTopoEdgeFill%";
			object[] vargs= {seed, bForwards, filter};
			object vResult=DoRequest(strCommand,vargs);
			return (int) vResult;
		}

		/// <summary>
		/// Determines the shortest network route between two specified nodes. The network seed is filled with the 
		/// route, which can then be converted into an item of type 'chain', or separate items of type 'line'.
		/// </summary>
		/// <param name="seed">An unenergised topological seed.</param>
		/// <param name="idNode1">Id of node 1.</param>
		/// <param name="idNode2">Id of node 2.</param>
		/// <param name="nDataset">Index of dataset.</param>
		///<param name="formula">Formula string for factoring in cost of path (e.g. link.length * 2).</param>
		/// <param name="filter">Filter string to restrict which links are considered valid.</param>
		/// <param name="locusNoGo">Name of a locus of 'no go' areas.</param>
		/// <returns>TRUE if a path was found.</returns>
		public int TopoFindRoute(string seed, int idNode1, int idNode2, int nDataset, 
			string formula, string filter, string locusNoGo)
		{
			// The result is an int flag, not a bool. Callers test it against zero.
			string strCommand="GisTopoFindRoute%";
			object[] vargs= {seed, idNode1, idNode2, nDataset, formula, filter, locusNoGo};
			object vResult=DoRequest(strCommand,vargs);
			return (int) vResult;
		}

		/// <summary>
		/// Creates a FloodFill algorithm.
		/// </summary>
		/// <param name="seed">An unenergised topological seed.</param>
		/// <param name="x">x coordinate.</param>
		/// <param name="y">y coordinate.</param>
		/// <param name="z">z coordinate.</param>
		/// <param name="nDataset">Dataset number.</param>
		/// <param name="filter">Filter String.</param>
		/// <returns>Flood filling number.</returns>
		public int TopoFloodFill(string seed, double x, double y, double z, int nDataset, 
			string filter)
		{
			string strCommand="GisTopoFloodFill%";
			// The dataset number goes between the coordinates and the filter.
			object[] vargs= {seed, x, y, z, nDataset, filter};
			object vResult=DoRequest(strCommand,vargs);
			return (int) vResult;
		}

		/// <summary>
		/// Gets the specified node from the currently selected topological link.
		/// </summary>
		/// <param name="bStart">The node at the start, else the node at the end.</param>
		/// <returns>The node.</returns>
		public int TopoGetLinkNode(int bStart)
		{
			// bStart is passed as an int, not a bool: nonzero picks the start node, as the
			// parameter doc states.
			string strCommand="GisTopoGetLinkNode&";
			object[] vargs= {bStart};
			object vResult=DoRequest(strCommand,vargs);
			return (int) vResult;
		}

		/// <summary>
		/// Determines the number of seeds (e.g. boundary and inner loop links) in the
		/// topological seed.
		/// </summary>
		/// <returns>Number of links in the seed.</returns>
		public int TopoGetLinkNumSeed()
		{
			// This takes no arguments, so it reads from whichever link is currently selected on
			// the server. Select the link before calling it.
			string strCommand="GisTopoGetLinkNumSeed%";
			object[] vargs= {};
			object vResult=DoRequest(strCommand,vargs);
			return (int) vResult;
		}

		/// <summary>
		/// Gets the specified seed from the currently selected link.
		/// </summary>
		/// <param name="n">The index of the link (where n&lt;=GisTopoGetLinkNumSeed()).</param>
		/// <returns>The seed.</returns>
		public int TopoGetLinkSeed(int n)
		{
			// n indexes into the count returned by TopoGetLinkNumSeed for the same selected link.
			// Both calls must see the same selection.
			string strCommand="GisTopoGetLinkSeed&";
			object[] vargs= {n};
			object vResult=DoRequest(strCommand,vargs);
			return (int) vResult;
		}

		/// <summary>
		/// Determines the dataset that the named seed is in.
		/// </summary>
		/// <param name="seed">Named seed.</param>
		/// <returns>Dataset number.</returns>
		public int TopoGetNamedSeedDataset(string seed)
		{
			// This returns the dataset number that the transaction methods take.
			string strCommand="GisTopoGetNamedSeedDataset&";
			object[] vargs= {seed};
			object vResult=DoRequest(strCommand,vargs);
			return (int) vResult;
		}

		/// <summary>
		/// Retrieves the link belongs to specific loop link inside named seed.
		/// </summary>
		/// <param name="seed">An unenergised topological seed.</param>
		/// <param name="nLoop">Index of loop to retrieve the link from.</param>
		/// <param name="n">Index of link.</param>
		/// <returns>Link id.</returns>
		public int TopoGetNamedSeedLoopLink(string seed, int nLoop, int n)
		{
			// nLoop and n must lie within TopoGetNamedSeedNumLoop and TopoGetNamedSeedLoopSize for
			// the same seed.
			string strCommand="GisTopoGetNamedSeedLoopLink&";
			object[] vargs= {seed, nLoop, n};
			object vResult=DoRequest(strCommand,vargs);
			return (int) vResult;
		}

		/// <summary>
		/// Gets the size of a loop inside named seed.
		/// </summary>
		/// <param name="seed">An unenergised topological seed.</param>
		/// <param name="nLoop">Index of loop.</param>
		/// <returns>Size of loop.</returns>
		public int TopoGetNamedSeedLoopSize(string seed, int nLoop)
		{
			// The loop size bounds n in TopoGetNamedSeedLoopLink.
			string strCommand="GisTopoGetNamedSeedLoopSize%";
			object[] vargs= {seed, nLoop};
			object vResult=DoRequest(strCommand,vargs);
			return (int) vResult;
		}

		/// <summary>
		/// Gets the number of loops inside named seed.
		/// </summary>
		/// <param name="seed">An unenergised topological seed.</param>
		/// <returns>Number of loops.</returns>
		public int TopoGetNamedSeedNumLoop(string seed)
		{
			// The loop count bounds nLoop in the loop-size and loop-link calls.
			string strCommand="GisTopoGetNamedSeedNumLoop%";
			object[] vargs= {seed};
			object vResult=DoRequest(strCommand,vargs);
			return (int) vResult;
		}

		/// <summary>
		/// Gets the specified link from the currently selected topological node.
		/// </summary>
		/// <param name="n">The index of the link (where n&lt;=GisTopoGetNodeNumLink).</param>
		/// <returns>Link id of link at index specified.</returns>
		public int TopoGetNodeLink(int n)
		{
			// n is bounded by TopoGetNodeNumLink for the currently selected node. Read the count
			// first and then index within it.
			string strCommand="GisTopoGetNodeLink&";
			object[] vargs= {n};
			object vResult=DoRequest(strCommand,vargs);
			return (int) vResult;
		}

		/// <summary>
		/// Determines the number of linked endpoints for a topological node.
		/// </summary>
		/// <returns>Number of links connected to the selected node.</returns>
		public int TopoGetNodeNumLink()
		{
			string strCommand="GisTopoGetNodeNumLink%";
			object[] vargs= {};
			object vResult=DoRequest(strCommand,vargs);
			return (int) vResult;
		}

		/// <summary>
		/// Determines whether a Named Seed is a chain.
		/// </summary>
		/// <param name="seed">An unenergised topological seed.</param>
		/// <returns>TRUE or FALSE.</returns>
		public int TopoIsChain(string seed)
		{
			// An int flag: zero means false.
			string strCommand="GisTopoIsChain%";
			object[] vargs= {seed};
			object vResult=DoRequest(strCommand,vargs);
			return (int) vResult;
		}

		/// <summary>
		/// Determines whether a Named Seed is a polygon.
		/// </summary>
		/// <param name="seed">An unenergised topological seed.</param>
		/// <returns>TRUE or FALSE.</returns>
		public int TopoIsPolygon(string seed)
		{
			string strCommand="GisTopoIsPolygon%";
			object[] vargs= {seed};
			object vResult=DoRequest(strCommand,vargs);
			return (int) vResult;
		}

		/// <summary>
		/// Shrinks a Named Seed.
		/// </summary>
		/// <param name="seed">An unenergised topological seed.</param>
		/// <param name="bStart">1 to shrink from the start of node.</param>
		/// <returns>The shrinking number.</returns>
		public int TopoShrinkNamedSeed(string seed, int bStart)
		{
			// bStart is 1 to shrink from the start, and the result is unboxed as int.
			string strCommand="GisTopoShrinkNamedSeed&";
			object[] vargs= {seed, bStart};
			object vResult=DoRequest(strCommand,vargs);
			return (int) vResult;
		}

	}
}
