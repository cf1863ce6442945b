using System;
using System.Windows.Forms;
using Talbenor.GisLink.Common.Utility.Licensing;
using Talbenor.SIS.GisLink.Library;

namespace GisLinkAddIn
{
    /// <summary>
    /// Helpers the add-in shares: its licence check, overlay lists, extents and positions, NOL and
    /// list look-ups, grid references.
    /// </summary>
    public static class Utils
    {
        /// <summary>
        /// The minimum overlay status (_status&amp;) an overlay list asks for: any overlay with a
        /// dataset, or one whose items can be hit (scanned), as a spatial reference must be.
        /// </summary>
        public static class SpatialReferenceOverlayType
        {
            public const int All = 0;
            public const int Polygon = 2;
        }

        /// <summary>
        /// Asks the licence server for the feature and version, showing nothing: false, with the
        /// reason in error, when it is not licensed or the check itself fails.
        /// </summary>
        public static bool isLicencedNoMessage(string feature, string version, out string error)
        {
            bool licenced = false;
            try
            {
                GisLinkLicensing.LicenceCheck(feature, version, true, out licenced, out error);
            }
            catch (Exception e)
            {
                error = e.Message;
            }
            if (licenced)
            {
                error = null;
            }
            return licenced;
        }

        /// <summary>
        /// Fills the combo with the overlays that have a dataset and at least this status, and
        /// selects the one named defaultName, if any.
        /// </summary>
        public static void PopulateOverlaysCombo(Desktop sis, ComboBox cb, int minStatus, string defaultName)
        {
            cb.Items.Clear();
            int overlayCount = sis.GetInt(4, 0, "_nOverlay&");
            for (int n = 0; n < overlayCount; n++)
            {
                Overlay overlay = new Overlay(sis, n);
                if (overlay.DatasetNo > 0 && overlay.Status >= minStatus)
                {
                    cb.Items.Add(overlay);
                    if (overlay.Name == defaultName)
                    {
                        cb.SelectedIndex = cb.Items.Count - 1;
                    }
                }
            }
        }

        /// <summary>
        /// Fills the combo with the values of the string columns of the open item, read through
        /// the schema of the overlay that shows the item's dataset.
        /// </summary>
        public static void PopulateStringAttributesComboFromCurrentItem(Desktop sis, ComboBox cb)
        {
            cb.Items.Clear();
            int dataset = sis.GetDataset();
            int overlayCount = sis.GetInt(4, 0, "_nOverlay&");
            for (int n = 0; n < overlayCount; n++)
            {
                if (sis.GetInt(5, n, "_nDataset&") == dataset)
                {
                    foreach (SchemaColumn column in new Overlay(sis, n).SchemaColumns)
                    {
                        if (column.Formula.EndsWith("$"))
                        {
                            string value = sis.GetStr(0, 0, column.Formula);
                            if (!string.IsNullOrWhiteSpace(value) && !cb.Items.Contains(value))
                            {
                                cb.Items.Add(value);
                            }
                        }
                    }
                    break;
                }
            }
        }

        /// <summary>The corners of a SIS extent ("x1,y1,z1,x2,y2,z2"); false if it does not parse.</summary>
        public static bool SplitExtent(Desktop sis, string extent, out double x1, out double y1, out double x2, out double y2)
        {
            double z1, z2;
            return sis.SplitExtent(out x1, out y1, out z1, out x2, out y2, out z2, extent) != 0;
        }

        /// <summary>The x and y of a SIS position ("x,y,z"); false if it does not parse.</summary>
        public static bool SplitPos(Desktop sis, string pos, out double x, out double y)
        {
            double z;
            return sis.SplitPos(out x, out y, out z, pos) != 0;
        }

        public static double GetDistanceBetween2Points(double x1, double y1, double x2, double y2)
        {
            double xDistance = x1 - x2;
            double yDistance = y1 - y2;
            return Math.Sqrt((xDistance * xDistance) + (yDistance * yDistance));
        }

        /// <summary>The index of the named object list with this name, or -1.</summary>
        public static int NolNumber(Desktop sis, string nolName)
        {
            int nolCount = sis.GetNumNol();
            for (int i = 0; i < nolCount; i++)
            {
                if (string.Equals(sis.GetStr(8, i, "_name$"), nolName, StringComparison.OrdinalIgnoreCase))
                {
                    return i;
                }
            }
            return -1;
        }

        /// <summary>
        /// The position in the list of the item with this id from this dataset (ids are unique
        /// within a dataset only), or -1.
        /// </summary>
        public static int GetListIndex(Desktop sis, string list, int id, int datasetNo)
        {
            int listSize = sis.GetListSize(list);
            for (int i = 0; i < listSize; i++)
            {
                sis.OpenList(list, i);
                if (sis.GetInt(0, 0, "_id&") == id && sis.GetDataset() == datasetNo)
                {
                    return i;
                }
            }
            return -1;
        }

        /// <summary>An integer property: its name ends with the integer type character &amp;.</summary>
        public static bool IsIntProperty(string formula)
        {
            return formula != null && formula.EndsWith("&");
        }

        /// <summary>The spreadsheet column letters of a 1-based column number (1 to 702: A to ZZ), else empty.</summary>
        public static string ExcelColRef(int colno)
        {
            if (colno < 1 || colno > 702)
            {
                return string.Empty;
            }
            int first = (colno - 1) / 26;
            int second = colno - (first * 26);
            return (first > 0 ? ((char)(first + 64)).ToString() : string.Empty) + (char)(second + 64);
        }

        /// <summary>
        /// The British National Grid reference of the tile whose south-west corner is (x, y): the
        /// 100 km square letters and one digit per axis for 10 km tiles, two for 1 km tiles; 5 km
        /// and 500 m tiles add the quarter (NE, NW, SE, SW) of the tile ten or two times larger.
        /// "Outside National Grid" outside the grid's 700 km by 1300 km.
        /// </summary>
        public static string GetOsTileRef(double x, double y, int size)
        {
            if (x < 0 || y < 0 || x >= 700000 || y >= 1300000)
            {
                return "Outside National Grid";
            }
            int e = (int)Math.Floor(x / 100000);
            int n = (int)Math.Floor(y / 100000);
            int l1 = (19 - n) - (19 - n) % 5 + (e + 10) / 5;
            int l2 = (19 - n) * 5 % 25 + e % 5;
            // The letter I is not used.
            if (l1 > 7) l1++;
            if (l2 > 7) l2++;
            string tile = string.Format("{0}{1}", (char)('A' + l1), (char)('A' + l2));

            int parent = (size == 5000 || size == 500) ? size * 2 : size;
            int digits = parent >= 10000 ? 1 : 2;
            int unit = digits == 1 ? 10000 : 1000;
            int ex = (int)Math.Floor((x % 100000) / unit);
            int ny = (int)Math.Floor((y % 100000) / unit);
            tile += ex.ToString().PadLeft(digits, '0') + ny.ToString().PadLeft(digits, '0');
            if (parent != size)
            {
                bool north = (y % parent) >= size;
                bool east = (x % parent) >= size;
                tile += (north ? "N" : "S") + (east ? "E" : "W");
            }
            return tile;
        }
    }
}
