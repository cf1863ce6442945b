namespace Talbenor.GisLink.Common.Utility.Geo
{
    /// <summary>
    /// A minimum bounding rectangle: the lower-left and upper-right corners of a geometry
    /// column's data.
    /// </summary>
    public class SpatialExtents
    {
        public double LowerX { get; set; }
        public double LowerY { get; set; }
        public double UpperX { get; set; }
        public double UpperY { get; set; }

        public SpatialExtents()
        {
        }

        public SpatialExtents(double lowerX, double lowerY, double upperX, double upperY)
        {
            LowerX = lowerX;
            LowerY = lowerY;
            UpperX = upperX;
            UpperY = upperY;
        }

        /// <summary>
        /// Valid when each lower bound lies below its upper bound; NaN in any corner is invalid.
        /// </summary>
        public bool IsValid()
        {
            return LowerX < UpperX && LowerY < UpperY;
        }
    }
}
