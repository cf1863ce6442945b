using Talbenor.SIS.GisLink.Library;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

internal static class DesktopBridge
{
  #region Public methods

  /// <summary>
  /// Wrapper for GisLink GetInt method. Return 0 in case of exception
  /// </summary>
  /// <param name="desktop"></param>
  /// <param name="type"></param>
  /// <param name="index"></param>
  /// <param name="attribute"></param>
  /// <returns></returns>
  public static int SafeGetInt(Desktop desktop, short type, int index, string attribute)
  {
    // This wrapper never throws. A failed read returns 0, which callers cannot tell apart from a
    // stored 0.
    int Result = 0;
    try
    {
      Result = desktop.GetInt(type, index, attribute);
    }
    catch (Exception)
    {
      Result = 0;
    }
    return Result;
  }

  /// <summary>
  /// Wrapper for GisLink Float method. Return 0.0 in case of exception
  /// </summary>
  /// <param name="desktop"></param>
  /// <param name="type"></param>
  /// <param name="index"></param>
  /// <param name="attribute"></param>
  /// <returns></returns>
  public static double SafeGetFloat(Desktop desktop, short type, int index, string attribute)
  {
    // A failed read returns 0.0, which callers cannot tell apart from a stored zero.
    double Result = 0.0;
    try
    {
      Result = desktop.GetFlt(type, index, attribute);
    }
    catch (Exception)
    {
      Result = 0.0;
    }
    return Result;
  }

  /// <summary>
  /// Wrapper for GisLink GetStr method. Return string.Empty in case of exception
  /// </summary>
  /// <param name="desktop"></param>
  /// <param name="type"></param>
  /// <param name="index"></param>
  /// <param name="attribute"></param>
  /// <returns></returns>
  public static string SafeGetString(Desktop desktop, short type, int index, string attribute)
  {
    // A failed read returns string.Empty, which callers cannot tell apart from an empty value.
    string Result = string.Empty;
    try
    {
      Result = desktop.GetStr(type, index, attribute);
    }
    catch (Exception)
    {
      Result = string.Empty;
    }
    return Result;
  }

  /// <summary>
  /// Wrapper to get a GisLink string for any component. Returns string.Empty if unsuccessful
  /// </summary>
  /// <param name="gisLink">instance of the GisLink desktop object</param>
  /// <param name="type">The object type for the attribute</param>
  /// <param name="index">The object index for the attribute</param>
  /// <param name="attribute">The attribute to get</param>
  /// <returns>The string value of the attribute</returns>
  public static string SafeGetProperty(Desktop gisLink, short type, int index, string attribute)
  {
    string Result = string.Empty;
    try
    {
      // Convert.ToString turns a null property into string.Empty, so a null value and a failure
      // look the same.
      Result = Convert.ToString(gisLink.GetProperty(type, index, attribute));
    }
    catch (Exception)
    {
      Result = string.Empty;
    }
    return Result;
  }

  /// <summary>
  /// Wrapper to set a GisLink string for any component
  /// </summary>
  /// <param name="gisLink">instance of the GisLink desktop object</param>
  /// <param name="type">The object type for the attribute</param>
  /// <param name="index">The object index for the attribute</param>
  /// <param name="attribute">The attribute to set</param>
  /// <param name="value">The string parameter to set</param>  
  public static void SafeSetString(Desktop gisLink, short type, int index, string attribute, string value)
  {
    // Every exception is swallowed, so a failed set leaves the attribute unchanged without any
    // signal to the caller.
    try
    {
      gisLink.SetStr(type, index, attribute, value);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to set a GisLink int for any component
  /// </summary>
  /// <param name="gisLink">instance of the GisLink desktop object</param>
  /// <param name="type">The object type for the attribute</param>
  /// <param name="index">The object index for the attribute</param>
  /// <param name="attribute">The attribute to set</param>
  /// <param name="value">The int parameter to set</param>    
  public static void SafeSetInt(Desktop gisLink, short type, int index, string attribute, int value)
  {
    try
    {
      gisLink.SetInt(type, index, attribute, value);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to set a GisLink float for any component
  /// </summary>
  /// <param name="gisLink">instance of the GisLink desktop object</param>
  /// <param name="type">The object type for the attribute</param>
  /// <param name="index">The object index for the attribute</param>
  /// <param name="attribute">The attribute to set</param>
  /// <param name="value">The float parameter to set</param>    
  public static void SafeSetFloat(Desktop gisLink, short type, int index, string attribute, double value)
  {
    try
    {
      gisLink.SetFlt(type, index, attribute, value);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to set a GisLink property for any component
  /// </summary>
  /// <param name="gisLink">instance of the GisLink desktop object</param>
  /// <param name="type">The object type for the attribute</param>
  /// <param name="index">The object index for the attribute</param>
  /// <param name="attribute">The attribute to set</param>
  /// <param name="value">The object parameter to set</param>    
  public static void SafeSetProperty(Desktop gisLink, short type, int index, string attribute, object value)
  {
    try
    {
      gisLink.SetProperty(type, index, attribute, value);
    }
    catch (Exception)
    {
    }
  }
  /// <summary>
  /// Wrapper to get a GisLink int value for any database component. Returns zero if unsuccessful
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="type">The object type for the attribute</param>
  /// <param name="index">The object index for the attribute</param>
  /// <param name="attribute">The attribute to get</param>
  /// <returns>The int value of the attribute</returns>
  public static int SafeEvaluateInt(Desktop desktop, short type, int index, string attribute)
  {
    try
    {
      return desktop.EvaluateInt(type, index, attribute);
    }
    catch (Exception)
    {
      return 0;
    }
  }

  /// <summary>
  /// Wrapper to get a GisLink double value for any database component. Returns zero if unsuccessful
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="type">The object type for the attribute</param>
  /// <param name="index">The object index for the attribute</param>
  /// <param name="attribute">The attribute to get</param>
  /// <returns>The double value of the attribute</returns>
  public static double SafeEvaluateFloat(Desktop desktop, short type, int index, string attribute)
  {
    try
    {
      return desktop.EvaluateFlt(type, index, attribute);
    }
    catch (Exception)
    {
      return 0.0;
    }
  }

  /// <summary>
  /// Wrapper to get a GisLink value for any database component. Returns string.Empty if unsuccessful
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="type">The object type for the attribute</param>
  /// <param name="index">The object index for the attribute</param>
  /// <param name="attribute">The attribute to get</param>
  /// <returns>The value of the attribute</returns>
  public static string SafeEvaluate(Desktop desktop, short type, int index, string attribute)
  {
    try
    {
      // Convert.ToString turns a null result into string.Empty.
      return Convert.ToString(desktop.Evaluate(type, index, attribute));
    }
    catch (Exception)
    {
      return string.Empty;
    }
  }

  /// <summary>
  /// Wrapper to get a String value for any database component. Returns string.Empty if unsuccessful
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="type">The object type for the attribute</param>
  /// <param name="index">The object index for the attribute</param>
  /// <param name="attribute">The attribute to get</param>
  /// <returns>The string value of the attribute</returns>
  public static string SafeEvaluateString(Desktop desktop, short type, int index, string attribute)
  {
    try
    {
      return desktop.EvaluateStr(type, index, attribute);
    }
    catch (Exception)
    {
      return string.Empty;
    }
  }

  /// <summary>
  /// Wrapper to get the item count for a specified list
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="listName">The list name to get the item count for</param>
  /// <returns>An integer representing the list item count. If the specified list name does not exist, 0 will be returned</returns>
  public static int GetListSize(Desktop desktop, string listName)
  {
    try
    {
      // An unknown list name gives 0, which is the same value as an existing empty list.
      return desktop.GetListSize(listName);
    }
    catch (Exception)
    {
      return 0;
    }
  }

  /// <summary>
  /// Wrapper to empty and delete the items from a GisLink list
  /// </summary>    
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="listName">The list name to empty</param>
  public static void ClearList(Desktop desktop, string listName)
  {
    try
    {
      desktop.EmptyList(listName);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to delete a GisLink list or overlay. 
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="name">List or overlay name</param>
  public static void DeleteList(Desktop desktop, string name)
  {
    try
    {
      desktop.Delete(name);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to copy the items from the first GisLinkObject in the currently defined list to the local GIS-Link list
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="listName">he name of the List to copy the items to</param>
  public static void CopyListItems(Desktop desktop, string listName)
  {
    try
    {
      desktop.CopyListItems(listName);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to get the axes type in the current frame in a Browser document
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <returns>The axis type. Default is Cartesian 0</returns>
  public static int GetAxesType(Desktop desktop)
  {
    try
    {
      return desktop.GetAxesType();
    }
    catch (Exception)
    {
      return 0;
    }
  }

  /// <summary>
  /// Wrapper to execute the GisLink Desktop Compose command
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  public static void ComposeLayout(Desktop desktop)
  {
    try
    {
      desktop.Compose();
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to get the current selection count from the current GisLink GIS session
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <returns>An integer that represents the current selection count. If this cannot be determined, 0 will be returned</returns>
  public static int GetSelectionCount(Desktop desktop)
  {
    try
    {
      // 0 is returned both when nothing is selected and when the count cannot be read.
      return desktop.GetNumSel();
    }
    catch (Exception)
    {
      return 0;
    }
  }

  /// <summary>
  /// Wrapper to get the value for the specified setting in the extension's custom settings file
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="sectionName">SectionName</param>
  /// <param name="valueName">ValueName</param>    
  /// <returns>The value specified. If unsuccessful, valueName</returns>
  public static string GetProfileString(Desktop desktop, string sectionName, string valueName)
  {
    try
    {
      return desktop.GetProfileStr(sectionName, valueName);
    }
    catch (Exception)
    {
      // On failure, the name of the requested value is returned instead of a stored value, so
      // callers cannot tell a failure from a setting that holds its own name.
      return valueName;
    }
  }

  /// <summary>
  /// Wrapper to set the value for the specified setting in the extension's custom settings file
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="sectionName">SectionName</param>
  /// <param name="valueName">ValueName</param>    
  public static void SetProfileString(Desktop desktop, string sectionName, string valueName)
  {
    try
    {
      desktop.SetProfileStr(sectionName, valueName);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to get the GIS-Link Dataset extents
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="datasetId">The dataset id</param>    
  /// <returns>The extent of the dataset. string.Empty if unsuccessful</returns>
  public static string GetDatasetExtent(Desktop desktop, int datasetId)
  {
    try
    {
      return desktop.GetDatasetExtent(datasetId);
    }
    catch (Exception)
    {
      return string.Empty;
    }
  }

  /// <summary>
  /// Wrapper to split the extent into the XMin, YMin, ZMin, XMax, YMax and ZMax components. If unsuccessful, the values will be set to -1
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="xMin">Set to the distance along the x-axis in the currently defined output coordinate system for the bottom left corner of the extent</param>
  /// <param name="yMin">Set to the distance along the y-axis in the currently defined output coordinate system for the bottom left corner of the extent</param>
  /// <param name="zMin">Set to the distance along the z-axis in the currently defined output coordinate system for the bottom left corner of the extent</param>
  /// <param name="xMax">Set to the distance along the x-axis in the currently defined output coordinate system for the top right corner of the extent</param>
  /// <param name="yMax">Set to the distance along the y-axis in the currently defined output coordinate system for the top right corner of the extent</param>
  /// <param name="zMax">Set to the distance along the z-axis in the currently defined output coordinate system for the top right corner of the extent</param>
  /// <param name="extent">The extent to split up into the xMin, xMax, yMin, yMax components</param>
  /// <returns>Boolean - true if operation successful, otherwise false</returns>
  public static bool SplitExtentCoords(Desktop desktop, ref double xMin, ref double yMin, ref double zMin, ref double xMax, ref double yMax, ref double zMax, string extent)
  {
    bool Result = false;
    CultureInfo OriginalCulture = System.Threading.Thread.CurrentThread.CurrentCulture;
    System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
    try
    {
      Result = (desktop.SplitExtent(out xMin, out yMin, out zMin, out xMax, out yMax, out zMax, extent) == System.Convert.ToInt32(true));
    }
    catch (Exception)
    {
      xMin = -1;
      yMin = -1;
      zMin = -1;
      xMax = -1;
      yMax = -1;
      zMax = -1;
      Result = false;
    }
    System.Threading.Thread.CurrentThread.CurrentCulture = OriginalCulture;
    return Result;
  }

  /// <summary>
  /// Wrapper to split a position into the X and Y coordinates. If the position is split correctly, the method will return true. If the position cannot be split, then the XPos and YPos will be set to -1 and the method will return false
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="xPos">Set to the distance along the x-axis in the currently defined output coordinate system for the position</param>
  /// <param name="yPos">Set to the distance along the y-axis in the currently defined output coordinate system for the position</param>
  /// <param name="zPos">Set to the distance along the z-axis in the currently defined output coordinate system for the position</param>
  /// <param name="position">A string that contains data useful for redrawing. For example 13.12,59.98,78.31</param>
  /// <returns>Boolean - true if operation successful, otherwise false</returns>
  public static bool SplitPosition(Desktop desktop, ref double xPos, ref double yPos, ref double zPos, string position)
  {
    bool Result = false;
    // This uses the same culture save, switch and restore pattern as SplitExtentCoords, so
    // positions like "13.12,59.98,78.31" parse the same way in every locale.
    CultureInfo OriginalCulture = System.Threading.Thread.CurrentThread.CurrentCulture;
    System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
    try
    {
      // Success means SplitPos returned exactly 1, which is the value of Convert.ToInt32(true).
      Result = (desktop.SplitPos(out xPos, out yPos, out zPos, position) == System.Convert.ToInt32(true));
    }
    catch (Exception)
    {
      // All three outputs become -1 only when an exception is thrown.
      xPos = -1;
      yPos = -1;
      zPos = -1;
      Result = false;
    }
    System.Threading.Thread.CurrentThread.CurrentCulture = OriginalCulture;
    return Result;
  }

  /// <summary>
  /// Wrapper to get the extents of the current view
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <returns>The extent. string.Empty if unsuccessful</returns>
  public static string GetExtentText(Desktop desktop)
  {
    try
    {
      return desktop.GetExtent();
    }
    catch (Exception)
    {
      return string.Empty;
    }
  }

  /// <summary>
  /// Wrapper  to get the values in the output coordinate system of the specified point on the Photo (passed as a screen position).
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="x">X screen position</param>
  /// <param name="y">Y screen position</param>
  /// <returns>The position. string.Empty if unsuccessful</returns>
  public static string GetPhotoWorldPosition(Desktop desktop, double x, double y)
  {
    try
    {
      return desktop.GetPhotoWorldPos(x, y);
    }
    catch (Exception)
    {
      return string.Empty;
    }
  }

  /// <summary>
  /// Wrapper to get the current display extents. If unsuccessful then string.Empty will be returned
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  public static string GetDisplayExtentText(Desktop desktop)
  {
    try
    {
      return desktop.GetDisplayExtent();
    }
    catch (Exception)
    {
      return string.Empty;
    }
  }

  /// <summary>
  /// Wrapper to get the extents of the objects in the specified list. If unsuccessful then string.Empty will be returned
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="listName">The list to get the extent for</param>    
  public static string GetListExtentText(Desktop desktop, string listName)
  {
    try
    {
      return desktop.GetListExtent(listName);
    }
    catch (Exception)
    {
      return string.Empty;
    }
  }

  /// <summary>
  /// Wrapper to create the named list by adding all of the objects in the current selection set
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="listName">The list name to create</param>   
  public static void CreateListFromSelection(Desktop desktop, string listName)
  {
    try
    {
      desktop.CreateListFromSelection(listName);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to centre a photo at a specified point in the current coordinate system in the current view frame. The photo must already exist
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="centreX">The distance along the x-axis in the currently defined output coordinate system</param>
  /// <param name="centreY">The distance along the y-axis in the currently defined output coordinate system</param>
  /// <param name="centreZ">The distance along the z-axis in the currently defined output coordinate system</param> 
  public static void SetPhotoWorldCentre(Desktop desktop, double centreX, double centreY, double centreZ)
  {
    try
    {
      desktop.SetPhotoWorldCentre(centreX, centreY, centreZ);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to create a photo at the specified position in the current coordinate system. 
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="centreX">X-coordinate of photo centre position</param>
  /// <param name="centreY">Y-coordinate of photo centre position</param>
  /// <param name="centreZ">Z-coordinate of photo centre position</param>
  /// <param name="pixelWidth">Photo pixel width</param>
  public static void CreatePhoto(Desktop desktop, double centreX, double centreY, double centreZ, double pixelWidth)
  {
    try
    {
      desktop.CreatePhoto(centreX, centreY, centreZ, pixelWidth);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper method to update an object. Changes are reflected in the Database and on the map
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  public static void UpdateItem(Desktop desktop)
  {
    try
    {
      desktop.UpdateItem();
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to create a filter using a from-where type SQL string
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="filterName">A Filter name</param>
  /// <param name="sqlClause">String containing the SQL clause</param>
  /// <returns>true if successful, false otherwise</returns>
  public static bool TryCreatePropertyFilter(Desktop desktop, string filterName, string sqlClause)
  {
    try
    {
      desktop.CreatePropertyFilter(filterName, sqlClause);
      // Success means that no exception was thrown. The filter itself is not checked afterwards.
      return true;
    }
    catch (Exception)
    {
      return false;
    }
  }
  /// <summary>
  /// Wrapper for the GisLink Scan method. Return 0 in case of exception
  /// </summary>
  /// <param name="desktop"></param>
  /// <param name="targetName"></param>
  /// <param name="locusName"></param>
  /// <param name="filter"></param>
  /// <param name="attributeValue"></param>
  /// <returns></returns>
  public static int ScanItems(Desktop desktop, string targetName, string locusName, string filter, string attributeValue)
  {
    int Result = 0;
    try
    {
      // A failure returns 0, so an error looks the same as a scan with no results.
      Result = desktop.Scan(targetName, locusName, filter, attributeValue);
    }
    catch (Exception)
    {
      Result = 0;
    }
    return Result;
  }

  /// <summary>
  /// Wrapper for the GisLink Scan method. Return 0 in case of exception
  /// </summary>
  /// <param name="desktop"></param>
  /// <param name="targetName"></param>
  /// <param name="overlayIndex"></param>
  /// <param name="filter"></param>
  /// <param name="attributeValue"></param>
  /// <returns></returns>
  public static int ScanOverlay(Desktop desktop, string targetName, int overlayIndex, string filter, string attributeValue)
  {
    int Result = 0;
    try
    {
      Result = desktop.ScanOverlay(targetName, overlayIndex, filter, attributeValue);
    }
    catch (Exception)
    {
      Result = 0;
    }
    return Result;
  }

  /// <summary>
  /// Wrapper for the GisLink Scan method. Return 0 in case of exception
  /// </summary>
  /// <param name="desktop"></param>
  /// <param name="targetName"></param>
  /// <param name="datasetIndex"></param>
  /// <param name="filter"></param>
  /// <param name="attributeValue"></param>
  /// <returns></returns>
  public static int ScanDataset(Desktop desktop, string targetName, int datasetIndex, string filter, string attributeValue)
  {
    int Result = 0;
    try
    {
      Result = desktop.ScanDataset(targetName, datasetIndex, filter, attributeValue);
    }
    catch (Exception)
    {
      Result = 0;
    }
    return Result;
  }

  /// <summary>
  /// Wrapper for the GisLink Scan method. Return 0 in case of exception
  /// </summary>
  /// <param name="desktop"></param>
  /// <param name="targetName"></param>
  /// <param name="sourceList"></param>
  /// <param name="filter"></param>
  /// <param name="attributeValue"></param>
  /// <returns></returns>
  public static int ScanList(Desktop desktop, string targetName, string sourceList, string filter, string attributeValue)
  {
    int Result = 0;
    try
    {
      Result = desktop.ScanList(targetName, sourceList, filter, attributeValue);
    }
    catch (Exception)
    {
      Result = 0;
    }
    return Result;
  }

  /// <summary>
  /// Wrapper to open the named GisLink list
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="listName">The list name to open</param>    
  /// <param name="fit">1 to fit 0 to not fit</param>
  public static void OpenList(Desktop desktop, string listName, int fit)
  {
    try
    {
      desktop.OpenList(listName, fit);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to moves the objects in the named list by the specified distance
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="listName">The list name to open</param> 
  /// <param name="deltaX">Distance along x</param>   
  /// <param name="deltaY">Distance along y</param>   
  /// <param name="deltaZ">Distance along z</param>   
  /// <param name="oldX">Old X position of object reference point. Used for undo</param>   
  /// <param name="oldY">Old Y position of object reference point. Used for undo</param> 
  public static void MoveList(Desktop desktop, string listName, double deltaX, double deltaY, double deltaZ, double oldX, double oldY)
  {
    try
    {
      desktop.MoveList(listName, deltaX, deltaY, deltaZ, oldX, oldY);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to opens the specified selection
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="fit">0 for not fit 1 for fit</param>
  public static void OpenSelection(Desktop desktop, int fit)
  {
    try
    {
      desktop.OpenSel(fit);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to create a list from the items of an overlay
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="overlayIndex"></param>
  /// <param name="listName"></param>
  public static void CreateListFromOverlay(Desktop desktop, int overlayIndex, string listName)
  {
    try
    {
      desktop.CreateListFromOverlay(overlayIndex, listName);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to get the schema of an overlay
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="overlay"></param>
  /// <param name="listName"></param>
  public static void GetOverlaySchema(Desktop desktop, int overlay, string listName)
  {
    try
    {
      desktop.GetOverlaySchema(overlay, listName);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to load a named schema. The named schema is loaded into the schema memory.
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="schema">A schema name</param>
  public static void LoadSchema(Desktop desktop, string schema)
  {
    try
    {
      desktop.LoadSchema(schema);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to get the name of the currently active View's projection in the specified string variable
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="prName">The variable to hold the name of the current View's projection</param>
  public static void GetViewProjection(Desktop desktop, string prName)
  {
    try
    {
      desktop.GetViewPrj(prName);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to set the currently active View's projection to the named Projection
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="prName">The name of the projection</param>
  public static void SetViewProjection(Desktop desktop, string prName)
  {
    try
    {
      desktop.SetViewPrj(prName);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to get the value for the NOL attribute of a given object
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="attributeName">Attribute name</param>
  /// <param name="nolObject">NOL Object</param>
  /// <returns>The NOL attribute value. If unsuccessful, string.Empty</returns>
  public static string GetImplicitNolObject(Desktop desktop, string attributeName, string nolObject)
  {
    string Result = string.Empty;
    try
    {
      Result = desktop.GetImplicitNolObject(attributeName, nolObject);
    }
    catch (Exception)
    {
      Result = string.Empty;
    }
    return Result;
  }

  /// <summary>
  /// Wrapper to create an internal overlay
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="overlayName">Overlay name</param>
  /// <param name="insert">Insert position of the overlay</param>
  public static void CreateInternalOverlay(Desktop desktop, string overlayName, int insert)
  {
    try
    {
      desktop.CreateInternalOverlay(overlayName, insert);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to remove an overlay if it exists. 
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="overlayIndex">Overlay index</param>
  public static void RemoveOverlayIfValid(Desktop desktop, int overlayIndex)
  {
    // A negative index skips the call entirely, so -1 can be used as a "no overlay" value.
    if (overlayIndex >= 0)
    {
      try
      {
        desktop.RemoveOverlay(overlayIndex);
      }
      catch (Exception)
      {
      }
    }
  }

  /// <summary>
  /// Wrapper to create a rectangle with the specified coordinates that can be used as a locus.
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="xMin">The minimum X coordinate of the rectangle</param>
  /// <param name="yMin">The minimum Y coordinate of the rectangle</param>
  /// <param name="xMax">The maximum X coordinate of the rectangle</param> 
  /// <param name="yMax">The maximum Y coordinate of the rectangle</param>
  public static void CreateRectangle(Desktop desktop, double xMin, double yMin, double xMax, double yMax)
  {
    try
    {
      desktop.CreateRectangle(xMin, yMin, xMax, yMax);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to create a Browser Group item with the specified ID
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="groupName">Name of group</param>
  public static void CreateGroup(Desktop desktop, string groupName)
  {
    try
    {
      desktop.CreateGroup(groupName);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to create a named group with the items from an existing list
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="groupName">Name of the group</param>
  /// <param name="refType">A boolean value, true to indicate that the list of objects referenced by groupRef are to be scanned. False, to indicated that objects referenced are to added as is</param>
  /// <param name="groupRef">A filter or list name, or a Boolean locus to reference</param>
  public static void CreateGroupFromItems(Desktop desktop, string groupName, bool refType, string groupRef)
  {

    try
    {
      // A bool is passed as an integer: true becomes 1 and false becomes 0.
      desktop.CreateGroupFromItems(groupName, System.Convert.ToInt32(refType), groupRef);
    }
    catch
    {
    }
  }

  /// <summary>
  /// Wrapper to create a label theme
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="expression">A formula representing the attribute expression to use as a label</param>
  public static void CreateLabelTheme(Desktop desktop, string expression)
  {
    try
    {
      desktop.CreateLabelTheme(expression);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to create an individual theme from the values of the specified attribute
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="attribute">An attribute name</param>
  /// <param name="item">Either 0 to display every possible value for the attribute or 1 to display every value in the current NOL</param>
  public static void CreateIndividualTheme(Desktop desktop, string attribute, int item)
  {
    try
    {
      desktop.CreateIndividualTheme(attribute, item);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to store the currently defined theme as a map file on disk.
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="fileName">The filename with the underlying .gmf file</param>
  public static void StoreTheme(Desktop desktop, string fileName)
  {
    try
    {
      desktop.StoreTheme(fileName);
    }
    catch (Exception)
    {
    }

  }

  /// <summary>
  /// Wrapper to insert the currently defined theme into the overlayIndex'th position in the current View
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="overlayIndex">The overlay position to insert the theme</param>
  /// <param name="listName">A list name or overlay name to use as the theme's source. If this is string.empty the theme will use the overlay specified by overlayIndex as its source as has no effect on a default formatting theme, formatting applies to the elements to come</param>
  /// <param name="updateScale">0 to not update the theme's scales to the new overlay's position, 1 to update the theme's scales</param>
  public static void InsertOverlayTheme(Desktop desktop, int overlayIndex, string listName, int updateScale)
  {
    try
    {
      desktop.InsertOverlayTheme(overlayIndex, listName, updateScale);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to set the string value of an attribute. The handle identifies the references a valid object in an open list.
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="listName">A handle to a list</param>
  /// <param name="listItem">A handle to a valid object in the specified list</param>
  /// <param name="attribute">An attribute name</param>
  public static void SetListString(Desktop desktop, string listName, string listItem, string attribute)
  {
    try
    {
      desktop.SetListStr(listName, listItem, attribute);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to set the integer value of an attribute. The handle identifies the references a valid object in an open list.
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="listName">A handle to a list</param>
  /// <param name="listItem">A handle to a valid object in the specified list</param>
  /// <param name="attribute">An attribute name</param>
  public static void SetListInt(Desktop desktop, string listName, string listItem, int attribute)
  {
    try
    {
      desktop.SetListInt(listName, listItem, attribute);
    }
    catch (Exception)
    {
    }
  }


  /// <summary>
  /// Wrapper to set the double value of an attribute. The handle identifies the references a valid object in an open list.
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="listName">A handle to a list</param>
  /// <param name="listItem">A handle to a valid object in the specified list</param>
  /// <param name="attribute">An attribute name</param>
  public static void SetListFloat(Desktop desktop, string listName, string listItem, double attribute)
  {
    try
    {
      desktop.SetListFlt(listName, listItem, attribute);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to remove an attribute. The handle identifies the references a valid object in an open list.
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="listName">A handle to a list</param>
  /// <param name="listItem">A handle to a valid object in the specified list</param>
  public static void RemoveListAttribute(Desktop desktop, string listName, string listItem)
  {
    try
    {
      desktop.RemoveListAtt(listName, listItem);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to create an attribute with an expression. The handle identifies the references a valid object in an open list.
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="listName">A handle to a list</param>
  /// <param name="listItem">A handle to a valid object in the specified list</param>
  /// <param name="formulaInput">The expression to set</param>
  public static void SetListFormula(Desktop desktop, string listName, string listItem, string formulaInput)
  {
    try
    {
      desktop.SetListFormula(listName, listItem, formulaInput);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to create a key map
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="left">Leftmost X position of the Key Map in the output coordinate system</param>
  /// <param name="bottom">Bottom Y position of the Key Map in the output coordinate system</param>
  /// <param name="right">Rightmost X position of the Key Map in the output coordinate system</param>
  /// <param name="top">Topmost Y position of the Key Map in the output coordinate system</param>
  /// <param name="title">Title for the Key Map</param>
  /// <param name="description">Description for the Key Map</param>
  /// <param name="position">The position of the Key Map</param>
  public static void CreateKeyMap(Desktop desktop, double left, double bottom, double right, double top, string title, string description, string position)
  {
    try
    {
      desktop.CreateKeyMap(left, bottom, right, top, title, description, position);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to add an object to the current list.
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="listName">A named list reference</param>
  public static void AddToList(Desktop desktop, string listName)
  {
    try
    {
      desktop.AddToList(listName);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to create an internal Browser boolean with the specified id.
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="boolName">The boolean name to create</param>
  /// <param name="defaultValue">The default value of the boolean</param>
  /// <returns>True if the boolean creation was successful, otherwise false</returns>
  public static bool TryCreateBoolean(Desktop desktop, string boolName, int defaultValue)
  {
    try
    {
      desktop.CreateBoolean(boolName, defaultValue);
      // True means only that CreateBoolean did not throw.
      return true;
    }
    catch (Exception)
    {
      return false;
    }
  }

  /// <summary>
  /// Wrapper to Create a named internal locus from the list or overlay item specified
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="locusName">The name of the locus</param>
  /// <param name="refType">0 to reference an object in a list or 1 to reference an object in an overlay. The userData is an object's userData attribute or an overlay index, respectively</param>
  /// <param name="userData">The userData attribute or an overlay index</param>
  /// <returns>True if the operation was successful, otherwise false</returns>
  public static bool TryCreateLocusFromItem(Desktop desktop, string locusName, int refType, int userData)
  {
    try
    {
      desktop.CreateLocusFromItem(locusName, refType, userData);
      // True means only that CreateLocusFromItem did not throw.
      return true;
    }
    catch (Exception)
    {
      return false;
    }
  }

  /// <summary>
  /// Wrapper to Create a Boolean locus from a rectangle 
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="locusName">The name of the Boolean locus that will result</param>
  /// <param name="xMin">The minimum X coordinate for the rectangle from which to derive the Boolean locus</param>
  /// <param name="yMin">The minimum Y coordinate for the rectangle from which to derive the Boolean locus</param>
  /// <param name="xMax">The maximum X coordinate for the rectangle from which to derive the Boolean locus</param>
  /// <param name="yMax">The maximum Y coordinate for the rectangle from which to derive the Boolean locus</param>
  public static void CreateRectLocus(Desktop desktop, string locusName, double xMin, double yMin, double xMax, double yMax)
  {
    try
    {
      desktop.CreateRectLocus(locusName, xMin, yMin, xMax, yMax);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to Change the locus test mode. Defines which pixels will result to true when the locus is tested
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="locusName">The name of the Boolean locus</param>
  /// <param name="testMode">The test mode</param>
  /// <param name="huddle">The huddle mode</param>       
  public static void ChangeLocusTestMode(Desktop desktop, string locusName, int testMode, int huddle)
  {
    try
    {
      desktop.ChangeLocusTestMode(locusName, testMode, huddle);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to Export a view to an image file.
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="exportFileName">The file name of the file to export the View to</param>
  /// <param name="height">The output image height</param>
  /// <param name="width">The output image width</param> 
  /// <returns>True if the export was successful, otherwise false</returns>
  public static bool TryExportJpeg(Desktop desktop, string exportFileName, int height, int width)
  {
    try
    {
      desktop.ExportJpeg(exportFileName, height, width);
      return true;
    }
    catch (Exception e)
    {
      // Export failures are shown to the user before false is returned. Most other wrappers here
      // swallow errors silently.
      ModellerUtilities.ShowMessage(e.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
      return false;
    }
  }

  /// <summary>
  /// Wrapper to export the current view to a PDF document
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="pdfFile">The file path and name of the PDF file which is to be created</param>
  /// <param name="paperFormat">The paper format</param>
  /// <param name="paperOrientation">The paper orientation, either Landscape or Portrait</param> 
  /// <returns>True if the export was successful, otherwise false</returns>
  public static bool TryExportPdf(Desktop desktop, string pdfFile, string paperFormat, string paperOrientation)
  {
    try
    {
      desktop.ExportPdf(pdfFile, paperFormat, paperOrientation);
      return true;
    }
    catch (Exception e)
    {
      // A failed PDF export shows the exception message as a warning before false is returned.
      ModellerUtilities.ShowMessage(e.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
      return false;
    }
  }

  /// <summary>
  /// Wrapper to register a named group type
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="groupTypeName">The name of the group type</param>
  public static void RegisterGroupType(Desktop desktop, string groupTypeName)
  {
    try
    {
      desktop.RegisterGroupType(groupTypeName);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to remove all highlighting from a particular GIS-Link cartographic window
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  public static void DeselectAll(Desktop desktop)
  {
    try
    {
      desktop.DeselectAll();
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to get the dataset index used by the current View for its outermost frame
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <returns>The dataset index</returns>
  public static int GetDatasetId(Desktop desktop)
  {
    int Result = 0;
    try
    {
      // A failure returns 0, which callers cannot tell apart from dataset 0.
      Result = desktop.GetDataset();
    }
    catch (Exception)
    {
      Result = 0;
    }
    return Result;
  }

  /// <summary>
  /// Wrapper to get the projection name for the specified dataset
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="datasetIndex">The dataset to get the projection for</param>
  /// <param name="prName">The variable to hold the projection name</param>
  public static void GetDatasetProjection(Desktop desktop, int datasetIndex, string prName)
  {
    try
    {
      desktop.GetDatasetPrj(datasetIndex, prName);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to set the projection of the specified dataset to the named projection
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="datasetIndex">The dataset index</param>
  /// <param name="prName">The name of the projection</param>
  public static void SetDatasetProjection(Desktop desktop, int datasetIndex, string prName)
  {
    try
    {
      desktop.SetDatasetPrj(datasetIndex, prName);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to get the String item at the specified index in the specified list
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="listName">The list name</param>
  /// <param name="listIndex">The index within the list of the item that is to be retrieved</param>
  /// <param name="evaluatedAttribute">The evaluated attribute of the listItem</param>
  /// <returns>If unsuccessful, empty string</returns>
  public static string GetListItemString(Desktop desktop, string listName, int listIndex, string evaluatedAttribute)
  {
    string Result = string.Empty;
    try
    {
      Result = desktop.GetListItemStr(listName, listIndex, evaluatedAttribute);
    }
    catch (Exception)
    {
      Result = string.Empty;
    }
    return Result;
  }

  /// <summary>
  /// Wrapper to get the integer item at the specified index in the specified list
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="listName">The list name</param>
  /// <param name="listIndex">The index within the list of the item that is to be retrieved</param>
  /// <param name="evaluatedAttribute">The evaluated attribute of the listItem</param>
  /// <returns>If unsuccessful, 0</returns>
  public static int GetListItemInt(Desktop desktop, string listName, int listIndex, string evaluatedAttribute)
  {
    int Result = 0;
    try
    {
      Result = desktop.GetListItemInt(listName, listIndex, evaluatedAttribute);
    }
    catch (Exception)
    {
      Result = 0;
    }
    return Result;
  }

  /// <summary>
  /// Wrapper to get the Float item at the specified index in the specified list
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="listName">The list name</param>
  /// <param name="listIndex">The index within the list of the item that is to be retrieved</param>
  /// <param name="evaluatedAttribute">The evaluated attribute of the listItem</param>
  /// <returns>If unsuccessful, 0</returns>
  public static double GetListItemFloat(Desktop desktop, string listName, int listIndex, string evaluatedAttribute)
  {
    double Result = 0.0;
    try
    {
      Result = desktop.GetListItemFlt(listName, listIndex, evaluatedAttribute);
    }
    catch (Exception)
    {
      Result = 0.0;
    }
    return Result;
  }

  /// <summary>
  /// Wrapper to create a text element at the specified position 
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="xPos">X-position of the text item in the current coordinate system</param>
  /// <param name="yPos">Y-position of the text item in the current coordinate system</param>
  /// <param name="zPos">Z-position of the text item in the current coordinate system</param>
  /// <param name="textValue">The text to display</param>
  public static void CreateText(Desktop desktop, double xPos, double yPos, double zPos, string textValue)
  {
    try
    {
      desktop.CreateText(xPos, yPos, zPos, textValue);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to set the current view extents
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="xMin">Set to the distance along the x-axis in the currently defined output coordinate system for the bottom left corner of the extent rectangle</param>
  /// <param name="yMin">Set to the distance along the y-axis in the currently defined output coordinate system for the bottom left corner of the extent rectangle</param>
  /// <param name="zMin">Set to the distance along the z-axis in the currently defined output coordinate system for the bottom left corner of the extent rectangle</param>
  /// <param name="xMax">Set to the distance along the x-axis in the currently defined output coordinate system for the top right corner of the extent rectangle</param>
  /// <param name="yMax">Set to the distance along the y-axis in the currently defined output coordinate system for the top right corner of the extent rectangle</param>
  /// <param name="zMax">Set to the distance along the z-axis in the currently defined output coordinate system for the top right corner of the extent rectangle</param>
  public static void SetViewExtent(Desktop desktop, double xMin, double yMin, double zMin, double xMax, double yMax, double zMax)
  {
    try
    {
      desktop.SetViewExtent(xMin, yMin, zMin, xMax, yMax, zMax);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to define the current view frame as a NOL view. 
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="viewId">The external name of this view frame</param>
  public static void DefineNolView(Desktop desktop, string viewId)
  {
    try
    {
      desktop.DefineNolView(viewId);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to create a point at the specified position
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="xPos">The X-coordinate of the point in the current coordinate system</param>
  /// <param name="yPos">The Y-coordinate of the point in the current coordinate system</param>
  /// <param name="zPos">The Z-coordinate of the point in the current coordinate system</param>
  /// <param name="styleName">The name of the point style</param>
  /// <param name="userData">The user data value</param>
  /// <param name="key">An external key for this point</param>
  public static void CreatePoint(Desktop desktop, double xPos, double yPos, double zPos, string styleName, double userData, double key)
  {
    try
    {
      desktop.CreatePoint(xPos, yPos, zPos, styleName, userData, key);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to move the given item the specified distance
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="moveX">Distance along x</param>
  /// <param name="moveY">Distance along y</param>
  /// <param name="moveZ">Distance along z</param>
  public static void MoveTo(Desktop desktop, double moveX, double moveY, double moveZ)
  {
    try
    {
      desktop.MoveTo(moveX, moveY, moveZ);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to add a position to the sequence held in the current Line buffer.  
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="xPos">X coordinate of position</param>
  /// <param name="yPos">Y coordinate of position</param>
  /// <param name="zPos">Z coordinate of position</param>
  public static void LineTo(Desktop desktop, double xPos, double yPos, double zPos)
  {
    try
    {
      desktop.LineTo(xPos, yPos, zPos);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to create a line using the positions stored in the current Line Buffer
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  public static void StoreAsLine(Desktop desktop)
  {
    try
    {
      desktop.StoreAsLine();
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  ///  Wrapper to create an area using the positions stored in the current Line buffer
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  public static void StoreAsArea(Desktop desktop)
  {
    try
    {
      desktop.StoreAsArea();
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to return a catalog of class names in a string
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="type">The type of NOL element to catalog</param>
  /// <param name="noHardcode">Whether the hardcoded classes are excluded</param>
  /// <returns>The catalog, or string.Empty if unsuccessful</returns>
  public static string GetNolCatalog(Desktop desktop, string type, bool noHardcode)
  {
    string Result = string.Empty;
    try
    {
      // noHardcode is converted to 1 or 0. An exception leaves the result as string.Empty.
      Result = desktop.NolCatalog(type, Convert.ToInt32(noHardcode));
    }
    catch (Exception)
    {
    }
    return Result;
  }

  /// <summary>
  /// Wrapper to execute a Browser command in a GisLink GIS session.
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="command">The command to execute</param>
  public static void DoCommand(Desktop desktop, string command)
  {
    try
    {
      desktop.DoCommand(command);

    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to create a Browser filter which can be used to determine class selection behaviour
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="filterName">A filter name to create</param>
  /// <param name="treeMask">A list of class names to include in the filter. To exclude a class simply add a tilde (~) at the beginning of the class name</param>
  public static void CreateClassTreeFilter(Desktop desktop, string filterName, string treeMask)
  {
    try
    {
      desktop.CreateClassTreeFilter(filterName, treeMask);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to create a named internal locus from the specified circle
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="locusName">The name of the locus that will result</param>
  /// <param name="xPos">The X position of the centre of the circle radius in the current coordinate system</param>
  /// <param name="yPos">The Y position of the centre of the circle radius in the current coordinate system</param>
  /// <param name="radius">The circle radius</param>
  public static void CreateCircleLocus(Desktop desktop, string locusName, double xPos, double yPos, double radius)
  {
    try
    {
      desktop.CreateCircleLocus(locusName, xPos, yPos, radius);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to add a column to the currently defined schema at the specified position
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="label">The label of the column</param>
  /// <param name="position">The position to insert the column. Index starts at 0</param>
  public static void InsertSchemaColumn(Desktop desktop, string label, int position)
  {
    try
    {
      desktop.InsertSchemaColumn(label, position);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to remove the column at the specified position in the currently defined schema
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="i">The index position</param>
  public static void RemoveSchemaColumn(Desktop desktop, int i)
  {
    try
    {
      desktop.RemoveSchemaColumn(i);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to store the currently loaded schema using the specified schema reference
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="schemaRef">The schema reference. This determines whether the schema is stored and how</param>
  public static void StoreSchema(Desktop desktop, string schemaRef)
  {
    try
    {
      desktop.StoreSchema(schemaRef);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to copy the current schema to be used by the specified overlay
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="overlayIndex">The index of the overlay for which the tabulation behaviour is to be defined</param>
  /// <param name="mode">The tabulation mode</param>
  public static void SetOverlaySchema(Desktop desktop, int overlayIndex, string mode)
  {
    try
    {
      desktop.SetOverlaySchema(overlayIndex, mode);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to set the locus for the given overlay
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="overlayIndex">Overlay index</param>
  /// <param name="locusRef">The name of a locus</param>
  public static void SetOverlayLocus(Desktop desktop, int overlayIndex, string locusRef)
  {
    try
    {
      desktop.SetOverlayLocus(overlayIndex, locusRef);
    }
    catch (Exception ex)
    {
      // This is the only overlay setter that reports its failure to the user, which it does with a
      // warning message.
      ModellerUtilities.ShowMessage(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
    }
  }

  /// <summary>
  /// Wrapper to set the filter for the given overlay
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="overlayIndex">Overlay index</param>
  /// <param name="filterRef">Filter name</param>
  public static void SetOverlayFilter(Desktop desktop, int overlayIndex, string filterRef)
  {
    try
    {
      desktop.SetOverlayFilter(overlayIndex, filterRef);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to open a named cursor on a list dataset. Cursor values are sorted on the specified field
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="cursorName">The cursor name</param>
  /// <param name="datasetName">The list on which to do the cursor creation</param>
  /// <param name="sortField">The name of the list item attribute which will be used to sort the cursor</param>
  public static void OpenListCursor(Desktop desktop, string cursorName, string datasetName, string sortField)
  {
    try
    {
      desktop.OpenListCursor(cursorName, datasetName, sortField);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to open a named cursor on an overlay
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="cursorName">The cursor name</param>
  /// <param name="overlayId">The overlay on which to do the cursor creation</param>
  /// <param name="sortField">The name of the database attribute which will be used to sort the cursor</param>
  /// <param name="isAscending">1 to sort in ascending order, 0 to sort in descending order</param>
  public static void OpenOverlayCursor(Desktop desktop, string cursorName, int overlayId, string sortField, long isAscending)
  {
    try
    {
      // The long is narrowed to int. Any value outside the int range wraps around instead of
      // throwing.
      desktop.OpenOverlayCursor(cursorName, overlayId, sortField, (int)isAscending);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to close the named cursor
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="cursorName">Cursor name</param>
  public static void CloseCursor(Desktop desktop, string cursorName)
  {
    try
    {
      desktop.CloseCursor(cursorName);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to move the named cursor by an integer. If an exception occurs 0 is returned
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="cursorName">The cursor name</param> 
  /// <param name="moveBy">The integer by which to move the cursor. A positive value moves the cursor by this many records towards the end of the cursor, while a negative value moves it back towards the start</param>
  /// <returns>The actual number by which the cursor has moved</returns>
  public static int MoveCursor(Desktop desktop, string cursorName, int moveBy)
  {
    try
    {
      // A failure returns 0, which looks the same as a cursor that did not move.
      return desktop.MoveCursor(cursorName, moveBy);
    }
    catch (Exception)
    {
      return 0;
    }
  }

  /// <summary>
  /// Wrapper to get the values in the specified string-valued field for the records from the current cursor position
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="cursorName">The cursor name</param>
  /// <param name="possible">The number of records (from the current position) that is required for examination</param>
  /// <param name="moved">The number of records the cursor has moved</param>
  /// <param name="datasetIndex">The external index of the dataset (the basis of the cursor)</param>
  /// <param name="attributeName">The name of the attribute in the dataset</param>    
  /// <returns>The value of the records. If unsuccessful then empty string will be returned</returns>
  public static string GetCursorValues(Desktop desktop, string cursorName, long possible, long moved, string datasetIndex, string attributeName)
  {
    try
    {
      // possible and moved are narrowed from long to int without a range check.
      return desktop.GetCursorValues(cursorName, (int)possible, (int)moved, datasetIndex, attributeName);
    }
    catch (Exception)
    {
      return string.Empty;
    }
  }

  /// <summary>
  /// Wrapper to get the values in the specified cursor fields for the records from the current cursor position
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="cursorName">The cursor name</param>
  /// <param name="fieldNames">The fields to retrieve the values from</param>
  /// <param name="separator">The separator placed between the values</param>
  /// <returns>The value of the records. If unsuccessful then empty string will be returned</returns>
  public static string GetCursorFieldValues(Desktop desktop, string cursorName, string fieldNames, string separator)
  {
    try
    {
      return desktop.GetCursorFieldValues(cursorName, fieldNames, separator);
    }
    catch (Exception)
    {
      return string.Empty;
    }
  }

  /// <summary>
  /// Wrapper to set up a recordset (SQL string) that identifies the database records that are to be imported into the Native Object Language (NOL) as database points, lines or areas, using the database schema
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="recordSetId">The name by which the recordset (SQL string) is to be known. This recordset name should be unique</param>
  /// <param name="databaseComponent">The name of the database component from which the database records are to be taken</param>
  /// <param name="tableIndex">The index (position) of the database component if there is more than one tables in the database component</param>
  /// <param name="fromClause">The name of the SQL from clause for the database component</param>
  /// <param name="whereClause">The name of the SQL where clause for the database component</param>
  /// <param name="nameColmnOrEnhDef">The Name column or enhancement definition associated with the database table</param>
  /// <returns>True if the recordset was successfully defined</returns>
  public static bool TryDefineRecordset(Desktop desktop, string recordSetId, string databaseComponent, string tableIndex, string fromClause, string whereClause, string nameColmnOrEnhDef)
  {
    try
    {
      desktop.DefineRecordset(recordSetId, databaseComponent, tableIndex, fromClause, whereClause, nameColmnOrEnhDef);
      return true;
    }
    catch (Exception error)
    {
      // A recordset error is shown with an error icon, and false is returned.
      ModellerUtilities.ShowMessage(error.Message, MessageBoxButtons.OK, MessageBoxIcon.Error);
      return false;
    }
  }

  /// <summary>
  /// Wrapper to create an overlay based on the values of certain database columns
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="overlayIndex">The overlay index for the placement of the resultant overlay</param>
  /// <param name="recordSetId">The name of the recordset</param>
  /// <param name="databaseComponent">The name of the database component from which the database records are to be taken</param>
  /// <param name="tableName">The table of the database component</param>
  /// <param name="xColumn">The column used for the X position</param>
  /// <param name="yColumn">The column used for the Y position</param>
  /// <param name="zColumn">The column used for the Z position</param>
  /// <param name="nameColumn">The column used to derive point styles</param>
  /// <param name="defaultStyleIndex">The index of the default style</param>
  /// <param name="sizingFlag">The symbol sizing mode</param>
  /// <param name="maxSymbolSize">The maximum symbol size</param>
  /// <returns>True if the overlay was successfully created</returns>
  public static bool TryCreateDbPointOverlay(Desktop desktop, int overlayIndex, string recordSetId, string databaseComponent, string tableName, int xColumn, int yColumn, int zColumn, int nameColumn, int defaultStyleIndex, int sizingFlag, double maxSymbolSize)
  {
    try
    {
      desktop.CreateDbPointOverlay(overlayIndex, recordSetId, databaseComponent, tableName, xColumn, yColumn, zColumn, nameColumn, defaultStyleIndex, sizingFlag, maxSymbolSize);
      return true;
    }
    catch (Exception error)
    {
      // An overlay creation error is shown with an error icon, and false is returned.
      ModellerUtilities.ShowMessage(error.Message, MessageBoxButtons.OK, MessageBoxIcon.Error);
      return false;
    }
  }

  /// <summary>
  /// Wrapper to refresh the named dataset and update it if it is a database object
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="datasetIndex">The dataset ID</param>
  public static void RefreshDataset(Desktop desktop, int datasetIndex)
  {
    try
    {
      desktop.RefreshDataset(datasetIndex);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to combine the objects in both filterRefs into the final filter using the specified operation
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="filterRef1">A filter handle</param>
  /// <param name="filterRef2">A filter handle</param> 
  /// <param name="outputRef">The final filter handle</param>
  /// <param name="operation">The combine operation</param>
  public static void CombineFilter(Desktop desktop, string filterRef1, string filterRef2, string outputRef, int operation)
  {
    try
    {
      desktop.CombineFilter(filterRef1, filterRef2, outputRef, operation);
    }
    catch
    {
    }
  }

  /// <summary>
  /// Wrapper to combine all objects in listRef referred to by the operand and put the results into resultRef
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="listRef1">A list handle</param>
  /// <param name="listRef2">A list handle</param> 
  /// <param name="resultRef">A handle to the resultant list</param>
  /// <param name="operation">The set operation</param>
  public static void CombineLists(Desktop desktop, string listRef1, string listRef2, string resultRef, int operation)
  {
    try
    {
      desktop.CombineLists(listRef1, listRef2, resultRef, operation);
    }
    catch
    {
    }
  }

  /// <summary>
  /// Wrapper to get the best route using the route datasets specified
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="networkList">The list of networks used for the route calculation</param>
  /// <param name="scan">The scan setting for the network options</param>
  /// <param name="routeType">The route type</param>
  /// <param name="startX">The position on the x-axis of the measured position in the current coordinate system</param>
  /// <param name="startY">The position on the y-axis of the measured position in the current coordinate system</param>
  /// <param name="transView">The transportation view</param>
  /// <param name="ruleSet">The rule set</param>
  /// <param name="router">The router to use</param>
  /// <returns>The route result, or string.Empty if unsuccessful</returns>
  public static string GetMultiRoute(Desktop desktop, string networkList, int scan, long routeType, double startX, double startY, string transView, string ruleSet, string router)
  {
    try
    {
      // routeType is narrowed from long to int without a range check.
      return desktop.MultiRoute(networkList, scan, (int)routeType, startX, startY, transView, ruleSet, router);
    }
    catch (Exception)
    {
      return string.Empty;
    }
  }

  /// <summary>
  /// Wrapper to compute the snap point for the specified position, optionally within a given geometry filter and a specified search distance
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="xPos">A position in the current coordinate system</param>
  /// <param name="yPos">A position in the current coordinate system</param>
  /// <param name="distance">The search distance</param>
  /// <param name="useSpatialIndex">True to use the spatial index</param>
  /// <param name="filterType">The filter type, which limits the geometries to be evaluated during the operation</param>
  /// <param name="dataset">The external dataset index for the geometries to be evaluated during the operation</param>
  /// <param name="filterClause">A SQL filter clause that restricts the features to those that will be evaluated during the operation</param>
  /// <returns>The closest snap parameters as a formula</returns>
  public static string GetSnappedPoint(Desktop desktop, double xPos, double yPos, double distance, bool useSpatialIndex, string filterType, string dataset, string filterClause)
  {
    try
    {
      // useSpatialIndex is passed to Snap2D as 1 for true and 0 for false.
      return desktop.Snap2D(xPos, yPos, distance, Convert.ToInt32(useSpatialIndex), filterType, dataset, filterClause);
    }
    catch (Exception)
    {
      return string.Empty;
    }
  }

  /// <summary>
  /// Wrapper to return a formula containing the references to the closest vertices of the closest line features in the current View
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="xPos">A position in the current coordinate system</param>
  /// <param name="yPos">A position in the current coordinate system</param>
  /// <param name="distance">The search distance</param>
  /// <returns>The formula, or string.Empty if unsuccessful</returns>
  public static string GetClosestVertexText(Desktop desktop, double xPos, double yPos, double distance)
  {
    try
    {
      return desktop.GetClosestVertex(xPos, yPos, distance);
    }
    catch (Exception)
    {
      return string.Empty;
    }
  }

  /// <summary>
  /// Wrapper to redraw the current View, optionally redrawing in the background
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="backgroundRedraw">The background redraw setting</param>
  public static void RedrawView(Desktop desktop, int backgroundRedraw)
  {
    try
    {
      desktop.Redraw(backgroundRedraw);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to get the number of computed geometries
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <returns>The number of geometries that were computed</returns>
  public static int GetGeometryCount(Desktop desktop)
  {
    try
    {
      // A failure returns 0, so callers see no geometries.
      return desktop.GetNumGeom();
    }
    catch (Exception)
    {
      return 0;
    }
  }

  /// <summary>
  /// Wrapper to get the number of positions in the computed geometry
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="geomLinked">An index for the link in the geometry</param>
  /// <returns>The number of positions in the geometry</returns>
  public static int GetGeometryPointCount(Desktop desktop, int geomLinked)
  {
    try
    {
      return desktop.GetGeomNumPt(geomLinked);
    }
    catch (Exception)
    {
      return 0;
    }
  }

  /// <summary>
  /// Wrapper to get the position of the given point in the computed geometry
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="geomLinked">An index for the link in the geometry</param>
  /// <param name="vertexId">The index of the point for the link</param>
  /// <returns>The position of the point</returns>
  public static string GetGeometryPoint(Desktop desktop, int geomLinked, int vertexId)
  {
    try
    {
      return desktop.GetGeomPt(geomLinked, vertexId);
    }
    catch (Exception)
    {
      return string.Empty;
    }
  }

  /// <summary>
  /// Wrapper to create a NOL document with the given file name. If the file already exists it will be deleted first
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="fileName">The file name</param>
  /// <returns>True if created, otherwise false</returns>
  public static bool TryCreateNolFile(Desktop desktop, string fileName)
  {
    try
    {
      // Delete the existing output file if it exists before creating it
      if (File.Exists(fileName))
      {
        File.Delete(fileName);
      }
      desktop.NolCreate(fileName);
      // Success is judged by whether the file is on disk, not by any value from NolCreate.
      if (File.Exists(fileName))
      {
        return true;
      }
      else
      {
        return false;
      }
    }
    catch (Exception)
    {
      // Exceptions from deleting the old file, such as a locked file or a denied path, also return
      // false, and in that case NolCreate is never called.
      return false;
    }
  }

  /// <summary>
  /// Wrapper to insert a NOL document
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="id">The NOL dataset or file ID</param>
  /// <param name="insert">The insert position</param>
  /// <param name="suppress">Whether reporting is suppressed</param>
  /// <returns>True if successfully inserted, otherwise false</returns>
  public static bool TryInsertNol(Desktop desktop, string id, int insert, bool suppress)
  {
    try
    {
      // suppress is passed as 1 for true and 0 for false.
      desktop.NolInsert(id, insert, Convert.ToInt32(suppress));
      return true;
    }
    catch (Exception)
    {
      return false;
    }
  }

  /// <summary>
  /// Wrapper to close a NOL document
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="id">The NOL dataset or file ID</param>
  /// <param name="suppress">Whether reporting is suppressed</param>
  public static void CloseNol(Desktop desktop, int id, bool suppress)
  {
    try
    {
      desktop.NolClose(id, Convert.ToInt32(suppress));
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to create a named internal locus from the specified buffer
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="locusName">The name of the locus that will result</param>
  /// <param name="refType">The reference type. false to reference an object in a list. True to reference an object in an overlay</param>
  /// <param name="userData">The userData attribute or an overlay index</param>
  /// <param name="innerRadius">The inner buffer radius</param>
  /// <param name="outerRadius">The outer buffer radius</param> 
  /// <returns>True if the operation was a success, otherwise false</returns>
  public static bool TryCreateBufferLocus(Desktop desktop, string locusName, bool refType, string userData, double innerRadius, double outerRadius)
  {
    try
    {
      // refType is converted to an integer, so false refers to a list and true refers to an
      // overlay.
      desktop.CreateBufferLocusFromItems(locusName, System.Convert.ToInt32(refType), userData, innerRadius, outerRadius);
      return true;
    }
    catch (Exception)
    {
      return false;
    }
  }

  /// <summary>
  /// Wrapper to get the current position. If unsuccessful then zero will be returned
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="x">The x-position of the centre of the GIS view</param>
  /// <param name="y">The y-position of the centre of the GIS view</param>
  /// <param name="z">The z-position of the centre of the GIS view</param>
  /// <returns></returns>
  public static int GetPositionEx(Desktop desktop, ref double x, ref double y, ref double z)
  {
    try
    {
      // The return value from GetPosEx is passed through unchanged. 0 is returned only when an
      // exception occurs.
      return desktop.GetPosEx(out x, out y, out z);
    }
    catch (Exception)
    {
      return 0;
    }
  }

  /// <summary>
  /// Wrapper to move the view back to an earlier defined view frame, the frame being defined earlier through the DefineNolView command
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="viewId">The name bound to the view frame at the time of creation through DefineNolView</param>    
  public static void RecallNolView(Desktop desktop, string viewId)
  {
    try
    {
      desktop.RecallNolView(viewId);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to combine the objects in locus1 and locus2 into the final locus using the specified operation
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="locusRef1">The name of the first locus to be used</param>
  /// <param name="locusRef2">The name of the second locus to be used</param> 
  /// <param name="locusRefFin">The name of the final output locus</param>
  /// <param name="operation">The Boolean operation</param>
  public static void CombineLocus(Desktop desktop, string locusRef1, string locusRef2, string locusRefFin, int operation)
  {
    try
    {
      desktop.CombineLocus(locusRef1, locusRef2, locusRefFin, operation);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to get the number of objects in the Native Object Language (NOL) structure
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <returns>The number of NOL elements</returns>
  public static int GetNolCount(Desktop desktop)
  {
    try
    {
      // A failure returns 0, so callers see an empty structure.
      return desktop.GetNumNol();
    }
    catch (Exception)
    {
      return 0;
    }
  }

  /// <summary>
  /// Wrapper to delete a NOL object
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="id">The NOL component id</param>
  /// <param name="item">The name of the item to remove from the named NOL component id</param>
  /// <param name="option">Additional value passed with the deletion</param>
  public static void DeleteNolObject(Desktop desktop, int id, string item, string option)
  {
    try
    {
      desktop.DeleteNolObject(id, item, option);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to select all objects in the specified list
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="listName">The name of the list</param>
  public static void SelectList(Desktop desktop, string listName)
  {
    try
    {
      desktop.SelectList(listName);
    }
    catch (Exception)
    {
    }
  }

  /// <summary>
  /// Wrapper to compute the positions of network items along an index range in the dataset
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="dataset">The external dataset index for the geometries to be evaluated during the operation</param>
  /// <param name="links">The number of line features (links) to compute</param>
  /// <param name="startIndex">The item index for the first geometry to be retrieved from the dataset range</param>     
  /// <param name="filterType">The filter type, which limits the geometries to be evaluated during the operation</param> 
  /// <param name="filterClause">The filter clause, which flags the geometries that are to be computed by the operation</param>
  /// <returns>The number of line network features (links) which have been processed. If unsuccessful then zero will be returned</returns>
  public static int ScanGeometry(Desktop desktop, string dataset, int links, int startIndex, string filterType, string filterClause)
  {
    try
    {
      // A failure returns 0, meaning that no links were processed.
      return desktop.ScanGeometry(dataset, links, startIndex, filterType, filterClause);
    }
    catch (Exception)
    {
      return 0;
    }
  }

  /// <summary>
  /// Wrapper to compute the route measurement of the best route from one specific point to another
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="startX">The position on the x-axis of the start position in the current coordinate system</param>
  /// <param name="startY">The position on the y-axis of the start position in the current coordinate system</param>   
  /// <param name="startZ">The position on the z-axis of the start position in the current coordinate system</param>
  /// <param name="endX">The position on the x-axis of the end position in the current coordinate system</param>
  /// <param name="endY">The position on the y-axis of the end position in the current coordinate system</param>
  /// <param name="endZ">The position on the z-axis of the end position in the current coordinate system</param>
  /// <param name="networkList">The name of the transportation dataset that contains the network</param>   
  /// <param name="ruleSet">The rule set</param>
  /// <param name="transView">The transportation view</param>    
  /// <param name="useCache">Whether to re-use the computed trip</param>
  /// <returns>The route measurement, or -1 if unsuccessful</returns>
  public static double MeasureRouteLength(Desktop desktop, double startX, double startY, double startZ, double endX, double endY, double endZ, string networkList, string ruleSet, string transView, bool useCache)
  {
    try
    {
      // useCache is passed as 1 for true and 0 for false.
      return desktop.MeasureRoute(startX, startY, startZ, endX, endY, endZ, networkList, ruleSet, transView, System.Convert.ToInt32(useCache));
    }
    catch (Exception)
    {
      // -1 is the failure value because a real route length is not negative.
      return -1.0;
    }
  }
  /// <summary>
  /// Populate the ListView with the names of the list items
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="listView">The ListView instance</param>
  public static void FillListView(Desktop desktop, ListView listView)
  {
    // The list view is cleared first, so calling this again replaces the rows rather than
    // appending to them.
    listView.Items.Clear();
    // The count comes from type 4, index 0, and each name from type 5 at index i. A failed read
    // gives a count of 0, which leaves the view empty.
    int NumItems = SafeGetInt(desktop, 4, 0, EmbeddedStringLoader.GetString(942372033));
    for (int i = 0; i < NumItems; i++)
    {
      string RuleName = SafeGetString(desktop, 5, i, EmbeddedStringLoader.GetString(942351397));
      ListViewItem Item = new ListViewItem();
      Item.Text = RuleName;
      listView.Items.Add(Item);
    }
  }

  /// <summary>
  /// Populate the ComboBox with the sorted catalog names
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="ruleTypes">The ComboBox instance</param>
  public static void FillComboBoxSorted(Desktop desktop, ComboBox ruleTypes)
  {
    ArrayList RuleList = new ArrayList();
    // Empty entries are dropped, so leading, trailing or doubled separators in the catalog text do
    // not produce blank rows.
    foreach (string RuleName in GetNolCatalog(desktop, EmbeddedStringLoader.GetString(942302649), System.Convert.ToBoolean(0)).Split(System.Convert.ToChar(EmbeddedStringLoader.GetString(942362956))))
    {
      if (!string.IsNullOrEmpty(RuleName))
      {
        RuleList.Add(RuleName);
      }
    }
    // Sorting happens before the combo box is cleared, so the box is empty only while it is being
    // refilled.
    RuleList.Sort();
    ruleTypes.Items.Clear();
    foreach (string RuleName in RuleList)
    {
      ruleTypes.Items.Add(RuleName);
    }
  }

  /// <summary>
  /// Get the extent of the dataset referenced by the selected item
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="selectedIndex">The selected index</param>
  /// <returns>The dataset extent, or string.Empty</returns>
  public static string GetDatasetExtentAt(Desktop desktop, int selectedIndex)
  {
    // The dataset index is read from the selected item. Only a value above zero is looked up;
    // zero, which is also the fallback on error, gives an empty result.
    int ListIndex = SafeGetInt(desktop, 5, selectedIndex, EmbeddedStringLoader.GetString(942357460));
    if (ListIndex > 0)
    {
      return GetDatasetExtent(desktop, ListIndex);
    }
    return string.Empty;
  }

  /// <summary>
  /// Get the world positions of the corners of the current view extent
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <returns>The representation as a string</returns>
  public static string GetExtentCornersText(Desktop desktop)
  {
    // Both extent text methods return string.Empty unless the session string at type 0, index 0
    // matches the expected value. The comparison ignores case, kana type and width, so a value
    // that differs only in letter case still passes.
    if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(SafeGetString(desktop, 0, 0, EmbeddedStringLoader.GetString(942356518)), EmbeddedStringLoader.GetString(942302550), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) != 0)
    {
      // SplitExtent reports success as an integer. Convert.ToInt32(true) is 1, so only a return of
      // exactly 1 counts as success and any other value yields false.
      return string.Empty;
    }
    string AxesXY = GetExtentText(desktop);
    // With no extent text there is nothing to convert, so an empty result is returned before any
    // splitting takes place.
    if (string.IsNullOrEmpty(AxesXY))
    {
      return string.Empty;
    }
    double xMin = 0.0;
    double yMin = 0.0;
    double zMin = 0.0;
    double xMax = 0.0;
    double yMax = 0.0;
    // This line restores the caller's culture, so later number formatting in the calling code is
    // unaffected.
    double zMax = 0.0;
    // The result of the split is not checked. If it fails, the extent values are either left as
    // the library set them or set to -1 by the wrapper, and the corner conversion goes ahead with
    // those values.
    SplitExtentCoords(desktop, ref xMin, ref yMin, ref zMin, ref xMax, ref yMax, ref zMax, AxesXY);
    // Both corners are converted from screen positions to world positions in the output coordinate
    // system before being split into X and Y.
    string minPosition = GetPhotoWorldPosition(desktop, xMin, yMin);
    string maxPosition = GetPhotoWorldPosition(desktop, xMax, yMax);
    double minX = 0.0;
    double minY = 0.0;
    double maxX = 0.0;
    double maxY = 0.0;
    // zMin and zMax are reused here to receive the Z value of each corner. The Z value does not
    // appear in the returned text.
    SplitPosition(desktop, ref minX, ref minY, ref zMin, minPosition);
    SplitPosition(desktop, ref maxX, ref maxY, ref zMax, maxPosition);
    StringBuilder buffer = new StringBuilder();
    // double.ToString follows the current culture, so under a comma-decimal culture 1234.5 prints
    // as "1234,5". The Replace turns that back into "1234.5", which keeps the comma free to act as
    // the X,Y separator. For example, minX 1234.5 and minY 678.25 give "1234.5,678.25".
    buffer.Append(minX.ToString().Replace(',', '.'));
    buffer.Append(',');
    buffer.Append(minY.ToString().Replace(',', '.'));
    buffer.Append(EmbeddedStringLoader.GetString(942302554));
    buffer.Append(maxX.ToString().Replace(',', '.'));
    buffer.Append(',');
    buffer.Append(maxY.ToString().Replace(',', '.'));
    buffer.Append(EmbeddedStringLoader.GetString(942302572));
    return buffer.ToString();
  }

  /// <summary>
  /// Get the world position of the centre of the current view extent
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <returns>The centre as a string</returns>
  public static string GetExtentCentreText(Desktop desktop)
  {
    if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(SafeGetString(desktop, 0, 0, EmbeddedStringLoader.GetString(942356518)), EmbeddedStringLoader.GetString(942302550), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) != 0)
    {
      return string.Empty;
    }
    double xMin = 0.0;
    double yMin = 0.0;
    double zMin = 0.0;
    double xMax = 0.0;
    double yMax = 0.0;
    double zMax = 0.0;
    string AxesXY = GetExtentText(desktop);
    SplitExtentCoords(desktop, ref xMin, ref yMin, ref zMin, ref xMax, ref yMax, ref zMax, AxesXY);
    // The centre is the midpoint of the extent's screen corners, which is then converted to a
    // world position. For example, xMin 0 and xMax 800 give x 400, and yMin 0 and yMax 600 give y
    // 300.
    string centrePosition = GetPhotoWorldPosition(desktop, (xMin + xMax) / 2.0, (yMin + yMax) / 2.0);
    double centreX = 0.0;
    double centreY = 0.0;
    SplitPosition(desktop, ref centreX, ref centreY, ref zMin, centrePosition);
    StringBuilder buffer = new StringBuilder();
    // The same comma-to-dot rule keeps the centre text culture-independent. For example, centreX
    // 10.5 and centreY 20.25 give "10.5,20.25" before the closing text is appended.
    buffer.Append(centreX.ToString().Replace(',', '.'));
    buffer.Append(',');
    buffer.Append(centreY.ToString().Replace(',', '.'));
    buffer.Append(EmbeddedStringLoader.GetString(942302572));
    return buffer.ToString();
  }

  /// <summary>
  /// Move the photo centre relative to the current view centre
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="deltaX">Offset along x</param>
  /// <param name="deltaY">Offset along y</param>
  public static void MoveViewBy(Desktop desktop, double deltaX, double deltaY)
  {
    double xPos;
    double yPos;
    double zPos;
    // SplitPos is called directly, so an exception from it reaches the caller. An empty centre
    // text from GetExtentCentreText is passed through unchanged.
    desktop.SplitPos(out xPos, out yPos, out zPos, GetExtentCentreText(desktop));
    double offsetX = deltaX;
    double offsetY = deltaY;
    SetPhotoWorldCentre(desktop, xPos + offsetX, yPos + offsetY, zPos);
  }

  /// <summary>
  /// Get the index of the named list item, optionally only among flagged items
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="name">The item name</param>
  /// <param name="flaggedOnly">True to skip items whose flag is zero</param>
  /// <returns>The item index if it exists, else -1</returns>
  public static int FindListItemIndex(Desktop desktop, string name, bool flaggedOnly)
  {
    int Result = -1;
    int Count = SafeGetInt(desktop, 4, 0, EmbeddedStringLoader.GetString(942372033));
    for (int i = 0; i < Count; i++)
    {
      int Flag = SafeGetInt(desktop, 5, i, EmbeddedStringLoader.GetString(942358187));
      // When flaggedOnly is true, items with a zero flag are skipped before their name is read.
      if (flaggedOnly && Flag == 0)
      {
        continue;
      }
      string ItemName = SafeGetString(desktop, 5, i, EmbeddedStringLoader.GetString(942351397));
      // A null item name or a null search name is treated as empty. Matching ignores case, kana
      // type and width, and the first match is returned straight away.
      if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(ItemName ?? string.Empty, name ?? string.Empty, System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0)
      {
        Result = i;
        return Result;
      }
    }
    // -1 means that no item matched, or that the count was 0 or could not be read.
    return Result;
  }

  /// <summary>
  /// Add an internal overlay at the end of the overlay list
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="overlayName">Overlay name</param>
  /// <returns>The index of the new overlay</returns>
  public static int AddInternalOverlay(Desktop desktop, string overlayName)
  {
    // The current count read at type 4, index 0 is used as the insert position, so the new overlay
    // goes after all existing ones. For example, with 3 overlays the new one is inserted at index
    // 3.
    int Index = SafeGetInt(desktop, 4, 0, EmbeddedStringLoader.GetString(942372033));
    CreateInternalOverlay(desktop, overlayName, Index);
    // The same index is written back under a second attribute at type 4, index 0, which points
    // that setting at the overlay just created.
    SafeSetInt(desktop, 4, 0, EmbeddedStringLoader.GetString(942351373), Index);
    return Index;
  }

  /// <summary>
  /// Populate the ComboBox with catalog names of the given type, leaving out names with an excluded prefix
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="nolType">The type of NOL element to catalog</param>
  /// <param name="comboBox">The ComboBox to fill</param>
  /// <param name="selectedText">The text to select if present</param>
  /// <param name="excludedPrefixes">Prefixes to leave out, separated by '|'</param>
  public static void FillComboBoxFiltered(Desktop desktop, string nolType, ComboBox comboBox, string selectedText, string excludedPrefixes)
  {
    CompareOptions Options = System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth;
    // Only the two accepted NOL types are catalogued. Any other type shows an error and leaves the
    // combo box untouched, without clearing it.
    if (!(System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(nolType, EmbeddedStringLoader.GetString(942302581), Options) == 0 || System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(nolType, EmbeddedStringLoader.GetString(942302586), Options) == 0))
    {
      ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942302477) + nolType + EmbeddedStringLoader.GetString(942302490), MessageBoxButtons.OK, MessageBoxIcon.Error);
      return;
    }
    List<string> Exclusions = new List<string>();
    // A null or empty exclusion string means that nothing is excluded. Otherwise the string is
    // split on '|', so "A|B" gives two prefixes, "A" and "B".
    if (!string.IsNullOrEmpty(excludedPrefixes))
    {
      foreach (string Prefix in excludedPrefixes.Split('|'))
      {
        Exclusions.Add(Prefix);
      }
    }
    ArrayList Names = new ArrayList();
    bool Found = false;
    string Separator = EmbeddedStringLoader.GetString(942359076);
    // This calls NolCatalog directly rather than through GetNolCatalog, so an exception from the
    // catalog call reaches the caller.
    foreach (string Name in desktop.NolCatalog(nolType, System.Convert.ToInt32(false)).Split(System.Convert.ToChar(EmbeddedStringLoader.GetString(942362956))))
    {
      if (string.IsNullOrEmpty(Name))
      {
        continue;
      }
      bool Excluded = false;
      // Only names that contain the separator have a prefix. A name without the separator is never
      // excluded.
      if (Exclusions.Count > 0 && Name.Contains(Separator))
      {
        // The prefix is the text before the first occurrence of the separator.
        string Prefix = Name.Substring(0, Name.IndexOf(Separator));
        foreach (string Exclusion in Exclusions)
        {
          // Prefixes are compared ignoring case, kana type and width.
          if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(Prefix ?? string.Empty, Exclusion ?? string.Empty, Options) == 0)
          {
            Excluded = true;
          }
        }
      }
      if (!Excluded)
      {
        Names.Add(Name);
        // The selection is remembered only for names that were kept. An excluded name can never
        // become the selected text.
        if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(Name ?? string.Empty, selectedText ?? string.Empty, Options) == 0)
        {
          Found = true;
        }
      }
    }
    // ArrayList.Sort uses the default string comparer, which follows the current culture.
    Names.Sort();
    comboBox.Items.Clear();
    foreach (string Name in Names)
    {
      comboBox.Items.Add(Name);
    }
    // comboBox.Text is set only if the requested text was in the catalog. Otherwise the box is
    // left with no preset text.
    if (Found)
    {
      comboBox.Text = selectedText;
    }
  }

  /// <summary>
  /// Populate the ComboBox with the list item names and select the named item
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="itemList">The ComboBox to fill</param>
  /// <param name="listName">The name of the item to select</param>
  public static void FillComboBoxAndSelect(Desktop desktop, ComboBox itemList, string listName)
  {
    itemList.Items.Clear();
    int Index = -1;
    int Count = SafeGetInt(desktop, 4, 0, EmbeddedStringLoader.GetString(942372033));
    // The loop runs from 0 to Count - 1 inclusive. A count of 0 adds nothing.
    for (int i = 0, loopTo = Count - 1; i <= loopTo; i++)
    {
      string Sheet = SafeGetString(desktop, 5, i, EmbeddedStringLoader.GetString(942351397));
      itemList.Items.Add(Sheet);
      // The last matching name wins, because the loop keeps going after a match.
      if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(Sheet ?? string.Empty, listName ?? string.Empty, System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0)
      {
        Index = i;
      }
    }
    // SelectedIndex is set only when a match was found, so an unmatched name leaves the previous
    // selection state alone.
    if (Index > -1)
    {
      itemList.SelectedIndex = Index;
    }
  }

  /// <summary>
  /// Populate the CheckedListBox with the list item names
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="itemList">The compatible item list</param>
  public static void FillCheckedList(Desktop desktop, CheckedListBox itemList)
  {
    itemList.Items.Clear();
    int Count = SafeGetInt(desktop, 4, 0, EmbeddedStringLoader.GetString(942372033));
    for (int i = 0, loopTo = Count - 1; i <= loopTo; i++)
    {
      string Sheet = SafeGetString(desktop, 5, i, EmbeddedStringLoader.GetString(942351397));
      itemList.Items.Add(Sheet);
    }
  }

  /// <summary>
  /// Check that a locus can be created from the current selection
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="locusName">The name of the locus</param>
  /// <returns>True if the locus could be created, otherwise false</returns>
  public static bool ValidateSchemaPath(Desktop desktop, string locusName)
  {
    bool Result = true;
    // A temporary list is built from the current selection. It is emptied again at the end on both
    // the success and the failure path.
    CreateListFromSelection(desktop, EmbeddedStringLoader.GetString(942302927));
    // As in AddInternalOverlay, the overlay count is taken as the index of the temporary overlay
    // that is created next.
    int OverlayIndex = SafeGetInt(desktop, 4, 0, EmbeddedStringLoader.GetString(942372033));
    CreateInternalOverlay(desktop, EmbeddedStringLoader.GetString(942302939), OverlayIndex);
    SafeSetInt(desktop, 4, 0, EmbeddedStringLoader.GetString(942351373), OverlayIndex);
    // The locus is only attempted if the boolean was created. Each failure shows its own message
    // and makes the result false.
    if (TryCreateBoolean(desktop, EmbeddedStringLoader.GetString(942302927), 2))
    {
      // The desktop's CreateLocusFromItem takes a geometry test and a geometry mode, so the last
      // argument 2 is the mode, not an overlay index.
      if (!TryCreateLocusFromItem(desktop, locusName, 1, 2))
      {
        ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942302959), MessageBoxButtons.OK, MessageBoxIcon.Error);
        Result = false;
      }
    }
    else
    {
      ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942302856), MessageBoxButtons.OK, MessageBoxIcon.Error);
      Result = false;
    }
    // Cleanup runs whatever the outcome: the temporary list is emptied and the temporary overlay
    // is removed. The removal is skipped for a negative index.
    ClearList(desktop, EmbeddedStringLoader.GetString(942302927));
    // RemoveOverlayIfValid ignores negative indexes, so a count that fell back to 0 still removes
    // overlay 0.
    RemoveOverlayIfValid(desktop, OverlayIndex);
    return Result;
  }

  /// <summary>
  /// Populate the ComboBox with the schema column names of an overlay
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="comboBox">The ComboBox to fill</param>
  /// <param name="overlayIndex">The overlay index</param>
  /// <param name="matchingOnly">True to add only names matching the pattern</param>
  /// <param name="selectedText">The text to select if present</param>
  public static void FillOverlayComboBox(Desktop desktop, ComboBox comboBox, int overlayIndex, bool matchingOnly, string selectedText)
  {
    comboBox.Items.Clear();
    // A negative overlay index disables the combo box and leaves it empty.
    if (overlayIndex < 0)
    {
      comboBox.Enabled = false;
      return;
    }
    // The overlay schema is fetched into a named schema and then loaded. The column count and
    // column names below are read from the loaded schema.
    GetOverlaySchema(desktop, overlayIndex, EmbeddedStringLoader.GetString(942372503));
    LoadSchema(desktop, EmbeddedStringLoader.GetString(942372503));
    int Count = SafeGetInt(desktop, 11, 0, EmbeddedStringLoader.GetString(942372512));
    for (int i = 0; i < Count; i++)
    {
      string ColumnName = SafeGetString(desktop, 12, i, EmbeddedStringLoader.GetString(942351416));
      if (matchingOnly)
      {
        // In matching mode, only column names that satisfy IsPatternMatch are added.
        if (IsPatternMatch(ColumnName))
        {
          comboBox.Items.Add(ColumnName);
        }
      }
      else
      {
        comboBox.Items.Add(ColumnName);
      }
    }
    comboBox.Enabled = true;
    // Setting Sorted after the items are added re-sorts them. The index search below therefore
    // runs against the sorted order.
    comboBox.Sorted = true;
    comboBox.SelectedIndex = -1;
    if (!string.IsNullOrEmpty(selectedText))
    {
      for (int i = 0; i < comboBox.Items.Count; i++)
      {
        // This comparison is ordinal and case-sensitive, unlike the culture-aware comparisons
        // elsewhere in this class.
        if (comboBox.Items[i].ToString() == selectedText)
        {
          comboBox.SelectedIndex = i;
          return;
        }
      }
    }
  }

  /// <summary>
  /// Populate the ComboBox with the distinct sorted catalog names
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="type">Not used</param>
  /// <param name="comboBox">The ComboBox to fill</param>
  public static void FillComboBoxFromCatalog(Desktop desktop, string type, ComboBox comboBox)
  {
    List<string> Names = new List<string>();
    // The type parameter is not used. The catalog type is always the fixed loaded value.
    foreach (string Name in GetNolCatalog(desktop, EmbeddedStringLoader.GetString(942302791), System.Convert.ToBoolean(0)).Split(System.Convert.ToChar(EmbeddedStringLoader.GetString(942362956))))
    {
      // Duplicate names are added only once. The Contains check makes each insert linear, which
      // matters only for long catalogs.
      if (!string.IsNullOrEmpty(Name) && !Names.Contains(Name))
      {
        Names.Add(Name);
      }
    }
    Names.Sort();
    comboBox.Items.Clear();
    foreach (string Name in Names)
    {
      comboBox.Items.Add(Name);
    }
  }

  /// <summary>
  /// Find the first flagged list item and extract a value from its text with a regular expression
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="match">Set to the extracted value</param>
  /// <param name="text">Set to the text the value was extracted from</param>
  public static void ExtractFirstMatch(Desktop desktop, ref string match, ref string text)
  {
    // Both outputs are reset first, so when no item qualifies the caller receives empty strings.
    match = string.Empty;
    text = string.Empty;
    int Count = SafeGetInt(desktop, 4, 0, EmbeddedStringLoader.GetString(942372033));
    for (int i = 0; i < Count; i++)
    {
      // The name is upper-cased before being compared with one fixed name. Items with that name
      // are skipped, as are items whose flag is not above zero.
      string ItemName = SafeGetString(desktop, 5, i, EmbeddedStringLoader.GetString(942351397)).ToUpper();
      if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(ItemName, EmbeddedStringLoader.GetString(942302801), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) != 0 && SafeGetInt(desktop, 5, i, EmbeddedStringLoader.GetString(942358187)) > 0)
      {
        int ListIndex = SafeGetInt(desktop, 5, i, EmbeddedStringLoader.GetString(942357460));
        // The text is read at type 6, using the dataset index stored on the qualifying list item.
        text = SafeGetString(desktop, 6, ListIndex, EmbeddedStringLoader.GetString(942302834));
        Regex Expression = new Regex(EmbeddedStringLoader.GetString(942302733));
        try
        {
          // If the regular expression does not match, Value is empty and the loop still stops at
          // this item.
          match = Expression.Match(text).Groups[EmbeddedStringLoader.GetString(942302746)].Value;
        }
        catch
        {
          // An exception clears the text and moves on to the next qualifying item.
          text = string.Empty;
          continue;
        }
        // Only the first qualifying item whose extraction succeeds is used.
        break;
      }
    }
  }

  /// <summary>
  /// Find the index of the list item that refers to the given id and dataset
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="listName">The list name</param>
  /// <param name="itemId">The id to look for</param>
  /// <param name="datasetId">The dataset to look for</param>
  /// <returns>The list index, or -1 if not found</returns>
  public static int FindNolIndex(Desktop desktop, string listName, int itemId, int datasetId)
  {
    // An empty or unknown list gives a size of 0, because GetListSize returns 0 on error. In that
    // case the method returns -1 without opening anything.
    int Size = GetListSize(desktop, listName);
    if (Size == 0)
    {
      return -1;
    }
    // The last item is checked before the loop. A match at the end of the list therefore returns
    // Size - 1 without scanning the whole list.
    OpenList(desktop, listName, Size - 1);
    // The id and the dataset are read after opening each item. Both have to equal the requested
    // values for the item to count as a match.
    int CurrentId = SafeGetInt(desktop, 0, 0, EmbeddedStringLoader.GetString(942302765));
    int CurrentDataset = GetDatasetId(desktop);
    if (CurrentId == itemId && CurrentDataset == datasetId)
    {
      return Size - 1;
    }
    // The loop checks every index from 0, including the last one again. The first item whose id
    // and dataset both match wins.
    for (int i = 0; i < Size; i++)
    {
      OpenList(desktop, listName, i);
      CurrentId = SafeGetInt(desktop, 0, 0, EmbeddedStringLoader.GetString(942302765));
      CurrentDataset = GetDatasetId(desktop);
      if (CurrentId == itemId && CurrentDataset == datasetId)
      {
        return i;
      }
    }
    return -1;
  }

  /// <summary>
  /// Check whether the value matches the column name pattern
  /// </summary>
  /// <param name="value">The value to check</param>
  /// <returns>True if it matches</returns>
  public static bool IsPatternMatch(string value)
  {
    // The regular expression is rebuilt on every call. value must not be null, because
    // Regex.IsMatch throws on null input.
    Regex Expression = new Regex(EmbeddedStringLoader.GetString(942355963));
    return Expression.IsMatch(value);
  }

  /// <summary>
  /// Check the name attribute of the session against the expected mode
  /// </summary>
  /// <param name="desktop">instance of the GisLink desktop object</param>
  /// <param name="checkName">True to compare the name, false to always succeed</param>
  /// <returns>True if satisfied, else false</returns>
  public static bool IsModeMatch(Desktop desktop, bool checkName)
  {
    bool Result = false;
    try
    {
      // The session string is read at type 4, index 0. A failure to read it returns false even
      // when checkName is false.
      string GisLinkString = desktop.GetStr(4, 0, EmbeddedStringLoader.GetString(942356518));
      if (checkName)
      {
        // A match ignores case, kana type and width.
        Result = System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(GisLinkString, EmbeddedStringLoader.GetString(942302768), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0;
      }
      else
      {
        Result = true;
      }
    }
    catch
    {
      Result = false;
    }
    return Result;
  }
  #endregion
}
