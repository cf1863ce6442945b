using System;
using System.Linq;
using System.Text;
using Talbenor.SIS.GisLink.Library;

namespace Talbenor.RiskModeller
{
    /// <summary>
    /// Point-to-polygon substitution settings kept in the desktop profile. Save writes every key
    /// that the Desktop constructor reads, so the two must be kept in step.
    /// </summary>
    public class PolygonSubstitution
    {
        /// <summary>
        /// Leaves every string null and CreateCircle false, unlike the defaults used by the profile
        /// constructor.
        /// </summary>
        public PolygonSubstitution()
        {
        }

        /// <summary>
        /// Constructor to load Polygon Management settings from the profile
        /// </summary>
        /// <param name="Sis"></param>
        public PolygonSubstitution(Desktop Sis)
        {
            this.PointOverlay = Sis.GetProfileStr(GisLinkAddIn.Constants.PointOverlay, string.Empty);

            // A stored filter is kept only if an object of that name exists ("scl" here, "shl" for
            // the spatial filter). Otherwise the property stays null rather than empty.
            string v = Sis.GetProfileStr(GisLinkAddIn.Constants.PointOverlayFilter, string.Empty);
            if (GisLinkAddIn.Utils.ObjectExists(Sis, "scl", v))
            {
                this.PointOverlayFilter = v;
            }

            v = Sis.GetProfileStr(GisLinkAddIn.Constants.PointOverlaySpatialFilter, string.Empty);
            if (GisLinkAddIn.Utils.ObjectExists(Sis, "shl", v))
            {
                this.PointOverlaySpatialFilter = v;
            }

            this.PolygonOverlay = Sis.GetProfileStr(GisLinkAddIn.Constants.PolygonOverlay, string.Empty);
            v = Sis.GetProfileStr(GisLinkAddIn.Constants.PolyOverlayFilter, string.Empty);
            if (GisLinkAddIn.Utils.ObjectExists(Sis, "scl", v))
            {
                this.PolygonOverlayFilter = v;
            }

            // A missing key defaults to true, so circles are created unless the setting has been
            // turned off.
            this.CreateCircle = (Sis.GetProfileStr(GisLinkAddIn.Constants.CreateCircle, GisLinkAddIn.Constants.KzTrue) == GisLinkAddIn.Constants.KzTrue);
            // A missing key uses Utils.defaultRadius. Convert.ToInt32 throws FormatException if
            // the stored radius is not integer text.
            this.CircleRadius = Convert.ToInt32(Sis.GetProfileStr(GisLinkAddIn.Constants.CircleRadius, GisLinkAddIn.Utils.defaultRadius));
        }

        /// <summary>
        /// This constructor accepts all the polygon Management settings in the syntax they need to be in
        /// </summary>
        /// <param name="PtOverlay"></param>
        /// <param name="PolyOverlay"></param>
        /// <param name="CreateCirc"></param>
        /// <param name="Radius"></param>
        public PolygonSubstitution(string PtOverlay, string PtOverlayFilter, string PtOverlaySpatialFilter, string PolyOverlay, string PolyOverlayFilter, bool CreateCirc, int Radius)
        {
            this.PointOverlay = PtOverlay;
            this.PointOverlayFilter = PtOverlayFilter;
            this.PointOverlaySpatialFilter = PtOverlaySpatialFilter;
            this.PolygonOverlay = PolyOverlay;
            this.PolygonOverlayFilter = PolyOverlayFilter;
            this.CreateCircle = CreateCirc;
            this.CircleRadius = Radius;
        }

        /// <summary>
        /// Saves the settings to the profile
        /// </summary>
        /// <param name="Sis"></param>
        public void Save(Desktop Sis)
        {
            // With no desktop, nothing is written and no error is raised.
            if (Sis == null)
                return;

            Sis.SetProfileStr(GisLinkAddIn.Constants.PointOverlay, this.PointOverlay);
            Sis.SetProfileStr(GisLinkAddIn.Constants.PointOverlayFilter, this.PointOverlayFilter);
            Sis.SetProfileStr(GisLinkAddIn.Constants.PointOverlaySpatialFilter, this.PointOverlaySpatialFilter);
            Sis.SetProfileStr(GisLinkAddIn.Constants.PolygonOverlay, this.PolygonOverlay);
            Sis.SetProfileStr(GisLinkAddIn.Constants.PolyOverlayFilter, this.PolygonOverlayFilter);
            if (this.CreateCircle)
            {
                Sis.SetProfileStr(GisLinkAddIn.Constants.CreateCircle, GisLinkAddIn.Constants.KzTrue);
            }
            else
            {
                Sis.SetProfileStr(GisLinkAddIn.Constants.CreateCircle, GisLinkAddIn.Constants.KzFalse);
            }

            // Stored as plain integer text, e.g. 25 becomes "25", which the profile constructor
            // converts back.
            Sis.SetProfileStr(GisLinkAddIn.Constants.CircleRadius, this.CircleRadius.ToString());
        }

        /// <summary>
        /// Presents the polygon substitution setting as a string the user can read
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            System.Text.StringBuilder _sb = new StringBuilder();
            // With no point overlay, a message for the user replaces the summary.
            if (string.IsNullOrWhiteSpace(this.PointOverlay))
                return "Batch PolyMan Is Not Available! Check settings on PolyMan Tab!";

            // The match ignores case, so any overlay name containing the PolymanUseFile marker is
            // shown as just the marker.
            if (this.PolygonOverlay != null && this.PolygonOverlay.IndexOf(RiskModellerPlus.PolymanUseFile, StringComparison.OrdinalIgnoreCase) >= 0)           
            {
                _sb.Append(RiskModellerPlus.PolymanUseFile);
            }
            else
            {
                _sb.Append(this.PolygonOverlay);
            }
            if (!string.IsNullOrWhiteSpace(this.PointOverlayFilter))
            {
                _sb.AppendFormat(" Where '{0}' Exists", this.PolygonOverlayFilter);
            }
            else
            {
                _sb.Append(RiskModellerPlus.PolymanNoFilter);
            }

            if (!string.IsNullOrWhiteSpace(this.PointOverlaySpatialFilter))
            {
                _sb.AppendFormat(" ({0})", this.PointOverlaySpatialFilter);
            }
            else
            {
                _sb.Append(RiskModellerPlus.PolymanNoSpatial);
            }
            return _sb.ToString();
        }

        /// <summary>
        /// Checks whether the polymanager Substitution is active
        /// </summary>
        public bool Active { get; set; }

        /// <summary>
        ///  Returns the name of the overlay used to hold point data
        /// </summary>
        public string PointOverlay { get; set; }

        /// <summary>
        /// Returns the overlay filter expression
        /// </summary>
        public string PointOverlayFilter { get; set; }

        /// <summary>
        /// returns the overlay spatial filter expression
        /// </summary>
        public string PointOverlaySpatialFilter { get; set; }

        /// <summary>
        /// Returns the Name of the overlay used to hold Polygon Data
        /// </summary>
        public string PolygonOverlay { get; set; }

        /// <summary>
        /// getter/setter for Filter For Polygon / Overlay Selection
        /// </summary>
        public string PolygonOverlayFilter { get; set; }

        /// <summary>
        /// Getter/Setter for whether to create a circle version of the Point
        /// </summary>
        public bool CreateCircle { get; set; }

        /// <summary>
        /// Getter/Setter for the circle radius
        /// </summary>
        public int CircleRadius { get; set; }

        /// <summary>
        /// Checks whether the PolyMan Can Do polygon substitution on the object layer supplied
        /// </summary>
        /// <param name="Sis"></param>
        /// <param name="OverlayName"></param>
        /// <returns></returns>
        public bool CanDoOn(Desktop Sis, string OverlayName)
        {
            bool ret = false;
            // All four must hold: a point overlay is set, the name matches it exactly and
            // case-sensitively, a polygon overlay is set, and OverlayNo gives a non-negative
            // number for the name.
            if (!string.IsNullOrWhiteSpace(this.PointOverlay) && OverlayName == this.PointOverlay && !string.IsNullOrWhiteSpace(this.PolygonOverlay) && GisLinkAddIn.Utils.OverlayNo(Sis, OverlayName) >= 0)
            {
                ret = true;
            }
            return ret;
        }
    }
}
