/*
 * Static helpers over the host Desktop API. They find an overlay by name, classify an overlay from
 * its layer query, and find the entry whose Overlay.name equals the Previous.Library string. They
 * also split extent and position strings into numbers, convert latitude and longitude to British
 * National Grid, and fill a WPF TreeView with routing expressions. The split helpers switch the
 * thread to the invariant culture for the host call and restore it afterwards, and LatLonToOsgb
 * builds on SplitPos. The index lookups return -1 when nothing matches.
 */
using System;
using System.Windows.Controls;

using Talbenor.Routing;
using Talbenor.SIS.GisLink.Library;

namespace MeldaRen
{
    public class SisUtils
    {
        public SisUtils()
        { }

        /// <summary>
        /// Returns the index of the first overlay whose _name$ equals OverlayName exactly
        /// (case-sensitive), or -1 when none does or the name is blank. The loop bound is fetched
        /// from GetInt on every pass, and an overlay whose name read throws is skipped rather than
        /// ending the search.
        /// </summary>
        public static int OverlayInSwd(Desktop Sis, string OverlayName)
        {
            int x = -1;

            if (!string.IsNullOrWhiteSpace(OverlayName))
            {
                for (int i = 0; i < Sis.GetInt(4, 0, "_nOverlay&"); i++)
                {
                    try
                    {
                        if (Sis.GetStr(5, i, "_name$") == OverlayName)
                        {
                            x = i;
                            break;
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
            }

            return x;
        }

        public static string OverlayType(Desktop Sis, int OverlayPos, out string IdAttribute)
        {
            // Works out the overlay kind from its layer query text, which must match exactly, and
            // returns the ID attribute for that kind. An unmatched query, a -1 position, or a
            // missing handle gives "UNKNOWN", the value the overlay pages reject, and an empty
            // IdAttribute.
            string ovType = "UNKNOWN";
            IdAttribute = string.Empty;

            int _overlayHandle = 0;

            try
            {
                if (OverlayPos != -1)
                {
                    _overlayHandle = Sis.GetInt(5, OverlayPos, "Overlay.handle");
                }
            }
            catch (Exception)
            {
            }

            // The handle stays 0 when OverlayPos is -1 or the handle read throws, and only a
            // positive handle goes on to the query read. That read is outside the try, so its
            // errors reach the caller.
            if (_overlayHandle > 0)
            {
                string _olQuery = Sis.GetStr(6, _overlayHandle, "layer.query");

                if (!string.IsNullOrWhiteSpace(_olQuery))
                    if (_olQuery == "ID <> ''")
                    {
                        ovType = "Rawsourced"; // raw-sourced
                        IdAttribute = "ID";
                    }
                    else if (_olQuery == "Extent <> ''")
                    {
                        ovType = "Roadsourced"; // road-sourced
                        IdAttribute = "Ext_Id";
                    }
                    else if (_olQuery == "Osgb_x <> ''")
                    {
                        ovType = "Addsourced"; // address-sourced
                        IdAttribute = "Ad_Id";
                    }
            }
            return ovType;
        }

        /// <summary>
        /// Scans the GetNumNol() entries for the first whose Overlay.name equals the
        /// Previous.Library string and returns its index, or -1. Exceptions from the host calls are
        /// not caught here.
        /// </summary>
        public static int GetDefaultNolNo(Desktop Sis)
        {
            string _default = Sis.GetStr(2, 0, "Previous.Library");
            int _numNol = Sis.GetNumNol();
            int x = -1;
            for (int i = 0; i < _numNol; i++)
            {
                if (Sis.GetStr(8, i, "Overlay.name") == _default)
                {
                    x = i;
                    break;
                }
            }
            return x;
        }

        /// <summary>
        /// Returns false only for a blank extent, leaving all outputs 0. Otherwise the host parses
        /// the string and the two Z values are dropped. A failure is rethrown as a plain Exception
        /// whose message names this function.
        /// </summary>
        public static bool SplitExtent(Desktop sis, string extent, out double x1, out double y1, out double x2, out double y2)
        {
            bool x = false;
            x1 = 0;
            y1 = 0;
            x2 = 0;
            y2 = 0;

            if (!string.IsNullOrWhiteSpace(extent))
            {
                // The culture is switched to invariant so culture-sensitive number handling during
                // the host call uses '.' as the decimal separator. The finally block restores it
                // whether or not the call throws.
                var originalCulture = System.Threading.Thread.CurrentThread.CurrentCulture;
                System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture;
                try
                {
                    double z_1, z_2;
                    sis.SplitExtent(out x1, out y1, out z_1, out x2, out y2, out z_2, extent);
                    x = true;
                }
                catch (Exception e)
                {
                    throw new Exception(string.Format("Function SisUtils.SplitExtent, Message = {0}", e.Message));
                }
                finally
                {
                    System.Threading.Thread.CurrentThread.CurrentCulture = originalCulture;
                }
            }
            return x;
        }

        /// <summary>
        /// Same pattern as SplitExtent for a single position: a blank string gives false and 0,0, Z
        /// is discarded, and errors are rethrown with this function's name.
        /// </summary>
        public static bool SplitPos(Desktop sis, string pos, out double x, out double y)
        {
            bool _finish = false;
            x = 0;
            y = 0;

            if (!string.IsNullOrWhiteSpace(pos))
            {
                var originalCulture = System.Threading.Thread.CurrentThread.CurrentCulture;
                System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture;
                try
                {
                    double z;
                    sis.SplitPos(out x, out y, out z, pos);
                    _finish = true;
                }
                catch (Exception e)
                {
                    throw new Exception(string.Format("Function SisUtils.SplitPos, Message = {0}", e.Message));
                }
                finally
                {
                    System.Threading.Thread.CurrentThread.CurrentCulture = originalCulture;
                }
            }
            return _finish;
        }

        /// <summary>
        /// Asks the host for the axes of (lat, lon, height 0) in EPSG:27700, the British National
        /// Grid, then splits the returned position. Any exception from either step gives 0,0 and
        /// false.
        /// </summary>
        public static bool LatLonToOsgb(Desktop sis, double lat, double lon, out double x, out double y)
        {
            bool x_OK = true;

            try
            {
                string sAxes = sis.GetAxesFromLatLonHgt(lat, lon, 0, "EPSG:27700");
                SplitPos(sis, sAxes, out x, out y);
            }
            catch
            {
                x = 0;
                y = 0;
                x_OK = false;
            }
            return x_OK;
        }

        /// <summary>
        /// Appends to tv, keeping any items already there, one parent node per run of consecutive
        /// expressions with the same NodeName. Each expression becomes a child whose Tag is the
        /// expression. Only expressions whose NodeName contains MatchText, ignoring case, are
        /// added, and an empty MatchText matches every expression.
        /// </summary>
        public static void PopulateTree(Desktop sis, TreeView tv, string MatchText, string SelectText)
        {
            var res = new RoutingExpressions(sis);

            TreeViewItem TreeItem;
            string txtName = string.Empty;
            TreeItem = null;
            foreach(var _expression in res.Expressions)
            {
                if(_expression.NodeName.IndexOf(MatchText, StringComparison.OrdinalIgnoreCase)>=0)
                {
                    // Grouping follows the order of res.Expressions because only the last parent
                    // name is remembered. NodeNames A, A, B, A give parents A (two children), B,
                    // and a second A.
                    if(_expression.NodeName == txtName)
                    {
                        TreeViewItem TreeStore = new TreeViewItem();
                        TreeStore.Header = _expression.ExpressionName;
                        TreeStore.Tag = _expression;
                        TreeItem.Items.Add(TreeStore);
                    }
                    else
                    {
                        TreeItem = new TreeViewItem();
                        TreeItem.Header = _expression.NodeName;
                        TreeViewItem TreeStore = new TreeViewItem();
                        TreeStore.Header = _expression.ExpressionName;
                        TreeStore.Tag = _expression;
                        TreeItem.Items.Add(TreeStore);
                        tv.Items.Add(TreeItem);
                        txtName = _expression.NodeName;
                    }
                }
            }

            // if supplied, highlight a specific entry
            if (!String.IsNullOrEmpty(SelectText))
            {
                // Items are matched by comparing their FullName with SelectText. Parent nodes
                // built above carry no Tag, so the first check can only match tagged items already
                // in tv. A matching child is selected and its parent expanded, and the search then
                // continues with the next parent.
                foreach (TreeViewItem itemList in tv.Items)
                {
                    if (itemList != null)
                    {
                        if (itemList.Tag!=null)
                        {
                            RoutingExpression _expression = (RoutingExpression)itemList.Tag;
                            if (_expression!=null)
                            {
                                if (_expression.FullName == SelectText)
                                {
                                    itemList.IsSelected = true;
                                    break;
                                }
                            }
                        }
                        bool _flag = false;
                        foreach (TreeViewItem TreeStore in itemList.Items)
                        {
                            if(TreeStore.Tag !=null)
                            {
                                RoutingExpression _expression = (RoutingExpression)TreeStore.Tag;
                                if (_expression != null)
                                {
                                    if (_expression.FullName == SelectText)
                                    {
                                        TreeStore.IsSelected = true;
                                        _flag = true;
                                        break;
                                    }
                                }
                            }
                        }
                        if(_flag)
                        {
                            itemList.IsExpanded = true;
                        }
                    }
                }
            }
        }
    }
}
